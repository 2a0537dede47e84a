/*
 * Binds a WinForms form to a window manager in both directions. Each bound control registers a
 * refresh action under a property name through OnRefresh. That action runs at once and again
 * whenever the manager raises PropertyChanged for that name, marshalled to the UI thread. User
 * edits go back through SetProperty, which sets a flag so the change events caused by that write
 * do not re-run refreshers and reset the control being edited. The manager's requests for a
 * secondary window or for closing are handled here, and all three handlers are detached when the
 * form closes.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;
using TorvoZo.Windows.Forms;

namespace Torvozo.PresentationLayer
{
    /// <summary>
    /// The window of a window manager: it shows the manager's title, icon, cursor and header
    /// (ControlHeader, DefinitionText, DefinitionImage), keeps the controls bound to the manager's
    /// properties in step with PropertyChanged, and honours the manager's requests: secondary
    /// window, closing (the manager shows its message boxes itself).
    /// </summary>
    public class WindowManagerForm : Form
    {
        /// <summary>
        /// Several controls may watch one property, so each name keeps a list; the header alone
        /// registers six names.
        /// </summary>
        private readonly Dictionary<string, List<Action>> _refreshers = new Dictionary<string, List<Action>>();
        /// <summary>
        /// True only while SetProperty calls the setter. Every PropertyChanged handled
        /// synchronously in that time is ignored, including other properties the setter itself
        /// changes.
        /// </summary>
        private bool _writing;

        public WindowManagerForm(WindowManager manager)
        {
            WindowManager = manager;
            StartPosition = FormStartPosition.CenterScreen;
            AutoScaleMode = AutoScaleMode.None;
            ClientSize = manager.Size.IsEmpty ? new Size(560, 420) : manager.Size;
            Header = new TableLayoutPanel { Dock = DockStyle.Top, AutoSize = true, ColumnCount = 2, Padding = new Padding(8) };
            PictureBox image = new PictureBox { Size = new Size(32, 32), SizeMode = PictureBoxSizeMode.Zoom };
            Label title = new Label { AutoSize = true, Font = new Font(Font.FontFamily, 12, FontStyle.Bold) };
            // Wraps the definition text to the initial client width less 64 for the image column
            // and padding; it is not recomputed on resize.
            Label definition = new Label { AutoSize = true, MaximumSize = new Size(ClientSize.Width - 64, 0) };
            Header.Controls.Add(image, 0, 0);
            Header.SetRowSpan(image, 2);
            Header.Controls.Add(title, 1, 0);
            Header.Controls.Add(definition, 1, 1);
            // RightToLeft flow puts the first button added at the right edge, so OK sits to the
            // right of Cancel.
            Buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, FlowDirection = FlowDirection.RightToLeft, AutoSize = true, Padding = new Padding(8) };
            // Docking runs from the last-added control, so the header docks first at the top and
            // the button row at the bottom; content docked later fills what is left.
            Controls.Add(Buttons);
            Controls.Add(Header);
            OnRefresh("TitleText", delegate { Text = manager.TitleText; });
            // A null icon keeps the current one instead of clearing it.
            OnRefresh("TitleIcon", delegate { if (manager.TitleIcon != null) Icon = manager.TitleIcon; });
            OnRefresh("Cursor", delegate { Cursor = manager.Cursor; });
            OnRefresh("ControlHeader", delegate { title.Text = manager.ControlHeader; });
            OnRefresh("DefinitionText", delegate { definition.Text = manager.DefinitionText; });
            OnRefresh("DefinitionImage", delegate { image.Image = manager.DefinitionImage; });
            manager.PropertyChanged += Manager_PropertyChanged;
            manager.SecondaryWindowRequired += Manager_SecondaryWindowRequired;
            manager.CloseWindowRequired += Manager_CloseWindowRequired;
        }

        public WindowManager WindowManager { get; private set; }

        /// <summary>The title, definition and image of the window.</summary>
        protected TableLayoutPanel Header { get; private set; }

        /// <summary>The row of buttons at the bottom, the first added rightmost.</summary>
        protected FlowLayoutPanel Buttons { get; private set; }

        protected override void OnFormClosed(FormClosedEventArgs e)
        {
            WindowManager.PropertyChanged -= Manager_PropertyChanged;
            WindowManager.SecondaryWindowRequired -= Manager_SecondaryWindowRequired;
            WindowManager.CloseWindowRequired -= Manager_CloseWindowRequired;
            base.OnFormClosed(e);
        }

        private void Manager_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            if (InvokeRequired)
            {
                // Posted rather than run, so the refresh happens later on the UI thread and the
                // _writing check is made at that time.
                BeginInvoke(new PropertyChangedEventHandler(Manager_PropertyChanged), sender, e);
                return;
            }
            List<Action> refreshers;
            // A null PropertyName is looked up under the empty key, so it refreshes only actions
            // registered under that name, not all of them. The list is copied so a refresher that
            // registers another does not break the loop.
            if (!_writing && _refreshers.TryGetValue(e.PropertyName ?? string.Empty, out refreshers))
                foreach (Action refresh in refreshers.ToArray())
                    refresh();
        }

        private void Manager_SecondaryWindowRequired(object sender, SecondaryWindowEventArgs e)
        {
            // Handled synchronously, so the manager's raising call returns only after the
            // secondary window has closed.
            PresentationLayerHelper.ShowSecondaryWindow(this, e);
        }

        private void Manager_CloseWindowRequired(object sender, EventArgs e)
        {
            Close();
        }

        /// <summary>Runs the refresh now and whenever the manager reports the property changed.</summary>
        protected void OnRefresh(string property, Action refresh)
        {
            List<Action> refreshers;
            if (!_refreshers.TryGetValue(property, out refreshers))
                _refreshers[property] = refreshers = new List<Action>();
            refreshers.Add(refresh);
            // Run at once so the control starts with the manager's current value; the constructor
            // sets WindowManager before any call.
            refresh();
        }

        protected T Property<T>(string property)
        {
            // Reads by name through reflection. An unknown name throws NullReferenceException, and
            // a type other than T throws InvalidCastException, for example reading an int property
            // as a string.
            return (T)WindowManager.GetType().GetProperty(property).GetValue(WindowManager, null);
        }

        /// <summary>Writes a property of the manager from a control.</summary>
        protected void SetProperty(string property, object value)
        {
            PropertyInfo info = WindowManager.GetType().GetProperty(property);
            // Stops echoes: when a refresh sets a control, its change event comes back here with
            // the manager's own value, and this check prevents a redundant write.
            if (Equals(info.GetValue(WindowManager, null), value))
                return;
            _writing = true;
            try
            {
                info.SetValue(WindowManager, value, null);
            }
            finally
            {
                // Reset in finally so an exception from the setter does not leave refreshes
                // switched off.
                _writing = false;
            }
        }

        protected TextBox BindText(string property, bool password)
        {
            TextBox box = new TextBox { Width = 240, UseSystemPasswordChar = password };
            // A null string shows as empty. If the property later changes from text to null,
            // clearing the box raises TextChanged and writes an empty string back, so the manager
            // ends with an empty string rather than null.
            OnRefresh(property, delegate { box.Text = Property<string>(property) ?? string.Empty; });
            box.TextChanged += delegate { SetProperty(property, box.Text); };
            return box;
        }

        protected CheckBox BindCheck(string property, string text)
        {
            CheckBox box = new CheckBox { Text = text, AutoSize = true };
            OnRefresh(property, delegate { box.Checked = Property<bool>(property); });
            box.CheckedChanged += delegate { SetProperty(property, box.Checked); };
            return box;
        }

        protected NumericUpDown BindNumber(string property, int minimum, int maximum)
        {
            NumericUpDown box = new NumericUpDown { Minimum = minimum, Maximum = maximum, Width = 100 };
            // Out-of-range values are clamped for display. For example 1500000 shows 999999, and
            // because that changes the box's value, ValueChanged writes 999999 back to the
            // manager.
            OnRefresh(property, delegate { box.Value = Math.Max(minimum, Math.Min(maximum, Property<int>(property))); });
            box.ValueChanged += delegate { SetProperty(property, (int)box.Value); };
            return box;
        }

        /// <summary>A choice of the items of one property (OneToOneRelationStruct[]); the item chosen is the other.</summary>
        protected ComboBox BindChoice(string itemsProperty, string valueProperty)
        {
            ComboBox box = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList, Width = 240 };
            bool filling = false;
            // Selects the item whose RelatedObject is the same object as the value's, compared
            // with == on object, that is by reference. With no match the selection stays as it
            // was, which is none right after a refill; with several matches the last wins.
            Action select = delegate
            {
                object value = Property<OneToOneRelationStruct>(valueProperty).RelatedObject;
                foreach (OneToOneRelationStruct item in box.Items)
                    if (item.RelatedObject == value)
                        box.SelectedItem = item;
            };
            OnRefresh(itemsProperty, delegate
            {
                // Suppresses write-back while clearing and refilling, both of which fire
                // SelectedIndexChanged, so a refill does not push a selection to the manager.
                filling = true;
                box.Items.Clear();
                foreach (OneToOneRelationStruct item in Property<OneToOneRelationStruct[]>(itemsProperty) ?? new OneToOneRelationStruct[0])
                    box.Items.Add(item);
                select();
                filling = false;
            });
            // Registered after the items refresher, so its first run finds them loaded.
            OnRefresh(valueProperty, select);
            box.SelectedIndexChanged += delegate
            {
                // A null selection, as after Clear, is never written.
                if (!filling && box.SelectedItem != null)
                    SetProperty(valueProperty, box.SelectedItem);
            };
            return box;
        }

        protected Button AddButton(string text, EventHandler click)
        {
            Button button = new Button { Text = text, Size = new Size(100, 34) };
            button.Click += click;
            Buttons.Controls.Add(button);
            return button;
        }

        /// <summary>Closes the window with the manager's dialog result set.</summary>
        protected void CloseWith(DialogResult result)
        {
            // The manager's result is set first, so code reading it after ShowDialog returns sees
            // it.
            WindowManager.DialogResult = result;
            DialogResult = result;
            Close();
        }

        /// <summary>A panel of labelled fields below the header.</summary>
        protected TableLayoutPanel AddFields()
        {
            TableLayoutPanel fields = new TableLayoutPanel { Dock = DockStyle.Top, AutoSize = true, ColumnCount = 2, Padding = new Padding(8) };
            Controls.Add(fields);
            // BringToFront makes this panel dock after the header, so it sits just below it; a
            // second call puts its panel below the first.
            fields.BringToFront();
            return fields;
        }

        protected static Control AddField(TableLayoutPanel fields, string label, Control control)
        {
            // Each call adds exactly two controls, which keeps each label and its control on one
            // row of the two-column panel.
            fields.Controls.Add(new Label { Text = label, AutoSize = true, Anchor = AnchorStyles.Left });
            fields.Controls.Add(control);
            return control;
        }
    }
}
