// Stand-in for the node class of the capture engine's LibDGraph2 COM interop assembly: holds its data in memory.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Runtime.InteropServices;
using System.Text;

namespace Zendelor.LibDGraph2.Interop
{
    [ProgId("LibDGraph2.DNode"), ClassInterface(ClassInterfaceType.None), System.ComponentModel.TypeDescriptionProvider(typeof(GraphClassNames))]
    public class DNodeClass : DNode, IDNode
    {
        internal string m_Type;
        internal DNodeClass m_Parent;
        internal DGraphClass m_Graph;
        internal readonly List<DNodeClass> m_Children = new List<DNodeClass>();
        internal readonly List<KeyValuePair<string, string>> m_Attributes = new List<KeyValuePair<string, string>>();
        internal EDatatypes m_DataType = EDatatypes.dgtEmpty;
        internal object m_Value;

        public DNodeClass() : this(null, "Node") { }

        internal DNodeClass(DGraphClass graph, string type)
        {
            m_Graph = graph;
            m_Type = type ?? "";
        }

        public string Type { get { return m_Type; } set { m_Type = value ?? ""; } }
        public string Name { get { return m_Type; } set { Type = value; } }
        public int Index { get { return m_Parent == null ? 0 : m_Parent.m_Children.IndexOf(this); } }
        public DNode Parent { get { return m_Parent; } }
        public DGraph Graph { get { return m_Graph; } }
        public DNodeCollection Children { get { return new DNodeCollectionClass(m_Children); } }
        public int AttributeCount { get { return m_Attributes.Count; } }
        public AttributeIndexer Attribute { get { return new AttributeIndexer(this); } }
        public string DataType { get { return m_DataType.ToString().Substring(3); } }
        public EDatatypes DataTypeEnum { get { return m_DataType; } }

        public IEnumerator GetEnumerator() { return Children.GetEnumerator(); }

        // ---- attributes ----
        private int FindAttribute(string name)
        {
            for (int i = 0; i < m_Attributes.Count; i++)
                if (string.Equals(m_Attributes[i].Key, name, StringComparison.Ordinal)) return i;
            return -1;
        }

        public string this[string sAttributeName] { get { return get_Attribute(sAttributeName); } set { set_Attribute(sAttributeName, value); } }

        public string get_Attribute(string sAttributeName)
        {
            int i = FindAttribute(sAttributeName);
            return i < 0 ? "" : m_Attributes[i].Value;
        }

        internal bool HasAttribute(string name) { return FindAttribute(name) >= 0; }

        public void set_Attribute(string sAttributeName, string value)
        {
            if (sAttributeName == null) throw new ArgumentNullException("sAttributeName");
            int i = FindAttribute(sAttributeName);
            var kv = new KeyValuePair<string, string>(sAttributeName, value ?? "");
            if (i < 0) m_Attributes.Add(kv); else m_Attributes[i] = kv;
        }

        public void GetAttributeByIndex(int Index, ref object vAttributeName, ref object vAttributeValue)
        {
            vAttributeName = m_Attributes[Index].Key;
            vAttributeValue = m_Attributes[Index].Value;
        }

        public void RemoveAttribute(string sName)
        {
            int i = FindAttribute(sName);
            if (i >= 0) m_Attributes.RemoveAt(i);
        }

        public void RemoveAllAttributes() { m_Attributes.Clear(); }

        // ---- structure ----
        internal DNodeClass AddChild(string type, int index = -1)
        {
            var child = new DNodeClass(m_Graph, type) { m_Parent = this };
            if (index < 0 || index > m_Children.Count) m_Children.Add(child); else m_Children.Insert(index, child);
            return child;
        }

        public DNode CreateChild(string sType, bool realloc_existing = false)
        {
            if (realloc_existing)
                foreach (var c in m_Children)
                    if (c.m_Type == sType) return c;
            return AddChild(sType);
        }

        public DNode CreateChild(string sType, object realloc_existing)
        {
            bool realloc = realloc_existing != null && !(realloc_existing is System.Reflection.Missing) && Convert.ToBoolean(realloc_existing, CultureInfo.InvariantCulture);
            return CreateChild(sType, realloc);
        }

