using System;
using System.Diagnostics;
using System.IO;

/// <summary>
/// Runs the Co460 stand-in (stubs/Co460) on a free loopback port, with its own copy of the
/// settings (changed by edit) and its own folder; Param is the printer Param that names it.
/// </summary>
internal sealed class Co460StandIn : IDisposable
{
	private readonly Process _process;

	public Co460StandIn(Func<string, string> edit = null)
	{
		string exe = Path.Combine(Path.GetDirectoryName(typeof(Co460StandIn).Assembly.Location), "..", "Co460", "Co460.exe");
		this.Folder = Path.Combine(Path.GetTempPath(), "co460-" + Guid.NewGuid().ToString("N"));
		Directory.CreateDirectory(this.Folder);
		this.Settings = Path.Combine(this.Folder, "Co460.ini");
		string settings = File.ReadAllText(Path.Combine(Path.GetDirectoryName(exe), "Co460.ini"));
		File.WriteAllText(this.Settings, edit == null ? settings : edit(settings));
		ProcessStartInfo start = new ProcessStartInfo("mono", "\"" + exe + "\" 0 \"" + this.Settings + "\" \"" + this.Folder + "\"");
		start.UseShellExecute = false;
		start.RedirectStandardOutput = true;
		_process = Process.Start(start);
		string line = _process.StandardOutput.ReadLine();
		this.Param = "usb," + line.Substring(line.LastIndexOf(' ') + 1);
	}

	public string Folder { get; private set; }

	public string Settings { get; private set; }

	public string Param { get; private set; }

	/// <summary>
	/// Sends one command on a link of its own and returns the device's answer.
	/// </summary>
	public string Ask(string command)
	{
		using (System.Net.Sockets.TcpClient client = new System.Net.Sockets.TcpClient("127.0.0.1", int.Parse(this.Param.Substring(this.Param.LastIndexOf(':') + 1))))
		using (StreamReader reader = new StreamReader(client.GetStream()))
		using (StreamWriter writer = new StreamWriter(client.GetStream()))
		{
			writer.Write("HELLO 1\n" + command + "\n");
			writer.Flush();
			reader.ReadLine();
			return reader.ReadLine();
		}
	}

	public void Dispose()
	{
		if (!_process.HasExited)
			_process.Kill();
		_process.WaitForExit();
		Directory.Delete(this.Folder, true);
	}
}
