// Stand-in for the PF4 ticket printer: the device at the other end of the driver's link (see
// start.sh). It reads the printer's text commands, each ended by CR, from its input and answers
// on its output:
//   ?prstat                the status bits: the number in the file <out>/prstat (0 when none;
//                          1 cover open, 4 out of paper, 8 paper jam, 32 out of ink, 128 paused)
//   ?version$(n)           the version texts 0 (model), 1 (firmware), 2 (boot)
//   ? functest$("head")    the print head
//   Setup "<setting>"      keeps a setting; Setup Write "<channel>:" lists those of that channel
//   FILE& LOAD "name",n    stores the n bytes that follow as a file (kept in <out>/files)
//   Files, images          list the stored files (name and size), the stored images (name.1, name.2)
//   sysvar(18)=n           after each command an acknowledgment, character n then "Ok" (0: none)
//   input ON, nasc n       settings of the command input, kept out of the ticket
// Every other command is a layout command of the ticket being built ("prbuf n" takes the n bytes
// that follow: a run-length bitmap); cll starts the ticket again and pf prints it. Each command
// is added to <out>/commands.log; each printed ticket becomes <out>/jobN.txt, its layout
// commands, and every prbuf bitmap of it <out>/jobN-M.png.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;

namespace PF4Printer
{
    static class Program
    {
        static Stream _input, _output;
        static string _out, _files;
        static int _ack;
        static readonly List<string> _setup = new List<string>();
        static readonly List<string> _ticket = new List<string>();
        static int _job, _bitmaps;

        static int Main(string[] args)
        {
            _out = args.Length > 0 ? args[0] : ".";
            _files = Path.Combine(_out, "files");
            Directory.CreateDirectory(_files);
            _job = Directory.GetFiles(_out, "job*.txt").Length + 1;
            _input = Console.OpenStandardInput();
            _output = Console.OpenStandardOutput();
            string command;
            while ((command = ReadCommand()) != null)
            {
                if (command.Length == 0) continue;
                string answer = Execute(command);
                if (_ack != 0) answer += (char)_ack + "Ok\r\n";
                byte[] bytes = Encoding.ASCII.GetBytes(answer);
                _output.Write(bytes, 0, bytes.Length);
                _output.Flush();
            }
            return 0;
        }

        // A command line without its CR (LF are skipped); null at the end of the input.
        static string ReadCommand()
        {
            StringBuilder line = new StringBuilder();
            int b;
            while ((b = _input.ReadByte()) >= 0)
            {
                if (b == '\r') return line.ToString();
                if (b != '\n') line.Append((char)b);
            }
            return null;
        }

        static byte[] ReadBytes(int count)
        {
            byte[] data = new byte[count];
            for (int n = 0, read; n < count; n += read)
                if ((read = _input.Read(data, n, count - n)) <= 0) throw new EndOfStreamException();
            return data;
        }

        static void Log(string line)
        {
            File.AppendAllText(Path.Combine(_out, "commands.log"), line + "\n");
        }

        // Runs a command; answers what it prints.
        static string Execute(string command)
        {
            Log(command);
            string c = command.Trim();
            Match m;
            if ((m = Regex.Match(c, @"^\?\s*(.*)$")).Success) return Query(m.Groups[1].Value.Trim());
            if ((m = Regex.Match(c, @"^sysvar\(18\)\s*=\s*(\d+)$", RegexOptions.IgnoreCase)).Success) { _ack = int.Parse(m.Groups[1].Value); return ""; }
            if ((m = Regex.Match(c, "^Setup\\s+Write\\s+\"(\\w+):\"$", RegexOptions.IgnoreCase)).Success)
                return string.Concat(_setup.Where(s => s.Split(',').Length > 1 && s.Split(',')[1].Equals(m.Groups[1].Value, StringComparison.OrdinalIgnoreCase)).Select(s => s + "\r\n"));
            if ((m = Regex.Match(c, "^Setup\\s+\"(.*)\"$", RegexOptions.IgnoreCase)).Success) { _setup.Add(m.Groups[1].Value); return ""; }
            if ((m = Regex.Match(c, "^FILE&\\s+LOAD\\s+\"(.+)\"\\s*,\\s*(\\d+)$", RegexOptions.IgnoreCase)).Success)
            {
                File.WriteAllBytes(Path.Combine(_files, Path.GetFileName(m.Groups[1].Value)), ReadBytes(int.Parse(m.Groups[2].Value)));
                return "";
            }
            if (c.Equals("Files", StringComparison.OrdinalIgnoreCase))
                return string.Concat(new DirectoryInfo(_files).GetFiles().OrderBy(f => f.Name).Select(f => f.Name + " " + f.Length + "\r\n"));
            if (c.Equals("images", StringComparison.OrdinalIgnoreCase))
                return string.Concat(new DirectoryInfo(_files).GetFiles().Where(f => Regex.IsMatch(f.Name, @"\.[12]$")).OrderBy(f => f.Name).Select(f => f.Name + "\r\n"));
            if ((m = Regex.Match(c, @"^prbuf\s+(\d+)$", RegexOptions.IgnoreCase)).Success)
            {
                string name = "job" + _job + "-" + (++_bitmaps) + ".png";
                Decode(ReadBytes(int.Parse(m.Groups[1].Value))).Save(Path.Combine(_out, name), ImageFormat.Png);
                Log("  -> " + name);
                _ticket.Add(c + " -> " + name);
                return "";
            }
            if (c.Equals("cll", StringComparison.OrdinalIgnoreCase)) { _ticket.Clear(); return ""; }
            if (Regex.IsMatch(c, @"^(input|nasc)\s", RegexOptions.IgnoreCase)) return "";
            if (c.Equals("pf", StringComparison.OrdinalIgnoreCase))
            {
                File.WriteAllLines(Path.Combine(_out, "job" + _job + ".txt"), _ticket);
                _ticket.Clear();
                _job++;
                _bitmaps = 0;
                return "";
            }
            _ticket.Add(c);
            return "";
        }

        static string Query(string expression)
        {
            Match m;
            if (expression.Equals("prstat", StringComparison.OrdinalIgnoreCase))
            {
                string file = Path.Combine(_out, "prstat");
                return File.Exists(file) ? File.ReadAllText(file).Trim() : "0";
            }
            if ((m = Regex.Match(expression, @"^version\$\((\d)\)$", RegexOptions.IgnoreCase)).Success)
                return new[] { "PF4 ticket printer (stand-in)", "Firmware 1.00", "Boot 1.00" }.ElementAtOrDefault(int.Parse(m.Groups[1].Value)) ?? "";
            if (Regex.IsMatch(expression, "^functest\\$\\(\"head\"\\)$", RegexOptions.IgnoreCase)) return "Head 832 dots, 8 dots/mm";
            return "Error: " + expression;
        }

        // A prbuf bitmap: bytes 64 and 2, width and height (big-endian words), then for each row
        // runs of black then white pixels in turn, ending when the row is full after a black run.
        static Bitmap Decode(byte[] data)
        {
            int width = data[2] << 8 | data[3], height = data[4] << 8 | data[5], i = 6;
            Bitmap bmp = new Bitmap(Math.Max(width, 1), Math.Max(height, 1));
            for (int y = 0; y < height; y++)
            {
                int x = 0;
                for (bool black = true; black || x != width; black = !black)
                {
                    int count = data[i++];
                    for (int k = 0; k < count; k++, x++) bmp.SetPixel(x, y, black ? Color.Black : Color.White);
                }
            }
            return bmp;
        }
    }
}
