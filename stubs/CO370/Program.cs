// Stand-in for the "370" ticket printer and keycard coder (CO370), at the far end of a serial
// link: it reads the command lines of GKDLibCS.CO370 and GKDLibCS.BLLDevice on its standard
// input and answers each with one line "code[ data]" on its standard output (socat joins it to a
// pseudo-terminal). It feeds keycards from its front stack and trays, keeps what is written on
// each card, and writes every printed card (what it was told to draw) as a text file in the
// output folder, with a log of every command in CO370.log. A file COVER in that folder opens the
// cover. Arguments: output folder, tray count (3), cards in the front stack and in each tray (5),
// and "damaged" for a presented card whose directory cannot be read.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;

namespace CO370
{
    public static class Program
    {
        private static string _folder;
        private static int _trays = 3;
        private static readonly Dictionary<int, Queue<Card>> _sources = new Dictionary<int, Queue<Card>>();
        private static readonly ReadWriteUnit _unit = new ReadWriteUnit();
        private static readonly List<string> _layer = new List<string>();
        private static int _selectedTray = 1, _lastSource, _printed, _erased, _metamorphosis;
        private static string _release = "COx70TX 01.02.03";
        private static bool _preheating;
        private static double _temperature = 35;
        private static DateTime _temperatureTime = DateTime.Now;
        private static MemoryStream _firmware;

        public static void Main(string[] args)
        {
            _folder = args.Length > 0 ? args[0] : ".";
            Directory.CreateDirectory(_folder);
            if (args.Length > 1)
                _trays = int.Parse(args[1]);
            int cards = args.Length > 2 ? int.Parse(args[2]) : 5;
            for (int source = 0; source <= _trays; source++)
            {
                _sources[source] = new Queue<Card>();
                for (int i = 1; i <= cards; i++)
                    _sources[source].Enqueue(new Card(1, (ulong)(100000 * (source + 1) + i)));
            }
            _unit.Presented = new Card(1, 900001) { Damaged = args.Contains("damaged") };
            StreamWriter output = new StreamWriter(Console.OpenStandardOutput()) { AutoFlush = true, NewLine = "\n" };
            string line;
            while ((line = Console.In.ReadLine()) != null)
            {
                line = line.Trim();
                if (line == "")
                    continue;
                string answer;
                try
                {
                    answer = Execute(line);
                }
                catch (Exception ex)
                {
                    answer = "-2 " + ex.Message;
                }
                Log(line.Length > 120 ? line.Substring(0, 120) + "..." : line, answer);
                output.WriteLine(answer);
            }
        }

        private static void Log(string command, string answer)
        {
            File.AppendAllText(Path.Combine(_folder, "CO370.log"), DateTime.Now.ToString("HH:mm:ss.fff") + " " + command + " -> " + answer + "\n");
        }

        private static string Rest(string line, int words)
        {
            string[] w = line.Split(new[] { ' ' }, words + 1);
            return w.Length > words ? w[words] : "";
        }

