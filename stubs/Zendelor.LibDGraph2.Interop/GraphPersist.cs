// Stand-in for the persistence of the capture engine's LibDGraph2 COM interop assembly: XML and binary, plain or zipped.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.IO.Compression;
using System.Text;
using System.Xml;

namespace Zendelor.LibDGraph2.Interop
{
    /// <summary>
    /// XML: one element per node (element name = node type, XML-encoded), node attributes as XML attributes,
    /// the value as text; value types other than plain strings carry dg:t (and references dg:ref).
    /// Binary: "DG2B", version byte, then the nodes depth-first.
    /// </summary>
    internal static class GraphPersist
    {
        private const string Ns = "urn:dgraph";
        private static readonly byte[] Magic = { (byte)'D', (byte)'G', (byte)'2', (byte)'B' };

        public static EPersistFormat Detect(byte[] buffer)
        {
            if (buffer == null || buffer.Length == 0) return EPersistFormat.pfUnknown;
            if (buffer.Length >= 2 && buffer[0] == (byte)'P' && buffer[1] == (byte)'K')
            {
                string name;
                return Detect(Unzip(buffer, out name)) | EPersistFormat.pfZippedBuffer;
            }
            if (IsBinary(buffer)) return EPersistFormat.pfBinary;
            return EPersistFormat.pfXML;
        }

        private static bool IsBinary(byte[] b)
        {
            return b.Length >= 4 && b[0] == Magic[0] && b[1] == Magic[1] && b[2] == Magic[2] && b[3] == Magic[3];
        }

        public static DNodeClass Read(byte[] buffer, EPersistFormat expected, DGraphClass graph)
        {
            if (buffer == null || buffer.Length == 0) throw new ArgumentException("Empty graph buffer.");
            if (buffer.Length >= 2 && buffer[0] == (byte)'P' && buffer[1] == (byte)'K')
            {
                string name;
                buffer = Unzip(buffer, out name);
            }
            if (IsBinary(buffer)) return ReadBinary(buffer, graph);
            if (expected == EPersistFormat.pfBinary) throw new InvalidDataException("Buffer holds no binary graph.");
            return ReadXml(buffer, graph);
        }

        // ---- zip ----
        public static byte[] Zip(byte[] content, string entryName)
        {
            using (var ms = new MemoryStream())
            {
                using (var zip = new ZipArchive(ms, ZipArchiveMode.Create, true))
                using (var s = zip.CreateEntry(Path.GetFileName(entryName)).Open())
                    s.Write(content, 0, content.Length);
                return ms.ToArray();
            }
        }

        public static byte[] Unzip(byte[] buffer, out string entryName)
        {
            using (var zip = new ZipArchive(new MemoryStream(buffer), ZipArchiveMode.Read))
            {
                foreach (var e in zip.Entries)
                {
                    if (e.FullName.EndsWith("/")) continue;
                    entryName = e.FullName;
                    using (var s = e.Open())
                    using (var ms = new MemoryStream())
                    {
                        s.CopyTo(ms);
                        return ms.ToArray();
                    }
                }
            }
            throw new InvalidDataException("The zip archive holds no graph.");
        }

        // ---- XML ----
        private static string TypeCode(EDatatypes t)
        {
            switch (t)
            {
                case EDatatypes.dgtInt: return "int";
                case EDatatypes.dgtFloat: return "float";
                case EDatatypes.dgtDouble: return "double";
                case EDatatypes.dgtChar: return "char";
                case EDatatypes.dgtString: return "string";
                case EDatatypes.dgtBool: return "bool";
                case EDatatypes.dgtNodeReference: return "ref";
                case EDatatypes.dgtBlob: return "blob";
                case EDatatypes.dgtDateTime: return "date";
                default: return "empty";
            }
        }

        private static EDatatypes ParseTypeCode(string s)
        {
            switch (s)
            {
                case "int": return EDatatypes.dgtInt;
                case "float": return EDatatypes.dgtFloat;
                case "double": return EDatatypes.dgtDouble;
                case "char": return EDatatypes.dgtChar;
                case "string": return EDatatypes.dgtString;
                case "bool": return EDatatypes.dgtBool;
                case "ref": return EDatatypes.dgtNodeReference;
                case "blob": return EDatatypes.dgtBlob;
                case "date": return EDatatypes.dgtDateTime;
                case "empty": return EDatatypes.dgtEmpty;
                default: throw new InvalidDataException("Unknown value type " + s);
            }
        }

        private static string ValueText(DNodeClass n)
        {
            var v = n.m_Value;
            switch (n.m_DataType)
            {
                case EDatatypes.dgtEmpty: return null;
                case EDatatypes.dgtString: return (string)v;
                case EDatatypes.dgtBlob: return Convert.ToBase64String((byte[])v);
                case EDatatypes.dgtBool: return (bool)v ? "1" : "0";
                case EDatatypes.dgtDouble: return ((double)v).ToString("R", CultureInfo.InvariantCulture);
                case EDatatypes.dgtDateTime: return ((double)v).ToString("R", CultureInfo.InvariantCulture);
                case EDatatypes.dgtFloat: return ((float)v).ToString("R", CultureInfo.InvariantCulture);
                case EDatatypes.dgtNodeReference: return IndexPath((DNodeClass)v);
                default: return Convert.ToString(v, CultureInfo.InvariantCulture);
            }
        }

