using GBasic;
using GBasicCS;
using GDevice;
using GSDControl;
using GSDKeyD;

namespace GDrvCoUnlimited
{
	/// <summary>
	/// The driver's globals: the framework objects the host initialised and the driver's message
	/// catalogue; its lines go to the print task's trace.
	/// </summary>
	internal static class GGlobal
	{
		internal static readonly GGBasic GB = new GBGlobal().GB;
		internal static readonly GGDevice GDev = new GDevGlobal().GDev;
		internal static readonly GGSDControl GGSDC = new GSDGlobal().GGSDC;
		internal static readonly GGSDKeyD GSDKD = new GSDKDGlobal().GSDKD;
		internal static readonly GMMessage MMessage = new GMMessage();

		internal static void Trace(TraceLevel level, string format, params object[] args)
		{
			GGDevice.TracePrintEngine.Print(level, format, args);
		}
	}
}