        public DNode CreateDescendant(string sPath) { return NodePath.Create(this, sPath); }

        public void CreateReference(string sType, DNode pNode)
        {
            AddChild(sType).SetValueReference(pNode);
        }

        public DNode GetDescendant(string sNodePath)
        {
            var list = NodePath.Find(this, sNodePath, true);
            return list.Count == 0 ? null : list[0];
        }

        public DNodeCollection GetDescendants(string sPath) { return new DNodeCollectionClass(NodePath.Find(this, sPath, false)); }

        public DNodeCollection GetChildrenOfType(string sType)
        {
            return new DNodeCollectionClass(m_Children.FindAll(c => c.m_Type == sType));
        }

        public bool HasChildren() { return m_Children.Count > 0; }

        public string GetAbsolutePath()
        {
            var parts = new List<string>();
            for (var n = this; n != null; n = n.m_Parent)
            {
                if (n.m_Parent == null) { parts.Add(n.m_Type); break; }
                int nth = 0;
                foreach (var s in n.m_Parent.m_Children) { if (s == n) break; if (s.m_Type == n.m_Type) nth++; }
                parts.Add(n.m_Type + "[" + nth + "]");
            }
            parts.Reverse();
            return "/" + string.Join("/", parts);
        }

        public DGraph CloneSubGraph()
        {
            var g = new DGraphClass();
            var copy = DeepCopy(g, null, new Dictionary<DNodeClass, DNodeClass>());
            g.SetRoot(copy);
            return g;
        }

        /// <summary>Copies this node and its descendants; references inside the copied part point into the copy.</summary>
        internal DNodeClass DeepCopy(DGraphClass graph, DNodeClass parent, Dictionary<DNodeClass, DNodeClass> map)
        {
            var root = CopyTree(graph, parent, map);
            foreach (var kv in map)
                if (kv.Value.m_DataType == EDatatypes.dgtNodeReference && kv.Value.m_Value is DNodeClass target && map.TryGetValue(target, out var mapped))
                    kv.Value.m_Value = mapped;
            return root;
        }

        private DNodeClass CopyTree(DGraphClass graph, DNodeClass parent, Dictionary<DNodeClass, DNodeClass> map)
        {
            var n = new DNodeClass(graph, m_Type) { m_Parent = parent, m_DataType = m_DataType, m_Value = m_Value is byte[] b ? (byte[])b.Clone() : m_Value };
            n.m_Attributes.AddRange(m_Attributes);
            map[this] = n;
            foreach (var c in m_Children) n.m_Children.Add(c.CopyTree(graph, n, map));
            return n;
        }

        internal void SetGraph(DGraphClass g)
        {
            m_Graph = g;
            foreach (var c in m_Children) c.SetGraph(g);
        }

        public void MergeDescendants(DGraph pGraph)
        {
            if (pGraph == null) return;
            MergeFrom((DNodeClass)pGraph.Root);
        }

        /// <summary>Merges the children of source into this node: a child of the same type and rank among its type is merged, others are appended as copies.</summary>
        internal void MergeFrom(DNodeClass source)
        {
            foreach (var a in source.m_Attributes) set_Attribute(a.Key, a.Value);
            if (source.m_DataType != EDatatypes.dgtEmpty) { m_DataType = source.m_DataType; m_Value = source.m_Value is byte[] b ? (byte[])b.Clone() : source.m_Value; }
            var seen = new Dictionary<string, int>();
            foreach (var sc in source.m_Children)
            {
                seen.TryGetValue(sc.m_Type, out int nth);
                seen[sc.m_Type] = nth + 1;
                DNodeClass match = null;
                int k = 0;
                foreach (var tc in m_Children)
                    if (tc.m_Type == sc.m_Type && k++ == nth) { match = tc; break; }
                if (match != null) match.MergeFrom(sc);
                else m_Children.Add(sc.DeepCopy(m_Graph, this, new Dictionary<DNodeClass, DNodeClass>()));
            }
        }

