using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Drawing;
using System.IO;
using TorvoZo.Communications;

namespace TorvoZo.Devices
{
	/// <summary>
	/// The Co460 card coder ("Coder Unlimited") on a TorvoZo communication stack: identity and
	/// firmware versions, installed modules, configuration, card transport, the graphics layer
	/// printed by WriteCard, card reading, and firmware updates of the main unit and of its
	/// RFID module (Bll4Device).
	/// </summary>
	public class Co460 : IDisposable
	{
		[Flags]
		public enum CodingOptions
		{
			None = 0,
			DisableDynamicTopEdge = 1,
			EraseCurrentField = 2,
			NoCut = 4,
		}

		private readonly Communication _communication;

		public Co460(Communication communication)
		{
			_communication = communication;
			_communication.NotifySent += (sender, e) =>
			{
				EventHandler<NotifySentEventArgs> handler = NotifySent;
				if (handler != null)
					handler(this, e);
			};
			this.Bll4Device = new Bll4Device(this);
		}

		/// <summary>
		/// Raised for each packet of a download (firmware, bitmaps).
		/// </summary>
		public event EventHandler<NotifySentEventArgs> NotifySent;

		/// <summary>
		/// Progress of a firmware update that the main unit applies.
		/// </summary>
		public event EventHandler<FirmwareUpdateChangedEventArgs> FirmwareUpdateChanged;

		public string SerialNumber { get; private set; }

		public string VersionString { get; private set; }

		/// <summary>
		/// Version of the main firmware.
		/// </summary>
		public Version Version { get; private set; }

		public IEnumerable<VersionInfo> VersionInfo { get; private set; }

		public Bll4Device Bll4Device { get; private set; }

		/// <summary>
		/// Opens the stack and reads the identity; throws when no device answers.
		/// </summary>
		public void Connect()
		{
			_communication.Open();
			ReadIdentity();
		}

		public void Disconnect()
		{
			_communication.Close();
		}

		public void Dispose()
		{
			_communication.Dispose();
		}

		public bool IsAlive()
		{
			if (!_communication.IsOpen)
				return false;
			try
			{
				Execute("STATUS");
				return true;
			}
			catch (CommunicationException)
			{
				return false;
			}
		}

		internal string Execute(string command, params object[] args)
		{
			return _communication.Execute(args.Length == 0 ? command : command + " " + String.Join(" ", args));
		}

		private static string[] Items(string answer)
		{
			return answer.Split(new char[] { ';' }, StringSplitOptions.RemoveEmptyEntries);
		}

		private void ReadIdentity()
		{
			string[] ident = Execute("IDENT").Split(new char[] { ' ' }, 2);
			this.SerialNumber = ident[0];
			this.VersionString = ident.Length > 1 ? ident[1] : String.Empty;

			List<VersionInfo> versions = new List<VersionInfo>();
			foreach (string item in Items(Execute("VERSIONS")))
				versions.Add(new VersionInfo(item.Split('|')));
			this.VersionInfo = versions;
			VersionInfo main = versions.Find(vi => vi.ComponentCategory == "Main" && vi.FirmwareCategory == "Appl");
			this.Version = main != null ? main.FirmwareVersion : new Version(0, 0, 0);
			this.Bll4Device.ApplicationVersionInfo = Bll4VersionInfo.From(versions.Find(vi => vi.ComponentCategory == "RFID" && vi.FirmwareCategory == "Appl"));
			this.Bll4Device.BootloaderVersionInfo = Bll4VersionInfo.From(versions.Find(vi => vi.ComponentCategory == "RFID" && vi.FirmwareCategory == "Boot"));
		}

		/// <summary>
		/// Makes the device detect its modules again.
		/// </summary>
		public void RescanUtilisation()
		{
			Execute("RESCAN");
		}

		public Utilisation GetUtilisation()
		{
			UtilisationBits bits = 0;
			foreach (ComponentInfo ci in GetUtilisationInfo())
			{
				UtilisationBits bit;
				if (Enum.TryParse(ci.Id.ToString(), out bit))
					bits |= bit;
			}
			return new Utilisation(bits);
		}

		/// <summary>
		/// The installed components with the information each reports; components this library
		/// does not know are left out.
		/// </summary>
		public Collection<ComponentInfo> GetUtilisationInfo()
		{
			Collection<ComponentInfo> infos = new Collection<ComponentInfo>();
			foreach (string item in Items(Execute("MODULES")))
			{
				string[] parts = item.Split(new char[] { '|' }, 2);
				ComponentId id;
				if (Enum.TryParse(parts[0], out id))
					infos.Add(new ComponentInfo(id, parts.Length > 1 ? parts[1] : String.Empty));
			}
			return infos;
		}

		public Configuration GetConfiguration()
		{
			Configuration cfg = new Configuration();
			cfg.BarcodeFilter = (BarcodeFilter)int.Parse(Execute("GETCONFIG"));
			return cfg;
		}

