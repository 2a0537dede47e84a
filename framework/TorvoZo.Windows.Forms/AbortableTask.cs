using System;
using System.Drawing;
using System.Threading;
using System.Windows.Forms;

namespace TorvoZo.Windows.Forms
{
    /// <summary>
    /// A piece of work run on its own thread while a modal waiting window shows its message and
    /// progress; the window closes when the work ends, or when the user aborts it (abortable work).
    /// </summary>
    public class AbortableTask
    {
        public delegate void Worker();

        private Form _form;
        private Label _message;
        private ProgressBar _progress;

        public string WaitingFormCaption { get; set; }
        public Icon WaitingFormIcon { get; set; }
        public string WaitingFormMessage { get; set; }
        public bool CancelledByUser { get; private set; }

        /// <summary>
        /// Runs the worker and shows the waiting window until it returns: timeoutInSeconds (0 =
        /// none) ends the wait before, showProgress shows the progress bar, abortable the Abort
        /// button.
        /// </summary>
        public void DoAbortableWork(Worker worker, int timeoutInSeconds, bool showProgress, bool abortable)
        {
            CancelledByUser = false;
            using (_form = new Form())
            {
                _form.Text = WaitingFormCaption;
                _form.Icon = WaitingFormIcon;
                _form.FormBorderStyle = FormBorderStyle.FixedDialog;
                _form.StartPosition = FormStartPosition.CenterScreen;
                _form.ControlBox = false;
                _form.ShowInTaskbar = false;
                _form.TopMost = true;
                _form.ClientSize = new Size(400, 120);
                _message = new Label { Text = WaitingFormMessage, Location = new Point(12, 12), Size = new Size(376, 40) };
                _progress = new ProgressBar { Location = new Point(12, 56), Size = new Size(376, 20), Visible = showProgress };
                Button abort = new Button { Text = "Abort", Location = new Point(300, 84), Size = new Size(88, 28), Visible = abortable };
                abort.Click += delegate { CancelledByUser = true; _form.Close(); };
                _form.Controls.AddRange(new Control[] { _message, _progress, abort });
                Thread thread = new Thread(delegate () { try { worker(); } finally { Close(); } });
                thread.IsBackground = true;
                thread.CurrentCulture = Thread.CurrentThread.CurrentCulture;
                thread.CurrentUICulture = Thread.CurrentThread.CurrentUICulture;
                _form.Shown += delegate { thread.Start(); };
                if (timeoutInSeconds > 0)
                {
                    System.Windows.Forms.Timer timeout = new System.Windows.Forms.Timer { Interval = timeoutInSeconds * 1000 };
                    timeout.Tick += delegate { timeout.Stop(); _form.Close(); };
                    _form.Shown += delegate { timeout.Start(); };
                }
                _form.ShowDialog();
            }
            _form = null;
        }

        private void Close()
        {
            Form form = _form;
            if (form != null && form.IsHandleCreated)
                form.BeginInvoke(new MethodInvoker(form.Close));
        }

        /// <summary>Shows a message and a percentage; the worker's thread may call it.</summary>
        public void UpdateWaitingForm(string message, int percent)
        {
            Form form = _form;
            if (form == null || !form.IsHandleCreated)
                return;
            form.BeginInvoke(new MethodInvoker(delegate
            {
                _message.Text = message;
                _progress.Value = Math.Max(0, Math.Min(100, percent));
            }));
        }
    }
}
