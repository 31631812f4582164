// Stand-in for the capture engine's recognition-result interop (Zendelor.DRID.Interop): its interfaces, with the members callers use.
using System.Collections;

namespace Zendelor.DRID.Interop
{
    public interface IRect
    {
        void Assign(IRect source);
        int Left { get; set; }
        int Top { get; set; }
        int Right { get; set; }
        int Bottom { get; set; }
        bool IsEmpty { get; }
        int Width();
        int Height();
        void Clear();
        IRect Copy();
        void GetCoordinates(ref int pLeft, ref int pTop, ref int pRight, ref int pBottom);
        void SetCoordinates(int lLeft, int lTop, int lRight, int lBottom);
    }

    public interface IKeyValueStringPair { string Key { get; } string Value { get; } }

    public interface IStringDictionary : IEnumerable
    {
        int Count { get; }
        string[] Keys { get; }
        string[] Values { get; }
        [System.Runtime.CompilerServices.IndexerName("Entry")]
        string this[string key] { get; set; }
        void Add(string key, string value);
        void Remove(string key);
        void Clear();
        string get_Item(string key);
        void set_Item(string key, string value);
        bool get_ItemExists(string key);
    }

    public interface IRegionList : IEnumerable
    {
        int Count { get; }
        IRegion this[int index] { get; }
    }

    public interface IRegion
    {
        string Name { get; set; }
        /// <summary>Typed dynamic: callers read these as the engine's enums, as their own enums and as numbers.</summary>
        dynamic RegionType { get; }
        dynamic State { get; set; }
        dynamic ErrorState { get; set; }
        string ErrorDescription { get; set; }
        string ConstraintMessage { get; set; }
        string Tag { get; set; }
        IRegion Parent { get; }
        IRect BoundingBox { get; }
        IRegionList Children { get; }
        string FullPath { get; }
        int SheetIndex { get; set; }
        int SheetSide { get; set; }
        IStringDictionary Attributes { get; }
        ShadowFlags ValueChanged { get; }
        ShadowFlags StateChanged { get; }
        IRegion GetDescendant(string path);
        IRegionList GetDescendants(string path);
        string get_Attribute(string name);
        void set_Attribute(string name, string value);
        bool get_ValueChanged(int slot);
        bool get_StateChanged(int slot);
        void ResetShadowState(int slot);
        void ResetShadowStates(int slot);
        void SetSheetRef(int sheetIndex, object sheetSide);
        void SetStates(object newState);
        void Clear();
    }

    public interface IValue
    {
        string Text { get; set; }
        int Index { get; }
        IRect BoundingBox { get; }
        int SheetIndex { get; set; }
        int SheetSide { get; set; }
        void SetSheetRef(int sheetIndex, object sheetSide);
        void Assign(IValue source);
        void AssignEx(IValue source);
        void Clear();
    }

    public interface IValues : IEnumerable
    {
        int Count { get; }
        IValue this[int index] { get; }
        IValue Create(int IndexBefore = -1);
        void Remove(int index);
        void Move(int from, int to);
        void Clear();
    }

    public interface IField : IRegion
    {
        IValue Value { get; }
        IValues Alternatives { get; }
        int Index { get; }
        int RowIndex { get; }
        int Assign(IField source);
        int AssignEx(IField source);
    }

    public interface IFields : IEnumerable
    {
        int Count { get; }
        IField this[int index] { get; }
        IField Create(int IndexBefore = -1);
        void Remove(int index);
        void Move(int from, int to);
        void Clear();
    }

    public interface IBlock : IRegion
    {
        IFields Fields { get; }
        int RowIndex { get; }
        int Assign(IBlock source);
        int AssignEx(IBlock source);
    }

    public interface IRegions : IEnumerable
    {
        int Count { get; }
        [System.Runtime.CompilerServices.IndexerName("Entry")]
        IRegion this[object key] { get; }
        RegionIndexer Item { get; }
        ItemExistsFlags ItemExists { get; }
        IRegion Create(string name, object regionType);
        IRegion get_Item(object name);
        bool get_ItemExists(string name);
        void Remove(object key);
        void Clear();
    }

    public interface IRow : IRegion
    {
        IRegions Regions { get; }
        int Index { get; }
        int Assign(IRow source);
        int AssignEx(IRow source);
    }

    public interface IRows : IEnumerable
    {
        int Count { get; }
        IRow this[int index] { get; }
        IRow Create(int IndexBefore = -1);
        void Remove(int index);
        void Move(int from, int to);
        void Clear();
    }

    public interface IColumn
    {
        string Name { get; }
        dynamic RegionType { get; }
        string Tag { get; set; }
    }

    public interface IColumns : IEnumerable
    {
        int Count { get; }
        IColumn this[object key] { get; }
        ItemExistsFlags ItemExists { get; }
        IColumn Create(string name, object regionType);
        IColumn get_Item(string name);
        bool get_ItemExists(string name);
        void Remove(string name);
        void Clear();
    }

    public interface ITable : IRegion
    {
        IRows Rows { get; }
        IColumns Columns { get; }
        int RowIndex { get; }
        int Assign(ITable source);
        int AssignEx(ITable source);
        void AssignLayout(ITable source);
    }

    public interface ISheet
    {
        int Index { get; }
        string Id { get; set; }
        int State { get; set; }
        RID Front { get; set; }
        RID Back { get; set; }
    }

    public interface ISheets : IEnumerable
    {
        int Count { get; }
        ISheet this[int index] { get; }
        ISheet Create(int IndexBefore = -1);
        void Remove(int index);
        void Move(int from, int to);
        void Clear();
    }

    public interface IControl
    {
        string Name { get; }
        string Tag { get; set; }
        int CIDMajor { get; set; }
        int CIDMinor { get; set; }
        int TraceLevel { get; set; }
        string RIDVersion { get; }
    }

    public interface IRID : IRegion
    {
        IRegions Regions { get; }
        ISheets Sheets { get; }
        IControl Control { get; }
        int ImageWidth { get; set; }
        int ImageHeight { get; set; }
        int ImageOrientation { get; set; }
        int OffsetX { get; set; }
        int OffsetY { get; set; }
        double ResolutionX { get; set; }
        double ResolutionY { get; set; }
        float Rotation { get; set; }
        double RelativeRotation { get; set; }
        dynamic ResultType { get; set; }
        int AllocateShadowSlot();
        void FreeShadowSlot(int slot);
        void AssignImageAttributes(RID source);
        void ClearResult();
        RID Clone();
        void Invalidate();
        dynamic LoadFromBuffer(ref byte[] buffer, object format);
        dynamic LoadFromFile(string fileName, object format);
        byte[] SaveToBuffer(object format);
        void SaveToFile(string fileName, object format);
    }

    /// <summary>A per-slot flag read as Region.ValueChanged[slot].</summary>
    public sealed class ShadowFlags
    {
        private readonly System.Func<int, bool> get;
        internal ShadowFlags(System.Func<int, bool> get) { this.get = get; }
        public bool this[int slot] { get { return get(slot); } }
    }

    /// <summary>Regions read as Regions.Item[key].</summary>
    public sealed class RegionIndexer
    {
        private readonly IRegions regions;
        internal RegionIndexer(IRegions regions) { this.regions = regions; }
        public IRegion this[object key] { get { return regions[key]; } }
    }

    /// <summary>A per-name flag read as Regions.ItemExists[name].</summary>
    public sealed class ItemExistsFlags
    {
        private readonly System.Func<string, bool> get;
        internal ItemExistsFlags(System.Func<string, bool> get) { this.get = get; }
        public bool this[string name] { get { return get(name); } }
    }
}
