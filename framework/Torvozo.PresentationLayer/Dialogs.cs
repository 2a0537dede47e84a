using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using CrystalDecisions.Windows.Forms;
using Torvozo.PresentationLayer;
using TorvoZo.Windows.Forms;

namespace Torvozo.CashDeskPresentationLayer
{
    /// <summary>The login: user and password; OK asks the manager to confirm them and stays open when it refuses.</summary>
    public class FormLogin : WindowManagerForm
    {
        public FormLogin(LoginWindowManager manager) : base(manager)
        {
            ClientSize = new Size(460, 260);
            TableLayoutPanel fields = AddFields();
            TextBox key = (TextBox)AddField(fields, "User", BindText("Key", false));
            TextBox password = (TextBox)AddField(fields, "Password", BindText("Password", true));
            OnRefresh("KeyEnabled", delegate { key.Enabled = manager.KeyEnabled; });
            Action focus = delegate
            {
                Controls4LoginWindowEnum field = manager.FocusedControl ?? (manager.KeyEnabled ? Controls4LoginWindowEnum.Key : Controls4LoginWindowEnum.Pswd);
                TextBox box = field == Controls4LoginWindowEnum.Pswd || field == Controls4LoginWindowEnum.KeyConf ? password : key;
                box.Focus();
                box.SelectAll();
            };
            AcceptButton = AddButton("OK", delegate
            {
                if (manager.ConfirmLogin())
                    CloseWith(DialogResult.OK);
                else
                    focus();
            });
            CancelButton = AddButton("Cancel", delegate { CloseWith(DialogResult.Cancel); });
            Shown += delegate { focus(); };
        }
    }

    /// <summary>The coder configuration: protocol, region and reader with their passwords.</summary>
    public class FormIssuingConfiguration : WindowManagerForm
    {
        public FormIssuingConfiguration(IssuingConfigurationWindowManager manager) : base(manager)
        {
            ClientSize = new Size(480, 340);
            TableLayoutPanel fields = AddFields();
            Dictionary<Controls4IssuingConfigurationWindowEnum, Control> controls = new Dictionary<Controls4IssuingConfigurationWindowEnum, Control>
            {
                { Controls4IssuingConfigurationWindowEnum.ConnectionProtocol, AddField(fields, "Connection protocol", BindChoice("AvailableConnectionProtocols", "ConnectionProtocol")) },
                { Controls4IssuingConfigurationWindowEnum.RegionId, AddField(fields, "Region", BindText("RegionId", false)) },
                { Controls4IssuingConfigurationWindowEnum.RegionPassword, AddField(fields, "Region password", BindText("RegionPassword", true)) },
                { Controls4IssuingConfigurationWindowEnum.ReaderId, AddField(fields, "Reader", BindText("ReaderId", false)) },
                { Controls4IssuingConfigurationWindowEnum.ReaderPassword, AddField(fields, "Reader password", BindText("ReaderPassword", true)) },
            };
            AcceptButton = AddButton("OK", delegate { CloseWith(DialogResult.OK); });
            CancelButton = AddButton("Cancel", delegate { CloseWith(DialogResult.Cancel); });
            Shown += delegate { controls[manager.FocusedControl ?? Controls4IssuingConfigurationWindowEnum.ConnectionProtocol].Focus(); };
        }
    }

    /// <summary>The choice of a shift: its accounting date, then the shift.</summary>
    public class FormSelectShift : WindowManagerForm
    {
        public FormSelectShift(SelectShiftWindowManager manager) : base(manager)
        {
            ClientSize = new Size(520, 400);
            ListBox dates = new ListBox { Dock = DockStyle.Left, Width = 160, IntegralHeight = false, FormatString = "d", FormattingEnabled = true };
            ListBox shifts = new ListBox { Dock = DockStyle.Fill, IntegralHeight = false };
            dates.Items.AddRange((manager.AccountingDates ?? new DateTime[0]).Cast<object>().ToArray());
            dates.SelectedIndexChanged += delegate { if (dates.SelectedItem != null) manager.SelectedAccountingDate = (DateTime)dates.SelectedItem; };
            OnRefresh("Shifts", delegate
            {
                shifts.Items.Clear();
                shifts.Items.AddRange(manager.Shifts ?? new ShiftItem[0]);
            });
            shifts.SelectedIndexChanged += delegate { manager.SelectedShift = (ShiftItem)shifts.SelectedItem; };
            Controls.Add(shifts);
            Controls.Add(dates);
            shifts.BringToFront();
            Buttons.Controls.Add(BindCheck("GoBackAfterAction", "Back to this choice afterwards"));
            AcceptButton = AddButton("OK", delegate { CloseWith(DialogResult.OK); });
            CancelButton = AddButton("Cancel", delegate { CloseWith(DialogResult.Cancel); });
            Buttons.Controls.SetChildIndex(Buttons.Controls[0], Buttons.Controls.Count - 1);
            if (dates.Items.Count > 0)
                dates.SelectedIndex = 0;
        }
    }

    /// <summary>The report window: the report in the viewer.</summary>
    public class FormReports : WindowManagerForm
    {
        public FormReports(ReportsWindowManager manager) : base(manager)
        {
            Manager = manager;
            ClientSize = new Size(760, 560);
            CrystalReportViewer viewer = new CrystalReportViewer { Dock = DockStyle.Fill };
            Controls.Add(viewer);
            viewer.BringToFront();
            OnRefresh("Report", delegate { viewer.ReportSource = manager.Report; });
            OnRefresh("WindowState", delegate { WindowState = manager.WindowState; });
            CancelButton = AddButton("Close", delegate { CloseWith(DialogResult.OK); });
        }

        public ReportsWindowManager Manager { get; private set; }
    }
}
