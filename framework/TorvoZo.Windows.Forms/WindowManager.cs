/*
 * The base of window models. WindowManager holds window properties whose setters raise
 * PropertyChanged by name, and it offers three request events that a bound window subscribes to:
 * message box, secondary window and close. The On methods run the handlers synchronously, so a
 * caller can read a message box's Result as soon as the call returns. Secondary-window and close
 * requests with no subscriber are simply dropped. SecondaryWindowManager adds a Confirm hook, and
 * SecondaryWindowEventArgs pairs a manager with an optional content control.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace TorvoZo.Windows.Forms
{
    public delegate void StandardMessageBoxEventHandler(object sender, StandardMessageBoxEventArgs e);

    public delegate void SecondaryWindowEventHandler(object sender, SecondaryWindowEventArgs e);

    /// <summary>
    /// The model of a window. The window bound to it shows its properties, follows PropertyChanged
    /// and honours its requests at once: a message box (the answer written into Result), a
    /// secondary window for another manager (shown modally), closing. A request no window handles
    /// shows its message box directly.
    /// </summary>
    public abstract class WindowManager : INotifyPropertyChanged, IDisposable
    {
        private string _titleText;
        private Icon _titleIcon;
        private string _controlHeader;
        private string _definitionText;
        private Image _definitionImage;
        private DialogResult _dialogResult;
        /// <summary>
        /// Only the cursor has an explicit start value; the others begin at their defaults:
        /// DialogResult.None, a 0 by 0 size and FormWindowState.Normal.
        /// </summary>
        private Cursor _cursor = Cursors.Default;
        private Size _size;
        private bool _useTouchScreenExtension;
        private FormWindowState _windowState;

        public event PropertyChangedEventHandler PropertyChanged;
        public event StandardMessageBoxEventHandler StandardMessageBoxRequired;
        public event SecondaryWindowEventHandler SecondaryWindowRequired;
        public event EventHandler CloseWindowRequired;

        /// <summary>
        /// Assigns and notifies every time, even when the new value equals the old one, so setting
        /// TitleText to its current text still raises PropertyChanged.
        /// </summary>
        protected void Set<T>(ref T field, T value, string propertyName)
        {
            field = value;
            OnPropertyChanged(new PropertyChangedEventArgs(propertyName));
        }

        /// <summary>
        /// Only these two properties are virtual, so a derived manager can override them; an
        /// override that still wants notification must call the base setter.
        /// </summary>
        public virtual string TitleText { get { return _titleText; } set { Set(ref _titleText, value, "TitleText"); } }
        public virtual Icon TitleIcon { get { return _titleIcon; } set { Set(ref _titleIcon, value, "TitleIcon"); } }
        public string ControlHeader { get { return _controlHeader; } set { Set(ref _controlHeader, value, "ControlHeader"); } }
        public string DefinitionText { get { return _definitionText; } set { Set(ref _definitionText, value, "DefinitionText"); } }
        public Image DefinitionImage { get { return _definitionImage; } set { Set(ref _definitionImage, value, "DefinitionImage"); } }
        public DialogResult DialogResult { get { return _dialogResult; } set { Set(ref _dialogResult, value, "DialogResult"); } }
        public Cursor Cursor { get { return _cursor; } set { Set(ref _cursor, value, "Cursor"); } }
        public Size Size { get { return _size; } set { Set(ref _size, value, "Size"); } }
        public bool UseTouchScreenExtension { get { return _useTouchScreenExtension; } set { Set(ref _useTouchScreenExtension, value, "UseTouchScreenExtension"); } }
        public FormWindowState WindowState { get { return _windowState; } set { Set(ref _windowState, value, "WindowState"); } }

        /// <summary>
        /// Set to true by Dispose(bool), whatever the disposing argument is; a derived override
        /// must call the base method to keep this.
        /// </summary>
        protected bool Disposed { get; private set; }

        protected virtual void OnPropertyChanged(PropertyChangedEventArgs e)
        {
            // Copies the handler first, so an unsubscribe between the null check and the call
            // cannot leave a null delegate.
            PropertyChangedEventHandler handler = PropertyChanged;
            if (handler != null)
                handler(this, e);
        }

        /// <summary>
        /// Every subscriber runs in turn on the same args, so the last one to set Result decides.
        /// Without a subscriber, a box with custom buttons leaves Result at None.
        /// </summary>
        public virtual void OnStandardMessageBoxRequired(StandardMessageBoxEventArgs e)
        {
            StandardMessageBoxEventHandler handler = StandardMessageBoxRequired;
            if (handler != null)
                handler(this, e);
            else
                e.Result = StandardMessageBox.Show(e.Parameters);
        }

        /// <summary>
        /// No fallback here: with no subscriber the request is ignored, and the manager in the args
        /// is neither shown nor disposed.
        /// </summary>
        public virtual void OnSecondaryWindowRequired(SecondaryWindowEventArgs e)
        {
            SecondaryWindowEventHandler handler = SecondaryWindowRequired;
            if (handler != null)
                handler(this, e);
        }

        public virtual void OnCloseWindowRequired(EventArgs e)
        {
            EventHandler handler = CloseWindowRequired;
            if (handler != null)
                handler(this, e);
        }

        /// <summary>
        /// Runs the dispose pattern with disposing set to true, then tells the GC to skip
        /// finalization of this object.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        protected virtual void Dispose(bool disposing)
        {
            Disposed = true;
        }
    }

    public interface ISecondaryWindowManager : IDisposable
    {
    }

    /// <summary>The manager of a dialog; on its own, a window around a content control.</summary>
    public class SecondaryWindowManager : WindowManager, ISecondaryWindowManager
    {
        /// <summary>The window calls it on OK: false keeps the window open.</summary>
        public virtual bool Confirm()
        {
            // By default OK always closes the window; an override returns false to keep it open.
            return true;
        }
    }

    /// <summary>A request to show the window of a manager, around an optional content control.</summary>
    public class SecondaryWindowEventArgs : EventArgs
    {
        /// <summary>
        /// The control may be null; then the window shows the manager without content.
        /// </summary>
        public SecondaryWindowEventArgs(ISecondaryWindowManager manager, Control control)
        {
            Manager = manager;
            Control = control;
        }

        public ISecondaryWindowManager Manager { get; private set; }
        public Control Control { get; private set; }
    }
}