		public void SetConfiguration(Configuration cfg)
		{
			Execute("SETCONFIG", (int)cfg.BarcodeFilter);
		}

		public void DrawLine(Point from, Point to)
		{
			Execute("LINE", from.X, from.Y, to.X, to.Y);
		}

		/// <summary>
		/// Puts a 1-bit bitmap on the layer: rows of width bits, (width + 7) / 8 bytes each.
		/// </summary>
		public void SetBitmapData(int x, int y, int width, int height, int reserved, BitmapAttributes attributes, byte[] data)
		{
			_communication.Download(String.Join(" ", "BITMAP", x, y, width, height, attributes), data);
		}

		public void SetBarcodeData(Co460BarcodeBlock block)
		{
			Execute("BARCODE", block.RecordingType, block.PositionX, block.PositionY, block.Height, block.Direction,
				block.Border ? 1 : 0, Convert.ToBase64String(block.BlockData));
		}

		public void RestrictGraphicsArea(ushort top, ushort bottom)
		{
			Execute("AREA", top, bottom);
		}

		/// <summary>
		/// Starts a ticket: clears the layer and brings the card from one position to the other.
		/// </summary>
		public void StartTicketDataDownload(TransportPosition from, TransportPosition to, int reserved1, int reserved2)
		{
			Execute("START", from, to);
		}

		/// <summary>
		/// Prints the layer on the card (or erases it with EraseCurrentField) and puts the card
		/// out, unless it waits at the source position.
		/// </summary>
		public void WriteCard(int reserved1, CodingOptions options, int reserved2, byte heatingTime, byte pressure, byte eraseTime)
		{
			Execute("WRITE", (int)options, heatingTime, pressure, eraseTime);
		}

		/// <summary>
		/// Brings the card (the one in the coder, else the one presented) to the reader and
		/// returns what the sensors read on it.
		/// </summary>
		public PhysicalCardDataCollection ReadCardData(TransportPosition position, SensorFlags sensors, int reserved)
		{
			PhysicalCardDataCollection data = new PhysicalCardDataCollection();
			foreach (string item in Items(Execute("READ", position, (int)sensors)))
			{
				string[] parts = item.Split('|');
				Co460BarcodeBlock block = new Co460BarcodeBlock();
				block.RecordingType = (RecordingType)Enum.Parse(typeof(RecordingType), parts[0]);
				block.PositionX = int.Parse(parts[1]);
				block.PositionY = int.Parse(parts[2]);
				block.BlockData = Convert.FromBase64String(parts[3]);
				data.Add(block);
			}
			return data;
		}

		/// <summary>
		/// Puts the card at that position out of the coder.
		/// </summary>
		public void CleanOut(TransportPosition position, int reserved)
		{
			Execute("CLEANOUT", position);
		}

		public void Transport(TransportPosition destination, TransportPosition source, TransportOptions options)
		{
			Execute("TRANSPORT", source, destination);
		}

		public void UpdateFirmwareMain(string file)
		{
			UpdateFirmware("FWMAIN", file, OnFirmwareUpdateChanged);
		}

		/// <summary>
		/// Updates the RFID module through the main unit (main firmware 3.2 and later).
		/// </summary>
		public void UpdateFirmwareBll4(string file)
		{
			UpdateFirmware("FWBLL4", file, OnFirmwareUpdateChanged);
		}

		internal void UpdateFirmware(string command, string file, Action<int> progress)
		{
			_communication.Download(command + " " + Path.GetFileName(file), File.ReadAllBytes(file), progress);
			ReadIdentity();
		}

		private void OnFirmwareUpdateChanged(int percent)
		{
			EventHandler<FirmwareUpdateChangedEventArgs> handler = FirmwareUpdateChanged;
			if (handler != null)
				handler(this, new FirmwareUpdateChangedEventArgs(percent));
		}
	}

	/// <summary>
	/// The RFID module of the coder; without a module its version infos are null.
	/// </summary>
	public class Bll4Device
	{
		private readonly Co460 _co460;

		internal Bll4Device(Co460 co460)
		{
			_co460 = co460;
		}

		public Bll4VersionInfo ApplicationVersionInfo { get; internal set; }

		public Bll4VersionInfo BootloaderVersionInfo { get; internal set; }

		public event EventHandler<FirmwareUpdateChangedEventArgs> FirmwareUpdateChanged;

		/// <summary>
		/// Sends one command line to the module and returns its answer line.
		/// </summary>
		public string Exchange(string command)
		{
			return _co460.Execute("BLL " + command);
		}

		/// <summary>
		/// Updates the module directly (main firmware before 3.2).
		/// </summary>
		public void UpdateFirmware(string file)
		{
			_co460.UpdateFirmware("FWRFID", file, percent =>
			{
				EventHandler<FirmwareUpdateChangedEventArgs> handler = FirmwareUpdateChanged;
				if (handler != null)
					handler(this, new FirmwareUpdateChangedEventArgs(percent));
			});
		}
	}
}
