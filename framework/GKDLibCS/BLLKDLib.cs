using System;
using System.Diagnostics;
using System.IO;
using System.Text;
using GBasicCS;

namespace GKDLibCS
{
    /// <summary>
    /// The serial link to a "370" coder and its read/write unit. Port COMn is the device that the
    /// environment variable COMn names (else /dev/ttyS(n-1)), set to raw mode with 0.1 s reads.
    /// Every command is one text line ending in LF, answered by one line. Connect and Disconnect
    /// open and close the link; each job of a driver connects for its own time.
    /// </summary>
    public class BLLKDLib : BLLDevice
    {
        private readonly KDLibPort _port;
        private Stream _stream, _output;
        private readonly object _lock = new object();

        public BLLKDLib(KDLibPort port, int option)
        {
            _port = port;
        }

        /// <summary>Opens the link (nothing when open) and drops what the coder sent before; throws when the port cannot be opened.</summary>
        public void Connect()
        {
            lock (_lock)
            {
                if (_stream != null)
                    return;
                int n = (int)_port - 300;
                SerialComm.OpenLine(Environment.GetEnvironmentVariable("COM" + n) ?? "/dev/ttyS" + (n - 1), "min 0 time 1", out _stream, out _output);
                byte[] buffer = new byte[256];
                while (_stream.Read(buffer, 0, buffer.Length) > 0)
                {
                }
            }
        }

        public void Disconnect()
        {
            lock (_lock)
            {
                if (_stream != null)
                {
                    _stream.Dispose();
                    _output.Dispose();
                }
                _stream = null;
            }
        }

        protected internal override string Exchange(string command, int timeoutMs)
        {
            lock (_lock)
            {
                if (_stream == null)
                    throw new KDLibException(CO_ERROR.CO_ERROR_Timeout, command);
                byte[] line = Encoding.UTF8.GetBytes(command.Replace('\n', ' ') + "\n");
                StringBuilder answer = new StringBuilder();
                try
                {
                    _output.Write(line, 0, line.Length);
                    _output.Flush();
                    Stopwatch watch = Stopwatch.StartNew();
                    byte[] b = new byte[1];
                    while (watch.ElapsedMilliseconds < timeoutMs)
                    {
                        if (_stream.Read(b, 0, 1) == 0)
                            continue;
                        if (b[0] == (byte)'\n')
                            return answer.ToString().TrimEnd('\r');
                        answer.Append((char)b[0]);
                    }
                }
                catch (IOException)
                {
                }
                throw new KDLibException(CO_ERROR.CO_ERROR_Timeout, command);
            }
        }
    }
}
