using System;
using System.Collections.ObjectModel;

namespace TorvoZo.Communications
{
	/// <summary>
	/// Settings of one layer of a communication stack.
	/// </summary>
	public abstract class CommunicationConfig
	{
	}

	/// <summary>
	/// The layers of a stack, from the link to the device protocol.
	/// </summary>
	public class CommunicationConfigCollection : Collection<CommunicationConfig>
	{
	}

	/// <summary>
	/// The USB link to a TorvoZo device. The device shows as a device file (a tty such as
	/// /dev/ttyACM0, or a pseudo-terminal) or as a TCP port written "host:port". Without a
	/// name, the default device is the one the environment variable TORVOZO_USB_DEVICE names.
	/// </summary>
	public class UsbCommunicationConfig : CommunicationConfig
	{
		public const string DefaultDeviceVariable = "TORVOZO_USB_DEVICE";

		public UsbCommunicationConfig()
			: this(Environment.GetEnvironmentVariable(DefaultDeviceVariable))
		{
		}

		public UsbCommunicationConfig(string portName)
		{
			this.PortName = portName;
		}

		public string PortName { get; private set; }
	}

	/// <summary>
	/// The TorvoZo device protocol over the link: how long an answer may take, and the
	/// protocol version announced when the link opens.
	/// </summary>
	public class TorvoZoUsbDeviceProtocolConfig : CommunicationConfig
	{
		public TorvoZoUsbDeviceProtocolConfig(int timeoutSeconds, int protocolVersion)
		{
			this.TimeoutSeconds = timeoutSeconds;
			this.ProtocolVersion = protocolVersion;
		}

		public int TimeoutSeconds { get; private set; }

		public int ProtocolVersion { get; private set; }
	}

	public static class CommunicationFactory
	{
		/// <summary>
		/// Builds the stack the layers describe: a USB link is required, the protocol layer
		/// falls back to a 16 s timeout and version 1.
		/// </summary>
		public static Communication CreateCommunicationStack(CommunicationConfigCollection cfg)
		{
			UsbCommunicationConfig usb = null;
			TorvoZoUsbDeviceProtocolConfig protocol = new TorvoZoUsbDeviceProtocolConfig(16, 1);
			foreach (CommunicationConfig layer in cfg)
			{
				if (layer is UsbCommunicationConfig)
					usb = (UsbCommunicationConfig)layer;
				else if (layer is TorvoZoUsbDeviceProtocolConfig)
					protocol = (TorvoZoUsbDeviceProtocolConfig)layer;
			}
			if (usb == null)
				throw new ArgumentException("No USB layer in the communication configuration");
			return new Communication(usb, protocol);
		}
	}
}
