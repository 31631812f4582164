// Stand-in for the object store of the capture engine's DCID COM interop assembly: every configuration object is a view over a node of the CID's graph.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Runtime.CompilerServices;
using Zendelor.LibDGraph2.Interop;

namespace Zendelor.DCID.Interop
{
    /// <summary>
    /// Base of all configuration objects. A property is a child node of the object's node
    /// (scalar: the node's value; object: the node itself; list: its children); a keyed property
    /// (get_X(key)/set_X(key, v)) is a child "X" with one "KEY" node per key.
    /// </summary>
    public abstract partial class CidObject : IEnumerable
    {
        private static readonly Dictionary<Type, Func<DNodeClass, CidObject>> s_Factories = new Dictionary<Type, Func<DNodeClass, CidObject>>();
        private static readonly ConditionalWeakTable<DNodeClass, CidObject> s_Views = new ConditionalWeakTable<DNodeClass, CidObject>();

        internal DNodeClass Node;

        protected CidObject()
        {
            var g = new DGraphClass();
            Node = (DNodeClass)g.Root;
            Node.Type = GetType().Name;
            s_Views.Add(Node, this);
        }

        internal protected CidObject(DNodeClass node)
        {
            Node = node;
        }

        private static void Register(Type t, Func<DNodeClass, CidObject> f) { s_Factories[t] = f; }

        internal static object Wrap(Type t, DNodeClass node)
        {
            if (node == null) return null;
            CidObject o;
            if (s_Views.TryGetValue(node, out o) && t.IsInstanceOfType(o)) return o;
            Func<DNodeClass, CidObject> f;
            if (!s_Factories.TryGetValue(t, out f)) throw new InvalidCastException("No configuration class for " + t.Name);
            o = f(node);
            s_Views.Remove(node);
            s_Views.Add(node, o);
            return o;
        }

        internal static T Wrap<T>(DNodeClass node) { return (T)Wrap(typeof(T), node); }

        internal static bool IsObjectType(Type t)
        {
            return t.IsInterface && t.Namespace == typeof(CidObject).Namespace;
        }

        /// <summary>The CID this object belongs to (the object at the top of its graph).</summary>
        internal CID Cid
        {
            get
            {
                var n = Node;
                while (n.m_Parent != null) n = n.m_Parent;
                CidObject o;
                return s_Views.TryGetValue(n, out o) ? o as CID : null;
            }
        }

        internal DNodeClass Child(string name, bool create) { return ChildOf(Node, name, create); }

        internal static DNodeClass ChildOf(DNodeClass node, string name, bool create)
        {
            foreach (var c in node.m_Children) if (c.m_Type == name) return c;
            return create ? node.AddChild(name) : null;
        }

        internal bool Has(string name) { return Child(name, false) != null; }

        // ---- values ----
        internal T Get<T>(string name) { return (T)Read(typeof(T), Child(name, IsObjectType(typeof(T)))); }

        internal void Set<T>(string name, T value) { Write(Child(name, true), typeof(T), value); }

        internal static object Read(Type t, DNodeClass n)
        {
            if (IsObjectType(t)) return Wrap(t, n);
            if (n == null || n.m_DataType == EDatatypes.dgtEmpty && !n.HasChildren())
            {
                if (t == typeof(string)) return "";
                if (t.IsArray) return Array.CreateInstance(t.GetElementType(), 0);
                return t.IsValueType ? Activator.CreateInstance(t) : null;
            }
            if (t == typeof(string)) return n.GetValueString();
            if (t == typeof(int)) return n.GetValueInt();
            if (t == typeof(bool)) return n.GetValueBool();
            if (t == typeof(double)) return n.GetValueDouble();
            if (t == typeof(float)) return n.GetValueFloat();
            if (t == typeof(short)) return (short)n.GetValueInt();
            if (t == typeof(byte)) return (byte)n.GetValueInt();
            if (t == typeof(long)) return (long)n.GetValueDouble();
            if (t == typeof(decimal)) return (decimal)n.GetValueDouble();
            if (t == typeof(DateTime)) return DateTime.FromOADate(n.GetValueDateTime());
            if (t == typeof(byte[])) return n.GetValueBlob();
            if (t.IsEnum) return Enum.ToObject(t, n.GetValueInt());
            if (t == typeof(DGraph) || t == typeof(IDGraph)) return ReadGraph(n);
            if (t == typeof(TRange))
                return new TRange { Min = (double)Read(typeof(double), ChildOf(n, "Min", false)), Max = (double)Read(typeof(double), ChildOf(n, "Max", false)) };
            if (t.IsArray || (t == typeof(object) && n.HasAttribute("array")))
            {
                var et = t.IsArray ? t.GetElementType() : typeof(object);
                var a = Array.CreateInstance(et, n.m_Children.Count);
                for (int i = 0; i < a.Length; i++) a.SetValue(Read(et, n.m_Children[i]), i);
                return a;
            }
            if (n.HasAttribute("graph")) return ReadGraph(n);
            return n.Value;
        }

