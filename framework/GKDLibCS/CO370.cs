using System;
using System.Drawing;
using System.Globalization;
using GBasicCS;

namespace GKDLibCS
{
    /// <summary>
    /// The command set of the "370" ticket printer and keycard coder, over the link of its
    /// read/write unit. Commands (one line each, answered "code[ data]"): ST status, IN check after
    /// start, NT tray count, SE tray feed (select a tray, feeding its card when feed is 1), FE source
    /// (feed from the front 0 or the back 1), EX eject, PO (position: "present jammed"), TE head
    /// temperature ("current set-point"), PH preheating, SS mode time (strobe), OP mode, CL (clear
    /// the layer), DP x y (point), DB x y turn height data (barcode), DT x y height width turn text
    /// and DO x y font turn text (text, millimetres), DI x y width height rows (picture, 1 bit a dot,
    /// rows in hex), PR mode (print the layer and eject), ER eject from length (erase), RB (read the
    /// barcode on the ticket), SC (scanner present), VE n (version n), FW length, FD data, FF
    /// (firmware), and the coder's own escape commands (KA n, KW n, L ..., K ...) as written.
    /// </summary>
    public class CO370
    {
        private readonly BLLKDLib _bll;

        public CO370(BLLKDLib bll)
        {
            _bll = bll;
        }

        private CO_ERROR Command(string command, int timeoutMs = 3000)
        {
            string data;
            return Query(command, out data, timeoutMs);
        }

        private CO_ERROR Query(string command, out string data, int timeoutMs = 3000)
        {
            data = "";
            try
            {
                data = _bll.Execute(command, timeoutMs);
                return CO_ERROR.CO_ERROR_None;
            }
            catch (KDLibException ex)
            {
                return ex.Code;
            }
        }

        private static string F(float value)
        {
            return value.ToString("0.##", CultureInfo.InvariantCulture);
        }

        public CO_ERROR CO_GetErrorStatus() { return Command("ST"); }

        public CO_ERROR CO_CheckStatusAfterInit() { return Command("IN"); }

        public int CO_ReadNbTrays()
        {
            string data;
            return Query("NT", out data) == CO_ERROR.CO_ERROR_None ? int.Parse(data) : 0;
        }

        public CO_ERROR CO_SelectTray(int tray, bool feed) { return Command("SE " + tray + " " + (feed ? 1 : 0)); }

        public CO_ERROR CO_GetTicket(CO_ENTRYSOURCE source) { return Command("FE " + (int)source); }

        public CO_ERROR CO_ExitTicket() { return Command("EX"); }

        /// <summary>present: a ticket is in the coder; jammed: it is stuck in the print position.</summary>
        public CO_ERROR CO_PollTicketPosition(ref bool present, ref bool jammed)
        {
            string data;
            CO_ERROR rc = Query("PO", out data);
            if (rc == CO_ERROR.CO_ERROR_None)
            {
                string[] w = data.Split(' ');
                present = w[0] == "1";
                jammed = w[1] == "1";
            }
            return rc;
        }

        public CO_ERROR CO_ReadHeadTemperature(ref int current, ref int setPoint)
        {
            string data;
            CO_ERROR rc = Query("TE", out data);
            if (rc == CO_ERROR.CO_ERROR_None)
            {
                string[] w = data.Split(' ');
                current = int.Parse(w[0]);
                setPoint = int.Parse(w[1]);
            }
            return rc;
        }

        public CO_ERROR CO_SetPreheating(int value) { return Command("PH " + value); }

        public CO_ERROR CO_SetStrobe(CO_STROBE_MODE mode, int value) { return Command("SS " + (int)mode + " " + value); }

        public void CO_SetOptimizePrintMode(CO_OPTIMIZEPRINTMODE mode) { Command("OP " + (int)mode); }

        public CO_ERROR CO_ClearLayer() { return Command("CL"); }

        public CO_ERROR CO_DrawPoint(int x, int y) { return Command("DP " + x + " " + y); }

        public CO_ERROR CO_DrawBarcode(int x, int y, CO_ROTATE turn, int height, string data)
        {
            return Command("DB " + x + " " + y + " " + (int)turn + " " + height + " " + data);
        }

        /// <summary>Draws a text with the new fonts, position and sizes in millimetres; throws when refused.</summary>
        public void DrawTextMM(string text, PointF position, PrintTextParam param)
        {
            _bll.Execute("DT " + F(position.X) + " " + F(position.Y) + " " + F(param.FontHeight) + " " + F(param.FontWidth) + " " + param.Rotation + " " + text.Replace('\n', ' '));
        }

        /// <summary>Draws a text with the old fonts, FontHeight being the font number; throws when refused.</summary>
        public void DrawTextOld(string text, PointF position, PrintTextParam param)
        {
            _bll.Execute("DO " + F(position.X) + " " + F(position.Y) + " " + F(param.FontHeight) + " " + param.Rotation + " " + text.Replace('\n', ' '));
        }

        /// <summary>Draws the picture in black and white (dark dots black) at x, y in dots; throws when refused.</summary>
        public void PrintPicture(int x, int y, Bitmap bmp)
        {
            string rows = BitConverter.ToString(PrintContext.GetBitmapPixelData(bmp, 0)).Replace("-", "");
            _bll.Execute("DI " + x + " " + y + " " + bmp.Width + " " + bmp.Height + " " + rows);
        }

        public CO_ERROR CO_PrintTicket(CO_PRINT_MODE mode) { return Command("PR " + (int)mode); }

        public CO_ERROR CO_EraseTicket(bool eject, int from, int length)
        {
            return Command("ER " + (eject ? 1 : 0) + " " + from + " " + length);
        }

        /// <summary>Reads the barcode printed on the ticket in the coder ("" when there is none).</summary>
        public CO_ERROR CO_ReadBarcode(bool infrared, int from, int length, ref string data)
        {
            string read;
            CO_ERROR rc = Query("RB " + (infrared ? 1 : 0) + " " + from + " " + length, out read);
            data = read;
            return rc;
        }

        public CO_ERROR CO_CheckBarcodeScanner() { return Command("SC"); }

        /// <summary>The version text, "" when the coder does not answer.</summary>
        public string CO_PollPrinterVersion(CO_PRINTERVERSION kind)
        {
            string data;
            Query("VE " + (int)kind, out data);
            return data;
        }

        /// <summary>Sends one of the coder's own commands and answers its data ("" when refused).</summary>
        public string GetParameter(string command)
        {
            string data;
            Query(command, out data);
            return data;
        }

        /// <summary>Sends one of the coder's own commands and answers its code.</summary>
        public int SendEscapeCommand(string command)
        {
            return (int)Command(command);
        }

        /// <summary>Sends the firmware file to the coder, which installs it; throws when it is refused.</summary>
        public void UpdateFirmware(string filename)
        {
            byte[] image = System.IO.File.ReadAllBytes(filename);
            _bll.Execute("FW " + image.Length);
            for (int i = 0; i < image.Length; i += 512)
                _bll.Execute("FD " + BitConverter.ToString(image, i, Math.Min(512, image.Length - i)).Replace("-", ""));
            _bll.Execute("FF", 10000);
        }
    }
}
