// Stand-in for the cash desk back end: its in-memory model. The server's data is read once from
// CashDesk/CashDeskServer.xml of the installation tree (G7ROOT): one element per object, its
// attributes named as the properties of the object's view. What the services create or change
// (shifts, transactions, operations, payments) stays in memory. The settings this cash desk stores
// for itself (online, issuing and device configurations, automatic logon, installed version) are
// kept in Local/LocalIni/CashDesk.xml.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Xml.Linq;
using Torvozo.Services;

namespace Torvozo.CashDeskServices
{
    internal static class Model
    {
        private static readonly object _lock = new object();
        private static XElement _server;
        private static XElement _local;
        private static int _lastId;

        internal static string Root
        {
            get { return Environment.GetEnvironmentVariable("G7ROOT") ?? string.Empty; }
        }

        internal static string ServerFile
        {
            get { return Path.Combine(Path.Combine(Root, "CashDesk"), "CashDeskServer.xml"); }
        }

        internal static string LocalFile
        {
            get { return Path.Combine(Path.Combine(Path.Combine(Root, "Local"), "LocalIni"), "CashDesk.xml"); }
        }

        /// <summary>The server's data; read at the first use (the preload before login).</summary>
        internal static XElement Server
        {
            get
            {
                lock (_lock)
                    return _server ?? (_server = XElement.Load(ServerFile));
            }
        }

        internal static XElement LocalSettings
        {
            get
            {
                lock (_lock)
                    return _local ?? (_local = File.Exists(LocalFile) ? XElement.Load(LocalFile) : new XElement("CashDeskLocal"));
            }
        }

        internal static IEnumerable<XElement> Rows(string name)
        {
            lock (_lock)
                return Server.Elements(name).ToList();
        }

        internal static XElement Row(string name, string id)
        {
            return string.IsNullOrEmpty(id) ? null : Rows(name).FirstOrDefault(e => (string)e.Attribute("Id") == id);
        }

        internal static string Value(XElement row, string attribute)
        {
            return row == null ? null : (string)row.Attribute(attribute);
        }

        internal static XElement Add(string name, params object[] attributes)
        {
            XElement row = new XElement(name, new XAttribute("Id", NewId(name)), attributes);
            lock (_lock)
                Server.Add(row);
            return row;
        }

        internal static void Insert(XElement row)
        {
            lock (_lock)
                Server.Add(row);
        }

        internal static bool Flag(XElement row, string attribute)
        {
            string value = Value(row, attribute);
            return value != null && bool.Parse(value);
        }

        internal static decimal Amount(XElement row, string attribute)
        {
            return (decimal)Parse(Value(row, attribute) ?? "0", typeof(decimal));
        }

        internal static string NewId(string name)
        {
            lock (_lock)
                return name + "-" + (++_lastId).ToString(CultureInfo.InvariantCulture);
        }

        internal static void Set(XElement row, string attribute, object value)
        {
            lock (_lock)
                row.SetAttributeValue(attribute, value == null ? null : Text(value));
        }

        internal static string Text(object value)
        {
            if (value is DateTime)
                return ((DateTime)value).ToString("s", CultureInfo.InvariantCulture);
            if (value is string[])
                return string.Join(",", (string[])value);
            return Convert.ToString(value, CultureInfo.InvariantCulture);
        }

        internal static object Parse(string text, Type type)
        {
            type = Nullable.GetUnderlyingType(type) ?? type;
            if (type == typeof(string) || type == typeof(object))
                return text;
            if (type == typeof(string[]))
                return text.Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries);
            if (type.IsEnum)
                return Enum.Parse(type, text);
            if (type == typeof(DateTime))
                return DateTime.Parse(text, CultureInfo.InvariantCulture);
            return Convert.ChangeType(text, type, CultureInfo.InvariantCulture);
        }

        /// <summary>The view of an element: each attribute sets the property of its name.</summary>
        internal static T View<T>(XElement row) where T : class
        {
            if (row == null)
                return null;
            T view = (T)Activator.CreateInstance(typeof(T), true);
            lock (_lock)
            {
                foreach (XAttribute attribute in row.Attributes())
                {
                    PropertyInfo property = typeof(T).GetProperty(attribute.Name.LocalName);
                    if (property != null && property.CanWrite)
                        property.SetValue(view, Parse(attribute.Value, property.PropertyType), null);
                }
            }
            return view;
        }

        internal static T[] Views<T>(string name, Func<XElement, bool> where = null) where T : class
        {
            return Rows(name).Where(where ?? (e => true)).Select(View<T>).ToArray();
        }

        /// <summary>The element of a view: its simple properties that have a value.</summary>
        internal static XElement Element(string name, object view)
        {
            XElement row = new XElement(name);
            foreach (PropertyInfo property in view.GetType().GetProperties())
            {
                if (!property.CanRead || property.GetIndexParameters().Length > 0)
                    continue;
                object value = property.GetValue(view, null);
                Type type = value == null ? null : value.GetType();
                if (value != null && (type.IsPrimitive || type.IsEnum || type == typeof(string) || type == typeof(string[]) || type == typeof(decimal) || type == typeof(DateTime)))
                    row.SetAttributeValue(property.Name, Text(value));
            }
            return row;
        }

        internal static XElement Local(string name)
        {
            lock (_lock)
                return LocalSettings.Element(name);
        }

        /// <summary>Stores (or with null removes) one of this cash desk's settings.</summary>
        internal static void SetLocal(string name, XElement setting)
        {
            lock (_lock)
            {
                LocalSettings.Elements(name).Remove();
                if (setting != null)
                {
                    setting.Name = name;
                    LocalSettings.Add(setting);
                }
                Directory.CreateDirectory(Path.GetDirectoryName(LocalFile));
                LocalSettings.Save(LocalFile);
            }
        }

        /// <summary>The cash desk this client is configured as (online configuration), or null.</summary>
        internal static XElement CashDesk
        {
            get
            {
                string shortName = Value(Local("OnLineConfiguration"), "ClientShortName");
                return Rows("CashDesk").FirstOrDefault(e => (string)e.Attribute("ShortName") == shortName);
            }
        }

        internal static ValidationView Refused(string message)
        {
            return new ValidationView(false, message);
        }
    }
}