        internal static void Write(DNodeClass n, Type t, object value)
        {
            n.RemoveAllChildren();
            n.RemoveAllAttributes();
            n.ClearValue();
            if (value == null) return;
            var v = value as CidObject;
            if (v != null)
            {
                // an object assigned to a property is copied into this configuration
                var copy = v.Node.DeepCopy(n.m_Graph, n, new Dictionary<DNodeClass, DNodeClass>());
                n.m_Children.AddRange(copy.m_Children);
                foreach (var c in copy.m_Children) c.m_Parent = n;
                n.m_Attributes.AddRange(copy.m_Attributes);
                n.SetValue(copy.m_DataType, copy.m_Value);
                return;
            }
            if (value is IDGraph) { WriteGraph(n, (IDGraph)value); return; }
            if (value is TRange)
            {
                var r = (TRange)value;
                n.AddChild("Min").SetValueDouble(r.Min);
                n.AddChild("Max").SetValueDouble(r.Max);
                return;
            }
            if (value is Enum) { n.SetValueInt(Convert.ToInt32(value, CultureInfo.InvariantCulture)); return; }
            if (value is Array && !(value is byte[]))
            {
                n.set_Attribute("array", "1");
                foreach (var e in (Array)value) Write(n.AddChild("V"), e == null ? typeof(object) : e.GetType(), e);
                return;
            }
            n.Value = value;
        }

        private static DGraph ReadGraph(DNodeClass n)
        {
            if (n == null || !n.HasAttribute("graph")) return null;
            var g = new DGraphClass();
            if (n.m_Children.Count > 0) g.SetRoot(n.m_Children[0].DeepCopy(g, null, new Dictionary<DNodeClass, DNodeClass>()));
            return g;
        }

        private static void WriteGraph(DNodeClass n, IDGraph g)
        {
            n.set_Attribute("graph", "1");
            var root = (DNodeClass)g.Root;
            var copy = root.DeepCopy(n.m_Graph, n, new Dictionary<DNodeClass, DNodeClass>());
            n.m_Children.Add(copy);
        }

        // ---- keyed properties ----
        internal DNodeClass KeyNode(string name, object key, bool create)
        {
            var holder = Child(name, create);
            if (holder == null) return null;
            var k = Convert.ToString(key, CultureInfo.InvariantCulture) ?? "";
            foreach (var c in holder.m_Children) if (c.get_Attribute("KEY") == k) return c;
            if (!create) return null;
            var kn = holder.AddChild("KEY");
            kn.set_Attribute("KEY", k);
            return kn;
        }

        internal T GetKeyed<T>(string name, object key)
        {
            var n = KeyNode(name, key, IsObjectType(typeof(T)));
            if (n == null && (typeof(T) == typeof(DGraph) || typeof(T) == typeof(IDGraph) || typeof(T) == typeof(object))) return default(T);
            return (T)Read(typeof(T), n);
        }

        internal void SetKeyed<T>(string name, object key, T value)
        {
            if (value == null && !typeof(T).IsValueType)
            {
                var n = KeyNode(name, key, false);
                if (n != null) n.RemoveFromGraph();
                return;
            }
            var kn = KeyNode(name, key, true);
            var k = kn.get_Attribute("KEY");
            Write(kn, typeof(T), value);
            kn.set_Attribute("KEY", k);
        }

        /// <summary>Keys of a keyed property, in the order they were first set.</summary>
        internal string[] Keys(string name)
        {
            var holder = Child(name, false);
            var list = new List<string>();
            if (holder != null) foreach (var c in holder.m_Children) list.Add(c.get_Attribute("KEY"));
            return list.ToArray();
        }

        // ---- lists of objects held in a property ----
        internal List<T> Items<T>(string name)
        {
            var list = new List<T>();
            var holder = Child(name, false);
            if (holder != null) foreach (var c in holder.m_Children) list.Add(Wrap<T>(c));
            return list;
        }

