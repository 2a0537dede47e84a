// Stand-in for the Co460 card coder ("Coder Unlimited"), the device at the far end of the
// TorvoZo USB link that framework/TorvoZo.Communications opens. It listens on a loopback TCP
// port (a pseudo-terminal made with socat can be put in front of it) and answers the line
// protocol of TorvoZo.Communications: identity, firmware versions, modules from its settings,
// configuration, card feed from the magazines or the passive slot, the graphics layer, printing
// and erasing, barcode reading, firmware downloads with progress, and the commands of its RFID
// module (the read/write unit of stubs/CO370/Keycards.cs) on the chip of the card in the coder or
// of the one presented. Each card that leaves the coder is written to <folder>/out/card-NNNN.txt
// (and .png); a card file copied to <folder>/passive.txt is a card presented at the passive slot.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;

namespace Co460StandIn
{
	internal class DeviceError : Exception
	{
		public DeviceError(string message) : base(message) { }
	}

	/// <summary>
	/// A card: where it came from, what is printed on it and its chip.
	/// </summary>
	internal class Card
	{
		public string Source;
		public string Position;
		public List<string> Printed = new List<string>();
		public CO370.Card Chip;

		public IEnumerable<string> Barcodes
		{
			get { return Printed.Where(p => p.StartsWith("Barcode=")).Select(p => p.Substring(8)); }
		}

		public static Card Load(string file)
		{
			Card card = new Card();
			foreach (string line in File.ReadAllLines(file))
			{
				string[] v = line.Substring(line.IndexOf('=') + 1).Split(new char[] { ' ', ',' }, 2);
				if (line.StartsWith("Chip="))
					card.Chip = new CO370.Card(byte.Parse(v[0]), ulong.Parse(v[1].Split(' ')[0])) { Recycled = v[1].EndsWith(" 1") };
				else if (line.StartsWith("Entry="))
					card.Chip.Entries[int.Parse(v[0])] = v[1];
				else if (line.StartsWith("Source="))
					card.Source = line.Substring(7);
				else if (line.Contains("=") && !line.StartsWith("Card="))
					card.Printed.Add(line);
			}
			return card;
		}

		public void Save(string file, string header)
		{
			List<string> lines = new List<string> { header, "Source=" + Source };
			lines.AddRange(Printed);
			if (Chip != null)
			{
				lines.Add("Chip=" + Chip.Type + " " + Chip.Number + " " + (Chip.Recycled ? 1 : 0));
				lines.AddRange(Chip.Entries.Select(e => "Entry=" + e.Key + "," + e.Value));
			}
			File.WriteAllLines(file, lines);
		}
	}

	internal class Co460Device
	{
		private readonly string _settingsFile;
		private readonly string _folder;
		private readonly object _lock = new object();
		private string _serial, _name;
		private List<KeyValuePair<string, string>> _modules;
		private readonly List<string[]> _firmware = new List<string[]>();
		private int _barcodeFilter;
		private readonly List<string> _layer = new List<string>();
		private readonly Dictionary<string, byte[]> _bitmaps = new Dictionary<string, byte[]>();
		private Card _card;
		private int _cardCount, _issued;
		private readonly CO370.ReadWriteUnit _unit = new CO370.ReadWriteUnit();

		public Co460Device(string settingsFile, string folder)
		{
			_settingsFile = settingsFile;
			_folder = folder;
			Directory.CreateDirectory(Path.Combine(folder, "out"));
			_cardCount = _issued = Directory.GetFiles(Path.Combine(folder, "out"), "card-*.txt").Length;
			foreach (KeyValuePair<string, string> fw in ReadSection("Firmware"))
				_firmware.Add((fw.Key.Replace('.', ' ') + " " + fw.Value).Split(new char[] { ' ' }, StringSplitOptions.RemoveEmptyEntries));
			_serial = ReadSection("Device").First(kv => kv.Key == "Serial").Value;
			_name = ReadSection("Device").First(kv => kv.Key == "Name").Value;
			_modules = ReadSection("Modules");
		}

