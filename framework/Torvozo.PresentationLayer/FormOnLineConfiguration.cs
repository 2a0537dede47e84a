/*
 * Builds a three-tab editor (Server, Extended, Cash desk) whose fields are bound by name to an
 * online configuration manager, including two editable grids of online services. Two maps tie
 * manager codes to fields. The first turns the manager's FocusedControl into the field focused
 * when the form is shown. The second turns a failed IsOnLineConfigurationValid result into the
 * field to focus. FocusField switches to the tab holding a field before focusing it. OK closes
 * with OK only on a Valid result; Cancel always closes with Cancel.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Torvozo.PresentationLayer;

namespace Torvozo.CashDeskPresentationLayer
{
    /// <summary>
    /// The online configuration: the server (standard and extended configuration, each with its
    /// services), the cash desk, the key reader. It opens on the field the manager names, checks a
    /// service when it is edited, and closes with OK only on a valid configuration, else puts the
    /// focus on the field at fault.
    /// </summary>
    public class FormOnLineConfiguration : WindowManagerForm
    {
        /// <summary>
        /// Page adds every tab here, and FocusField selects from it.
        /// </summary>
        private readonly TabControl _tabs = new TabControl { Dock = DockStyle.Fill };

        public FormOnLineConfiguration(OnLineConfigurationWindowManager manager) : base(manager)
        {
            ClientSize = new Size(760, 520);
            Controls.Add(_tabs);
            // Bringing the Fill-docked tabs to the front makes them dock last, so they take only
            // the space left by edge-docked controls.
            _tabs.BringToFront();

            TableLayoutPanel standard = Page("Server");
            // Check boxes get an empty field label because their text sits on the box itself.
            Control useStandard = AddField(standard, string.Empty, BindCheck("UseStandardConfiguration", "Standard configuration"));
            Control standardServer = AddField(standard, "Server", BindText("StandardConfigurationServer", false));
            // The port bounds 0 to 65535 and the timeout bounds 0 to 3600 s (one hour) are passed
            // to BindNumber.
            Control standardPort = AddField(standard, "Port", BindNumber("StandardConfigurationPortNumber", 0, 65535));
            Control standardTimeout = AddField(standard, "Timeout (s)", BindNumber("StandardConfigurationTimeoutInSeconds", 0, 3600));
            AddField(standard, string.Empty, BindCheck("StandardConfigurationUseSecuredProtocol", "Secured protocol"));
            Control standardServices = AddField(standard, "Services", Services("StandardConfigurationOnLineServices"));

            TableLayoutPanel extended = Page("Extended");
            Control useExtended = AddField(extended, string.Empty, BindCheck("UseExtendedConfiguration", "Extended configuration"));
            Control extendedServer = AddField(extended, "Server", BindText("ExtendedConfigurationServer", false));
            Control extendedPort = AddField(extended, "Port", BindNumber("ExtendedConfigurationPortNumber", 0, 65535));
            Control extendedTimeout = AddField(extended, "Timeout (s)", BindNumber("ExtendedConfigurationTimeoutInSeconds", 0, 3600));
            AddField(extended, string.Empty, BindCheck("ExtendedConfigurationUseSecuredProtocol", "Secured protocol"));
            Control extendedServices = AddField(extended, "Services", Services("ExtendedConfigurationOnLineServices"));
            // The whole Extended page is enabled or disabled at once, and its child controls
            // follow the page.
            OnRefresh("IsExtendedConfigurationAllowed", delegate { extended.Enabled = manager.IsExtendedConfigurationAllowed; });

            TableLayoutPanel cashDesk = Page("Cash desk");
            Control clientShortName = AddField(cashDesk, string.Empty, BindText("ClientShortName", false));
            // Picks the table's second-last child, the one added just before the short-name box,
            // and retitles it from ClientShortNameLabel. This index is right only while AddField
            // adds exactly two controls per call with the field last.
            Control clientLabel = cashDesk.Controls[cashDesk.Controls.Count - 2];
            OnRefresh("ClientShortNameLabel", delegate { clientLabel.Text = manager.ClientShortNameLabel; });
            Control clientUser = AddField(cashDesk, "Client user", BindText("ClientUserShortName", false));
            Control clientPassword = AddField(cashDesk, "Client password", BindText("ClientUserPassword", true));
            Control pointOfSale = AddField(cashDesk, "Point of sale", BindText("PointOfSaleShortName", false));
            Control useKeyLogin = AddField(cashDesk, string.Empty, BindCheck("UseKeyLogin", "Key login"));
            // BindChoice takes the property that lists the options and the property that holds the
            // chosen one.
            Control readerType = AddField(cashDesk, "Key reader", BindChoice("AvailableKeyLoginReaderTypes", "KeyLoginReaderType"));
            Control readerPort = AddField(cashDesk, "Reader port", BindChoice("AvailableKeyLoginPorts", "KeyLoginPort"));

            // Several codes lead to one control; for example, ReportUrlString and ReportWebMethod
            // both focus the standard services grid. A code missing here falls back to useStandard
            // when the form is shown.
            Dictionary<Controls4OnLineConfigurationWindowEnum, Control> fields = new Dictionary<Controls4OnLineConfigurationWindowEnum, Control>
            {
                { Controls4OnLineConfigurationWindowEnum.OnlineDeviceSetting, standardServer },
                { Controls4OnLineConfigurationWindowEnum.ReportSocketNumber, standardPort },
                { Controls4OnLineConfigurationWindowEnum.ReportTimeOut, standardTimeout },
                { Controls4OnLineConfigurationWindowEnum.ReportUrlString, standardServices },
                { Controls4OnLineConfigurationWindowEnum.ReportWebMethod, standardServices },
                { Controls4OnLineConfigurationWindowEnum.ReportOnlineDeviceSetting, extendedServer },
                { Controls4OnLineConfigurationWindowEnum.ReportUserName, clientUser },
                { Controls4OnLineConfigurationWindowEnum.LogOnUserName, clientUser },
                { Controls4OnLineConfigurationWindowEnum.ReportPassword, clientPassword },
                { Controls4OnLineConfigurationWindowEnum.LogOnWebServiceDomain, clientShortName },
                { Controls4OnLineConfigurationWindowEnum.LogOnOnlineDeviceSetting, pointOfSale },
                { Controls4OnLineConfigurationWindowEnum.CredentialFilename, readerPort },
                { Controls4OnLineConfigurationWindowEnum.LogOnProtocol, useStandard },
            };
            // Codes missing from this map, besides Valid, leave the form open without moving the
            // focus.
            Dictionary<OnLineConfigurationValidityEnum, Control> faults = new Dictionary<OnLineConfigurationValidityEnum, Control>
            {
                { OnLineConfigurationValidityEnum.Invalid, useStandard },
                { OnLineConfigurationValidityEnum.InvalidUsageOfExtendedConfiguration, useExtended },
                { OnLineConfigurationValidityEnum.InvalidStandardConfigurationServer, standardServer },
                { OnLineConfigurationValidityEnum.InvalidStandardConfigurationPortNumber, standardPort },
                { OnLineConfigurationValidityEnum.InvalidStandardConfigurationTimeoutInSeconds, standardTimeout },
                { OnLineConfigurationValidityEnum.InvalidStandardConfigurationOnLineService, standardServices },
                { OnLineConfigurationValidityEnum.InvalidStandardConfigurationOnLineServiceAddress, standardServices },
                { OnLineConfigurationValidityEnum.InvalidExtendedConfigurationServer, extendedServer },
                { OnLineConfigurationValidityEnum.InvalidExtendedConfigurationPortNumber, extendedPort },
                { OnLineConfigurationValidityEnum.InvalidExtendedConfigurationTimeoutInSeconds, extendedTimeout },
                { OnLineConfigurationValidityEnum.InvalidExtendedConfigurationOnLineService, extendedServices },
                { OnLineConfigurationValidityEnum.InvalidExtendedConfigurationOnLineServiceAddress, extendedServices },
                { OnLineConfigurationValidityEnum.InvalidClientShortName, clientShortName },
                { OnLineConfigurationValidityEnum.InvalidClientUserShortName, clientUser },
                { OnLineConfigurationValidityEnum.InvalidClientUserPassword, clientPassword },
                { OnLineConfigurationValidityEnum.InvalidPointOfSaleShortName, pointOfSale },
                { OnLineConfigurationValidityEnum.InvalidKeyLoginReaderTypeId, readerType },
                { OnLineConfigurationValidityEnum.InvalidKeyLoginPortId, readerPort },
                { OnLineConfigurationValidityEnum.KeyLoginReaderIsNotAvailable, readerPort },
            };

            AcceptButton = AddButton("OK", delegate
            {
                // The whole configuration is checked again on every OK click.
                OnLineConfigurationValidityEnum validity = manager.IsOnLineConfigurationValid();
                if (validity == OnLineConfigurationValidityEnum.Valid)
                    CloseWith(DialogResult.OK);
                else if (faults.ContainsKey(validity))
                    FocusField(faults[validity]);
            });
            CancelButton = AddButton("Cancel", delegate { CloseWith(DialogResult.Cancel); });
            Shown += delegate
            {
                Control field;
                // FocusedControl is nullable, hence the HasValue check. For example,
                // ReportPassword selects the Cash desk tab and focuses the password box, while
                // null or an unmapped code goes to useStandard on the Server tab. Focus is set in
                // Shown because it only takes effect on a visible control.
                FocusField(manager.FocusedControl.HasValue && fields.TryGetValue(manager.FocusedControl.Value, out field) ? field : useStandard);
            };
        }

        private TableLayoutPanel Page(string text)
        {
            TabPage page = new TabPage(text);
            // Two columns, label and field, docked to the top with AutoSize so the table grows
            // with each added row.
            TableLayoutPanel fields = new TableLayoutPanel { Dock = DockStyle.Top, AutoSize = true, ColumnCount = 2, Padding = new Padding(8) };
            page.Controls.Add(fields);
            _tabs.TabPages.Add(page);
            return fields;
        }

        private void FocusField(Control control)
        {
            Control page = control;
            // Walks up the parents to the enclosing tab page. The page must be selected first,
            // because a control on a hidden page cannot take focus.
            while (page != null && !(page is TabPage))
                page = page.Parent;
            // A control outside any tab page is focused without changing the tab.
            if (page != null)
                _tabs.SelectedTab = (TabPage)page;
            control.Focus();
        }

        /// <summary>The services of one configuration: each row edited in place, checked when a cell is edited, with its full address.</summary>
        private DataGridView Services(string property)
        {
            OnLineConfigurationWindowManager manager = (OnLineConfigurationWindowManager)WindowManager;
            // AutoGenerateColumns is off so only the columns listed below appear, and rows cannot
            // be added or deleted, so the set of services stays fixed.
            DataGridView grid = new DataGridView { Size = new Size(560, 150), AllowUserToAddRows = false, AllowUserToDeleteRows = false, RowHeadersVisible = false, AutoGenerateColumns = false };
            foreach (string column in new[] { "Name", "Server", "PortNumber", "UseSecuredProtocol", "ServiceAddress", "TimeoutInSeconds" })
            {
                // UseSecuredProtocol becomes a check box column; every other column is text bound
                // to the property of the same name.
                DataGridViewColumn gridColumn = column == "UseSecuredProtocol" ? (DataGridViewColumn)new DataGridViewCheckBoxColumn() : new DataGridViewTextBoxColumn();
                gridColumn.DataPropertyName = column;
                gridColumn.HeaderText = column;
                // Only the Name column is read-only.
                gridColumn.ReadOnly = column == "Name";
                grid.Columns.Add(gridColumn);
            }
            // The Address column is unbound and read-only; its cells are filled in code from
            // GetOnLineServiceFullAddress, and it takes the remaining width.
            DataGridViewTextBoxColumn address = new DataGridViewTextBoxColumn { HeaderText = "Address", ReadOnly = true, AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill };
            grid.Columns.Add(address);
            // Recomputes every row's address. Values in an unbound column are not kept across a
            // rebind, so this also runs after each data binding completes.
            Action addresses = delegate
            {
                foreach (DataGridViewRow row in grid.Rows)
                    row.Cells[address.Index].Value = manager.GetOnLineServiceFullAddress((OnLineService)row.DataBoundItem);
            };
            OnRefresh(property, delegate
            {
                // A null array from the manager binds an empty list, so the grid shows no rows
                // instead of failing.
                grid.DataSource = new BindingList<OnLineService>(new List<OnLineService>(Property<OnLineService[]>(property) ?? new OnLineService[0]));
                addresses();
            });
            grid.DataBindingComplete += delegate { addresses(); };
            grid.CellEndEdit += delegate (object sender, DataGridViewCellEventArgs e)
            {
                // Checks the edited row's service through the manager, then recomputes the
                // addresses, since a changed server, port or service address changes the full
                // address.
                manager.IsOnLineServiceValid((OnLineService)grid.Rows[e.RowIndex].DataBoundItem);
                addresses();
            };
            return grid;
        }
    }
}
