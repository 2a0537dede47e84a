using System;
using System.Drawing;
using System.Windows.Forms;

namespace TorvoZo.Windows.Forms
{
    /// <summary>
    /// The touch pad of actions: panels of action buttons, one shown at a time. A click on a
    /// button of a panel raises ButtonClicked with the button as sender.
    /// </summary>
    public class ActionPad : Panel
    {
        public event EventHandler ButtonClicked;

        /// <summary>Adds a panel; the first one added is shown.</summary>
        public void AddPanel(Control panel)
        {
            panel.Dock = DockStyle.Fill;
            panel.Visible = Controls.Count == 0;
            Controls.Add(panel);
        }

        public void ClearPanels()
        {
            while (Controls.Count > 0)
                Controls[0].Dispose();
        }

        public Control CurrentPanel
        {
            get
            {
                foreach (Control panel in Controls)
                    if (panel.Visible)
                        return panel;
                return null;
            }
            set
            {
                foreach (Control panel in Controls)
                    panel.Visible = panel == value;
            }
        }

        internal void OnButtonClicked(ActionButton button)
        {
            EventHandler handler = ButtonClicked;
            if (handler != null)
                handler(button, EventArgs.Empty);
        }
    }

    /// <summary>A button of the action pad for an action; pressed and blocked show as colours.</summary>
    public class ActionButton : Button
    {
        private bool _pressed;
        private bool _blocked;

        public ActionButton(object actionInfo)
        {
            ActionInfo = actionInfo;
            Size = new Size(120, 56);
            Margin = new Padding(3);
        }

        public object ActionInfo { get; private set; }

        public bool Pressed
        {
            get { return _pressed; }
            set { _pressed = value; Repaint(); }
        }

        public bool Blocked
        {
            get { return _blocked; }
            set { _blocked = value; Repaint(); }
        }

        private void Repaint()
        {
            BackColor = _blocked ? Color.LightSalmon : _pressed ? Color.LightSteelBlue : SystemColors.Control;
        }

        protected override void OnClick(EventArgs e)
        {
            base.OnClick(e);
            Control parent = Parent;
            while (parent != null && !(parent is ActionPad))
                parent = parent.Parent;
            if (parent != null)
                ((ActionPad)parent).OnButtonClicked(this);
        }
    }
}
