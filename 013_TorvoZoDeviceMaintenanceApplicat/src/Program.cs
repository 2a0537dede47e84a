/*
 * Starts the maintenance form, passing it the command-line arguments, unless another process with
 * the same name and executable path is running; then that instance's main window is brought
 * forward and this one exits.
 */
using System;
using System.Diagnostics;
using System.Windows.Forms;

using TorvoZo.Devices.Gui;

namespace TorvoZo.DeviceMaintenanceApplication
{
	static class Program
	{
		///<summary>
		/// The main entry point for the application.
		///</summary>
		[STAThread]
		static void Main(string[] args)
		{
			Application.EnableVisualStyles();
			Application.SetCompatibleTextRenderingDefault(false);
			if (NativeMethods.AppIsAlreadyRunning())
			{
				Application.Exit();
				return;
			}
			Application.Run(new DeviceMaintenanceForm(args));
		}

		private class NativeMethods
		{
			[System.Runtime.InteropServices.DllImport("user32.dll", EntryPoint="SetForegroundWindow")]
			private static extern UInt32 SetForegroundWindow(IntPtr hWnd);
					
			private NativeMethods()
			{}
			
			internal static bool AppIsAlreadyRunning()
			{
				Process currentProcess = Process.GetCurrentProcess();
				// A same-named process counts only if it is not this process and its executable
				// path matches ours, ignoring case.
				foreach (Process p in Process.GetProcessesByName(currentProcess.ProcessName))
					if (p.Id != currentProcess.Id 
						&& String.Compare(ModuleFileName(p), currentProcess.MainModule.FileName, StringComparison.OrdinalIgnoreCase) == 0)
					{
						SetForegroundWindow(p.MainWindowHandle);
						return true;
					}
				return false;
			}

			private static string ModuleFileName(Process p)
			{
				try
				{
					// Reading another process's module can throw; such processes yield null, which
					// never matches our path.
					return p.MainModule.FileName;
				}
				catch (System.ComponentModel.Win32Exception)
				{
					return null;
				}
				catch (InvalidOperationException)
				{
					return null;
				}
			}
		}
	}
}
