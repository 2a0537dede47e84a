using GBasic;
using GDeclaration = GDevice.GDeclaration;

namespace GDrvCoUnlimited
{
	/// <summary>
	/// The driver's parameters, section [Param] of its ini: which sources recycle their cards
	/// automatically, whether expired levels are deleted when a keycard is coded, and whether
	/// the barcode reader also reads infrared codes. Missing keys take the defaults below.
	/// </summary>
	internal class GParam
	{
		public bool RecycleMDP1;
		public bool RecycleMDP2;
		public bool RecyclePassive;
		public bool DeleteExpiredLevels = true;
		public bool ReadInfraredBarCode;

		public GParam()
		{
		}

		public GParam(GConfig cfg)
		{
			cfg.ReadBoolean("Param", "RecycleMDP1", false, ref RecycleMDP1);
			cfg.ReadBoolean("Param", "RecycleMDP2", false, ref RecycleMDP2);
			cfg.ReadBoolean("Param", "RecyclePassive", false, ref RecyclePassive);
			cfg.ReadBoolean("Param", "DeleteExpiredLevels", true, ref DeleteExpiredLevels);
			cfg.ReadBoolean("Param", "ReadInfraredBarCode", false, ref ReadInfraredBarCode);
		}

		public void Save(GConfig cfg)
		{
			cfg.WriteBoolean("Param", "RecycleMDP1", RecycleMDP1);
			cfg.WriteBoolean("Param", "RecycleMDP2", RecycleMDP2);
			cfg.WriteBoolean("Param", "RecyclePassive", RecyclePassive);
			cfg.WriteBoolean("Param", "DeleteExpiredLevels", DeleteExpiredLevels);
			cfg.WriteBoolean("Param", "ReadInfraredBarCode", ReadInfraredBarCode);
		}

		/// <summary>
		/// Magazine 1 shares its flag with its SAS source; any other source never recycles.
		/// </summary>
		public bool IsAutoRecycle(GDeclaration.EPaperSource source)
		{
			switch (source)
			{
				case GDeclaration.EPaperSource.SourceMDP1:
				case GDeclaration.EPaperSource.SASIMDP1:
					return RecycleMDP1;
				case GDeclaration.EPaperSource.SourceMDP2:
					return RecycleMDP2;
				case GDeclaration.EPaperSource.SourcePassive:
					return RecyclePassive;
				default:
					return false;
			}
		}
	}
}
