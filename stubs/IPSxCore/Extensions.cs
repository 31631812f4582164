// Stands in for the product's missing core IPSxCore: XML helpers and tree look-ups its callers use.
using System;
using System.Globalization;
using System.Xml;

namespace IPSxCore.Extensions
{
    public static class Xml
    {
        public static XmlWriterSettings Settings { get; } = new XmlWriterSettings { Indent = true };
    }

    public static class XmlExtensions
    {
        public static void WriteElement(this XmlWriter xml, string name, object value)
        {
            if (value == null) return;
            xml.WriteElementString(name, Convert.ToString(value, CultureInfo.InvariantCulture));
        }

        public static void WriteAttribute(this XmlWriter xml, string name, object value)
        {
            if (value == null) return;
            xml.WriteAttributeString(name, Convert.ToString(value, CultureInfo.InvariantCulture));
        }

        public static void WriteAttributeString(this XmlWriter xml, string name, int value)
        {
            xml.WriteAttributeString(name, value.ToString(CultureInfo.InvariantCulture));
        }

        public static string GetAttribute(this XmlReader xml, string name, StringComparison comparison)
        {
            if (!xml.HasAttributes) return null;
            string found = null;
            for (int i = 0; i < xml.AttributeCount; i++)
            {
                xml.MoveToAttribute(i);
                if (string.Equals(xml.Name, name, comparison)) { found = xml.Value; break; }
            }
            xml.MoveToElement();
            return found;
        }
    }

    public static class SubstringExtensions
    {
        /// <summary>The last length characters of the text (all of it when it is shorter).</summary>
        public static string Right(this string text, int length)
        {
            return text.Length <= length ? text : text.Substring(text.Length - length);
        }
    }
}

namespace IPSxCore
{
    public static class SerializeHelpers
    {
        /// <summary>Reads an attribute into value, converted to T; the default where it is missing or unreadable.</summary>
        public static bool Attribute<T>(XmlReader xml, string name, out T value, T defaultValue)
        {
            value = defaultValue;
            string s = xml.GetAttribute(name);
            if (s == null) return false;
            try { value = (T)Convert.ChangeType(s, typeof(T), CultureInfo.InvariantCulture); return true; }
            catch (FormatException) { return false; }
        }
    }

    public partial class HierarchicalData
    {
        public T FindAncestorOfType<T>() where T : class
        {
            for (var p = Parent; p != null; p = p.Parent)
                if (p is T) return (T)p;
            return null;
        }
    }

    public partial class HierarchicalDataCollection<T>
    {
        public T[] LockedToArray() { lock (this) return _items.ToArray(); }
    }

    public partial class IndexingDefinition
    {
        public IndexingType IndexingType { get; set; }
    }
}
