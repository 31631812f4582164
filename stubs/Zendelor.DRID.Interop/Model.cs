// Stand-in for the capture engine's recognition-result interop (Zendelor.DRID.Interop): the result objects, which hold their data in memory.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace Zendelor.DRID.Interop
{
    internal class Rect : IRect
    {
        private bool isEmpty = true;
        private int left, top, right, bottom;
        public int Left { get { return left; } set { left = value; isEmpty = false; } }
        public int Top { get { return top; } set { top = value; isEmpty = false; } }
        public int Right { get { return right; } set { right = value; isEmpty = false; } }
        public int Bottom { get { return bottom; } set { bottom = value; isEmpty = false; } }
        public bool IsEmpty { get { return isEmpty; } }
        public int Width() { return right - left; }
        public int Height() { return bottom - top; }
        public void Clear() { left = top = right = bottom = 0; isEmpty = true; }
        public IRect Copy() { var r = new Rect(); r.Assign(this); return r; }
        public void Assign(IRect source)
        {
            if (source == null || source.IsEmpty) { Clear(); return; }
            SetCoordinates(source.Left, source.Top, source.Right, source.Bottom);
        }
        public void GetCoordinates(ref int pLeft, ref int pTop, ref int pRight, ref int pBottom) { pLeft = left; pTop = top; pRight = right; pBottom = bottom; }
        public void SetCoordinates(int lLeft, int lTop, int lRight, int lBottom) { left = lLeft; top = lTop; right = lRight; bottom = lBottom; isEmpty = false; }
    }

    internal class KeyValueStringPair : IKeyValueStringPair
    {
        public KeyValueStringPair(string key, string value) { Key = key; Value = value; }
        public string Key { get; private set; }
        public string Value { get; private set; }
    }

    internal class StringDictionary : IStringDictionary
    {
        private readonly List<KeyValuePair<string, string>> items = new List<KeyValuePair<string, string>>();
        private int Find(string key) { return items.FindIndex(p => string.Equals(p.Key, key, StringComparison.OrdinalIgnoreCase)); }
        public int Count { get { return items.Count; } }
        public string[] Keys { get { return items.Select(p => p.Key).ToArray(); } }
        public string[] Values { get { return items.Select(p => p.Value).ToArray(); } }
        [System.Runtime.CompilerServices.IndexerName("Entry")]
        public string this[string key] { get { return get_Item(key); } set { set_Item(key, value); } }
        public void Add(string key, string value) { if (Find(key) >= 0) throw new ArgumentException("Item exists: " + key); items.Add(new KeyValuePair<string, string>(key, value)); }
        public void Remove(string key) { int i = Find(key); if (i >= 0) items.RemoveAt(i); }
        public void Clear() { items.Clear(); }
        public string get_Item(string key) { int i = Find(key); return i >= 0 ? items[i].Value : ""; }
        public void set_Item(string key, string value) { int i = Find(key); if (i >= 0) items[i] = new KeyValuePair<string, string>(items[i].Key, value); else items.Add(new KeyValuePair<string, string>(key, value)); }
        public bool get_ItemExists(string key) { return Find(key) >= 0; }
        public IEnumerator GetEnumerator() { return items.Select(p => (IKeyValueStringPair)new KeyValueStringPair(p.Key, p.Value)).ToList().GetEnumerator(); }
        internal void CopyFrom(StringDictionary source) { items.Clear(); items.AddRange(source.items); }
    }

    internal class RegionList : IRegionList
    {
        private readonly List<IRegion> items;
        public RegionList(IEnumerable<IRegion> regions) { items = regions.ToList(); }
        public int Count { get { return items.Count; } }
        public IRegion this[int index] { get { return items[index]; } }
        public IEnumerator GetEnumerator() { return items.GetEnumerator(); }
    }

    /// <summary>An ordered list whose items are made by the list itself.</summary>
    internal class ItemList<T> : IEnumerable where T : class
    {
        protected readonly List<T> items = new List<T>();
        private readonly Func<T> factory;
        internal ItemList(Func<T> factory) { this.factory = factory; }
        public int Count { get { return items.Count; } }
        public T this[int index] { get { return items[index]; } }
        public T Create(int IndexBefore = -1)
        {
            T item = factory();
            if (IndexBefore < 0 || IndexBefore >= items.Count) items.Add(item); else items.Insert(IndexBefore, item);
            return item;
        }
        public void Remove(int index) { items.RemoveAt(index); }
        public void Move(int from, int to) { T item = items[from]; items.RemoveAt(from); items.Insert(Math.Min(to, items.Count), item); }
        public void Clear() { items.Clear(); }
        public IEnumerator GetEnumerator() { return items.GetEnumerator(); }
        internal int IndexOf(T item) { return items.IndexOf(item); }
        internal IEnumerable<T> Items { get { return items; } }
    }

    internal class Value : IValue
    {
        internal IValues Owner;
        public string Text { get; set; } = "";
        public int Index { get { return Owner == null ? 0 : ((Values)Owner).IndexOf(this); } }
        public IRect BoundingBox { get; } = new Rect();
        public int SheetIndex { get; set; }
        public int SheetSide { get; set; }
        public void SetSheetRef(int sheetIndex, object sheetSide) { SheetIndex = sheetIndex; SheetSide = Convert.ToInt32(sheetSide); }
        public void Assign(IValue source)
        {
            if (source == null) { Clear(); return; }
            Text = source.Text; ((Rect)BoundingBox).Assign(source.BoundingBox); SheetIndex = source.SheetIndex; SheetSide = source.SheetSide;
        }
        public void AssignEx(IValue source) { Assign(source); }
        public void Clear() { Text = ""; BoundingBox.Clear(); SheetIndex = 0; SheetSide = 0; }
    }

    internal class Values : ItemList<IValue>, IValues
    {
        public Values() : base(null) { }
        internal Values(bool _) : base(null) { }
        public new IValue Create(int IndexBefore = -1)
        {
            var v = new Value { Owner = this };
            if (IndexBefore < 0 || IndexBefore >= items.Count) items.Add(v); else items.Insert(IndexBefore, v);
            return v;
        }
    }

    [System.ComponentModel.TypeDescriptionProvider(typeof(ComClassNameProvider))]
    public class Region : IRegion
    {
        private readonly StringDictionary attributes = new StringDictionary();
        private readonly Dictionary<int, KeyValuePair<EState, string>> shadows = new Dictionary<int, KeyValuePair<EState, string>>();
        protected ERegionType regionType;
        internal IRegion parent;

        public Region(ERegionType regionType) { this.regionType = regionType; }
        public string Name { get; set; } = "";
        private EState state;
        private EError errorState;
        public dynamic RegionType { get { return regionType; } }
        public dynamic State { get { return state; } set { state = (EState)Convert.ToInt32(value); } }
        public dynamic ErrorState { get { return errorState; } set { errorState = (EError)Convert.ToInt32(value); } }
        public string ErrorDescription { get; set; } = "";
        public string ConstraintMessage { get; set; } = "";
        public string Tag { get; set; } = "";
        public IRegion Parent { get { return parent; } }
        public IRect BoundingBox { get; } = new Rect();
        public int SheetIndex { get; set; }
        public int SheetSide { get; set; }
        public IStringDictionary Attributes { get { return attributes; } }
        public ShadowFlags ValueChanged { get { return new ShadowFlags(get_ValueChanged); } }
        public ShadowFlags StateChanged { get { return new ShadowFlags(get_StateChanged); } }
        public string FullPath { get { return parent == null ? Name : parent.FullPath + "/" + Name; } }

        /// <summary>The direct sub-regions (fields of a block, rows of a table, regions of a RID).</summary>
        internal virtual IEnumerable<IRegion> ChildRegions { get { return Enumerable.Empty<IRegion>(); } }
        /// <summary>Text that stands for the region's value, used to tell whether it changed.</summary>
        internal virtual string ValueText { get { return string.Join("\u0001", ChildRegions.Select(r => ((Region)r).ValueText)); } }

        public IRegionList Children { get { return new RegionList(ChildRegions); } }
        private IEnumerable<IRegion> AllDescendants() { foreach (var c in ChildRegions) { yield return c; foreach (var d in ((Region)c).AllDescendants()) yield return d; } }

        /// <summary>Finds a sub-region by a path of names separated by '/' or '.'.</summary>
        public IRegion GetDescendant(string path)
        {
            IRegion current = this;
            foreach (var part in path.Split(new[] { '/', '.' }, StringSplitOptions.RemoveEmptyEntries))
            {
                current = ((Region)current).ChildRegions.FirstOrDefault(r => string.Equals(r.Name, part, StringComparison.OrdinalIgnoreCase));
                if (current == null) return null;
            }
            return current;
        }

        /// <summary>All sub-regions whose name or kind (FIELD, TABLE, BLOCK, ROW) matches the last element of the path.</summary>
        public IRegionList GetDescendants(string path)
        {
            string last = path.Split(new[] { '/', '.' }, StringSplitOptions.RemoveEmptyEntries).LastOrDefault() ?? "";
            return new RegionList(AllDescendants().Where(r => string.Equals(r.Name, last, StringComparison.OrdinalIgnoreCase) || string.Equals(KindName(r), last, StringComparison.OrdinalIgnoreCase)));
        }
        internal static string KindName(IRegion r) { return r is IRow ? "ROW" : r is ITable ? "TABLE" : r is IField ? "FIELD" : r is IBlock ? "BLOCK" : r is IRID ? "RID" : "REGION"; }

        public string get_Attribute(string name) { return attributes.get_Item(name); }
        public void set_Attribute(string name, string value) { attributes.set_Item(name, value); }

        public bool get_ValueChanged(int slot) { KeyValuePair<EState, string> s; return !shadows.TryGetValue(slot, out s) || s.Value != ValueText; }
        public bool get_StateChanged(int slot) { KeyValuePair<EState, string> s; return !shadows.TryGetValue(slot, out s) || s.Key != state; }
        public void ResetShadowState(int slot) { shadows[slot] = new KeyValuePair<EState, string>(state, ValueText); }
        public void ResetShadowStates(int slot) { ResetShadowState(slot); foreach (Region r in AllDescendants()) r.ResetShadowState(slot); }
        internal void FreeShadow(int slot) { shadows.Remove(slot); foreach (Region r in ChildRegions) r.FreeShadow(slot); }

        public void SetSheetRef(int sheetIndex, object sheetSide) { SheetIndex = sheetIndex; SheetSide = Convert.ToInt32(sheetSide); }
        public void SetStates(object newState) { State = (EState)Convert.ToInt32(newState); foreach (Region r in ChildRegions) r.SetStates(newState); }
        public virtual void Clear() { State = EState.riNone; ErrorState = EError.riNoError; ErrorDescription = ""; ConstraintMessage = ""; BoundingBox.Clear(); }

        /// <summary>Copies name, states, box, sheet reference and attributes from another region.</summary>
        internal void AssignBase(IRegion source, bool withName)
        {
            if (withName) Name = source.Name;
            State = source.State; ErrorState = source.ErrorState; ErrorDescription = source.ErrorDescription; ConstraintMessage = source.ConstraintMessage;
            Tag = source.Tag; SheetIndex = source.SheetIndex; SheetSide = source.SheetSide;
            ((Rect)BoundingBox).Assign(source.BoundingBox);
            if (source.Attributes is StringDictionary sd) attributes.CopyFrom(sd);
        }
        internal static Region Make(ERegionType type)
        {
            switch (type)
            {
                case ERegionType.riTable: return new Table();
                case ERegionType.riBlock: return new Block();
                case ERegionType.riDocument: return new RID();
                default: return new Field(type);
            }
        }
    }

    internal class Field : Region, IField
    {
        public Field() : this(ERegionType.riField) { }
        internal Field(ERegionType type) : base(type) { Alternatives = new Values(); }
        public IValue Value { get; } = new Value();
        public IValues Alternatives { get; private set; }
        /// <summary>The table row that holds this cell.</summary>
        private Row OwnRow { get { var t = parent as Table; return t == null ? null : ((Rows)t.Rows).Items.Cast<Row>().FirstOrDefault(r => r.IndexOfRegion(this) >= 0); } }
        public int Index { get { var row = OwnRow; if (row != null) return row.IndexOfRegion(this); var f = parent as Block; return f == null ? 0 : ((Fields)f.Fields).IndexOf(this); } }
        public int RowIndex { get { var row = OwnRow; return row != null ? row.Index : 0; } }
        internal override string ValueText { get { return Value.Text; } }
        public int Assign(IField source)
        {
            if (source == null) { Clear(); return 0; }
            AssignBase(source, false);
            Value.Assign(source.Value);
            Alternatives.Clear();
            foreach (IValue v in source.Alternatives) Alternatives.Create().Assign(v);
            return 0;
        }
        public int AssignEx(IField source) { return Assign(source); } // the content: the field keeps its own name, as its callers copy into a field they go on using
        public override void Clear() { base.Clear(); Value.Clear(); Alternatives.Clear(); }
    }

    internal class Fields : ItemList<IField>, IFields
    {
        private readonly Region owner;
        internal Fields(Region owner) : base(null) { this.owner = owner; }
        public new IField Create(int IndexBefore = -1)
        {
            var f = new Field { parent = owner };
            if (IndexBefore < 0 || IndexBefore >= items.Count) items.Add(f); else items.Insert(IndexBefore, f);
            return f;
        }
    }

    internal class Block : Region, IBlock
    {
        public Block() : base(ERegionType.riBlock) { Fields = new Fields(this); }
        public IFields Fields { get; private set; }
        public int RowIndex { get { return 0; } }
        internal override IEnumerable<IRegion> ChildRegions { get { return ((Fields)Fields).Items; } }
        public int Assign(IBlock source)
        {
            if (source == null) { Clear(); return 0; }
            AssignBase(source, false);
            Fields.Clear();
            foreach (IField f in source.Fields) { IField n = Fields.Create(); n.Assign(f); n.Name = f.Name; }
            return 0;
        }
        public int AssignEx(IBlock source) { int r = Assign(source); if (source != null) Name = source.Name; return r; }
        public override void Clear() { base.Clear(); foreach (Region r in ChildRegions) r.Clear(); }
    }

    /// <summary>Named regions of a RID or a table row, in creation order.</summary>
    internal class Regions : IRegions
    {
        private readonly List<IRegion> items = new List<IRegion>();
        private readonly Region owner;
        internal Regions(Region owner) { this.owner = owner; }
        private int Find(string name) { return items.FindIndex(r => string.Equals(r.Name, name, StringComparison.OrdinalIgnoreCase)); }
        public int Count { get { return items.Count; } }
        public RegionIndexer Item { get { return new RegionIndexer(this); } }
        [System.Runtime.CompilerServices.IndexerName("Entry")]
        public IRegion this[object key]
        {
            get
            {
                if (key is string) { int i = Find((string)key); return i < 0 ? null : items[i]; } // an unknown name gives null
                return items[Convert.ToInt32(key)];
            }
        }
        public ItemExistsFlags ItemExists { get { return new ItemExistsFlags(get_ItemExists); } }
        public IRegion Create(string name, object regionType)
        {
            int existing = Find(name);
            if (existing >= 0) return items[existing]; // an existing name gives that region
            var r = Region.Make((ERegionType)Convert.ToInt32(regionType));
            r.Name = name; r.parent = owner;
            items.Add(r);
            return r;
        }
        internal void Add(IRegion region) { ((Region)region).parent = owner; items.Add(region); }
        public IRegion get_Item(object name) { return this[name]; }
        public bool get_ItemExists(string name) { return Find(name) >= 0; }
        public void Remove(object key) { int i = key is string ? Find((string)key) : Convert.ToInt32(key); if (i >= 0) items.RemoveAt(i); }
        public void Clear() { items.Clear(); }
        public IEnumerator GetEnumerator() { return items.GetEnumerator(); }
        internal IEnumerable<IRegion> Items { get { return items; } }
    }

    internal class Row : Region, IRow
    {
        internal Row(Table table) : base(ERegionType.riBlock) { parent = table; Regions = new Regions(table); } // a cell's parent is the table
        public IRegions Regions { get; private set; }
        public int Index { get { return ((Rows)((Table)parent).Rows).IndexOf(this); } }
        internal int IndexOfRegion(IRegion r) { return ((Regions)Regions).Items.ToList().IndexOf(r); }
        internal override IEnumerable<IRegion> ChildRegions { get { return ((Regions)Regions).Items; } }
        public int Assign(IRow source)
        {
            if (source == null) { Clear(); return 0; }
            AssignBase(source, false);
            foreach (IRegion r in source.Regions)
            {
                IRegion target = Regions.get_ItemExists(r.Name) ? Regions[r.Name] : Regions.Create(r.Name, r.RegionType);
                Copy(r, target);
            }
            return 0;
        }
        public int AssignEx(IRow source) { return Assign(source); }
        internal static void Copy(IRegion source, IRegion target)
        {
            if (source is IField && target is IField) ((IField)target).Assign((IField)source);
            else if (source is ITable && target is ITable) ((ITable)target).Assign((ITable)source);
            else if (source is IBlock && target is IBlock) ((IBlock)target).Assign((IBlock)source);
            else ((Region)target).AssignBase(source, false);
        }
        public override void Clear() { base.Clear(); foreach (Region r in ChildRegions) r.Clear(); }
    }

    internal class Rows : ItemList<IRow>, IRows
    {
        private readonly Table table;
        internal Rows(Table table) : base(null) { this.table = table; }
        public new IRow Create(int IndexBefore = -1)
        {
            var row = new Row(table);
            foreach (IColumn c in table.Columns) row.Regions.Create(c.Name, c.RegionType);
            if (IndexBefore < 0 || IndexBefore >= items.Count) items.Add(row); else items.Insert(IndexBefore, row);
            return row;
        }
    }

    internal class Column : IColumn
    {
        internal Column(string name, ERegionType type) { Name = name; RegionType = type; }
        public string Name { get; private set; }
        public dynamic RegionType { get; private set; }
        public string Tag { get; set; } = "";
    }

    /// <summary>The column layout of a table; creating a column adds a cell to each row.</summary>
    internal class Columns : IColumns
    {
        private readonly List<IColumn> items = new List<IColumn>();
        private readonly Table table;
        internal Columns(Table table) { this.table = table; }
        private int Find(string name) { return items.FindIndex(c => string.Equals(c.Name, name, StringComparison.OrdinalIgnoreCase)); }
        public int Count { get { return items.Count; } }
        public IColumn this[object key] { get { if (key is string) { int i = Find((string)key); if (i < 0) throw new ArgumentException("Column not found: " + key); return items[i]; } return items[Convert.ToInt32(key)]; } }
        public ItemExistsFlags ItemExists { get { return new ItemExistsFlags(get_ItemExists); } }
        public IColumn Create(string name, object regionType)
        {
            if (Find(name) >= 0) throw new ArgumentException("Column exists: " + name);
            var c = new Column(name, (ERegionType)Convert.ToInt32(regionType));
            items.Add(c);
            foreach (IRow row in table.Rows) row.Regions.Create(c.Name, c.RegionType);
            return c;
        }
        public IColumn get_Item(string name) { return this[name]; }
        public bool get_ItemExists(string name) { return Find(name) >= 0; }
        public void Remove(string name) { int i = Find(name); if (i < 0) return; items.RemoveAt(i); foreach (IRow row in table.Rows) row.Regions.Remove(name); }
        public void Clear() { items.Clear(); foreach (IRow row in table.Rows) row.Regions.Clear(); }
        public IEnumerator GetEnumerator() { return items.GetEnumerator(); }
    }

    internal class Table : Region, ITable
    {
        public Table() : base(ERegionType.riTable) { Rows = new Rows(this); Columns = new Columns(this); }
        public IRows Rows { get; private set; }
        public IColumns Columns { get; private set; }
        public int RowIndex { get { return 0; } }
        internal override IEnumerable<IRegion> ChildRegions { get { return ((Rows)Rows).Items; } }
        public void AssignLayout(ITable source)
        {
            Rows.Clear(); Columns.Clear();
            foreach (IColumn c in source.Columns) Columns.Create(c.Name, c.RegionType).Tag = c.Tag;
        }
        public int Assign(ITable source)
        {
            if (source == null) { Clear(); return 0; }
            AssignBase(source, false);
            AssignLayout(source);
            foreach (IRow r in source.Rows) Rows.Create().Assign(r);
            return 0;
        }
        public int AssignEx(ITable source) { int r = Assign(source); if (source != null) Name = source.Name; return r; }
        public override void Clear() { base.Clear(); Rows.Clear(); }
    }

    internal class Sheet : ISheet
    {
        internal Sheets Owner;
        public int Index { get { return Owner.IndexOf(this); } }
        public string Id { get; set; } = "";
        public int State { get; set; }
        public RID Front { get; set; }
        public RID Back { get; set; }
    }

    internal class Sheets : ItemList<ISheet>, ISheets
    {
        public Sheets() : base(null) { }
        public new ISheet Create(int IndexBefore = -1)
        {
            var s = new Sheet { Owner = this };
            if (IndexBefore < 0 || IndexBefore >= items.Count) items.Add(s); else items.Insert(IndexBefore, s);
            return s;
        }
    }

    internal class Control : IControl
    {
        private readonly RID rid;
        internal Control(RID rid) { this.rid = rid; }
        public string Name { get { return rid.Name; } }
        public string Tag { get; set; } = "";
        public int CIDMajor { get; set; }
        public int CIDMinor { get; set; }
        public int TraceLevel { get; set; }
        public string RIDVersion { get { return "1.0"; } }
    }
}