        private static string Execute(string line)
        {
            string[] w = line.Split(' ');
            string bll = _unit.Execute(w);
            if (bll != null)
                return bll;
            Card card = _unit.Inside;
            switch (w[0])
            {
                case "IN": return "0";
                case "ST":
                    return File.Exists(Path.Combine(_folder, "COVER")) ? "-13" : "0";
                case "NT": return "0 " + _trays;
                case "SE":
                    int tray = int.Parse(w[1]);
                    if (tray < 1 || tray > _trays)
                        return "-2";
                    _selectedTray = tray;
                    return w[2] == "1" ? Feed(tray) : "0";
                case "FE": return Feed(w[1] == "0" ? 0 : _selectedTray);
                case "EX":
                    if (card == null)
                        return "-11";
                    Eject();
                    return "0";
                case "PO": return "0 " + (card != null ? 1 : 0) + " 0";
                case "TE": return "0 " + (int)Temperature() + " 60";
                case "PH":
                    Temperature();
                    _preheating = w[1] != "0";
                    return "0";
                case "SS": case "OP": return "0";
                case "CL": _layer.Clear(); return "0";
                case "DP": _layer.Add("point " + w[1] + "," + w[2]); return "0";
                case "L": _layer.Add("line " + w[1] + "," + w[2] + " to " + w[3] + "," + w[4] + " width " + w[5]); return "0";
                case "DB":
                    _layer.Add("barcode " + Rest(line, 5) + " at " + w[1] + "," + w[2] + " turn " + w[3] + " height " + w[4]);
                    return "0";
                case "DT": _layer.Add("text \"" + Rest(line, 6) + "\" at " + w[1] + "," + w[2] + " mm height " + w[3] + " width " + w[4] + " turn " + w[5]); return "0";
                case "DO": _layer.Add("text \"" + Rest(line, 5) + "\" at " + w[1] + "," + w[2] + " mm font " + w[3] + " turn " + w[4]); return "0";
                case "DI":
                    int black = w[5].Sum(c => CountBits(Convert.ToInt32(c.ToString(), 16)));
                    _layer.Add("picture " + w[3] + "x" + w[4] + " at " + w[1] + "," + w[2] + " (" + black + " black dots)");
                    return "0";
                case "PR":
                    if (card == null)
                        return "-11";
                    card.Face.AddRange(_layer);
                    foreach (string item in _layer.Where(i => i.StartsWith("barcode ")))
                        card.Barcode = item.Split(' ')[1];
                    _layer.Clear();
                    _printed++;
                    if ((int.Parse(w[1]) & 1) != 0)
                        _metamorphosis++;
                    WriteCard(card, "printed");
                    Eject();
                    if ((int.Parse(w[1]) & 2) != 0)
                        Feed(_lastSource);
                    return "0";
                case "ER":
                    if (card == null)
                        return "-11";
                    card.Face.Clear();
                    card.Barcode = "";
                    _erased++;
                    WriteCard(card, "erased from " + w[2] + " over " + w[3]);
                    if (w[1] == "1")
                        Eject();
                    return "0";
                case "RB": return card == null ? "-11" : "0 " + card.Barcode;
                case "SC": return "0";
                case "VE":
                    string[] versions = { _release, "PH 2.10", "PU 1.40", "EP 1.00" };
                    int n = int.Parse(w[1]);
                    return "0 " + (n < 4 ? versions[n] : "370-00042 " + string.Join(" ", versions));
                case "KA":
                    switch (w[1])
                    {
                        case "3": return "0 1180";
                        case "9": return "0 " + (_printed + _erased);
                        case "10": return "0 " + _printed;
                        case "11": return "0 " + _erased;
                        case "12": return "0 " + _metamorphosis;
                        case "20": return "0 75";
                    }
                    return "-2";
                case "KW": return "0";
                case "K":
                    if (card == null)
                        return "-11";
                    card.Face.Add("test card " + w[2]);
                    _printed++;
                    WriteCard(card, "printed");
                    Eject();
                    return "0";
                case "FW": _firmware = new MemoryStream(); return "0";
                case "FD":
                    for (int i = 0; i + 1 < w[1].Length; i += 2)
                        _firmware.WriteByte(Convert.ToByte(w[1].Substring(i, 2), 16));
                    return "0";
                case "FF":
                    string header = Encoding.ASCII.GetString(_firmware.ToArray().Take(16).ToArray());
                    if (!System.Text.RegularExpressions.Regex.IsMatch(header, @"^COx70TX \d\d\.\d\d\.\d\d$"))
                        return "-30";
                    _release = header;
                    return "0";
            }
            return "-2";
        }

        private static int CountBits(int value)
        {
            int n = 0;
            for (; value != 0; value >>= 1)
                n += value & 1;
            return n;
        }

        /// <summary>Feeds the next card of a source (0 the front stack, n tray n); none is fed while a card is inside.</summary>
        private static string Feed(int source)
        {
            if (_unit.Inside != null)
                return "0";
            if (_sources[source].Count == 0)
                return "-10";
            _unit.Inside = _sources[source].Dequeue();
            _lastSource = source;
            return "0";
        }

        private static void Eject()
        {
            Log("ejected card " + _unit.Inside.Serial, "");
            _unit.Inside = null;
        }

        /// <summary>Heats 10 degrees a second towards the set point 60 while preheating, else cools 2 a second to 35.</summary>
        private static double Temperature()
        {
            double seconds = (DateTime.Now - _temperatureTime).TotalSeconds;
            _temperatureTime = DateTime.Now;
            _temperature = _preheating ? Math.Min(60, _temperature + 10 * seconds) : Math.Max(35, _temperature - 2 * seconds);
            return _temperature;
        }

        private static void WriteCard(Card card, string what)
        {
            string name = Path.Combine(_folder, "card-" + (Directory.GetFiles(_folder, "card-*").Length + 1).ToString("0000") + "-" + card.Serial + ".txt");
            File.WriteAllLines(name, new[] { "card " + card.Serial + " " + what }.Concat(card.Face));
        }
    }
}
