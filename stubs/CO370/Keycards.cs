// Stand-in for the keycard read/write unit (BLL) of a coder: the keycards themselves and the BLL
// commands of GKDLibCS.BLLDevice (BE, BA, BR, BW, BD, BC, BP, BV) on the card in the coder or the
// one presented on its reader.
using System;
using System.Collections.Generic;
using System.Linq;

namespace CO370
{
    /// <summary>A keycard: its serial number (type, number and the chip's key), recycled mark, entries (layer: application, company, data in hex) and printed face.</summary>
    public class Card
    {
        public byte Type;
        public ulong Number;
        public bool Recycled;
        public bool Damaged;
        public readonly SortedDictionary<int, string> Entries = new SortedDictionary<int, string>();
        public readonly List<string> Face = new List<string>();
        public string Barcode = "";

        public readonly string Key;

        public Card(byte type, ulong number)
        {
            Type = type;
            Number = number;
            Key = (number * 37 % 1000).ToString("000");
        }

        public string Serial { get { return Type.ToString("000") + Number.ToString("000000") + Key; } }
    }

    public class ReadWriteUnit
    {
        private bool _chips, _authorized;

        /// <summary>The card in the coder's transport, if any.</summary>
        public Card Inside;
        /// <summary>The card presented on the coder's reader from outside, if any.</summary>
        public Card Presented;

        /// <summary>Answers a BLL command as "code[ data]"; null when the command is not one.</summary>
        public string Execute(string[] w)
        {
            switch (w[0])
            {
                case "BE": _chips = true; return "0";
                case "BA": _authorized = true; return "0";
                case "BV": return "0 BLL 2.4";
                case "BR": case "BW": case "BD": case "BC": case "BP": break;
                default: return null;
            }
            if (!_chips || !_authorized)
                return "-22";
            int unit = int.Parse(w[1]);
            Card card = unit == 2 ? Presented : (Inside ?? Presented);
            if (card == null)
                return "-20";
            if (w[0] == "BP")
            {
                card.Type = byte.Parse(w[2]);
                card.Number = ulong.Parse(w[3]);
                card.Damaged = false;
                return "0";
            }
            if (card.Damaged)
                return "-21";
            if (unit == 1 && card.Recycled)
                return "-23";
            switch (w[0])
            {
                case "BR":
                    string entries = w[2] == "0" ? "" : string.Concat(card.Entries.Select(e => " " + e.Key + "," + e.Value));
                    return "0 " + card.Type + " " + card.Number + " " + card.Key + " " + (card.Recycled ? 1 : 0) + entries;
                case "BW":
                    int layer = int.Parse(w[2]);
                    if (layer < 0 || layer > 15)
                        return "-2";
                    card.Entries[layer] = w[3] + "," + w[4] + "," + w[5];
                    return "0";
                case "BD":
                    card.Entries.Remove(int.Parse(w[2]));
                    return "0";
                default:
                    card.Recycled = w[2] == "1";
                    return "0";
            }
        }
    }
}