		private List<KeyValuePair<string, string>> ReadSection(string section)
		{
			List<KeyValuePair<string, string>> values = new List<KeyValuePair<string, string>>();
			string current = null;
			foreach (string raw in File.ReadAllLines(_settingsFile))
			{
				string line = raw.Trim();
				if (line.StartsWith("["))
					current = line.Trim('[', ']');
				else if (current == section && line.Contains("=") && !line.StartsWith(";"))
					values.Add(new KeyValuePair<string, string>(line.Substring(0, line.IndexOf('=')).Trim(), line.Substring(line.IndexOf('=') + 1).Trim()));
			}
			return values;
		}

		private bool HasModule(string name)
		{
			return _modules.Any(kv => kv.Key == name);
		}

		private bool HasRfid
		{
			get { return HasModule("BLL") || HasModule("BLL_Integrated"); }
		}

		private IEnumerable<string[]> Firmware
		{
			get { return _firmware.Where(fw => fw[0] != "RFID" || HasRfid); }
		}

		public void Serve(TcpClient client)
		{
			using (client)
			using (StreamReader reader = new StreamReader(client.GetStream(), Encoding.ASCII))
			{
				StreamWriter writer = new StreamWriter(client.GetStream(), Encoding.ASCII);
				writer.NewLine = "\n";
				writer.AutoFlush = true;
				string download = null;
				MemoryStream data = null;
				long length = 0;
				string line;
				while ((line = reader.ReadLine()) != null)
				{
					try
					{
						string[] args = line.Split(' ');
						string answer;
						if (args[0] == "DATA" && data != null)
						{
							byte[] packet = Convert.FromBase64String(args.Length > 1 ? args[1] : "");
							data.Write(packet, 0, packet.Length);
							answer = "";
							if (data.Length >= length)
							{
								byte[] bytes = data.ToArray();
								data = null;
								lock (_lock)
									answer = Downloaded(download, bytes, p => writer.WriteLine("PROGRESS " + p));
							}
						}
						else if (args[0] == "FWMAIN" || args[0] == "FWBLL4" || args[0] == "FWRFID" || args[0] == "BITMAP")
						{
							download = String.Join(" ", args, 0, args.Length - 1);
							length = long.Parse(args[args.Length - 1]);
							data = new MemoryStream();
							answer = "";
						}
						else
							lock (_lock)
								answer = Execute(args);
						writer.WriteLine(answer.Length == 0 ? "OK" : "OK " + answer);
					}
					catch (Exception ex)
					{
						data = null;
						writer.WriteLine("ERR " + (ex is DeviceError ? ex.Message : ex.GetType().Name + ": " + ex.Message));
					}
				}
			}
		}

		private string Execute(string[] args)
		{
			switch (args[0])
			{
				case "HELLO":
					if (args[1] != "1")
						throw new DeviceError("Protocol version " + args[1] + " not supported");
					return "";
				case "STATUS":
					return "";
				case "IDENT":
					return _serial + " " + _name + " V" + Firmware.First(fw => fw[0] == "Main" && fw[1] == "Appl")[4];
				case "VERSIONS":
					return String.Join(";", Firmware.Select(fw => String.Join("|", fw)));
				case "RESCAN":
					_modules = ReadSection("Modules");
					return "";
				case "MODULES":
					return String.Join(";", _modules.Select(kv => kv.Key + "|" + kv.Value));
				case "GETCONFIG":
					return _barcodeFilter.ToString();
				case "SETCONFIG":
					_barcodeFilter = int.Parse(args[1]);
					return "";
				case "LINE":
					_layer.Add("Line=" + String.Join(" ", args, 1, 4));
					return "";
				case "BARCODE":
					// BARCODE type x y height direction border data
					_layer.Add("Barcode=" + args[1] + "|" + args[2] + "|" + args[3] + "|" + args[7]);
					return "";
				case "AREA":
					_layer.Add("Area=" + args[1] + " " + args[2]);
					return "";
				case "START":
					_layer.Clear();
					_bitmaps.Clear();
					Move(args[1], args[2]);
					return "";
				case "TRANSPORT":
					Move(args[1], args[2]);
					return "";
				case "WRITE":
					return Write(int.Parse(args[1]));
				case "READ":
					return Read(args[1]);
				case "BLL":
					return Bll(args.Skip(1).ToArray());
				case "CLEANOUT":
					if (_card == null)
						throw new DeviceError("No card in the coder");
					Output(true);
					return "";
			}
			throw new DeviceError("Unknown command " + args[0]);
		}

