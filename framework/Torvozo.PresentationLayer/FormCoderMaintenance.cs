/*
 * Shows the coder's serial number and version, plus three action buttons. Each button's Enabled
 * state follows a boolean manager property, and a click calls a manager method. When the manager
 * raises OpenFileDialogRequired, the form shows a file dialog and writes the dialog result and
 * chosen name back into the same event args. Both Close and Esc close the window with OK, and the
 * event subscription is removed once it closes.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Torvozo.PresentationLayer;

namespace Torvozo.CashDeskPresentationLayer
{
    /// <summary>
    /// The coder maintenance: the coder's serial number and version, and its actions (clean and
    /// test the thermal head, update the firmware), each enabled as the manager says. It shows the
    /// file choice the manager asks for.
    /// </summary>
    public class FormCoderMaintenance : WindowManagerForm
    {
        private readonly CoderMaintenanceWindowManager _manager;

        public FormCoderMaintenance(CoderMaintenanceWindowManager manager) : base(manager)
        {
            _manager = manager;
            ClientSize = new Size(520, 320);
            TableLayoutPanel fields = AddFields();
            Label serialNumber = (Label)AddField(fields, "Serial number", new Label { AutoSize = true });
            Label version = (Label)AddField(fields, "Version", new Label { AutoSize = true });
            OnRefresh("DeviceSerialNumber", delegate { serialNumber.Text = manager.DeviceSerialNumber; });
            OnRefresh("DeviceVersion", delegate { version.Text = manager.DeviceVersion; });
            FlowLayoutPanel actions = new FlowLayoutPanel { Dock = DockStyle.Top, AutoSize = true, Padding = new Padding(8) };
            Controls.Add(actions);
            // Bringing the panel to the front of the z-order makes it dock after the controls
            // already added, so it sits below them.
            actions.BringToFront();
            actions.Controls.Add(Action("Clean the head", "CleanThermoHeadEnabled", manager.OnCleanThermoHead));
            actions.Controls.Add(Action("Test the head", "TestThermoHeadEnabled", manager.OnTestThermoHead));
            actions.Controls.Add(Action("Update the firmware", "UpdateFirmwareEnabled", manager.OnUpdateFirmware));
            // As CancelButton, Esc also triggers this button, and it closes with OK.
            CancelButton = AddButton("Close", delegate { CloseWith(DialogResult.OK); });
            manager.OpenFileDialogRequired += Manager_OpenFileDialogRequired;
        }

        /// <summary>
        /// Builds one action button: its Enabled state is refreshed from the named boolean manager
        /// property, and a click runs the given manager action.
        /// </summary>
        private Button Action(string text, string enabledProperty, Action action)
        {
            Button button = new Button { Text = text, Size = new Size(150, 48) };
            OnRefresh(enabledProperty, delegate { button.Enabled = Property<bool>(enabledProperty); });
            button.Click += delegate { action(); };
            return button;
        }

        private void Manager_OpenFileDialogRequired(object sender, OpenFileDialogEventArgs e)
        {
            // The dialog starts from the filter and file name in the args, and the using block
            // disposes it once its result has been copied back.
            using (OpenFileDialog dialog = new OpenFileDialog { Filter = e.Filter, FileName = e.FileName })
            {
                e.DialogResult = dialog.ShowDialog(this);
                // The results go back through the args object, so the manager can read them once
                // the event returns.
                e.FileName = dialog.FileName;
            }
        }

        protected override void OnFormClosed(FormClosedEventArgs e)
        {
            // Detached so the manager no longer calls into this closed form.
            _manager.OpenFileDialogRequired -= Manager_OpenFileDialogRequired;
            base.OnFormClosed(e);
        }
    }
}
