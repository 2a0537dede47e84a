/*
 * Exposes the program's embedded icon. Each read of CoderMaintenance opens the manifest resource
 * stream again and builds a new Icon from it, so every caller gets its own instance to dispose.
 */
using System.Drawing;
using System.IO;

namespace Torvozo.CashDeskApplication.Properties
{
    /// <summary>The icons of the cash desk program.</summary>
    internal static class Resources
    {
        internal static Icon CoderMaintenance
        {
            get
            {
                using (Stream stream = typeof(Resources).Assembly.GetManifestResourceStream("CoderMaintenance.ico"))
                    return new Icon(stream);
            }
        }
    }
}
