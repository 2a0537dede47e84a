/*
 * Message box types and the modal dialog that shows them. Each public Show overload builds a
 * StandardMessageBoxParameter and ends in the private Show. That method lays out icon, header,
 * text and detail on a fixed-size form. It then adds either the custom buttons or the standard
 * buttons in a fixed order, runs the form modally and returns the button chosen. A chosen custom
 * button is written to parameters.CustomResult and Show returns None. StandardMessageBoxEventArgs
 * carries the same parameters to a window that shows the box itself and sets Result.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace TorvoZo.Windows.Forms
{
    /// <summary>
    /// The buttons of a message box, and the button chosen. OK and Ok are one value;
    /// DefaultButton2 makes the second button the default one.
    /// </summary>
    [Flags]
    public enum StandardMessageBoxButtons
    {
        /// <summary>
        /// None is the empty set; it is also what Show returns when custom buttons are used.
        /// </summary>
        None = 0,
        OK = 1,
        Ok = OK,
        Cancel = 2,
        Yes = 4,
        No = 8,
        Retry = 16,
        /// <summary>
        /// The combined sets are unions of the single bits: YesNoCancel is 4 | 8 | 2 = 14.
        /// </summary>
        OKCancel = OK | Cancel,
        YesNo = Yes | No,
        YesNoCancel = Yes | No | Cancel,
        RetryCancel = Retry | Cancel,
        /// <summary>
        /// This bit lies above all button bits, so it can be ORed into a set, as in YesNo |
        /// DefaultButton2 = 268. It never becomes a button and is read only when no explicit
        /// default button matches.
        /// </summary>
        DefaultButton2 = 256,
    }

    /// <summary>Warning is Exclamation, Error is Stop.</summary>
    public enum StandardMessageBoxIcon { None, Information, Question, Exclamation, Warning = Exclamation, Stop, Error = Stop }

    public class StandardMessageBoxParameter
    {
        /// <summary>
        /// Strings start empty rather than null; the layout reads HeaderMessage.Length, so
        /// HeaderMessage must not be set to null. The icon starts at None (0).
        /// </summary>
        public StandardMessageBoxParameter()
        {
            Caption = string.Empty;
            HeaderMessage = string.Empty;
            Text = string.Empty;
            DetailText = string.Empty;
            StandardMessageBoxButtons = StandardMessageBoxButtons.OK;
        }

        public string Caption { get; set; }
        public string HeaderMessage { get; set; }
        public string Text { get; set; }
        public string DetailText { get; set; }
        public StandardMessageBoxButtons StandardMessageBoxButtons { get; set; }
        public StandardMessageBoxIcon StandardMessageBoxIcon { get; set; }

        /// <summary>Buttons of their own (text, related object) shown instead of the standard ones.</summary>
        public List<OneToOneRelationStruct> CustomButtons { get; set; }
        /// <summary>
        /// When left unset, its RelatedObject is null, so any custom button whose RelatedObject is
        /// also null matches it and becomes the accept button. If several buttons match, the last
        /// one wins.
        /// </summary>
        public OneToOneRelationStruct DefaultCustomButton { get; set; }

        /// <summary>The custom button chosen.</summary>
        public OneToOneRelationStruct CustomResult { get; set; }
    }

    /// <summary>A request to show a message box; the window writes the button chosen into Result.</summary>
    public class StandardMessageBoxEventArgs : EventArgs
    {
        /// <summary>
        /// Every constructor ends in the one that takes parameters; Result starts at None until a
        /// handler sets it.
        /// </summary>
        public StandardMessageBoxEventArgs() : this(new StandardMessageBoxParameter())
        {
        }

        public StandardMessageBoxEventArgs(StandardMessageBoxParameter parameters)
        {
            Parameters = parameters;
        }

        public StandardMessageBoxEventArgs(string text, string caption, StandardMessageBoxButtons buttons, StandardMessageBoxIcon icon)
            : this(text, caption, buttons, icon, string.Empty)
        {
        }

        /// <summary>
        /// HeaderMessage keeps its empty default here, so boxes built this way have no header line.
        /// </summary>
        public StandardMessageBoxEventArgs(string text, string caption, StandardMessageBoxButtons buttons, StandardMessageBoxIcon icon, string detailText)
            : this(new StandardMessageBoxParameter { Text = text, Caption = caption, StandardMessageBoxButtons = buttons, StandardMessageBoxIcon = icon, DetailText = detailText })
        {
        }

        public StandardMessageBoxParameter Parameters { get; private set; }
        public StandardMessageBoxButtons Result { get; set; }
    }

    /// <summary>The message box of the applications: caption, icon, a bold header, the text, a detail, big buttons.</summary>
    public static class StandardMessageBox
    {
        public static StandardMessageBoxButtons Show(string text, string caption, MessageBoxButtons buttons)
        {
            // Only RetryCancel, YesNo and OKCancel have a counterpart; any other value, such as
            // YesNoCancel, becomes OK alone. The icon is always Exclamation.
            StandardMessageBoxButtons standardButtons = buttons == MessageBoxButtons.RetryCancel ? StandardMessageBoxButtons.RetryCancel
                : buttons == MessageBoxButtons.YesNo ? StandardMessageBoxButtons.YesNo
                : buttons == MessageBoxButtons.OKCancel ? StandardMessageBoxButtons.OKCancel : StandardMessageBoxButtons.OK;
            return Show(text, caption, standardButtons, StandardMessageBoxIcon.Exclamation);
        }

        public static StandardMessageBoxButtons Show(string text, string caption, StandardMessageBoxButtons buttons, StandardMessageBoxIcon icon)
        {
            return Show(text, caption, buttons, icon, string.Empty);
        }

        public static StandardMessageBoxButtons Show(string text, string caption, StandardMessageBoxButtons buttons, StandardMessageBoxIcon icon, string detailText)
        {
            return Show(new StandardMessageBoxParameter { Text = text, Caption = caption, StandardMessageBoxButtons = buttons, StandardMessageBoxIcon = icon, DetailText = detailText });
        }

        /// <summary>defaultButton: the button (of the set) that is the default one.</summary>
        public static StandardMessageBoxButtons Show(string text, string caption, StandardMessageBoxButtons buttons, StandardMessageBoxIcon icon, string detailText, StandardMessageBoxButtons defaultButton)
        {
            // If defaultButton is not one of the buttons in the set, no button matches it and the
            // DefaultButton2 rule decides instead.
            StandardMessageBoxParameter parameters = new StandardMessageBoxParameter { Text = text, Caption = caption, StandardMessageBoxButtons = buttons, StandardMessageBoxIcon = icon, DetailText = detailText };
            return Show(parameters, defaultButton);
        }

        public static StandardMessageBoxButtons Show(StandardMessageBoxParameter parameters)
        {
            // Passing None means no button matches, so the DefaultButton2 flag or the first button
            // becomes the default.
            return Show(parameters, StandardMessageBoxButtons.None);
        }

        /// <summary>
        /// The left-to-right display order, independent of the bit values: OKCancel shows OK, then
        /// Cancel.
        /// </summary>
        private static readonly StandardMessageBoxButtons[] _order = { StandardMessageBoxButtons.Yes, StandardMessageBoxButtons.No, StandardMessageBoxButtons.OK, StandardMessageBoxButtons.Retry, StandardMessageBoxButtons.Cancel };

        private static StandardMessageBoxButtons Show(StandardMessageBoxParameter parameters, StandardMessageBoxButtons defaultButton)
        {
            StandardMessageBoxButtons result = StandardMessageBoxButtons.None;
            using (Form form = new Form())
            {
                form.Text = parameters.Caption;
                form.FormBorderStyle = FormBorderStyle.FixedDialog;
                form.StartPosition = FormStartPosition.CenterScreen;
                form.MinimizeBox = false;
                form.MaximizeBox = false;
                form.ShowInTaskbar = false;
                form.TopMost = true;
                form.ClientSize = new Size(440, 190);
                // Warning and Error share the values of Exclamation and Stop, so they get the same
                // system icons. With None there is no picture, but the text still starts at x =
                // 60.
                Icon icon = parameters.StandardMessageBoxIcon == StandardMessageBoxIcon.Information ? SystemIcons.Information
                    : parameters.StandardMessageBoxIcon == StandardMessageBoxIcon.Question ? SystemIcons.Question
                    : parameters.StandardMessageBoxIcon == StandardMessageBoxIcon.Exclamation ? SystemIcons.Exclamation
                    : parameters.StandardMessageBoxIcon == StandardMessageBoxIcon.Stop ? SystemIcons.Error : null;
                if (icon != null)
                    form.Controls.Add(new PictureBox { Image = icon.ToBitmap(), Location = new Point(16, 16), Size = new Size(32, 32) });
                // An empty header gets height 0, so the body moves up: header.Bottom is 12 and the
                // body starts at 16. A header pushes the body down to 36.
                Label header = new Label { Text = parameters.HeaderMessage, Font = new Font(form.Font, FontStyle.Bold), Location = new Point(60, 12), Size = new Size(368, parameters.HeaderMessage.Length > 0 ? 20 : 0) };
                Label body = new Label { Text = parameters.Text, Location = new Point(60, header.Bottom + 4), Size = new Size(368, 80) };
                // The detail sits just under the 80-pixel body: at y = 98 without a header, 118
                // with one.
                Label detail = new Label { Text = parameters.DetailText, ForeColor = SystemColors.GrayText, Location = new Point(60, body.Bottom + 2), Size = new Size(368, 30) };
                form.Controls.AddRange(new Control[] { header, body, detail });

                List<Button> buttons = new List<Button>();
                // Custom buttons take the place of the standard set completely. Neither the
                // DefaultButton2 rule nor the defaultButton argument applies to them, and they set
                // no return value.
                if (parameters.CustomButtons != null && parameters.CustomButtons.Count > 0)
                {
                    foreach (OneToOneRelationStruct custom in parameters.CustomButtons)
                    {
                        // A local copy gives each click handler its own button's value.
                        OneToOneRelationStruct chosen = custom;
                        Button button = new Button { Text = custom.Text };
                        // The choice is written to the parameters object the caller passed in, so
                        // the caller reads CustomResult there after Show returns.
                        button.Click += delegate { parameters.CustomResult = chosen; form.Close(); };
                        if (Equals(custom.RelatedObject, parameters.DefaultCustomButton.RelatedObject))
                            form.AcceptButton = button;
                        buttons.Add(button);
                    }
                }
                else
                {
                    foreach (StandardMessageBoxButtons value in _order)
                    {
                        // Only values in _order become buttons, so DefaultButton2 never does. Each
                        // single value is included when its bit is in the set.
                        if ((parameters.StandardMessageBoxButtons & value) != value)
                            continue;
                        StandardMessageBoxButtons answer = value;
                        // Value 1 has two names, OK and Ok, so its caption is set explicitly; the
                        // other buttons show their enum names, such as "Retry".
                        Button button = new Button { Text = value == StandardMessageBoxButtons.OK ? "OK" : value.ToString() };
                        button.Click += delegate { result = answer; form.Close(); };
                        buttons.Add(button);
                        // Only an exact single value matches: passing YesNo as defaultButton
                        // matches neither Yes nor No.
                        if (value == defaultButton)
                            form.AcceptButton = button;
                    }
                    if (form.AcceptButton == null && buttons.Count > 0)
                        form.AcceptButton = buttons[(parameters.StandardMessageBoxButtons & StandardMessageBoxButtons.DefaultButton2) != 0 && buttons.Count > 1 ? 1 : 0];
                }
                // Buttons are placed from the right edge leftward, with a 12-pixel margin and
                // 8-pixel gaps. On the 440-wide form the last button spans 332 to 428 and the one
                // before it 228 to 324, all at y = 190 - 44 = 146.
                int x = form.ClientSize.Width - 12;
                for (int i = buttons.Count - 1; i >= 0; i--)
                {
                    buttons[i].Size = new Size(96, 32);
                    x -= buttons[i].Width;
                    buttons[i].Location = new Point(x, form.ClientSize.Height - 44);
                    x -= 8;
                    form.Controls.Add(buttons[i]);
                }
                // Keyboard focus starts on the default button, so Enter or Space presses it.
                form.Shown += delegate { if (form.AcceptButton != null) ((Button)form.AcceptButton).Focus(); };
                // Blocks until a button closes the form or the user closes the window some other
                // way; result then stays None.
                form.ShowDialog();
            }
            // Closing the box without a button answers Cancel when it offers Cancel (No, else).
            if (result == StandardMessageBoxButtons.None && (parameters.CustomButtons == null || parameters.CustomButtons.Count == 0))
                result = (parameters.StandardMessageBoxButtons & StandardMessageBoxButtons.Cancel) != 0 ? StandardMessageBoxButtons.Cancel
                    : (parameters.StandardMessageBoxButtons & StandardMessageBoxButtons.No) != 0 ? StandardMessageBoxButtons.No : StandardMessageBoxButtons.OK;
            // When custom buttons were shown, this is None and the answer is in
            // parameters.CustomResult.
            return result;
        }
    }
}
