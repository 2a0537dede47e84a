/*
 * Entry point: sets the Windows Forms visual style and text rendering defaults, runs the cash desk
 * through its loader, disposes the loader, and then restarts the process if the loader asked for
 * it.
 */
using System;

namespace Torvozo.CashDeskApplication
{
    static class Program
    {
        [STAThread]
        static void Main()
        {
            System.Windows.Forms.Application.EnableVisualStyles();
            System.Windows.Forms.Application.SetCompatibleTextRenderingDefault(false);
            CashDeskLoader.MyInstance.RunApplication();
            CashDeskLoader.MyInstance.Dispose();
            if (CashDeskLoader.MyInstance.ApplicationMustRestart)
                System.Windows.Forms.Application.Restart();
        }
    }
}
