// Stands in for the product's missing core IPSxCore: the walk over an element's children that the project definition's readers share.
using System;
using System.Xml;

namespace IPSxCore.Extensions
{
    public static class XmlReading
    {
        /// <summary>Hands each child element of the element the reader is on to onChild, as a reader of that child alone
        /// (positioned on it). The reader ends on the element's end tag, or stays on it when it is empty.</summary>
        public static void ForEachChild(XmlReader xml, Action<XmlReader> onChild)
        {
            if (xml.NodeType != XmlNodeType.Element) xml.MoveToContent();
            if (xml.IsEmptyElement) return;
            int depth = xml.Depth;
            while (xml.Read() && xml.Depth > depth)
            {
                if (xml.NodeType != XmlNodeType.Element || xml.Depth != depth + 1) continue;
                using (var child = xml.ReadSubtree())
                {
                    child.MoveToContent();
                    onChild(child);
                }
            }
        }

        /// <summary>The attribute as a bool; false where it is missing or no bool.</summary>
        public static bool GetBool(this XmlReader xml, string name)
        {
            bool value;
            return bool.TryParse(xml.GetAttribute(name), out value) && value;
        }

        public static bool Is(this XmlReader xml, params string[] names)
        {
            foreach (var n in names)
                if (string.Equals(xml.Name, n, StringComparison.InvariantCultureIgnoreCase)) return true;
            return false;
        }
    }
}
