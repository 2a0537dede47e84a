using GBasic;
using GBasicCS;
using GDevice;
using GSDControl;
using GSDKeyD;

namespace GDrvCoUnlimited
{
	/// <summary>
	/// The driver's globals: the framework objects the host initialised, the driver's message
	/// catalogue and its trace.
	/// </summary>
	internal static class GGlobal
	{
		internal static readonly GGBasic GB = new GBGlobal().GB;
		internal static readonly GGDevice GDev = new GDevGlobal().GDev;
		internal static readonly GGSDControl GGSDC = new GSDGlobal().GGSDC;
		internal static readonly GGSDKeyD GSDKD = new GSDKDGlobal().GSDKD;
		internal static readonly GMMessage MMessage = new GMMessage();

		private static readonly GTrace _trace = new GTrace(TraceSourceEnum.GDrvCoUnlimited);

		internal static void Trace(TraceLevel level, string format, params object[] args)
		{
			_trace.Print(level, format, args);
		}
	}
}
