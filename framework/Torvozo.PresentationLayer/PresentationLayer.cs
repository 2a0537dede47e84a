/*
 * Turns a window manager into a WinForms dialog and shows it modally. CreateForm picks the form. A
 * content control given with the request always wins and is wrapped in a SecondaryWindowForm.
 * Otherwise the manager's type is tested in a fixed order and the first match decides.
 * SecondaryWindowForm is the fallback and builds labelled fields by reflection from the manager's
 * DisplayName properties. The list and pad forms turn the user's choice into SelectedObject or
 * SelectedIds plus a DialogResult, relying on WindowManagerForm for binding, buttons and closing.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.ComponentModel.DataAnnotations;
using System.Drawing;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Torvozo.CashDeskPresentationLayer;
using Torvozo.Services;
using TorvoZo.Windows.Forms;

namespace Torvozo.PresentationLayer
{
    /// <summary>A pick list: the objects listed, the one chosen.</summary>
    public interface IListWindowManager : ISecondaryWindowManager
    {
        object[] Objects { get; }
        object SelectedObject { get; set; }
        DialogResult DialogResult { get; }
    }

    /// <summary>A pad of objects (related object = id, text = caption); the ids chosen.</summary>
    public interface IObjectPadWindowManager : ISecondaryWindowManager
    {
        OneToOneRelationStruct[] PadObjects { get; }
        /// <summary>
        /// Set before the pad is shown to make it take several ids, where an empty array starts
        /// with nothing chosen; null makes the first button clicked the whole choice.
        /// </summary>
        object[] SelectedIds { get; set; }
        DialogResult DialogResult { get; }
    }

    public static class PresentationLayerHelper
    {
        public static readonly Size cSecondaryWindowBigSize = new Size(760, 560);

        /// <summary>
        /// Shaped as an event handler so it can be attached to a message-box request; the answer
        /// goes back to whoever raised it through e.Result.
        /// </summary>
        public static void ShowStandardMessageBox(object owner, StandardMessageBoxEventArgs e)
        {
            e.Result = StandardMessageBox.Show(e.Parameters);
        }

        /// <summary>The window of a manager: its own form by the manager's type, else a window around the control.</summary>
        public static Form CreateForm(ISecondaryWindowManager manager, Control control)
        {
            // A content control takes precedence over every manager type tested below.
            if (control != null)
                return new SecondaryWindowForm((SecondaryWindowManager)manager, control);
            if (manager is CoderMaintenanceWindowManager)
                return new FormCoderMaintenance((CoderMaintenanceWindowManager)manager);
            if (manager is OnLineConfigurationWindowManager)
                return new FormOnLineConfiguration((OnLineConfigurationWindowManager)manager);
            if (manager is LoginWindowManager)
                return new FormLogin((LoginWindowManager)manager);
            if (manager is IssuingConfigurationWindowManager)
                return new FormIssuingConfiguration((IssuingConfigurationWindowManager)manager);
            if (manager is SelectShiftWindowManager)
                return new FormSelectShift((SelectShiftWindowManager)manager);
            if (manager is ReportsWindowManager)
                return new FormReports((ReportsWindowManager)manager);
            if (manager is IAdditionalDataWindowManager)
                return new FormAdditionalData((IAdditionalDataWindowManager)manager);
            if (manager is IDateTimeWindowManager)
                return new FormDateTime((IDateTimeWindowManager)manager);
            if (manager is IPaymentsWindowManager)
                return new FormPayments((IPaymentsWindowManager)manager);
            // Tested before the list interface, so a manager implementing both gets the pad.
            if (manager is IObjectPadWindowManager)
                return new ObjectPadForm(manager);
            // The cast requires a list manager to also be a SecondaryWindowManager, or it throws
            // InvalidCastException.
            if (manager is IListWindowManager)
                return new ListWindowForm((SecondaryWindowManager)manager);
            // Control is always null here, so SecondaryWindowForm builds its fields from the
            // manager's properties.
            return new SecondaryWindowForm((SecondaryWindowManager)manager, control);
        }

        /// <summary>Shows the window of the request modally.</summary>
        public static void ShowSecondaryWindow(IWin32Window owner, SecondaryWindowEventArgs e)
        {
            using (Form form = CreateForm(e.Manager, e.Control))
            {
                // ShowDialog blocks until the form closes; a form shown modally is not disposed on
                // closing, so its controls are still reachable in the next step.
                form.ShowDialog(owner);
                // The content control is taken out before the using block disposes the form,
                // because disposing a form disposes its child controls; the caller can then keep
                // or reuse it.
                if (e.Control != null && e.Control.Parent != null)
                    e.Control.Parent.Controls.Remove(e.Control);
            }
        }
    }

    /// <summary>
    /// A dialog around a content control, or else showing the fields of the manager: each property
    /// with a DisplayName (its label) in a plain control of its type, editable unless the manager's
    /// property of its name and "Enabled" is false. OK asks the manager to confirm.
    /// </summary>
    public class SecondaryWindowForm : WindowManagerForm
    {
        public SecondaryWindowForm(SecondaryWindowManager manager, Control control) : base(manager)
        {
            if (control != null)
            {
                // Fill docking plus BringToFront makes the control dock last, so it takes the
                // space left between the header and the button row.
                control.Dock = DockStyle.Fill;
                Controls.Add(control);
                control.BringToFront();
            }
            else
            {
                // Created on the first DisplayName property only, so a manager without any gets no
                // empty panel.
                TableLayoutPanel fields = null;
                // Rows follow the order GetProperties returns, which .NET does not guarantee to be
                // declaration order.
                foreach (PropertyInfo property in manager.GetType().GetProperties())
                {
                    DisplayNameAttribute name = (DisplayNameAttribute)Attribute.GetCustomAttribute(property, typeof(DisplayNameAttribute));
                    if (name == null)
                        continue;
                    Control field = AddField(fields ?? (fields = AddFields()), name.DisplayName, Bind(property));
                    // For example a property Amount is disabled while AmountEnabled is false; this
                    // is read once here and not refreshed later, and it must be a bool or the cast
                    // throws.
                    PropertyInfo enabled = manager.GetType().GetProperty(property.Name + "Enabled");
                    if (enabled != null)
                        field.Enabled = (bool)enabled.GetValue(manager, null);
                }
            }
            // When Confirm returns false the dialog stays open with no result set, so the user can
            // correct the fields and try again.
            AcceptButton = AddButton("OK", delegate
            {
                if (manager.Confirm())
                    CloseWith(DialogResult.OK);
            });
            CancelButton = AddButton("Cancel", delegate { CloseWith(DialogResult.Cancel); });
        }

        /// <summary>
        /// Picks a bound control by the property's exact type. Any type not listed falls through to
        /// a text box that reads and writes the value as a string, so such properties must be
        /// strings or Property&lt;string&gt; throws.
        /// </summary>
        private Control Bind(PropertyInfo property)
        {
            string name = property.Name;
            Type type = property.PropertyType;
            if (type == typeof(bool))
                return BindCheck(name, string.Empty);
            // Values outside 0 to 999999 are clamped by BindNumber rather than rejected.
            if (type == typeof(int))
                return BindNumber(name, 0, 999999);
            if (type == typeof(decimal))
            {
                // Unlike the int case there is no clamp: NumericUpDown throws
                // ArgumentOutOfRangeException when the manager holds a value beyond plus or minus
                // 9,999,999.
                NumericUpDown number = new NumericUpDown { DecimalPlaces = 2, Minimum = -9999999, Maximum = 9999999, Width = 140 };
                OnRefresh(name, delegate { number.Value = Property<decimal>(name); });
                number.ValueChanged += delegate { SetProperty(name, number.Value); };
                return number;
            }
            if (type == typeof(DateTime))
            {
                DateTimePicker date = new DateTimePicker { Format = DateTimePickerFormat.Short, Width = 140 };
                OnRefresh(name, delegate { date.Value = Property<DateTime>(name); });
                // Only the date part is written. A value of 14:30 on some day becomes midnight of
                // that day once the user changes the picker. DateTimePicker throws for dates
                // before its MinDate, such as default(DateTime).
                date.ValueChanged += delegate { SetProperty(name, date.Value.Date); };
                return date;
            }
            if (type.IsEnum)
            {
                ComboBox choice = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList, Width = 240 };
                // Items are the boxed enum values, so assigning SelectedItem matches the manager's
                // value by Equals.
                choice.Items.AddRange(Enum.GetValues(type).Cast<object>().ToArray());
                OnRefresh(name, delegate { choice.SelectedItem = Property<object>(name); });
                choice.SelectedIndexChanged += delegate { SetProperty(name, choice.SelectedItem); };
                return choice;
            }
            // [PasswordPropertyText(true)] masks the text with the system password character.
            PasswordPropertyTextAttribute password = (PasswordPropertyTextAttribute)Attribute.GetCustomAttribute(property, typeof(PasswordPropertyTextAttribute));
            TextBox text = BindText(name, password != null && password.Password);
            DataTypeAttribute dataType = (DataTypeAttribute)Attribute.GetCustomAttribute(property, typeof(DataTypeAttribute));
            // [DataType(DataType.MultilineText)] turns the box into a 420 by 160 multi-line box
            // with a vertical scroll bar.
            if (dataType != null && dataType.DataType == DataType.MultilineText)
            {
                text.Multiline = true;
                text.ScrollBars = ScrollBars.Vertical;
                text.Size = new Size(420, 160);
            }
            return text;
        }
    }

    /// <summary>The pick list of a list window manager.</summary>
    public class ListWindowForm : WindowManagerForm
    {
        public ListWindowForm(SecondaryWindowManager manager) : base(manager)
        {
            // Throws InvalidCastException unless the manager also implements IListWindowManager.
            IListWindowManager list = (IListWindowManager)manager;
            ListBox box = new ListBox { Dock = DockStyle.Fill, IntegralHeight = false, Font = new Font(Font.FontFamily, 14) };
            box.Items.AddRange(list.Objects ?? new object[0]);
            // Preselects the manager's current object when the list contains it.
            box.SelectedItem = list.SelectedObject;
            Controls.Add(box);
            box.BringToFront();
            AcceptButton = AddButton("OK", delegate
            {
                // The selection is written back even when empty, so OK with nothing chosen clears
                // SelectedObject and closes with Cancel.
                list.SelectedObject = box.SelectedItem;
                CloseWith(box.SelectedItem == null ? DialogResult.Cancel : DialogResult.OK);
            });
            CancelButton = AddButton("Cancel", delegate { CloseWith(DialogResult.Cancel); });
            // A double click runs the OK button's handler, so it writes the selection and picks
            // the result the same way.
            box.DoubleClick += delegate { ((Button)AcceptButton).PerformClick(); };
        }
    }

    /// <summary>
    /// The pad of an object pad manager: a big button per object; a button chooses its object. A
    /// manager that starts with a selection (SelectedIds set) takes several: the buttons toggle
    /// and OK chooses them.
    /// </summary>
    public class ObjectPadForm : WindowManagerForm
    {
        /// <summary>
        /// Takes object because the manager must be both a WindowManager and an
        /// IObjectPadWindowManager; either cast throws InvalidCastException if it is not.
        /// </summary>
        public ObjectPadForm(object manager) : base((WindowManager)manager)
        {
            IObjectPadWindowManager pad = (IObjectPadWindowManager)manager;
            // A private copy of the initial selection whose null-ness fixes the mode for the life
            // of the form. Null means a single choice; an empty array means several, none chosen
            // yet.
            List<object> selected = pad.SelectedIds == null ? null : pad.SelectedIds.ToList();
            FlowLayoutPanel buttons = new FlowLayoutPanel { Dock = DockStyle.Fill, AutoScroll = true, Padding = new Padding(8) };
            foreach (OneToOneRelationStruct padObject in pad.PadObjects ?? new OneToOneRelationStruct[0])
            {
                object id = padObject.RelatedObject;
                // AutoCheck is on only in multi mode, so in single mode a click does not toggle;
                // ids are matched by Equals, so equal boxed values count as chosen.
                CheckBox button = new CheckBox { Text = padObject.Text, Size = new Size(160, 64), Appearance = Appearance.Button, TextAlign = ContentAlignment.MiddleCenter, AutoCheck = selected != null, Checked = selected != null && selected.Contains(id) };
                button.Click += delegate
                {
                    if (selected != null)
                    {
                        // By the time Click runs, AutoCheck has already toggled Checked. Removing
                        // first keeps each id at most once and moves a re-chosen id to the end:
                        // from [3], choosing 5 gives [3, 5], then unchoosing 3 gives [5].
                        selected.Remove(id);
                        if (button.Checked)
                            selected.Add(id);
                        return;
                    }
                    // In single mode the first button clicked is the whole choice and closes the
                    // pad.
                    pad.SelectedIds = new[] { id };
                    CloseWith(DialogResult.OK);
                };
                buttons.Controls.Add(button);
            }
            Controls.Add(buttons);
            buttons.BringToFront();
            // Only multi mode gets an OK button; in single mode a pad button or Cancel closes it.
            if (selected != null)
                AcceptButton = AddButton("OK", delegate
                {
                    pad.SelectedIds = selected.ToArray();
                    // The empty selection is still written back, but closing with nothing chosen
                    // counts as Cancel.
                    CloseWith(selected.Count > 0 ? DialogResult.OK : DialogResult.Cancel);
                });
            CancelButton = AddButton("Cancel", delegate { CloseWith(DialogResult.Cancel); });
        }
    }

    /// <summary>A pad of views (their Id chosen, their text shown).</summary>
    public class ObjectPadWindowManager : SecondaryWindowManager, IObjectPadWindowManager
    {
        public ObjectPadWindowManager(string title, IEnumerable<BaseView> views)
        {
            TitleText = title;
            ControlHeader = title;
            // Each view gives its Id as the value and its StringRepresentation as the button
            // caption; null views give an empty pad.
            PadObjects = views == null ? new OneToOneRelationStruct[0] : views.Select(v => new OneToOneRelationStruct(v.Id, v.StringRepresentation)).ToArray();
            // Starts as Cancel, so a window closed from its title bar reads as cancelled, since
            // that path bypasses CloseWith.
            DialogResult = DialogResult.Cancel;
        }

        public OneToOneRelationStruct[] PadObjects { get; private set; }
        public virtual object[] SelectedIds { get; set; }
    }

    /// <summary>A pick list of objects.</summary>
    public class ListWindowManager : SecondaryWindowManager, IListWindowManager
    {
        public ListWindowManager(string title, object[] objects)
        {
            TitleText = title;
            ControlHeader = title;
            // May be null; ListWindowForm then shows an empty list.
            Objects = objects;
            DialogResult = DialogResult.Cancel;
        }

        public object[] Objects { get; private set; }
        public object SelectedObject { get; set; }
    }
}