        public void RemoveAllChildren()
        {
            foreach (var c in m_Children) c.m_Parent = null;
            m_Children.Clear();
        }

        public void RemoveDescendant(string sPath)
        {
            var n = GetDescendant(sPath) as DNodeClass;
            if (n != null) n.RemoveFromGraph();
        }

        public int RemoveDescendants(string sPath, bool compress = false)
        {
            var list = NodePath.Find(this, sPath, false);
            foreach (var n in list) n.RemoveFromGraph();
            return list.Count;
        }

        public void RemoveFromGraph(bool compress = false)
        {
            if (m_Parent != null) { m_Parent.m_Children.Remove(this); m_Parent = null; }
        }

        // ---- value ----
        public object Value
        {
            get
            {
                switch (m_DataType)
                {
                    case EDatatypes.dgtDateTime: return DateTime.FromOADate((double)m_Value);
                    case EDatatypes.dgtEmpty: return null;
                    default: return m_Value;
                }
            }
            set
            {
                if (value == null || value is DBNull) { ClearValue(); return; }
                if (value is string s) SetValueString(s);
                else if (value is bool bo) SetValueBool(bo);
                else if (value is int || value is short || value is byte || value is ushort) SetValueInt(Convert.ToInt32(value));
                else if (value is long || value is uint) SetValueDouble(Convert.ToDouble(value));
                else if (value is double d) SetValueDouble(d);
                else if (value is float f) SetValueFloat(f);
                else if (value is decimal m) SetValueDouble((double)m);
                else if (value is sbyte sb) SetValueChar(sb);
                else if (value is char ch) SetValueString(ch.ToString());
                else if (value is DateTime dt) SetValueDateTime(dt.ToOADate());
                else if (value is byte[] bl) SetValueBlob(ref bl);
                else if (value is DNode dn) SetValueReference(dn);
                else SetValueString(Convert.ToString(value, CultureInfo.InvariantCulture));
            }
        }

        public void ClearValue() { m_DataType = EDatatypes.dgtEmpty; m_Value = null; }

        internal void SetValue(EDatatypes type, object value) { m_DataType = type; m_Value = value; }

        public string GetValueString()
        {
            switch (m_DataType)
            {
                case EDatatypes.dgtEmpty: return "";
                case EDatatypes.dgtString: return (string)m_Value;
                case EDatatypes.dgtBlob: return Encoding.Unicode.GetString((byte[])m_Value);
                case EDatatypes.dgtDateTime: return DateTime.FromOADate((double)m_Value).ToString(CultureInfo.InvariantCulture);
                case EDatatypes.dgtNodeReference: return ((DNodeClass)m_Value).GetAbsolutePath();
                default: return Convert.ToString(m_Value, CultureInfo.InvariantCulture);
            }
        }

        private object Scalar()
        {
            if (m_DataType == EDatatypes.dgtEmpty) return 0;
            if (m_DataType == EDatatypes.dgtBlob || m_DataType == EDatatypes.dgtNodeReference) throw new InvalidCastException("Node value of type " + DataType + " is no scalar.");
            if (m_DataType == EDatatypes.dgtString) { var s = ((string)m_Value).Trim(); return s.Length == 0 ? (object)0 : s; }
            return m_Value;
        }

        public int GetValueInt()
        {
            var v = Scalar();
            if (v is string s && double.TryParse(s, NumberStyles.Float, CultureInfo.InvariantCulture, out var d) && d == Math.Floor(d)) return checked((int)d);
            if (v is string bs && bool.TryParse(bs, out var b)) return b ? -1 : 0;
            return Convert.ToInt32(v, CultureInfo.InvariantCulture);
        }

        public double GetValueDouble() { return Convert.ToDouble(Scalar(), CultureInfo.InvariantCulture); }
        public float GetValueFloat() { return Convert.ToSingle(Scalar(), CultureInfo.InvariantCulture); }