        private static object ParseValue(EDatatypes t, string s)
        {
            switch (t)
            {
                case EDatatypes.dgtString: return s;
                case EDatatypes.dgtInt: return int.Parse(s, CultureInfo.InvariantCulture);
                case EDatatypes.dgtFloat: return float.Parse(s, CultureInfo.InvariantCulture);
                case EDatatypes.dgtDouble:
                case EDatatypes.dgtDateTime: return double.Parse(s, CultureInfo.InvariantCulture);
                case EDatatypes.dgtChar: return sbyte.Parse(s, CultureInfo.InvariantCulture);
                case EDatatypes.dgtBool: return s == "1" || string.Equals(s, "true", StringComparison.OrdinalIgnoreCase);
                case EDatatypes.dgtBlob: return Convert.FromBase64String(s);
                default: return null;
            }
        }

        /// <summary>Child positions from the root, e.g. "0/3/1" ("" for the root).</summary>
        private static string IndexPath(DNodeClass n)
        {
            var parts = new List<string>();
            for (; n.m_Parent != null; n = n.m_Parent) parts.Add(n.Index.ToString(CultureInfo.InvariantCulture));
            parts.Reverse();
            return string.Join("/", parts);
        }

        private static DNodeClass ResolveIndexPath(DNodeClass root, string path)
        {
            var n = root;
            if (path.Length > 0)
                foreach (var p in path.Split('/')) n = n.m_Children[int.Parse(p, CultureInfo.InvariantCulture)];
            return n;
        }

        public static byte[] WriteXml(DNodeClass root, bool formatted, bool header, bool writeTypes)
        {
            var settings = new XmlWriterSettings
            {
                Encoding = new UTF8Encoding(false),
                Indent = formatted,
                OmitXmlDeclaration = !header,
                NewLineHandling = NewLineHandling.Entitize,
            };
            using (var ms = new MemoryStream())
            {
                using (var w = XmlWriter.Create(ms, settings))
                {
                    w.WriteStartDocument();
                    WriteNode(w, root, true, writeTypes);
                    w.WriteEndDocument();
                }
                return ms.ToArray();
            }
        }

        private static void WriteNode(XmlWriter w, DNodeClass n, bool isRoot, bool writeTypes)
        {
            w.WriteStartElement(XmlConvert.EncodeLocalName(n.m_Type.Length == 0 ? "_" : n.m_Type));
            if (isRoot) w.WriteAttributeString("xmlns", "dg", null, Ns);
            if (n.m_Type.Length == 0) w.WriteAttributeString("dg", "empty", Ns, "1");
            foreach (var a in n.m_Attributes)
                w.WriteAttributeString(XmlConvert.EncodeLocalName(a.Key), a.Value);
            var text = ValueText(n);
            // plain strings with visible content need no type mark, all others do
            bool mark = n.m_DataType != EDatatypes.dgtEmpty && (writeTypes || n.m_DataType != EDatatypes.dgtString || text.Trim().Length == 0 || text.Trim() != text);
            if (mark) w.WriteAttributeString("dg", "t", Ns, TypeCode(n.m_DataType));
            if (text != null && text.Length > 0)
            {
                if (n.m_Children.Count > 0 || mark) w.WriteAttributeString("dg", "v", Ns, text);
                else w.WriteString(text);
            }
            foreach (var c in n.m_Children) WriteNode(w, c, false, writeTypes);
            w.WriteEndElement();
        }

        public static DNodeClass ReadXml(byte[] buffer, DGraphClass graph)
        {
            var doc = new XmlDocument { PreserveWhitespace = true };
            using (var ms = new MemoryStream(buffer)) doc.Load(ms);
            var refs = new List<KeyValuePair<DNodeClass, string>>();
            var root = ReadElement(doc.DocumentElement, graph, null, refs);
            foreach (var r in refs) r.Key.SetValue(EDatatypes.dgtNodeReference, ResolveIndexPath(root, r.Value));
            return root;
        }

