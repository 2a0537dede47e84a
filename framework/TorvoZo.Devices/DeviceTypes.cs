/*
 * Data types for a coder device: firmware version records, a reduced firmware view, update
 * progress, fitted-module flags, component identifiers, barcode settings, transport and printer
 * choices, and card data blocks. Few types depend on one another. Bll4VersionInfo.From copies two
 * fields out of a VersionInfo, Utilisation wraps a UtilisationBits set, and Co460BarcodeBlock adds
 * barcode placement to the BlockData of PhysicalCardData.
 */
using System;
using System.Collections.ObjectModel;

namespace TorvoZo.Devices
{
	/// <summary>
	/// One firmware of the coder, as "Component|Category|Prefix|Extension|Version|DeviceType|BoardId".
	/// </summary>
	public class VersionInfo
	{
		/// <summary>
		/// The array needs at least seven entries, in the order of the summary; a shorter one
		/// throws IndexOutOfRangeException. Entry 4 goes through the Version parser, so "2.1.0"
		/// gives Version 2.1.0, while text it cannot parse, such as a single number, throws.
		/// </summary>
		internal VersionInfo(string[] fields)
		{
			this.ComponentCategory = fields[0];
			this.FirmwareCategory = fields[1];
			this.FirmwareFilePrefix = fields[2];
			this.FirmwareFileExtension = fields[3];
			this.FirmwareVersion = new Version(fields[4]);
			this.DeviceType = fields[5];
			this.BoardId = fields[6];
		}

		public string ComponentCategory { get; private set; }
		public string FirmwareCategory { get; private set; }
		public string FirmwareFilePrefix { get; private set; }
		public string FirmwareFileExtension { get; private set; }
		public Version FirmwareVersion { get; private set; }
		public string DeviceType { get; private set; }
		public string BoardId { get; private set; }
	}

	public class Bll4VersionInfo
	{
		/// <summary>
		/// A null input gives null, so an absent firmware passes straight through. Only DeviceType
		/// and FirmwareVersion are copied, and FwVersion refers to the same Version instance.
		/// </summary>
		internal static Bll4VersionInfo From(VersionInfo vi)
		{
			if (vi == null)
				return null;
			Bll4VersionInfo info = new Bll4VersionInfo();
			info.DeviceType = vi.DeviceType;
			info.FwVersion = vi.FirmwareVersion;
			return info;
		}

		public string DeviceType { get; private set; }
		public Version FwVersion { get; private set; }
	}

	public class FirmwareUpdateChangedEventArgs : EventArgs
	{
		public FirmwareUpdateChangedEventArgs(int updateProgress)
		{
			this.UpdateProgress = updateProgress;
		}

		public int UpdateProgress { get; private set; }
	}

	/// <summary>
	/// Each value is its own bit, so modules combine: LCT1 | BLL is 5.
	/// </summary>
	[Flags]
	public enum UtilisationBits
	{
		LCT1 = 1,
		LCT2 = 2,
		BLL = 4,
		BLL_Integrated = 8,
		BarCodeReader = 16,
		ChipReader = 32,
		MagneticCodeReader = 64,
	}

	public class Utilisation
	{
		internal Utilisation(UtilisationBits bits)
		{
			this.Bits = bits;
		}

		public UtilisationBits Bits { get; private set; }
	}

	/// <summary>
	/// The components a coder reports: its modules, and its factory status.
	/// </summary>
	public enum ComponentId
	{
		/// <summary>
		/// These are ordinals, not bits: BLL here is 3, while UtilisationBits.BLL is 4, so casting
		/// a value from one enum to the other does not keep its meaning.
		/// </summary>
		FactoryStatus,
		LCT1,
		LCT2,
		BLL,
		BLL_Integrated,
		BarCodeReader,
		ChipReader,
		MagneticCodeReader,
	}

	public class ComponentInfo
	{
		internal ComponentInfo(ComponentId id, string info)
		{
			this.Id = id;
			this.Info = info;
		}

		public ComponentId Id { get; private set; }
		public string Info { get; private set; }
	}

	/// <summary>
	/// Both flags can be set at once, which gives 3; a new Configuration starts at 0, with neither
	/// flag set.
	/// </summary>
	[Flags]
	public enum BarcodeFilter
	{
		RecordToDataFlag = 1,
		ReadCodeInfrared = 2,
	}

	public class Configuration
	{
		public BarcodeFilter BarcodeFilter { get; set; }
	}

	public enum TransportPosition
	{
		TransportSource,
		TransportRead,
		TransportReadWrite,
		TransportLct1,
		TransportLct2,
		TransportPassive,
	}

	public enum TransportOptions
	{
		None,
	}

	[Flags]
	public enum SensorFlags
	{
		BarcodeReader = 1,
	}

	public enum PrinterSource
	{
		Paper1,
		Paper2,
	}

	public enum BitmapAttributes
	{
		Normal,
	}

	public enum RecordingType
	{
		UPCE,
		EAN8,
		EAN13,
		UPCA,
		DataMatrix,
	}

	public enum BarcodeDirection
	{
		/// <summary>
		/// Each value is the rotation in degrees, so (int)Rotate270 is 270.
		/// </summary>
		Normal = 0,
		Rotate90 = 90,
		Rotate180 = 180,
		Rotate270 = 270,
	}

	/// <summary>
	/// A block of data read from a card or put on it.
	/// </summary>
	public abstract class PhysicalCardData
	{
		public byte[] BlockData { get; set; }
	}

	public class PhysicalCardDataCollection : Collection<PhysicalCardData>
	{
	}

	/// <summary>
	/// The block's bytes come from BlockData in the base class; the members here only place and
	/// style the barcode.
	/// </summary>
	public class Co460BarcodeBlock : PhysicalCardData
	{
		public RecordingType RecordingType { get; set; }
		public int PositionX { get; set; }
		public int PositionY { get; set; }
		public int Height { get; set; }
		public BarcodeDirection Direction { get; set; }
		public bool Border { get; set; }
	}
}