        public virtual IEnumerator GetEnumerator() { return Node.m_Children.GetEnumerator(); }

        // ---- links to named items of the CID ----
        internal static DNodeClass FindItem(object collection, string name)
        {
            var c = collection as CidObject;
            if (c == null || string.IsNullOrEmpty(name)) return null;
            foreach (var n in c.Node.m_Children)
                if (n.m_Type == "ITEM" && string.Equals(CidCollection<object>.NameOf(n), name, StringComparison.OrdinalIgnoreCase)) return n;
            return null;
        }

        /// <summary>The item that the name stored in keyProp names, looked up in a collection of the CID.</summary>
        internal T LinkGet<T>(string keyProp, Func<ICID, object> collection)
        {
            var cid = Cid;
            if (cid == null) return default(T);
            var n = FindItem(collection(cid), Get<string>(keyProp));
            return n == null ? default(T) : Wrap<T>(n);
        }

        internal void LinkSet(string keyProp, object value)
        {
            var o = value as CidObject;
            Set(keyProp, o == null ? "" : CidCollection<object>.NameOf(o.Node) ?? "");
        }

        // ---- common operations ----
        /// <summary>Renames the object; inside a collection the new name must be free.</summary>
        internal void RenameTo(string newName)
        {
            if (string.IsNullOrEmpty(newName)) throw new ArgumentException("The name must not be empty.");
            var p = Node.m_Parent;
            if (p != null && Node.m_Type == "ITEM")
                foreach (var c in p.m_Children)
                    if (c != Node && c.m_Type == "ITEM" && string.Equals(CidCollection<object>.NameOf(c), newName, StringComparison.OrdinalIgnoreCase))
                        throw new ArgumentException("An item named " + newName + " exists already.");
            Set("Name", newName);
        }

        /// <summary>Clears all data but the name.</summary>
        internal void ClearData()
        {
            var name = Has("Name") ? Get<string>("Name") : null;
            Node.RemoveAllChildren();
            Node.RemoveAllAttributes();
            Node.ClearValue();
            if (name != null) Set("Name", name);
        }

        /// <summary>Takes over all data of another object of the same kind, keeping the own name.</summary>
        internal void AssignFrom(object other)
        {
            var src = other as CidObject;
            if (src == null) throw new ArgumentNullException("other");
            var name = Has("Name") ? Get<string>("Name") : null;
            Node.RemoveAllChildren();
            var copy = src.Node.DeepCopy(Node.m_Graph, Node, new Dictionary<DNodeClass, DNodeClass>());
            foreach (var c in copy.m_Children) { c.m_Parent = Node; Node.m_Children.Add(c); }
            Node.RemoveAllAttributes();
            Node.m_Attributes.AddRange(copy.m_Attributes);
            if (name != null) Set("Name", name);
        }

        /// <summary>A detached copy of this object.</summary>
        internal object CopyObject()
        {
            var g = new DGraphClass();
            var copy = Node.DeepCopy(g, null, new Dictionary<DNodeClass, DNodeClass>());
            g.SetRoot(copy);
            var o = (CidObject)Activator.CreateInstance(GetType(), true);
            o.Node = copy;
            return o;
        }

        public override string ToString() { return Node.m_Type; }
    }

    /// <summary>A collection of configuration objects of one kind, addressed by name or by position (from 0).</summary>
    public abstract class CidCollection<T> : CidObject
    {
        protected CidCollection() { }
        internal protected CidCollection(DNodeClass node) : base(node) { }

        internal List<DNodeClass> ItemNodes { get { return Node.m_Children.FindAll(c => c.m_Type == "ITEM"); } }

        internal static string NameOf(DNodeClass n)
        {
            foreach (var c in n.m_Children) if (c.m_Type == "Name") return c.GetValueString();
            return null;
        }

        internal DNodeClass Find(object index)
        {
            var items = ItemNodes;
            if (index is string s)
            {
                foreach (var n in items) if (string.Equals(NameOf(n), s, StringComparison.OrdinalIgnoreCase)) return n;
                return null;
            }
            if (index is CidObject o) return items.Contains(o.Node) ? o.Node : null;
            int i = Convert.ToInt32(index, CultureInfo.InvariantCulture);
            return i >= 0 && i < items.Count ? items[i] : null;
        }

        public int Count { get { return ItemNodes.Count; } }

        internal T ItemAt(object index)
        {
            var n = Find(index);
            return n == null ? default(T) : Wrap<T>(n);
        }

