using System;
using System.IO;
using System.Net.Sockets;
using System.Text;
using System.Text.RegularExpressions;

namespace TorvoZo.Communications
{
	/// <summary>
	/// A communication stack opened on a TorvoZo device. The protocol is line based: each
	/// command is one line "VERB arg ...", the device answers "PROGRESS n" lines while it works,
	/// then "OK [values]" or "ERR text". Binary data is downloaded as "DATA base64" packets
	/// after the command that announces its length.
	/// </summary>
	public class Communication : IDisposable
	{
		private const int PacketSize = 4096;

		private readonly UsbCommunicationConfig _usb;
		private readonly TorvoZoUsbDeviceProtocolConfig _protocol;
		private readonly object _lock = new object();
		private TcpClient _client;
		private Stream _stream;
		private readonly byte[] _buffer = new byte[4096];
		private int _bufferStart, _bufferEnd;

		/// <summary>
		/// Raised after each download packet has been sent.
		/// </summary>
		public event EventHandler<NotifySentEventArgs> NotifySent;

		internal Communication(UsbCommunicationConfig usb, TorvoZoUsbDeviceProtocolConfig protocol)
		{
			_usb = usb;
			_protocol = protocol;
		}

		public bool IsOpen
		{
			get { return _stream != null; }
		}

		/// <summary>
		/// Opens the link and announces the protocol version; throws when no device answers.
		/// </summary>
		public void Open()
		{
			lock (_lock)
			{
				Close();
				if (String.IsNullOrEmpty(_usb.PortName))
					throw new CommunicationException("No TorvoZo USB device (set " + UsbCommunicationConfig.DefaultDeviceVariable + ")");
				try
				{
					Match m = Regex.Match(_usb.PortName, @"^(.+):(\d+)$");
					if (m.Success)
					{
						_client = new TcpClient(m.Groups[1].Value, int.Parse(m.Groups[2].Value));
						_stream = _client.GetStream();
					}
					else
						_stream = new FileStream(_usb.PortName, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite, 1);
				}
				catch (Exception ex)
				{
					Close();
					throw new CommunicationException("USB device " + _usb.PortName + " not reachable: " + ex.Message, ex);
				}
				Execute("HELLO " + _protocol.ProtocolVersion);
			}
		}

		public void Close()
		{
			lock (_lock)
			{
				if (_stream != null)
					_stream.Close();
				if (_client != null)
					_client.Close();
				_client = null;
				_stream = null;
				_bufferStart = _bufferEnd = 0;
			}
		}

		public void Dispose()
		{
			Close();
		}

		/// <summary>
		/// Sends one command and returns the values of its "OK" answer. progress receives the
		/// device's "PROGRESS" reports. A device error throws; a lost link closes the stack and
		/// throws.
		/// </summary>
		public string Execute(string command, Action<int> progress = null)
		{
			lock (_lock)
			{
				Send(command);
				return ReadAnswer(progress);
			}
		}

		/// <summary>
		/// Announces data with command, then sends it in packets, each acknowledged by the
		/// device. The last packet's answer comes once the device has used the data.
		/// </summary>
		public string Download(string command, byte[] data, Action<int> progress = null)
		{
			lock (_lock)
			{
				Execute(command + " " + data.Length);
				int done = 0;
				while (true)
				{
					int n = Math.Min(PacketSize, data.Length - done);
					Send("DATA " + Convert.ToBase64String(data, done, n));
					DownloadNotifyEventArgs.State state = done + n == data.Length ? DownloadNotifyEventArgs.State.LastChunk
						: done == 0 ? DownloadNotifyEventArgs.State.FirstChunk : DownloadNotifyEventArgs.State.NextChunk;
					done += n;
					EventHandler<NotifySentEventArgs> handler = NotifySent;
					if (handler != null)
						handler(this, new DownloadNotifyEventArgs(data.Length == 0 ? 100 : done * 100.0 / data.Length, state));
					string answer = ReadAnswer(progress);
					if (done == data.Length)
						return answer;
				}
			}
		}

		private void Send(string line)
		{
			if (_stream == null)
				throw new CommunicationException("USB device not connected");
			try
			{
				byte[] bytes = Encoding.ASCII.GetBytes(line + "\n");
				_stream.Write(bytes, 0, bytes.Length);
				_stream.Flush();
			}
			catch (Exception ex)
			{
				Close();
				throw new CommunicationException("USB device lost: " + ex.Message, ex);
			}
		}

		private string ReadAnswer(Action<int> progress)
		{
			while (true)
			{
				string line = ReadLine();
				if (line.StartsWith("PROGRESS "))
				{
					if (progress != null)
						progress(int.Parse(line.Substring(9)));
				}
				else if (line == "OK" || line.StartsWith("OK "))
					return line.Length > 3 ? line.Substring(3) : String.Empty;
				else if (line.StartsWith("ERR"))
					throw new CommunicationException(line.Substring(3).Trim());
				else
					throw new CommunicationException("Unexpected answer from the device: " + line);
			}
		}

		private string ReadLine()
		{
			StringBuilder sb = new StringBuilder();
			try
			{
				while (true)
				{
					if (_bufferStart == _bufferEnd)
					{
						IAsyncResult read = _stream.BeginRead(_buffer, 0, _buffer.Length, null, null);
						if (!read.AsyncWaitHandle.WaitOne(_protocol.TimeoutSeconds * 1000))
							throw new TimeoutException("no answer within " + _protocol.TimeoutSeconds + " s");
						_bufferStart = 0;
						_bufferEnd = _stream.EndRead(read);
						if (_bufferEnd == 0)
							throw new IOException("link closed");
					}
					byte b = _buffer[_bufferStart++];
					if (b == '\n')
						return sb.ToString().TrimEnd('\r');
					sb.Append((char)b);
				}
			}
			catch (Exception ex)
			{
				Close();
				throw new CommunicationException("No answer from the USB device: " + ex.Message, ex);
			}
		}
	}

	public class CommunicationException : Exception
	{
		public CommunicationException(string message)
			: base(message)
		{
		}

		public CommunicationException(string message, Exception inner)
			: base(message, inner)
		{
		}
	}

	/// <summary>
	/// A message of the stack has been sent.
	/// </summary>
	public class NotifySentEventArgs : EventArgs
	{
	}

	/// <summary>
	/// A download packet has been sent: how much of the data is out, and which packet it was.
	/// </summary>
	public class DownloadNotifyEventArgs : NotifySentEventArgs
	{
		public enum State
		{
			FirstChunk,
			NextChunk,
			LastChunk,
		}

		public DownloadNotifyEventArgs(double percentageDone, State downloadState)
		{
			this.PercentageDone = percentageDone;
			this.DownloadState = downloadState;
		}

		public double PercentageDone { get; private set; }

		public State DownloadState { get; private set; }
	}
}
