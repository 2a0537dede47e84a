using System;
using System.Windows.Forms;
using GBasicCS;

namespace GDrvPF4USB {
    /// <summary>
    /// Globals of the driver: the framework objects it shares with its host, and its own message
    /// catalogue (loaded by Init).
    /// </summary>
    internal static class GGlobal {
        internal static readonly GDevice.GGDevice GDev = new GDevice.GDevGlobal().GDev;
        internal static readonly GData.GGData DataCache = new GData.GDGlobal().GD;
        internal static readonly GBasic.GMMessage MMessage = new GBasic.GMMessage();
        internal static readonly GBasic.GGBasic Settings = new GBasic.GBGlobal().GB;
        internal static readonly GUI.GGUI GU = new GUI.GUIGlobal().GU;

        // The driver's lines go to the print task's trace.
        internal static void Trace(TraceLevel level, string format, params object[] args) {
            GDevice.GGDevice.TracePrintEngine.Print(level, format, args);
        }
    }

    /// <summary>Shows the wait cursor on a control until disposed.</summary>
    internal class WaitCursor : IDisposable {
        private readonly Control _owner;
        private readonly Cursor _cursor;

        public WaitCursor(Control owner) {
            _owner = owner;
            _cursor = owner.Cursor;
            owner.Cursor = Cursors.WaitCursor;
        }

        public void Dispose() {
            _owner.Cursor = _cursor;
        }
    }

    internal delegate bool DelegatePrintImage(PrintImageParam param);
}
