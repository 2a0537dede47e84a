using System;
using System.Diagnostics;
using System.IO;
using System.Threading;
using GDevice;

/// <summary>
/// The drivers' tests work on their own copy of the test tree (G7ROOT), made at first use, where
/// the print task runs.
/// </summary>
internal static class PrintTree
{
	internal static readonly string Root = Make();

	private static string Make()
	{
		string source = Environment.GetEnvironmentVariable("G7ROOT").TrimEnd('/');
		string target = Path.Combine(Path.GetTempPath(), typeof(PrintTree).Assembly.GetName().Name + "." + Process.GetCurrentProcess().Id);
		foreach (string f in Directory.GetFiles(source, "*", SearchOption.AllDirectories))
		{
			Directory.CreateDirectory(Path.GetDirectoryName(f.Replace(source, target)));
			File.Copy(f, f.Replace(source, target));
		}
		Environment.SetEnvironmentVariable("G7ROOT", target);
		new GBasic.GBGlobal().GB.Init(true);
		return target;
	}

	internal static GRequest ReadRequest(string file)
	{
		GRequest request = null;
		return File.Exists(file) && new GDevGlobal().GDev.FindRequest(file, ref request) ? request : null;
	}

	/// <summary>Runs the print task with -autorun until done holds or 30 s pass, then ends it.</summary>
	internal static void RunTask(Func<bool> done)
	{
		Process task = Process.Start(new ProcessStartInfo("mono", Path.Combine(Path.GetDirectoryName(typeof(PrintTree).Assembly.Location), "GTSKPrinting.exe") + " -autorun") { UseShellExecute = false });
		DateTime limit = DateTime.Now.AddSeconds(30);
		while (!task.HasExited && !done() && DateTime.Now < limit)
			Thread.Sleep(200);
		if (!task.HasExited)
			task.Kill();
		task.WaitForExit();
	}
}