        internal bool Exists(object index) { return Find(index) != null; }

        /// <summary>Adds a new item; the named arguments become the item's properties.</summary>
        internal T NewItem(string name, params object[] namesAndValues)
        {
            if (name != null && Find(name) != null) throw new ArgumentException("An item named " + name + " exists already.");
            int at = -1;
            for (int i = 0; i + 1 < namesAndValues.Length; i += 2)
                if ((string)namesAndValues[i] == "IndexBefore" && namesAndValues[i + 1] is int ib && ib >= 0)
                {
                    var items = ItemNodes;
                    at = ib < items.Count ? Node.m_Children.IndexOf(items[ib]) : -1;
                }
            var n = Node.AddChild("ITEM", at);
            var item = Wrap<T>(n);
            if (name != null) Write(n.AddChild("Name"), typeof(string), name);
            for (int i = 0; i + 1 < namesAndValues.Length; i += 2)
                if ((string)namesAndValues[i] != "IndexBefore" && namesAndValues[i + 1] != null && !(namesAndValues[i + 1] is System.Reflection.Missing))
                    Write(n.AddChild((string)namesAndValues[i]), namesAndValues[i + 1].GetType(), namesAndValues[i + 1]);
            return item;
        }

        /// <summary>Adds a copy of an item of another configuration.</summary>
        internal T ImportCopy(object item)
        {
            var src = ((CidObject)item).Node;
            var name = NameOf(src);
            if (name != null) { var old = Find(name); if (old != null) old.RemoveFromGraph(); }
            var copy = src.DeepCopy(Node.m_Graph, Node, new Dictionary<DNodeClass, DNodeClass>());
            copy.m_Type = "ITEM";
            Node.m_Children.Add(copy);
            return Wrap<T>(copy);
        }

        internal void RemoveItem(object index)
        {
            var n = Find(index);
            if (n == null) throw new ArgumentException("No such item: " + index);
            n.RemoveFromGraph();
        }

        internal void MoveItem(int index, int newIndex)
        {
            var items = ItemNodes;
            var n = items[index];
            var target = items[Math.Max(0, Math.Min(newIndex, items.Count - 1))];
            Node.m_Children.Remove(n);
            Node.m_Children.Insert(newIndex >= items.Count - 1 ? Node.m_Children.IndexOf(target) + (n == target ? 0 : 1) : Node.m_Children.IndexOf(target), n);
        }

        internal void ClearItems() { foreach (var n in ItemNodes) n.RemoveFromGraph(); }

        internal void RenameItem(DNodeClass item, string newName)
        {
            var other = Find(newName);
            if (other != null && other != item) throw new ArgumentException("An item named " + newName + " exists already.");
            Write(ChildOf(item, "Name", true), typeof(string), newName);
        }

        public override IEnumerator GetEnumerator()
        {
            var list = new List<T>();
            foreach (var n in ItemNodes) list.Add(Wrap<T>(n));
            return list.GetEnumerator();
        }
    }
}

namespace Zendelor.DCID.Interop
{
    /// <summary>A range of values.</summary>
    public struct TRange
    {
        public double Min;
        public double Max;
    }

    /// <summary>Gives X[key] (C#) and X(key) (VB) for the keyed properties get_X/set_X.</summary>
    public sealed class Keyed<TKey, TValue>
    {
        private readonly Func<TKey, TValue> m_Get;
        private readonly Action<TKey, TValue> m_Set;
        internal Keyed(Func<TKey, TValue> get, Action<TKey, TValue> set) { m_Get = get; m_Set = set; }
        public TValue this[TKey key]
        {
            get { return m_Get(key); }
            set
            {
                if (m_Set == null) throw new NotSupportedException("The property is read-only.");
                m_Set(key, value);
            }
        }
    }
}

namespace Zendelor.DCID.Interop
{
    /// <summary>Walks a snapshot of a collection: CurrentItem is null after the last item.</summary>
    public abstract class CidIterator<T> : CidObject
    {
        private readonly List<T> m_Items = new List<T>();
        private int m_Pos;

        internal protected CidIterator(IEnumerable items) : base(new DGraphClass().RootNode)
        {
            foreach (T t in items) m_Items.Add(t);
        }

        public T CurrentItem { get { return m_Pos < m_Items.Count ? m_Items[m_Pos] : default(T); } }
        public void Next() { if (m_Pos < m_Items.Count) m_Pos++; }
        public void Reset() { m_Pos = 0; }
    }
}
