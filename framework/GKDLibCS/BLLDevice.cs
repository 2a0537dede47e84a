using System;
using System.Collections.Generic;
using System.Globalization;
using System.Text;

namespace GKDLibCS
{
    /// <summary>
    /// The keycard read/write unit (BLL) of a coder. It speaks in text lines through its coder's
    /// link (Exchange): a command, then one answer "code[ data]" where code 0 is success and a
    /// negative code a CO_ERROR. Commands: BE (enable the chips), BA (load the authorizations;
    /// cards are refused until both are done), BR unit flags (read the directory: "type number
    /// key recycled" then one "layer,application,company,data" per entry, data in hex), BW unit layer
    /// application company data (write an entry), BD unit layer (delete one), BC unit 0|1 (clear
    /// or set the recycled mark), BP unit type number (repair: write the serial again), BV
    /// (the unit's version).
    /// </summary>
    public abstract class BLLDevice
    {
        /// <summary>Sends one command line and answers the answer line; throws KDLibException when none comes.</summary>
        protected internal abstract string Exchange(string command, int timeoutMs);

        /// <summary>Runs a command; answers its data, or throws KDLibException with the code it got.</summary>
        internal string Execute(string command, int timeoutMs = 3000)
        {
            string answer = Exchange(command, timeoutMs);
            int space = answer.IndexOf(' ');
            int code;
            if (!int.TryParse(space < 0 ? answer : answer.Substring(0, space), out code))
                throw new KDLibException(CO_ERROR.CO_ERROR_Command, command);
            if (code != 0)
                throw new KDLibException((CO_ERROR)code, command);
            return space < 0 ? "" : answer.Substring(space + 1);
        }

        public void EnableChips()
        {
            Execute("BE");
        }

        public void SendAllAuthorizations()
        {
            Execute("BA");
        }

        public Directory ReadDirectory(ReadingUnit unit, ReadDirectoryFlags flags)
        {
            return Directory.Parse(Execute("BR " + (int)unit + " " + (int)flags));
        }

        /// <summary>A card already on the reader is the one presented from outside; else the one fed into the coder.</summary>
        public static ReadingUnit MakeReadingUnit(bool connected)
        {
            return connected ? ReadingUnit.krReadSecureMedia : ReadingUnit.Connected;
        }

        /// <summary>Writes the entry in its layer, replacing what the layer held.</summary>
        public void WriteEntry(ReadingUnit unit, DirectoryEntry entry)
        {
            Execute(string.Format(CultureInfo.InvariantCulture, "BW {0} {1} {2} {3} {4}", (int)unit, entry.LayerNumber, entry.ApplicationNumber, entry.CompanyNumber, ToHex(entry.Data)));
        }

        public void DeleteEntry(ReadingUnit unit, int layerNumber)
        {
            Execute("BD " + (int)unit + " " + layerNumber);
        }

        public void SetRecycled(ReadingUnit unit, bool recycled)
        {
            Execute("BC " + (int)unit + " " + (recycled ? 1 : 0));
        }

        /// <summary>Writes the card's serial number again on a card whose directory cannot be read.</summary>
        public void RepairKeyCard(ReadingUnit unit, byte cardType, ulong cardNumber)
        {
            Execute("BP " + (int)unit + " " + cardType + " " + cardNumber);
        }

        public string GetKDVersion(KDVersionEnum kind)
        {
            if (kind == KDVersionEnum.Library)
                return typeof(BLLDevice).Assembly.GetName().Version.ToString();
            return Execute("BV");
        }

        internal static string ToHex(string text)
        {
            StringBuilder sb = new StringBuilder();
            foreach (byte b in Encoding.UTF8.GetBytes(text ?? ""))
                sb.Append(b.ToString("X2"));
            return sb.Length == 0 ? "-" : sb.ToString();
        }

        internal static string FromHex(string hex)
        {
            if (hex == "-")
                return "";
            byte[] bytes = new byte[hex.Length / 2];
            for (int i = 0; i < bytes.Length; i++)
                bytes[i] = Convert.ToByte(hex.Substring(2 * i, 2), 16);
            return Encoding.UTF8.GetString(bytes);
        }
    }

    /// <summary>What a keycard holds: its serial number and its entries (levels).</summary>
    public class Directory
    {
        private readonly DirectoryDescriptor _descriptor;
        private readonly List<DirectoryEntry> _entries = new List<DirectoryEntry>();

        private Directory(DirectoryDescriptor descriptor)
        {
            _descriptor = descriptor;
        }

        public DirectoryDescriptor Descriptor { get { return _descriptor; } }

        public IEnumerable<DirectoryEntry> Entries { get { return _entries; } }

        internal static Directory Parse(string data)
        {
            string[] words = data.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
            Directory dir = new Directory(new DirectoryDescriptor(byte.Parse(words[0]), ulong.Parse(words[1]), words[2], words[3] == "1"));
            for (int i = 4; i < words.Length; i++)
            {
                string[] f = words[i].Split(',');
                dir._entries.Add(new DirectoryEntry(int.Parse(f[0]), int.Parse(f[1]), int.Parse(f[2]), BLLDevice.FromHex(f[3])));
            }
            return dir;
        }
    }

    public class DirectoryDescriptor
    {
        public readonly byte CardType;
        public readonly ulong CardNumber;
        /// <summary>The digits the chip adds to the number (random key).</summary>
        public readonly string Key;
        public readonly bool Recycled;

        public DirectoryDescriptor(byte cardType, ulong cardNumber, string key, bool recycled)
        {
            CardType = cardType;
            CardNumber = cardNumber;
            Key = key;
            Recycled = recycled;
        }

        /// <summary>The serial number as the framework keeps it: 3 digits of card type, 6 of card number, then the key.</summary>
        public string SerialNumber
        {
            get { return CardType.ToString("000") + CardNumber.ToString("000000") + Key; }
        }

        public string ToStringWithLuhnNumber
        {
            get { return "Card " + GBasic.GGBasic.FormatSerialNumberWithLuhnKey(SerialNumber, true) + (Recycled ? " (recycled)" : ""); }
        }
    }

    /// <summary>One level of a keycard: its layer, the application and company that own it, and its data.</summary>
    public class DirectoryEntry
    {
        public DirectoryEntry(int layerNumber, int applicationNumber, int companyNumber, string data)
        {
            LayerNumber = layerNumber;
            ApplicationNumber = applicationNumber;
            CompanyNumber = companyNumber;
            Data = data;
        }

        public int LayerNumber { get; private set; }
        public int ApplicationNumber { get; private set; }
        public int CompanyNumber { get; private set; }
        public string Data { get; private set; }
    }
}
