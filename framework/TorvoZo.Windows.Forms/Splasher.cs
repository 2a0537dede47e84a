/*
 * Shows the start-up splash window on the caller's thread and fills it from a SplashScreenManager.
 * Splasher is one shared instance. Its form is built on the first Start and kept for later calls,
 * and each Start copies the texts and images from the settings again. ReportProgress does nothing
 * before the first Start or after Dispose. Because the window has no message loop of its own,
 * Start and ReportProgress pump messages so it paints while start-up work goes on. The settings
 * still own the logo the window shows, so they should be disposed only after the splash is closed.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace TorvoZo.Windows.Forms
{
    public enum DisplayedWaitingControlEnum { AbortableTask }

    /// <summary>What the splash window shows: the application's icon, logo, name, version, title and copyright.</summary>
    public class SplashScreenManager : IDisposable
    {
        public string ApplicationCopyright { get; set; }
        public Icon ApplicationIcon { get; set; }
        public Image ApplicationLogo { get; set; }
        public string ApplicationName { get; set; }
        public string ApplicationVersion { get; set; }
        public string CopyrightText { get; set; }
        public Icon SplashIcon { get; set; }
        public string SplashTitle { get; set; }
        public DisplayedWaitingControlEnum WaitingControl { get; set; }

        /// <summary>Releases the icon and the logo; again does nothing.</summary>
        public void Dispose()
        {
            // Only ApplicationIcon and ApplicationLogo are disposed; SplashIcon is set to null
            // without Dispose, so whoever created it still owns it.
            if (ApplicationIcon != null)
                ApplicationIcon.Dispose();
            if (ApplicationLogo != null)
                ApplicationLogo.Dispose();
            ApplicationIcon = null;
            SplashIcon = null;
            ApplicationLogo = null;
        }
    }

    /// <summary>
    /// The splash window of the start-up, on the thread that starts it: Start shows it (again),
    /// ReportProgress shows the progress and the status lines, Stop hides it, Dispose closes it.
    /// </summary>
    public class Splasher : IDisposable
    {
        /// <summary>
        /// Created when the type is first used; no window exists until Start.
        /// </summary>
        private static readonly Splasher _myInstance = new Splasher();
        private Form _form;
        private PictureBox _logo;
        private Label _name;
        private Label _status;
        private Label _copyright;
        private ProgressBar _progress;

        public static Splasher MyInstance
        {
            get { return _myInstance; }
        }

        public void Start(SplashScreenManager settings)
        {
            // The controls are built only once; later Starts reuse them and change only their
            // contents.
            if (_form == null)
            {
                _form = new Form { FormBorderStyle = FormBorderStyle.FixedSingle, StartPosition = FormStartPosition.CenterScreen, ControlBox = false, ClientSize = new Size(480, 260), BackColor = Color.White };
                _logo = new PictureBox { Location = new Point(16, 16), Size = new Size(96, 96), SizeMode = PictureBoxSizeMode.Zoom };
                _name = new Label { Location = new Point(128, 24), Size = new Size(336, 60), Font = new Font(_form.Font.FontFamily, 14, FontStyle.Bold) };
                _status = new Label { Location = new Point(128, 96), Size = new Size(336, 80) };
                _progress = new ProgressBar { Location = new Point(16, 188), Size = new Size(448, 18) };
                _copyright = new Label { Location = new Point(16, 220), Size = new Size(448, 30), ForeColor = Color.Gray };
                _form.Controls.AddRange(new Control[] { _logo, _name, _status, _progress, _copyright });
            }
            _form.Text = settings.SplashTitle;
            _form.Icon = settings.SplashIcon;
            _logo.Image = settings.ApplicationLogo;
            // Name and version share one label, on two lines; a null version leaves only the name
            // and the line break.
            _name.Text = settings.ApplicationName + Environment.NewLine + settings.ApplicationVersion;
            _copyright.Text = settings.CopyrightText;
            // After Stop, the form is hidden but kept, so Start shows the same window again.
            if (!_form.Visible)
                _form.Show();
            // Lets the window paint at once, since the calling thread goes on with start-up work.
            Application.DoEvents();
        }

        public void ReportProgress(int percent, string status)
        {
            if (_form == null)
                return;
            // The bar allows only 0 to 100, so the value is clamped first: 150 becomes 100 and -5
            // becomes 0, which avoids ArgumentOutOfRangeException.
            _progress.Value = Math.Max(0, Math.Min(100, percent));
            _status.Text = status;
            // Refresh paints the new value and text right away, before pending messages are
            // processed.
            _form.Refresh();
            Application.DoEvents();
        }

        public void Stop()
        {
            if (_form != null && _form.Visible)
                _form.Hide();
        }

        public void Dispose()
        {
            // With _form set to null, ReportProgress returns early and the next Start builds a
            // whole new window.
            if (_form != null)
            {
                _form.Dispose();
                _form = null;
            }
        }
    }
}