        private static DNodeClass ReadElement(XmlElement e, DGraphClass graph, DNodeClass parent, List<KeyValuePair<DNodeClass, string>> refs)
        {
            var n = new DNodeClass(graph, XmlConvert.DecodeName(e.LocalName)) { m_Parent = parent };
            string type = null, value = null;
            foreach (XmlAttribute a in e.Attributes)
            {
                if (a.NamespaceURI == Ns)
                {
                    if (a.LocalName == "t") type = a.Value;
                    else if (a.LocalName == "v") value = a.Value;
                    else if (a.LocalName == "empty") n.m_Type = "";
                    continue;
                }
                if (a.Prefix == "xmlns" || a.Name == "xmlns") continue;
                n.m_Attributes.Add(new KeyValuePair<string, string>(XmlConvert.DecodeName(a.Name), a.Value));
            }
            var text = new StringBuilder();
            bool hasElements = false;
            foreach (XmlNode c in e.ChildNodes)
            {
                if (c is XmlElement ce) { hasElements = true; n.m_Children.Add(ReadElement(ce, graph, n, refs)); }
                else if (c.NodeType == XmlNodeType.Text || c.NodeType == XmlNodeType.CDATA || c.NodeType == XmlNodeType.SignificantWhitespace || c.NodeType == XmlNodeType.Whitespace) text.Append(c.Value);
            }
            if (value == null && (!hasElements || text.ToString().Trim().Length > 0) && text.Length > 0) value = hasElements ? text.ToString().Trim() : text.ToString();
            var dt = type == null ? (value == null ? EDatatypes.dgtEmpty : EDatatypes.dgtString) : ParseTypeCode(type);
            if (dt == EDatatypes.dgtNodeReference) refs.Add(new KeyValuePair<DNodeClass, string>(n, value ?? ""));
            else if (dt != EDatatypes.dgtEmpty) n.SetValue(dt, ParseValue(dt, value ?? ""));
            return n;
        }

        // ---- binary ----
        public static byte[] WriteBinary(DNodeClass root)
        {
            using (var ms = new MemoryStream())
            {
                using (var w = new BinaryWriter(ms, Encoding.UTF8, true))
                {
                    w.Write(Magic);
                    w.Write((byte)1);
                    WriteBinaryNode(w, root);
                }
                return ms.ToArray();
            }
        }

        private static void WriteBinaryNode(BinaryWriter w, DNodeClass n)
        {
            w.Write(n.m_Type);
            w.Write(n.m_Attributes.Count);
            foreach (var a in n.m_Attributes) { w.Write(a.Key); w.Write(a.Value ?? ""); }
            w.Write((byte)n.m_DataType);
            switch (n.m_DataType)
            {
                case EDatatypes.dgtInt: w.Write((int)n.m_Value); break;
                case EDatatypes.dgtFloat: w.Write((float)n.m_Value); break;
                case EDatatypes.dgtDouble:
                case EDatatypes.dgtDateTime: w.Write((double)n.m_Value); break;
                case EDatatypes.dgtChar: w.Write((sbyte)n.m_Value); break;
                case EDatatypes.dgtString: w.Write((string)n.m_Value); break;
                case EDatatypes.dgtBool: w.Write((bool)n.m_Value); break;
                case EDatatypes.dgtBlob: var b = (byte[])n.m_Value; w.Write(b.Length); w.Write(b); break;
                case EDatatypes.dgtNodeReference: w.Write(IndexPath((DNodeClass)n.m_Value)); break;
            }
            w.Write(n.m_Children.Count);
            foreach (var c in n.m_Children) WriteBinaryNode(w, c);
        }

        public static DNodeClass ReadBinary(byte[] buffer, DGraphClass graph)
        {
            using (var r = new BinaryReader(new MemoryStream(buffer), Encoding.UTF8))
            {
                r.ReadBytes(4);
                int version = r.ReadByte();
                if (version != 1) throw new InvalidDataException("Unknown binary graph version " + version);
                var refs = new List<KeyValuePair<DNodeClass, string>>();
                var root = ReadBinaryNode(r, graph, null, refs);
                foreach (var x in refs) x.Key.SetValue(EDatatypes.dgtNodeReference, ResolveIndexPath(root, x.Value));
                return root;
            }
        }

        private static DNodeClass ReadBinaryNode(BinaryReader r, DGraphClass graph, DNodeClass parent, List<KeyValuePair<DNodeClass, string>> refs)
        {
            var n = new DNodeClass(graph, r.ReadString()) { m_Parent = parent };
            int ac = r.ReadInt32();
            for (int i = 0; i < ac; i++) n.m_Attributes.Add(new KeyValuePair<string, string>(r.ReadString(), r.ReadString()));
            var dt = (EDatatypes)r.ReadByte();
            switch (dt)
            {
                case EDatatypes.dgtInt: n.SetValue(dt, r.ReadInt32()); break;
                case EDatatypes.dgtFloat: n.SetValue(dt, r.ReadSingle()); break;
                case EDatatypes.dgtDouble:
                case EDatatypes.dgtDateTime: n.SetValue(dt, r.ReadDouble()); break;
                case EDatatypes.dgtChar: n.SetValue(dt, r.ReadSByte()); break;
                case EDatatypes.dgtString: n.SetValue(dt, r.ReadString()); break;
                case EDatatypes.dgtBool: n.SetValue(dt, r.ReadBoolean()); break;
                case EDatatypes.dgtBlob: n.SetValue(dt, r.ReadBytes(r.ReadInt32())); break;
                case EDatatypes.dgtNodeReference: refs.Add(new KeyValuePair<DNodeClass, string>(n, r.ReadString())); break;
            }
            int cc = r.ReadInt32();
            for (int i = 0; i < cc; i++) n.m_Children.Add(ReadBinaryNode(r, graph, n, refs));
            return n;
        }
    }
}
