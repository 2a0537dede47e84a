using System;
using System.Collections.Generic;
using System.IO;
using System.Diagnostics;
using System.Text.RegularExpressions;
using System.Threading;

namespace GBasicCS
{
    /// <summary>
    /// A byte link to a device. The link opens at its first purge or send, and again at the first
    /// one after it broke; each opening raises Connected before the purge or send is done. A
    /// reading thread gathers what the device sends until ReadData takes it.
    /// </summary>
    public abstract class CommInterface : IDisposable
    {
        public event Action Connected;

        private readonly List<byte> _received = new List<byte>();
        private Stream _input;
        private Stream _output;

        /// <summary>Opens the device; throws when it is not there.</summary>
        protected abstract void Open(out Stream input, out Stream output);

        /// <summary>Drops what the device sent and nobody read yet.</summary>
        public void Purge()
        {
            try
            {
                Connect();
            }
            catch (Exception)
            {
                // Not there: the send that follows reports it.
            }
            lock (_received) _received.Clear();
        }

        /// <summary>
        /// Waits up to timeoutMs for the device to send, then answers all it sent until it paused
        /// for 20 ms; empty when nothing came.
        /// </summary>
        public byte[] ReadData(int timeoutMs)
        {
            DateTime end = DateTime.Now.AddMilliseconds(timeoutMs);
            lock (_received)
            {
                while (_received.Count == 0)
                {
                    TimeSpan left = end - DateTime.Now;
                    if (left <= TimeSpan.Zero) return new byte[0];
                    Monitor.Wait(_received, left);
                }
                int count;
                do
                {
                    count = _received.Count;
                    Monitor.Wait(_received, 20);
                } while (_received.Count != count);
                byte[] data = _received.ToArray();
                _received.Clear();
                return data;
            }
        }

        /// <summary>Sends data, opening the link first when it is not open; throws on failure.</summary>
        public void SendData(byte[] data)
        {
            Connect();
            try
            {
                _output.Write(data, 0, data.Length);
                _output.Flush();
            }
            catch
            {
                Dispose();
                throw;
            }
        }

        /// <summary>
        /// Opens a device file, once to read and once to write: a stream that reads ahead would
        /// write back over what it read before it writes.
        /// </summary>
        protected static void OpenDevice(string path, out Stream input, out Stream output)
        {
            input = new FileStream(path, FileMode.Open, FileAccess.Read, FileShare.ReadWrite, 1);
            output = new FileStream(path, FileMode.Open, FileAccess.Write, FileShare.ReadWrite, 1);
        }

        private void Connect()
        {
            if (_output != null) return;
            Stream input, output;
            Open(out input, out output);
            _input = input;
            _output = output;
            new Thread(Receive) { IsBackground = true }.Start(input);
            if (Connected != null) Connected();
        }

        private void Receive(object state)
        {
            Stream input = (Stream)state;
            byte[] buffer = new byte[4096];
            try
            {
                int n;
                while ((n = input.Read(buffer, 0, buffer.Length)) > 0 && input == _input)
                {
                    lock (_received)
                    {
                        for (int i = 0; i < n; i++) _received.Add(buffer[i]);
                        Monitor.PulseAll(_received);
                    }
                }
            }
            catch (Exception)
            {
            }
            // The device went away: the next send opens the link again.
            if (input == _input) Dispose();
            // Only this thread closes its input: closed under a read it has begun, the read would
            // go on in whatever file is opened next under the same number.
            Close(input);
        }

        /// <summary>Closes the output; the reading thread closes the input when its read ends.</summary>
        public virtual void Dispose()
        {
            Stream output = _output;
            _input = null;
            _output = null;
            Close(output);
        }

        private static void Close(Stream stream)
        {
            try
            {
                if (stream != null) stream.Dispose();
            }
            catch (Exception)
            {
            }
        }
    }