		/// <summary>
		/// Moves the card: from a magazine or the passive slot a card comes in, to the passive
		/// slot it goes back out; a card still in the coder when another comes in is put out.
		/// </summary>
		private void Move(string from, string to)
		{
			if (from == "TransportLct1" || from == "TransportLct2")
			{
				string module = from.Substring(9).ToUpper();
				if (!HasModule(module))
					throw new DeviceError(module + " not present");
				if (_card != null)
					Output(true);
				_card = new Card { Source = module, Chip = new CO370.Card(1, (ulong)(460000 + ++_issued)) };
			}
			else if (from == "TransportPassive")
			{
				if (_card == null)
					_card = TakePassive();
			}
			else if (_card == null)
				throw new DeviceError("No card at " + from);

			if (to == "TransportPassive")
			{
				_card.Save(PassiveFile, "Card=passive");
				_card = null;
			}
			else if (to == "TransportLct1" || to == "TransportLct2")
				throw new DeviceError("A card cannot go back into a magazine");
			else
				_card.Position = to;
		}

		private string PassiveFile
		{
			get { return Path.Combine(_folder, "passive.txt"); }
		}

		private Card TakePassive()
		{
			if (!File.Exists(PassiveFile))
				throw new DeviceError("No card presented");
			Card card = Card.Load(PassiveFile);
			File.Delete(PassiveFile);
			card.Source = "Passive";
			return card;
		}

		/// <summary>
		/// A command of the RFID module, on the chip of the card in the coder or of the one
		/// presented, which keeps what is written on it.
		/// </summary>
		private string Bll(string[] command)
		{
			if (!HasRfid)
				throw new DeviceError("No RFID module");
			Card presented = File.Exists(PassiveFile) ? Card.Load(PassiveFile) : null;
			_unit.Inside = _card == null ? null : _card.Chip;
			_unit.Presented = presented == null ? null : presented.Chip;
			string answer = _unit.Execute(command);
			if (answer == null)
				throw new DeviceError("Unknown RFID command " + command[0]);
			if (presented != null)
				presented.Save(PassiveFile, "Card=passive");
			return answer;
		}

		private string Write(int options)
		{
			if (_card == null)
				throw new DeviceError("No card to print");
			if ((options & 2) != 0)
				_card.Printed.Clear();
			else
				_card.Printed.AddRange(_layer.Where(item => !item.StartsWith("Area=")));
			foreach (KeyValuePair<string, byte[]> bmp in _bitmaps)
				_card.Printed.Add("Bitmap=" + bmp.Key + " " + Convert.ToBase64String(bmp.Value));
			_layer.Clear();
			_bitmaps.Clear();
			if (_card.Position != "TransportSource")
				Output((options & 4) == 0);
			return "";
		}

		private string Read(string position)
		{
			if (_card == null)
				_card = TakePassive();
			_card.Position = position;
			if (!HasModule("BarCodeReader"))
				throw new DeviceError("No barcode reader");
			if ((_barcodeFilter & 1) == 0)
				return "";
			return String.Join(";", _card.Barcodes);
		}

		/// <summary>
		/// Puts the card out: its description, and an image of what is printed on it.
		/// </summary>
		private void Output(bool cut)
		{
			_cardCount++;
			string file = Path.Combine(_folder, "out", String.Format("card-{0:D4}", _cardCount));
			Card card = _card;
			_card = null;
			card.Save(file + ".txt", "Card=" + _cardCount + (cut ? "" : " (not cut)"));
			using (Bitmap image = new Bitmap(640, 1024))
			using (Graphics g = Graphics.FromImage(image))
			{
				g.Clear(Color.White);
				foreach (string item in card.Printed)
				{
					string[] v = item.Substring(item.IndexOf('=') + 1).Split(' ', '|');
					if (item.StartsWith("Line="))
						g.DrawLine(Pens.Black, int.Parse(v[0]), int.Parse(v[1]), int.Parse(v[2]), int.Parse(v[3]));
					else if (item.StartsWith("Barcode="))
						g.DrawString(v[0] + " " + Encoding.ASCII.GetString(Convert.FromBase64String(v[3])), SystemFonts.DefaultFont, Brushes.Black, int.Parse(v[1]), int.Parse(v[2]));
					else if (item.StartsWith("Bitmap="))
						DrawBits(image, int.Parse(v[0]), int.Parse(v[1]), int.Parse(v[2]), int.Parse(v[3]), Convert.FromBase64String(v[5]));
				}
				image.Save(file + ".png", ImageFormat.Png);
			}
		}