        public bool GetValueBool()
        {
            var v = Scalar();
            if (v is string s)
            {
                if (bool.TryParse(s, out var b)) return b;
                return double.Parse(s, CultureInfo.InvariantCulture) != 0;
            }
            return Convert.ToBoolean(v, CultureInfo.InvariantCulture);
        }

        public sbyte GetValueChar()
        {
            var v = Scalar();
            if (v is string s) return s.Length == 1 && !char.IsDigit(s[0]) ? (sbyte)s[0] : sbyte.Parse(s, CultureInfo.InvariantCulture);
            return Convert.ToSByte(v, CultureInfo.InvariantCulture);
        }

        public byte[] GetValueBlob()
        {
            switch (m_DataType)
            {
                case EDatatypes.dgtEmpty: return new byte[0];
                case EDatatypes.dgtBlob: return (byte[])((byte[])m_Value).Clone();
                case EDatatypes.dgtString: return Encoding.Unicode.GetBytes((string)m_Value);
                default: throw new InvalidCastException("Node value of type " + DataType + " is no blob.");
            }
        }

        public double GetValueDateTime()
        {
            if (m_DataType == EDatatypes.dgtString) return DateTime.Parse((string)m_Value, CultureInfo.InvariantCulture).ToOADate();
            return Convert.ToDouble(Scalar(), CultureInfo.InvariantCulture);
        }

        public DNode GetValueReference() { return m_DataType == EDatatypes.dgtNodeReference ? (DNode)m_Value : null; }

        public void SetValueString(string Value) { SetValue(EDatatypes.dgtString, Value ?? ""); }
        public void SetValueInt(int Value) { SetValue(EDatatypes.dgtInt, Value); }
        public void SetValueDouble(double Value) { SetValue(EDatatypes.dgtDouble, Value); }
        public void SetValueFloat(float Value) { SetValue(EDatatypes.dgtFloat, Value); }
        public void SetValueBool(bool Value) { SetValue(EDatatypes.dgtBool, Value); }
        public void SetValueChar(sbyte Value) { SetValue(EDatatypes.dgtChar, Value); }
        public void SetValueBlob(ref byte[] blobBuffer) { SetValue(EDatatypes.dgtBlob, blobBuffer == null ? new byte[0] : (byte[])blobBuffer.Clone()); }
        public void SetValueDateTime(double Value) { SetValue(EDatatypes.dgtDateTime, Value); }
        public void SetValueReference(DNode pNode)
        {
            if (pNode == null) ClearValue(); else SetValue(EDatatypes.dgtNodeReference, (DNodeClass)pNode);
        }
    }

    [ProgId("LibDGraph2.DNodeCollection"), ClassInterface(ClassInterfaceType.None)]
    public class DNodeCollectionClass : DNodeCollection, IDNodeCollection
    {
        private readonly List<DNodeClass> m_Nodes;

        public DNodeCollectionClass() : this(new List<DNodeClass>()) { }
        internal DNodeCollectionClass(List<DNodeClass> nodes) { m_Nodes = new List<DNodeClass>(nodes); }

        public int Count { get { return m_Nodes.Count; } }
        public DNode this[int Index] { get { return m_Nodes[Index]; } }
        public IEnumerator GetEnumerator() { return m_Nodes.GetEnumerator(); }
        public DIterator Iterator { get { return new DIteratorClass(m_Nodes); } }
    }

    /// <summary>Walks a node list: CurrentNode is null after the last node.</summary>
    [ProgId("LibDGraph2.DIterator"), ClassInterface(ClassInterfaceType.None)]
    public class DIteratorClass : DIterator, IDIterator
    {
        private readonly List<DNodeClass> m_Nodes;
        private int m_Pos;

        public DIteratorClass() : this(new List<DNodeClass>()) { }
        internal DIteratorClass(List<DNodeClass> nodes) { m_Nodes = nodes; }

        public DNode CurrentNode { get { return m_Pos < m_Nodes.Count ? m_Nodes[m_Pos] : null; } }
        public void Next() { if (m_Pos < m_Nodes.Count) m_Pos++; }
        public void Reset() { m_Pos = 0; }
    }
}