    /// <summary>Settings of a serial port written "baud,parity,data bits,stop bits", e.g. "9600,n,8,1".</summary>
    public class GSerialPortSettings
    {
        public readonly int BaudRate;
        public readonly char Parity;
        public readonly int DataBits;
        public readonly int StopBits;

        public GSerialPortSettings(string settings)
        {
            string[] parts = settings.Split(',');
            if (parts.Length != 4 || !Regex.IsMatch(parts[1].Trim(), "^[noemsNOEMS]$")) throw new FormatException("Serial port settings <" + settings + "> are not baud,parity (n, o, e, m or s),data bits,stop bits");
            BaudRate = int.Parse(parts[0]);
            Parity = char.ToLowerInvariant(parts[1].Trim()[0]);
            DataBits = int.Parse(parts[2]);
            StopBits = int.Parse(parts[3]);
        }
    }

    /// <summary>
    /// A device on a serial port, named by its device file (such as /dev/ttyS0 or a
    /// pseudo-terminal). The line is set with stty, which serves pseudo-terminals too.
    /// </summary>
    public class SerialComm : CommInterface
    {
        private readonly string _portName;
        private readonly GSerialPortSettings _settings;

        public SerialComm(string portName, GSerialPortSettings settings)
        {
            _portName = portName;
            _settings = settings;
        }

        protected override void Open(out Stream input, out Stream output)
        {
            string parity = _settings.Parity == 'n' ? "-parenb" : "parenb " + (_settings.Parity == 'o' || _settings.Parity == 'm' ? "parodd" : "-parodd") + (_settings.Parity == 'm' || _settings.Parity == 's' ? " cmspar" : " -cmspar");
            OpenLine(_portName, string.Format("{0} cs{1} {2} {3}cstopb", _settings.BaudRate, _settings.DataBits, parity, _settings.StopBits == 2 ? "" : "-"), out input, out output);
        }

        /// <summary>
        /// Sets the line of a serial device file with stty (raw, no echo, then mode) and opens the
        /// file once to read and once to write; throws when the line cannot be set.
        /// </summary>
        public static void OpenLine(string portName, string mode, out Stream input, out Stream output)
        {
            using (Process stty = Process.Start(new ProcessStartInfo("stty", "-F " + portName + " raw -echo " + mode) { UseShellExecute = false, RedirectStandardError = true }))
            {
                stty.WaitForExit();
                if (stty.ExitCode != 0) throw new IOException("Serial port " + portName + " cannot be set: " + stty.StandardError.ReadToEnd().Trim());
            }
            OpenDevice(portName, out input, out output);
        }
    }

    /// <summary>
    /// A USB device of the printer class, reached through its device file (such as /dev/usb/lp0).
    /// The file of each device is set in the [USB] section of the workstation settings
    /// (Local\LocalIni\Workstation.INI), keyed by the hexadecimal vendor and product ids and the
    /// serial number, "vvvv:pppp:serial=path", or "vvvv:pppp=path" for any serial number.
    /// </summary>
    public class USBComm : CommInterface
    {
        private readonly int _vendorId;
        private readonly int _productId;
        private readonly string _serialNumber;

        public USBComm(int vendorId, int productId, string serialNumber)
        {
            _vendorId = vendorId;
            _productId = productId;
            _serialNumber = serialNumber;
        }

        protected override void Open(out Stream input, out Stream output)
        {
            GBasic.GGBasic gb = new GBasic.GBGlobal().GB;
            GBasic.GConfig settings = new GBasic.GConfig();
            settings.Init(gb.ConcatDirectoryFile(gb.GLocalPath, @"LocalIni\Workstation.INI"));
            string device = string.Format("{0:x4}:{1:x4}", _vendorId, _productId);
            string path = "";
            if (!(_serialNumber != null && settings.ReadString("USB", device + ":" + _serialNumber, "", ref path, false)) && !settings.ReadString("USB", device, "", ref path, false))
                throw new IOException("No USB device " + device + (_serialNumber == null ? "" : " serial " + _serialNumber));
            OpenDevice(path, out input, out output);
        }
    }
}
