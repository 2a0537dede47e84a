using System;
using System.Windows.Forms;

namespace TorvoZo.Windows.Forms
{
    /// <summary>An item of a choice: the object it stands for and its text.</summary>
    public struct OneToOneRelationStruct
    {
        public OneToOneRelationStruct(object relatedObject, string text) : this()
        {
            RelatedObject = relatedObject;
            Text = text;
        }

        public object RelatedObject { get; private set; }
        public string Text { get; private set; }

        public override string ToString()
        {
            return Text;
        }
    }

    public class ListItem
    {
        public ListItem(string id, string name)
        {
            Id = id;
            Name = name;
        }

        public string Id { get; private set; }
        public string Name { get; private set; }

        public override string ToString()
        {
            return Name;
        }
    }

    /// <summary>The value behind a data control.</summary>
    public interface IDataControlManager
    {
        object Value { get; set; }
    }

    /// <summary>A choice of items; Value is the item chosen.</summary>
    public interface IListDataControlManager : IDataControlManager, IDisposable
    {
        ListItem[] Items { get; }
    }

    /// <summary>A text of several lines; Value is the text.</summary>
    public interface IMultilineStringDataControlManager : IDataControlManager, IDisposable
    {
    }

    /// <summary>The list of a list-data manager; the item chosen is its value.</summary>
    public class ControlListData : Panel
    {
        public ControlListData(IListDataControlManager manager)
        {
            ListBox list = new ListBox { Dock = DockStyle.Fill, IntegralHeight = false, Font = new System.Drawing.Font(Font.FontFamily, 14) };
            list.Items.AddRange(manager.Items);
            list.SelectedItem = manager.Value;
            list.SelectedIndexChanged += delegate { manager.Value = list.SelectedItem; };
            Controls.Add(list);
        }
    }

    /// <summary>The text box of a multi-line text manager.</summary>
    public class ControlMultilineStringData : Panel
    {
        public ControlMultilineStringData(IMultilineStringDataControlManager manager)
        {
            TextBox text = new TextBox { Dock = DockStyle.Fill, Multiline = true, ScrollBars = ScrollBars.Vertical, Text = Convert.ToString(manager.Value) };
            text.TextChanged += delegate { manager.Value = text.Text; };
            Controls.Add(text);
        }
    }
}