		private static void DrawBits(Bitmap image, int x, int y, int width, int height, byte[] bits)
		{
			int stride = (width + 7) / 8;
			for (int row = 0; row < height; row++)
				for (int col = 0; col < width; col++)
					if (row * stride + col / 8 < bits.Length && (bits[row * stride + col / 8] & (0x80 >> (col % 8))) != 0
						&& x + col >= 0 && x + col < image.Width && y + row >= 0 && y + row < image.Height)
						image.SetPixel(x + col, y + row, Color.Black);
		}

		/// <summary>
		/// Uses downloaded data: a bitmap goes on the layer, a firmware image is applied.
		/// </summary>
		private string Downloaded(string command, byte[] data, Action<int> progress)
		{
			string[] args = command.Split(new char[] { ' ' }, 2);
			if (args[0] == "BITMAP")
			{
				_bitmaps[args[1]] = data;
				return "";
			}
			string name = args[1];
			string[] target;
			if (args[0] == "FWMAIN")
				target = Firmware.FirstOrDefault(fw => fw[0] == "Main" && Fits(fw, name));
			else
			{
				if (!HasRfid)
					throw new DeviceError("No RFID module");
				if (args[0] == "FWBLL4" && new Version(IdentVersion) < new Version(3, 2))
					throw new DeviceError("RFID update through the main unit needs main firmware 3.2");
				target = Firmware.FirstOrDefault(fw => fw[0] == "RFID" && Fits(fw, name));
			}
			if (target == null)
				throw new DeviceError("Firmware " + name + " does not fit this device");
			Match m = Regex.Match(name, @"^..(\d\d)(\d\d)(\d\d)");
			for (int p = 0; p <= 100; p += 10)
			{
				progress(p);
				Thread.Sleep(30);
			}
			target[4] = int.Parse(m.Groups[1].Value) + "." + int.Parse(m.Groups[2].Value) + "." + int.Parse(m.Groups[3].Value);
			return "";
		}

		private string IdentVersion
		{
			get { return Firmware.First(fw => fw[0] == "Main" && fw[1] == "Appl")[4]; }
		}

		private static bool Fits(string[] fw, string name)
		{
			return Regex.IsMatch(name, "^" + Regex.Escape(fw[2]) + @"\d{6}.*\." + Regex.Escape(fw[3]) + "$", RegexOptions.IgnoreCase);
		}
	}

	internal static class Program
	{
		/// <summary>
		/// Co460.exe port [settings.ini [folder]]: settings default to Co460.ini beside the
		/// program, the folder to ./Co460.
		/// </summary>
		private static int Main(string[] args)
		{
			if (args.Length < 1)
			{
				Console.Error.WriteLine("usage: Co460.exe port [settings.ini [folder]]");
				return 2;
			}
			string settings = args.Length > 1 ? args[1] : Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Co460.ini");
			Co460Device device = new Co460Device(settings, Path.GetFullPath(args.Length > 2 ? args[2] : "Co460"));
			TcpListener listener = new TcpListener(IPAddress.Loopback, int.Parse(args[0]));
			listener.Start();
			Console.WriteLine("Co460 stand-in on 127.0.0.1:" + ((IPEndPoint)listener.LocalEndpoint).Port);
			while (true)
			{
				TcpClient client = listener.AcceptTcpClient();
				new Thread(() => device.Serve(client)) { IsBackground = true }.Start();
			}
		}
	}
}
