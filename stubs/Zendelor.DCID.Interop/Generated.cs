// Stand-in for the interfaces and classes of the capture engine's DCID COM interop assembly (generated from the callers' uses; data kept in a graph).
using System;
using System.Collections;
using System.Runtime.InteropServices;
using Zendelor.LibDGraph2.Interop;

namespace Zendelor.DCID.Interop
{
    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000001")]
    public interface IAmount
    {
        Rect AnalyzeROI { get; set; }
        Rect BoundingBox { get; set; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class AmountImpl : CidObject, IAmount
    {
        internal AmountImpl() { }
        internal AmountImpl(DNodeClass node) : base(node) { }
        public Rect AnalyzeROI { get { return Get<Rect>("AnalyzeROI"); } set { Set("AnalyzeROI", value); } }
        public Rect BoundingBox { get { return Get<Rect>("BoundingBox"); } set { Set("BoundingBox", value); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000002")]
    public interface IAmountTemplate
    {
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class AmountTemplateImpl : CidObject, IAmountTemplate
    {
        internal AmountTemplateImpl() { }
        internal AmountTemplateImpl(DNodeClass node) : base(node) { }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000003")]
    public interface IAnchorPoint
    {
        int Index { get; set; }
        Rect ObjectMaxSize { get; set; }
        Rect ObjectMinSize { get; set; }
        TRange ObjectPixel { get; set; }
        Rect ObjectSize { get; set; }
        Rect ROI { get; set; }
        EAnchor SignificantRegion { get; set; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class AnchorPointImpl : CidObject, IAnchorPoint
    {
        internal AnchorPointImpl() { }
        internal AnchorPointImpl(DNodeClass node) : base(node) { }
        public int Index { get { return Get<int>("Index"); } set { Set("Index", value); } }
        public Rect ObjectMaxSize { get { return Get<Rect>("ObjectMaxSize"); } set { Set("ObjectMaxSize", value); } }
        public Rect ObjectMinSize { get { return Get<Rect>("ObjectMinSize"); } set { Set("ObjectMinSize", value); } }
        public TRange ObjectPixel { get { return Get<TRange>("ObjectPixel"); } set { Set("ObjectPixel", value); } }
        public Rect ObjectSize { get { return Get<Rect>("ObjectSize"); } set { Set("ObjectSize", value); } }
        public Rect ROI { get { return Get<Rect>("ROI"); } set { Set("ROI", value); } }
        public EAnchor SignificantRegion { get { return Get<EAnchor>("SignificantRegion"); } set { Set("SignificantRegion", value); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000004")]
    public interface IAnchorPoints : IEnumerable
    {
        void Clear();
        int Count { get; }
        IAnchorPoint Create(string Name, int IndexBefore);
        IAnchorPoint Item(object Index);
        Keyed<object, bool> ItemExists { get; }
        void Move(int Index, int NewIndex);
        void Remove(int Index);
        IAnchorPoint get_Item(object Index);
        bool get_ItemExists(object Index);
        [System.Runtime.CompilerServices.IndexerName("Entry")] IAnchorPoint this[object Index] { get; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class AnchorPointsImpl : CidCollection<IAnchorPoint>, IAnchorPoints
    {
        internal AnchorPointsImpl() { }
        internal AnchorPointsImpl(DNodeClass node) : base(node) { }
        public void Clear() { ClearItems(); }
        public IAnchorPoint Create(string Name, int IndexBefore) { var item = NewItem(Name, "IndexBefore", IndexBefore); return item; }
        public IAnchorPoint Item(object Index) { return ItemAt(Index); }
        public Keyed<object, bool> ItemExists { get { return new Keyed<object, bool>(get_ItemExists, null); } }
        public void Move(int Index, int NewIndex) { MoveItem(Index, NewIndex); }
        public void Remove(int Index) { RemoveItem(Index); }
        public IAnchorPoint get_Item(object Index) { return ItemAt(Index); }
        public bool get_ItemExists(object Index) { return Exists(Index); }
        [System.Runtime.CompilerServices.IndexerName("Entry")] public IAnchorPoint this[object Index] { get { return ItemAt(Index); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000005")]
    public interface IBaseConfiguration
    {
        ICATFunctionDefinitions CATFunctionDefinitions { get; set; }
        Keyed<string, DGraph> CustomNode { get; }
        IDBLayout DBLayout { get; set; }
        IDesignerPlugIns DesignerPlugIns { get; set; }
        IFormats Formats { get; set; }
        IGlobalParameter GlobalParameter { get; set; }
        int LanguageID { get; set; }
        IScripting Scripting { get; set; }
        IVerifyBase Verify { get; set; }
        int Version { get; set; }
        DGraph get_CustomNode(string key);
        void set_CustomNode(string key, DGraph value);
        /// <summary>The default member: baseConfig["name"] is the custom node.</summary>
        DGraph this[string key] { get; set; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class BaseConfigurationImpl : CidObject, IBaseConfiguration
    {
        internal BaseConfigurationImpl() { }
        internal BaseConfigurationImpl(DNodeClass node) : base(node) { }
        public ICATFunctionDefinitions CATFunctionDefinitions { get { return Get<ICATFunctionDefinitions>("CATFunctionDefinitions"); } set { Set("CATFunctionDefinitions", value); } }
        public Keyed<string, DGraph> CustomNode { get { return new Keyed<string, DGraph>(get_CustomNode, set_CustomNode); } }
        public IDBLayout DBLayout { get { return Get<IDBLayout>("DBLayout"); } set { Set("DBLayout", value); } }
        public IDesignerPlugIns DesignerPlugIns { get { return Get<IDesignerPlugIns>("DesignerPlugIns"); } set { Set("DesignerPlugIns", value); } }
        public IFormats Formats { get { return Get<IFormats>("Formats"); } set { Set("Formats", value); } }
        public IGlobalParameter GlobalParameter { get { return Get<IGlobalParameter>("GlobalParameter"); } set { Set("GlobalParameter", value); } }
        public int LanguageID { get { return Get<int>("LanguageID"); } set { Set("LanguageID", value); } }
        public IScripting Scripting { get { return Get<IScripting>("Scripting"); } set { Set("Scripting", value); } }
        public IVerifyBase Verify { get { return Get<IVerifyBase>("Verify"); } set { Set("Verify", value); } }
        public int Version { get { return Get<int>("Version"); } set { Set("Version", value); } }
        public DGraph get_CustomNode(string key) { return GetKeyed<DGraph>("CustomNode", key); }
        public void set_CustomNode(string key, DGraph value) { SetKeyed("CustomNode", key, value); }
        public DGraph this[string key] { get { return get_CustomNode(key); } set { set_CustomNode(key, value); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000006")]
    public interface IBlock
    {
        Rect AnalyzeROI { get; set; }
        Rect BoundingBox { get; set; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class BlockImpl : CidObject, IBlock
    {
        internal BlockImpl() { }
        internal BlockImpl(DNodeClass node) : base(node) { }
        public Rect AnalyzeROI { get { return Get<Rect>("AnalyzeROI"); } set { Set("AnalyzeROI", value); } }
        public Rect BoundingBox { get { return Get<Rect>("BoundingBox"); } set { Set("BoundingBox", value); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000007")]
    public interface IBlockTemplate
    {
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class BlockTemplateImpl : CidObject, IBlockTemplate
    {
        internal BlockTemplateImpl() { }
        internal BlockTemplateImpl(DNodeClass node) : base(node) { }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000008")]
    public interface ICATFunction
    {
        void Assign(CATFunction p0);
        void Clear();
        void CreateParameter(bool IsPlaceholder, string Value);
        string Name { get; set; }
        ICATParameters Parameters { get; set; }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000009"), CoClass(typeof(CATFunctionClass))]
    public interface CATFunction : ICATFunction { }

    [ClassInterface(ClassInterfaceType.None), ProgId("DCID.CATFunction")]
    public partial class CATFunctionClass : CidObject, CATFunction, ICATFunction
    {
        public CATFunctionClass() { }
        internal CATFunctionClass(DNodeClass node) : base(node) { }
        public void Assign(CATFunction p0) { AssignFrom(p0); }
        public void Clear() { ClearData(); }
        public string Name { get { return Get<string>("Name"); } set { Set("Name", value); } }
        public ICATParameters Parameters { get { return Get<ICATParameters>("Parameters"); } set { Set("Parameters", value); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-00000000000A")]
    public interface ICATFunctionDefinition
    {
        ICATParameterDefinitions CATParameterDefinitions { get; set; }
        string Description { get; set; }
        string Name { get; set; }
        ECATFunctionType Type { get; set; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class CATFunctionDefinitionImpl : CidObject, ICATFunctionDefinition
    {
        internal CATFunctionDefinitionImpl() { }
        internal CATFunctionDefinitionImpl(DNodeClass node) : base(node) { }
        public ICATParameterDefinitions CATParameterDefinitions { get { return Get<ICATParameterDefinitions>("CATParameterDefinitions"); } set { Set("CATParameterDefinitions", value); } }
        public string Description { get { return Get<string>("Description"); } set { Set("Description", value); } }
        public string Name { get { return Get<string>("Name"); } set { Set("Name", value); } }
        public ECATFunctionType Type { get { return Get<ECATFunctionType>("Type"); } set { Set("Type", value); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-00000000000B")]
    public interface ICATFunctionDefinitions : IEnumerable
    {
        int Count { get; }
        ICATFunctionDefinition Create(string Name, string Description);
        ICATFunctionDefinition Item(object Index);
        Keyed<object, bool> ItemExists { get; }
        ICATFunctionDefinition get_Item(object Index);
        bool get_ItemExists(object Index);
        [System.Runtime.CompilerServices.IndexerName("Entry")] ICATFunctionDefinition this[object Index] { get; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class CATFunctionDefinitionsImpl : CidCollection<ICATFunctionDefinition>, ICATFunctionDefinitions
    {
        internal CATFunctionDefinitionsImpl() { }
        internal CATFunctionDefinitionsImpl(DNodeClass node) : base(node) { }
        public ICATFunctionDefinition Create(string Name, string Description) { var item = NewItem(Name, "Description", Description); return item; }
        public ICATFunctionDefinition Item(object Index) { return ItemAt(Index); }
        public Keyed<object, bool> ItemExists { get { return new Keyed<object, bool>(get_ItemExists, null); } }
        public ICATFunctionDefinition get_Item(object Index) { return ItemAt(Index); }
        public bool get_ItemExists(object Index) { return Exists(Index); }
        [System.Runtime.CompilerServices.IndexerName("Entry")] public ICATFunctionDefinition this[object Index] { get { return ItemAt(Index); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-00000000000C")]
    public interface ICATFunctions : IEnumerable
    {
        void Clear();
        int Count { get; }
        CATFunction Create(int IndexBefore);
        CATFunction Item(object Index);
        Keyed<object, bool> ItemExists { get; }
        void Move(int Index, int NewIndex);
        void Remove(int Index);
        CATFunction get_Item(object Index);
        bool get_ItemExists(object Index);
        [System.Runtime.CompilerServices.IndexerName("Entry")] CATFunction this[object Index] { get; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class CATFunctionsImpl : CidCollection<CATFunction>, ICATFunctions
    {
        internal CATFunctionsImpl() { }
        internal CATFunctionsImpl(DNodeClass node) : base(node) { }
        public void Clear() { ClearItems(); }
        public CATFunction Create(int IndexBefore) { var item = NewItem(null, "IndexBefore", IndexBefore); return (CATFunction)(object)item; }
        public CATFunction Item(object Index) { return ItemAt(Index); }
        public Keyed<object, bool> ItemExists { get { return new Keyed<object, bool>(get_ItemExists, null); } }
        public void Move(int Index, int NewIndex) { MoveItem(Index, NewIndex); }
        public void Remove(int Index) { RemoveItem(Index); }
        public CATFunction get_Item(object Index) { return ItemAt(Index); }
        public bool get_ItemExists(object Index) { return Exists(Index); }
        [System.Runtime.CompilerServices.IndexerName("Entry")] public CATFunction this[object Index] { get { return ItemAt(Index); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-00000000000D")]
    public interface ICATParameter
    {
        void Assign(ICATParameter p0);
        void Clear();
        bool IsValid { get; set; }
        string Value { get; set; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class CATParameterImpl : CidObject, ICATParameter
    {
        internal CATParameterImpl() { }
        internal CATParameterImpl(DNodeClass node) : base(node) { }
        public void Assign(ICATParameter p0) { AssignFrom(p0); }
        public void Clear() { ClearData(); }
        public bool IsValid { get { return Get<bool>("IsValid"); } set { Set("IsValid", value); } }
        public string Value { get { return Get<string>("Value"); } set { Set("Value", value); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-00000000000E")]
    public interface ICATParameterDefinition
    {
        string Description { get; set; }
        bool IsOptional { get; set; }
        string Name { get; set; }
        ECATParameterType Type { get; set; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class CATParameterDefinitionImpl : CidObject, ICATParameterDefinition
    {
        internal CATParameterDefinitionImpl() { }
        internal CATParameterDefinitionImpl(DNodeClass node) : base(node) { }
        public string Description { get { return Get<string>("Description"); } set { Set("Description", value); } }
        public bool IsOptional { get { return Get<bool>("IsOptional"); } set { Set("IsOptional", value); } }
        public string Name { get { return Get<string>("Name"); } set { Set("Name", value); } }
        public ECATParameterType Type { get { return Get<ECATParameterType>("Type"); } set { Set("Type", value); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-00000000000F")]
    public interface ICATParameterDefinitions : IEnumerable
    {
        int Count { get; }
        ICATParameterDefinition Create(string Name, ECATParameterType Type, string Description);
        ICATParameterDefinition Item(object Index);
        Keyed<object, bool> ItemExists { get; }
        ICATParameterDefinition get_Item(object Index);
        bool get_ItemExists(object Index);
        [System.Runtime.CompilerServices.IndexerName("Entry")] ICATParameterDefinition this[object Index] { get; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class CATParameterDefinitionsImpl : CidCollection<ICATParameterDefinition>, ICATParameterDefinitions
    {
        internal CATParameterDefinitionsImpl() { }
        internal CATParameterDefinitionsImpl(DNodeClass node) : base(node) { }
        public ICATParameterDefinition Create(string Name, ECATParameterType Type, string Description) { var item = NewItem(Name, "Type", Type, "Description", Description); return item; }
        public ICATParameterDefinition Item(object Index) { return ItemAt(Index); }
        public Keyed<object, bool> ItemExists { get { return new Keyed<object, bool>(get_ItemExists, null); } }
        public ICATParameterDefinition get_Item(object Index) { return ItemAt(Index); }
        public bool get_ItemExists(object Index) { return Exists(Index); }
        [System.Runtime.CompilerServices.IndexerName("Entry")] public ICATParameterDefinition this[object Index] { get { return ItemAt(Index); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000010")]
    public interface ICATParameters : IEnumerable
    {
        int Count { get; }
        ICATParameter Item(object Index);
        Keyed<object, bool> ItemExists { get; }
        ICATParameter get_Item(object Index);
        bool get_ItemExists(object Index);
        [System.Runtime.CompilerServices.IndexerName("Entry")] ICATParameter this[object Index] { get; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class CATParametersImpl : CidCollection<ICATParameter>, ICATParameters
    {
        internal CATParametersImpl() { }
        internal CATParametersImpl(DNodeClass node) : base(node) { }
        public ICATParameter Item(object Index) { return ItemAt(Index); }
        public Keyed<object, bool> ItemExists { get { return new Keyed<object, bool>(get_ItemExists, null); } }
        public ICATParameter get_Item(object Index) { return ItemAt(Index); }
        public bool get_ItemExists(object Index) { return Exists(Index); }
        [System.Runtime.CompilerServices.IndexerName("Entry")] public ICATParameter this[object Index] { get { return ItemAt(Index); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000011")]
    public interface ICID
    {
        void Backup(string SrcFilePath, string DstFilePath, bool SrcIsSplitted);
        IBaseConfiguration BaseConfiguration { get; set; }
        void Clear();
        IControl Control { get; set; }
        ICustomDocLevels CustomDocLevels { get; set; }
        IDocumentTemplates DocumentTemplates { get; set; }
        IDocuments Documents { get; set; }
        Script GlobalScript { get; set; }
        IGlobalScripts GlobalScripts { get; set; }
        EPersistFormat LoadFromBuffer(ref byte[] blobBuffer, EPersistFormat eInputFormat = default(EPersistFormat));
        EPersistFormat LoadFromFile(string FileName, EPersistFormat eInputFormat);
        void LoadFromGraph(DGraph p0);
        IPageTypeSets PageTypeSets { get; set; }
        IPageTypes PageTypes { get; set; }
        IPages Pages { get; set; }
        IProcessInfos ProcessInfos { get; set; }
        IRegionTemplates RegionTemplates { get; set; }
        byte[] SaveToBuffer(EPersistFormat eFormat);
        void SaveToFile(string FileName, EPersistFormat eFormat);
        DGraph SaveToGraph();
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000012"), CoClass(typeof(CIDClass))]
    public interface CID : ICID { }

    [ClassInterface(ClassInterfaceType.None), ProgId("DCID.CID")]
    public partial class CIDClass : CidObject, CID, ICID
    {
        public CIDClass() { }
        internal CIDClass(DNodeClass node) : base(node) { }
        public IBaseConfiguration BaseConfiguration { get { return Get<IBaseConfiguration>("BaseConfiguration"); } set { Set("BaseConfiguration", value); } }
        public void Clear() { ClearData(); }
        public IControl Control { get { return Get<IControl>("Control"); } set { Set("Control", value); } }
        public ICustomDocLevels CustomDocLevels { get { return Get<ICustomDocLevels>("CustomDocLevels"); } set { Set("CustomDocLevels", value); } }
        public IDocumentTemplates DocumentTemplates { get { return Get<IDocumentTemplates>("DocumentTemplates"); } set { Set("DocumentTemplates", value); } }
        public IDocuments Documents { get { return Get<IDocuments>("Documents"); } set { Set("Documents", value); } }
        public Script GlobalScript { get { return Get<Script>("GlobalScript"); } set { Set("GlobalScript", value); } }
        public IGlobalScripts GlobalScripts { get { return Get<IGlobalScripts>("GlobalScripts"); } set { Set("GlobalScripts", value); } }
        public IPageTypeSets PageTypeSets { get { return Get<IPageTypeSets>("PageTypeSets"); } set { Set("PageTypeSets", value); } }
        public IPageTypes PageTypes { get { return Get<IPageTypes>("PageTypes"); } set { Set("PageTypes", value); } }
        public IPages Pages { get { return Get<IPages>("Pages"); } set { Set("Pages", value); } }
        public IProcessInfos ProcessInfos { get { return Get<IProcessInfos>("ProcessInfos"); } set { Set("ProcessInfos", value); } }
        public IRegionTemplates RegionTemplates { get { return Get<IRegionTemplates>("RegionTemplates"); } set { Set("RegionTemplates", value); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000013")]
    public interface ICheckBoxGroup
    {
        IRect AnalyzeROI { get; set; }
        IRect BoundingBox { get; set; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class CheckBoxGroupImpl : CidObject, ICheckBoxGroup
    {
        internal CheckBoxGroupImpl() { }
        internal CheckBoxGroupImpl(DNodeClass node) : base(node) { }
        public IRect AnalyzeROI { get { return Get<IRect>("AnalyzeROI"); } set { Set("AnalyzeROI", value); } }
        public IRect BoundingBox { get { return Get<IRect>("BoundingBox"); } set { Set("BoundingBox", value); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000014")]
    public interface ICheckScheme
    {
        void Assign(ICheckScheme p0);
        bool VerifyApproval { get; set; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class CheckSchemeImpl : CidObject, ICheckScheme
    {
        internal CheckSchemeImpl() { }
        internal CheckSchemeImpl(DNodeClass node) : base(node) { }
        public void Assign(ICheckScheme p0) { AssignFrom(p0); }
        public bool VerifyApproval { get { return Get<bool>("VerifyApproval"); } set { Set("VerifyApproval", value); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000015")]
    public interface IConstraint
    {
        CATFunction CATFunction { get; set; }
        string DisplayName { get; set; }
        int Index { get; set; }
        string Name { get; set; }
        Script Script { get; set; }
        object ScriptRegionParameterTypes { get; set; }
        object ScriptRegionValidTypes { get; set; }
        string[] ScriptRegions { get; set; }
        string Tag { get; set; }
        EConstraintType Type { get; set; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class ConstraintImpl : CidObject, IConstraint
    {
        internal ConstraintImpl() { }
        internal ConstraintImpl(DNodeClass node) : base(node) { }
        public CATFunction CATFunction { get { return Get<CATFunction>("CATFunction"); } set { Set("CATFunction", value); } }
        public string DisplayName { get { return Get<string>("DisplayName"); } set { Set("DisplayName", value); } }
        public int Index { get { return Get<int>("Index"); } set { Set("Index", value); } }
        public string Name { get { return Get<string>("Name"); } set { Set("Name", value); } }
        public Script Script { get { return Get<Script>("Script"); } set { Set("Script", value); } }
        public object ScriptRegionParameterTypes { get { return Get<object>("ScriptRegionParameterTypes"); } set { Set("ScriptRegionParameterTypes", value); } }
        public object ScriptRegionValidTypes { get { return Get<object>("ScriptRegionValidTypes"); } set { Set("ScriptRegionValidTypes", value); } }
        public string[] ScriptRegions { get { return Get<string[]>("ScriptRegions"); } set { Set("ScriptRegions", value); } }
        public string Tag { get { return Get<string>("Tag"); } set { Set("Tag", value); } }
        public EConstraintType Type { get { return Get<EConstraintType>("Type"); } set { Set("Type", value); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000016")]
    public interface IConstraints : IEnumerable
    {
        void Assign(IConstraints p0);
        void Clear();
        int Count { get; }
        IConstraint Create(string Name, int IndexBefore);
        IConstraint Item(object Index);
        Keyed<object, bool> ItemExists { get; }
        void Move(int Index, int NewIndex);
        void Remove(int Index);
        IConstraint get_Item(object Index);
        bool get_ItemExists(object Index);
        [System.Runtime.CompilerServices.IndexerName("Entry")] IConstraint this[object Index] { get; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class ConstraintsImpl : CidCollection<IConstraint>, IConstraints
    {
        internal ConstraintsImpl() { }
        internal ConstraintsImpl(DNodeClass node) : base(node) { }
        public void Assign(IConstraints p0) { AssignFrom(p0); }
        public void Clear() { ClearItems(); }
        public IConstraint Create(string Name, int IndexBefore) { var item = NewItem(Name, "IndexBefore", IndexBefore); return item; }
        public IConstraint Item(object Index) { return ItemAt(Index); }
        public Keyed<object, bool> ItemExists { get { return new Keyed<object, bool>(get_ItemExists, null); } }
        public void Move(int Index, int NewIndex) { MoveItem(Index, NewIndex); }
        public void Remove(int Index) { RemoveItem(Index); }
        public IConstraint get_Item(object Index) { return ItemAt(Index); }
        public bool get_ItemExists(object Index) { return Exists(Index); }
        [System.Runtime.CompilerServices.IndexerName("Entry")] public IConstraint this[object Index] { get { return ItemAt(Index); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000017")]
    public interface IControl
    {
        string CIDVersion { get; set; }
        string Client { get; set; }
        IVersion CurrentVersion { get; set; }
        IHistory History { get; set; }
        bool IsSplitted { get; set; }
        bool SaveModifiedOnly { get; set; }
        bool SaveSelectedOnly { get; set; }
        bool Split { get; set; }
        string Tag { get; set; }
        int TraceLevel { get; set; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class ControlImpl : CidObject, IControl
    {
        internal ControlImpl() { }
        internal ControlImpl(DNodeClass node) : base(node) { }
        public string CIDVersion { get { return Get<string>("CIDVersion"); } set { Set("CIDVersion", value); } }
        public string Client { get { return Get<string>("Client"); } set { Set("Client", value); } }
        public IVersion CurrentVersion { get { return Get<IVersion>("CurrentVersion"); } set { Set("CurrentVersion", value); } }
        public IHistory History { get { return Get<IHistory>("History"); } set { Set("History", value); } }
        public bool IsSplitted { get { return Get<bool>("IsSplitted"); } set { Set("IsSplitted", value); } }
        public bool SaveModifiedOnly { get { return Get<bool>("SaveModifiedOnly"); } set { Set("SaveModifiedOnly", value); } }
        public bool SaveSelectedOnly { get { return Get<bool>("SaveSelectedOnly"); } set { Set("SaveSelectedOnly", value); } }
        public bool Split { get { return Get<bool>("Split"); } set { Set("Split", value); } }
        public string Tag { get { return Get<string>("Tag"); } set { Set("Tag", value); } }
        public int TraceLevel { get { return Get<int>("TraceLevel"); } set { Set("TraceLevel", value); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000018")]
    public interface ICustomDocLevel
    {
        Keyed<string, DGraph> CustomNode { get; }
        string DisplayName { get; set; }
        int Index { get; set; }
        string Name { get; set; }
        IScripts Scripts { get; set; }
        string Tag { get; set; }
        DGraph get_CustomNode(string key);
        void set_CustomNode(string key, DGraph value);
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class CustomDocLevelImpl : CidObject, ICustomDocLevel
    {
        internal CustomDocLevelImpl() { }
        internal CustomDocLevelImpl(DNodeClass node) : base(node) { }
        public Keyed<string, DGraph> CustomNode { get { return new Keyed<string, DGraph>(get_CustomNode, set_CustomNode); } }
        public string DisplayName { get { return Get<string>("DisplayName"); } set { Set("DisplayName", value); } }
        public int Index { get { return Get<int>("Index"); } set { Set("Index", value); } }
        public string Name { get { return Get<string>("Name"); } set { Set("Name", value); } }
        public IScripts Scripts { get { return Get<IScripts>("Scripts"); } set { Set("Scripts", value); } }
        public string Tag { get { return Get<string>("Tag"); } set { Set("Tag", value); } }
        public DGraph get_CustomNode(string key) { return GetKeyed<DGraph>("CustomNode", key); }
        public void set_CustomNode(string key, DGraph value) { SetKeyed("CustomNode", key, value); }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000019")]
    public interface ICustomDocLevels : IEnumerable
    {
        void Clear();
        int Count { get; }
        ICustomDocLevel Create(string Name, int IndexBefore);
        ICustomDocLevel Item(object Index);
        Keyed<object, bool> ItemExists { get; }
        void Move(int Index, int NewIndex);
        void Remove(int Index);
        ICustomDocLevel get_Item(object Index);
        bool get_ItemExists(object Index);
        [System.Runtime.CompilerServices.IndexerName("Entry")] ICustomDocLevel this[object Index] { get; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class CustomDocLevelsImpl : CidCollection<ICustomDocLevel>, ICustomDocLevels
    {
        internal CustomDocLevelsImpl() { }
        internal CustomDocLevelsImpl(DNodeClass node) : base(node) { }
        public void Clear() { ClearItems(); }
        public ICustomDocLevel Create(string Name, int IndexBefore) { var item = NewItem(Name, "IndexBefore", IndexBefore); return item; }
        public ICustomDocLevel Item(object Index) { return ItemAt(Index); }
        public Keyed<object, bool> ItemExists { get { return new Keyed<object, bool>(get_ItemExists, null); } }
        public void Move(int Index, int NewIndex) { MoveItem(Index, NewIndex); }
        public void Remove(int Index) { RemoveItem(Index); }
        public ICustomDocLevel get_Item(object Index) { return ItemAt(Index); }
        public bool get_ItemExists(object Index) { return Exists(Index); }
        [System.Runtime.CompilerServices.IndexerName("Entry")] public ICustomDocLevel this[object Index] { get { return ItemAt(Index); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-00000000001A")]
    public interface ICustomRegion
    {
        Rect AnalyzeROI { get; set; }
        Rect BoundingBox { get; set; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class CustomRegionImpl : CidObject, ICustomRegion
    {
        internal CustomRegionImpl() { }
        internal CustomRegionImpl(DNodeClass node) : base(node) { }
        public Rect AnalyzeROI { get { return Get<Rect>("AnalyzeROI"); } set { Set("AnalyzeROI", value); } }
        public Rect BoundingBox { get { return Get<Rect>("BoundingBox"); } set { Set("BoundingBox", value); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-00000000001B")]
    public interface ICustomRegionTemplate
    {
        string[] Links { get; set; }
        string ProgID { get; set; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class CustomRegionTemplateImpl : CidObject, ICustomRegionTemplate
    {
        internal CustomRegionTemplateImpl() { }
        internal CustomRegionTemplateImpl(DNodeClass node) : base(node) { }
        public string[] Links { get { return Get<string[]>("Links"); } set { Set("Links", value); } }
        public string ProgID { get { return Get<string>("ProgID"); } set { Set("ProgID", value); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-00000000001C")]
    public interface IDBLayout
    {
        Keyed<string, DGraph> CustomNode { get; }
        IMasterDataTables MasterDataTables { get; set; }
        IMatchParameters MatchParameters { get; set; }
        DGraph get_CustomNode(string key);
        void set_CustomNode(string key, DGraph value);
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class DBLayoutImpl : CidObject, IDBLayout
    {
        internal DBLayoutImpl() { }
        internal DBLayoutImpl(DNodeClass node) : base(node) { }
        public Keyed<string, DGraph> CustomNode { get { return new Keyed<string, DGraph>(get_CustomNode, set_CustomNode); } }
        public IMasterDataTables MasterDataTables { get { return Get<IMasterDataTables>("MasterDataTables"); } set { Set("MasterDataTables", value); } }
        public IMatchParameters MatchParameters { get { return Get<IMatchParameters>("MatchParameters"); } set { Set("MatchParameters", value); } }
        public DGraph get_CustomNode(string key) { return GetKeyed<DGraph>("CustomNode", key); }
        public void set_CustomNode(string key, DGraph value) { SetKeyed("CustomNode", key, value); }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-00000000001D")]
    public interface IDTDecision
    {
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class DTDecisionImpl : CidObject, IDTDecision
    {
        internal DTDecisionImpl() { }
        internal DTDecisionImpl(DNodeClass node) : base(node) { }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-00000000001E")]
    public interface IDTDecisionAnchorPoints
    {
        IAnchorPoints AnchorPoints { get; set; }
        bool AutomaticOrientation { get; set; }
        int AutomaticOrientationMethod { get; set; }
        bool BottomToTop { get; set; }
        Keyed<string, DGraph> CustomNode { get; }
        bool FixOrientation { get; set; }
        bool LeftToRight { get; set; }
        int RotationDegree { get; set; }
        EImageRotationDetecting RotationDetecting { get; set; }
        DGraph get_CustomNode(string key);
        void set_CustomNode(string key, DGraph value);
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class DTDecisionAnchorPointsImpl : CidObject, IDTDecisionAnchorPoints
    {
        internal DTDecisionAnchorPointsImpl() { }
        internal DTDecisionAnchorPointsImpl(DNodeClass node) : base(node) { }
        public IAnchorPoints AnchorPoints { get { return Get<IAnchorPoints>("AnchorPoints"); } set { Set("AnchorPoints", value); } }
        public bool AutomaticOrientation { get { return Get<bool>("AutomaticOrientation"); } set { Set("AutomaticOrientation", value); } }
        public int AutomaticOrientationMethod { get { return Get<int>("AutomaticOrientationMethod"); } set { Set("AutomaticOrientationMethod", value); } }
        public bool BottomToTop { get { return Get<bool>("BottomToTop"); } set { Set("BottomToTop", value); } }
        public Keyed<string, DGraph> CustomNode { get { return new Keyed<string, DGraph>(get_CustomNode, set_CustomNode); } }
        public bool FixOrientation { get { return Get<bool>("FixOrientation"); } set { Set("FixOrientation", value); } }
        public bool LeftToRight { get { return Get<bool>("LeftToRight"); } set { Set("LeftToRight", value); } }
        public int RotationDegree { get { return Get<int>("RotationDegree"); } set { Set("RotationDegree", value); } }
        public EImageRotationDetecting RotationDetecting { get { return Get<EImageRotationDetecting>("RotationDetecting"); } set { Set("RotationDetecting", value); } }
        public DGraph get_CustomNode(string key) { return GetKeyed<DGraph>("CustomNode", key); }
        public void set_CustomNode(string key, DGraph value) { SetKeyed("CustomNode", key, value); }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-00000000001F")]
    public interface IDTDecisionCombination
    {
        bool AutomaticOrientation { get; set; }
        int AutomaticOrientationMethod { get; set; }
        bool BottomToTop { get; set; }
        Keyed<string, DGraph> CustomNode { get; }
        bool FixOrientation { get; set; }
        bool LeftToRight { get; set; }
        int RotationDegree { get; set; }
        EImageRotationDetecting RotationDetecting { get; set; }
        DGraph get_CustomNode(string key);
        void set_CustomNode(string key, DGraph value);
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class DTDecisionCombinationImpl : CidObject, IDTDecisionCombination
    {
        internal DTDecisionCombinationImpl() { }
        internal DTDecisionCombinationImpl(DNodeClass node) : base(node) { }
        public bool AutomaticOrientation { get { return Get<bool>("AutomaticOrientation"); } set { Set("AutomaticOrientation", value); } }
        public int AutomaticOrientationMethod { get { return Get<int>("AutomaticOrientationMethod"); } set { Set("AutomaticOrientationMethod", value); } }
        public bool BottomToTop { get { return Get<bool>("BottomToTop"); } set { Set("BottomToTop", value); } }
        public Keyed<string, DGraph> CustomNode { get { return new Keyed<string, DGraph>(get_CustomNode, set_CustomNode); } }
        public bool FixOrientation { get { return Get<bool>("FixOrientation"); } set { Set("FixOrientation", value); } }
        public bool LeftToRight { get { return Get<bool>("LeftToRight"); } set { Set("LeftToRight", value); } }
        public int RotationDegree { get { return Get<int>("RotationDegree"); } set { Set("RotationDegree", value); } }
        public EImageRotationDetecting RotationDetecting { get { return Get<EImageRotationDetecting>("RotationDetecting"); } set { Set("RotationDetecting", value); } }
        public DGraph get_CustomNode(string key) { return GetKeyed<DGraph>("CustomNode", key); }
        public void set_CustomNode(string key, DGraph value) { SetKeyed("CustomNode", key, value); }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000020")]
    public interface IDTDecisionCommonKey
    {
        bool AutomaticOrientation { get; set; }
        int AutomaticOrientationMethod { get; set; }
        bool BottomToTop { get; set; }
        string Classifier { get; set; }
        double Confidence { get; set; }
        Keyed<string, DGraph> CustomNode { get; }
        bool FixOrientation { get; set; }
        bool LeftToRight { get; set; }
        Rect MaxSize { get; set; }
        Rect MinSize { get; set; }
        Rect ROI { get; set; }
        bool Resegment { get; set; }
        int RotationDegree { get; set; }
        EImageRotationDetecting RotationDetecting { get; set; }
        Rect Size { get; set; }
        bool UseWordSegments { get; set; }
        DGraph get_CustomNode(string key);
        void set_CustomNode(string key, DGraph value);
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class DTDecisionCommonKeyImpl : CidObject, IDTDecisionCommonKey
    {
        internal DTDecisionCommonKeyImpl() { }
        internal DTDecisionCommonKeyImpl(DNodeClass node) : base(node) { }
        public bool AutomaticOrientation { get { return Get<bool>("AutomaticOrientation"); } set { Set("AutomaticOrientation", value); } }
        public int AutomaticOrientationMethod { get { return Get<int>("AutomaticOrientationMethod"); } set { Set("AutomaticOrientationMethod", value); } }
        public bool BottomToTop { get { return Get<bool>("BottomToTop"); } set { Set("BottomToTop", value); } }
        public string Classifier { get { return Get<string>("Classifier"); } set { Set("Classifier", value); } }
        public double Confidence { get { return Get<double>("Confidence"); } set { Set("Confidence", value); } }
        public Keyed<string, DGraph> CustomNode { get { return new Keyed<string, DGraph>(get_CustomNode, set_CustomNode); } }
        public bool FixOrientation { get { return Get<bool>("FixOrientation"); } set { Set("FixOrientation", value); } }
        public bool LeftToRight { get { return Get<bool>("LeftToRight"); } set { Set("LeftToRight", value); } }
        public Rect MaxSize { get { return Get<Rect>("MaxSize"); } set { Set("MaxSize", value); } }
        public Rect MinSize { get { return Get<Rect>("MinSize"); } set { Set("MinSize", value); } }
        public Rect ROI { get { return Get<Rect>("ROI"); } set { Set("ROI", value); } }
        public bool Resegment { get { return Get<bool>("Resegment"); } set { Set("Resegment", value); } }
        public int RotationDegree { get { return Get<int>("RotationDegree"); } set { Set("RotationDegree", value); } }
        public EImageRotationDetecting RotationDetecting { get { return Get<EImageRotationDetecting>("RotationDetecting"); } set { Set("RotationDetecting", value); } }
        public Rect Size { get { return Get<Rect>("Size"); } set { Set("Size", value); } }
        public bool UseWordSegments { get { return Get<bool>("UseWordSegments"); } set { Set("UseWordSegments", value); } }
        public DGraph get_CustomNode(string key) { return GetKeyed<DGraph>("CustomNode", key); }
        public void set_CustomNode(string key, DGraph value) { SetKeyed("CustomNode", key, value); }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000021")]
    public interface IDTDecisionCustom
    {
        Keyed<string, DGraph> CustomNode { get; }
        DGraph get_CustomNode(string key);
        void set_CustomNode(string key, DGraph value);
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class DTDecisionCustomImpl : CidObject, IDTDecisionCustom
    {
        internal DTDecisionCustomImpl() { }
        internal DTDecisionCustomImpl(DNodeClass node) : base(node) { }
        public Keyed<string, DGraph> CustomNode { get { return new Keyed<string, DGraph>(get_CustomNode, set_CustomNode); } }
        public DGraph get_CustomNode(string key) { return GetKeyed<DGraph>("CustomNode", key); }
        public void set_CustomNode(string key, DGraph value) { SetKeyed("CustomNode", key, value); }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000022")]
    public interface IDTDecisionLayout
    {
        bool AutomaticOrientation { get; set; }
        int AutomaticOrientationMethod { get; set; }
        bool BottomToTop { get; set; }
        Keyed<string, DGraph> CustomNode { get; }
        bool FixOrientation { get; set; }
        bool LeftToRight { get; set; }
        int RotationDegree { get; set; }
        EImageRotationDetecting RotationDetecting { get; set; }
        DGraph get_CustomNode(string key);
        void set_CustomNode(string key, DGraph value);
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class DTDecisionLayoutImpl : CidObject, IDTDecisionLayout
    {
        internal DTDecisionLayoutImpl() { }
        internal DTDecisionLayoutImpl(DNodeClass node) : base(node) { }
        public bool AutomaticOrientation { get { return Get<bool>("AutomaticOrientation"); } set { Set("AutomaticOrientation", value); } }
        public int AutomaticOrientationMethod { get { return Get<int>("AutomaticOrientationMethod"); } set { Set("AutomaticOrientationMethod", value); } }
        public bool BottomToTop { get { return Get<bool>("BottomToTop"); } set { Set("BottomToTop", value); } }
        public Keyed<string, DGraph> CustomNode { get { return new Keyed<string, DGraph>(get_CustomNode, set_CustomNode); } }
        public bool FixOrientation { get { return Get<bool>("FixOrientation"); } set { Set("FixOrientation", value); } }
        public bool LeftToRight { get { return Get<bool>("LeftToRight"); } set { Set("LeftToRight", value); } }
        public int RotationDegree { get { return Get<int>("RotationDegree"); } set { Set("RotationDegree", value); } }
        public EImageRotationDetecting RotationDetecting { get { return Get<EImageRotationDetecting>("RotationDetecting"); } set { Set("RotationDetecting", value); } }
        public DGraph get_CustomNode(string key) { return GetKeyed<DGraph>("CustomNode", key); }
        public void set_CustomNode(string key, DGraph value) { SetKeyed("CustomNode", key, value); }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000023")]
    public interface IDTFeature
    {
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class DTFeatureImpl : CidObject, IDTFeature
    {
        internal DTFeatureImpl() { }
        internal DTFeatureImpl(DNodeClass node) : base(node) { }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000024")]
    public interface IDTFeatureMatch
    {
        Keyed<string, DGraph> CustomNode { get; }
        object FeatureMatchData { get; set; }
        EFeatureMatchType MatchType { get; set; }
        string Name { get; set; }
        void Rename(string Name);
        string Tag { get; set; }
        DGraph get_CustomNode(string key);
        void set_CustomNode(string key, DGraph value);
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class DTFeatureMatchImpl : CidObject, IDTFeatureMatch
    {
        internal DTFeatureMatchImpl() { }
        internal DTFeatureMatchImpl(DNodeClass node) : base(node) { }
        public Keyed<string, DGraph> CustomNode { get { return new Keyed<string, DGraph>(get_CustomNode, set_CustomNode); } }
        public EFeatureMatchType MatchType { get { return Get<EFeatureMatchType>("MatchType"); } set { Set("MatchType", value); } }
        public string Name { get { return Get<string>("Name"); } set { Set("Name", value); } }
        public void Rename(string Name) { RenameTo(Name); }
        public string Tag { get { return Get<string>("Tag"); } set { Set("Tag", value); } }
        public DGraph get_CustomNode(string key) { return GetKeyed<DGraph>("CustomNode", key); }
        public void set_CustomNode(string key, DGraph value) { SetKeyed("CustomNode", key, value); }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000025")]
    public interface IDTFeatureMatchData
    {
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class DTFeatureMatchDataImpl : CidObject, IDTFeatureMatchData
    {
        internal DTFeatureMatchDataImpl() { }
        internal DTFeatureMatchDataImpl(DNodeClass node) : base(node) { }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000026")]
    public interface IDTFeatureMatchGreyTone
    {
        Keyed<string, DGraph> CustomNode { get; }
        TRange GreyTone { get; set; }
        Rect ROI { get; set; }
        DGraph get_CustomNode(string key);
        void set_CustomNode(string key, DGraph value);
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class DTFeatureMatchGreyToneImpl : CidObject, IDTFeatureMatchGreyTone
    {
        internal DTFeatureMatchGreyToneImpl() { }
        internal DTFeatureMatchGreyToneImpl(DNodeClass node) : base(node) { }
        public Keyed<string, DGraph> CustomNode { get { return new Keyed<string, DGraph>(get_CustomNode, set_CustomNode); } }
        public TRange GreyTone { get { return Get<TRange>("GreyTone"); } set { Set("GreyTone", value); } }
        public Rect ROI { get { return Get<Rect>("ROI"); } set { Set("ROI", value); } }
        public DGraph get_CustomNode(string key) { return GetKeyed<DGraph>("CustomNode", key); }
        public void set_CustomNode(string key, DGraph value) { SetKeyed("CustomNode", key, value); }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000027")]
    public interface IDTFeatureMatchImageSize
    {
        Keyed<string, DGraph> CustomNode { get; }
        TRange ImageHeight { get; set; }
        TRange ImageWidth { get; set; }
        DGraph get_CustomNode(string key);
        void set_CustomNode(string key, DGraph value);
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class DTFeatureMatchImageSizeImpl : CidObject, IDTFeatureMatchImageSize
    {
        internal DTFeatureMatchImageSizeImpl() { }
        internal DTFeatureMatchImageSizeImpl(DNodeClass node) : base(node) { }
        public Keyed<string, DGraph> CustomNode { get { return new Keyed<string, DGraph>(get_CustomNode, set_CustomNode); } }
        public TRange ImageHeight { get { return Get<TRange>("ImageHeight"); } set { Set("ImageHeight", value); } }
        public TRange ImageWidth { get { return Get<TRange>("ImageWidth"); } set { Set("ImageWidth", value); } }
        public DGraph get_CustomNode(string key) { return GetKeyed<DGraph>("CustomNode", key); }
        public void set_CustomNode(string key, DGraph value) { SetKeyed("CustomNode", key, value); }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000028")]
    public interface IDTFeatureMatchIterator
    {
        IDTFeatureMatch CurrentItem { get; }
        void Next();
        void Reset();
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class DTFeatureMatchIteratorImpl : CidIterator<IDTFeatureMatch>, IDTFeatureMatchIterator
    {
        internal DTFeatureMatchIteratorImpl(IEnumerable items) : base(items) { }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000029")]
    public interface IDTFeatureMatchObjectShape
    {
        Keyed<string, DGraph> CustomNode { get; }
        Rect ObjectMaxSize { get; set; }
        Rect ObjectMinSize { get; set; }
        TRange ObjectPixel { get; set; }
        Rect ROI { get; set; }
        DGraph get_CustomNode(string key);
        void set_CustomNode(string key, DGraph value);
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class DTFeatureMatchObjectShapeImpl : CidObject, IDTFeatureMatchObjectShape
    {
        internal DTFeatureMatchObjectShapeImpl() { }
        internal DTFeatureMatchObjectShapeImpl(DNodeClass node) : base(node) { }
        public Keyed<string, DGraph> CustomNode { get { return new Keyed<string, DGraph>(get_CustomNode, set_CustomNode); } }
        public Rect ObjectMaxSize { get { return Get<Rect>("ObjectMaxSize"); } set { Set("ObjectMaxSize", value); } }
        public Rect ObjectMinSize { get { return Get<Rect>("ObjectMinSize"); } set { Set("ObjectMinSize", value); } }
        public TRange ObjectPixel { get { return Get<TRange>("ObjectPixel"); } set { Set("ObjectPixel", value); } }
        public Rect ROI { get { return Get<Rect>("ROI"); } set { Set("ROI", value); } }
        public DGraph get_CustomNode(string key) { return GetKeyed<DGraph>("CustomNode", key); }
        public void set_CustomNode(string key, DGraph value) { SetKeyed("CustomNode", key, value); }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-00000000002A")]
    public interface IDTFeatureMatchTextKey
    {
        double Confidence { get; set; }
        Keyed<string, DGraph> CustomNode { get; }
        Rect MaxSize { get; set; }
        Rect MinSize { get; set; }
        bool Positioning { get; set; }
        Rect ROI { get; set; }
        bool Resegment { get; set; }
        Rect Size { get; set; }
        string[] TextKeys { get; set; }
        bool TrueOnEmpty { get; set; }
        bool TrueOnNotEmpty { get; set; }
        DGraph get_CustomNode(string key);
        void set_CustomNode(string key, DGraph value);
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class DTFeatureMatchTextKeyImpl : CidObject, IDTFeatureMatchTextKey
    {
        internal DTFeatureMatchTextKeyImpl() { }
        internal DTFeatureMatchTextKeyImpl(DNodeClass node) : base(node) { }
        public double Confidence { get { return Get<double>("Confidence"); } set { Set("Confidence", value); } }
        public Keyed<string, DGraph> CustomNode { get { return new Keyed<string, DGraph>(get_CustomNode, set_CustomNode); } }
        public Rect MaxSize { get { return Get<Rect>("MaxSize"); } set { Set("MaxSize", value); } }
        public Rect MinSize { get { return Get<Rect>("MinSize"); } set { Set("MinSize", value); } }
        public bool Positioning { get { return Get<bool>("Positioning"); } set { Set("Positioning", value); } }
        public Rect ROI { get { return Get<Rect>("ROI"); } set { Set("ROI", value); } }
        public bool Resegment { get { return Get<bool>("Resegment"); } set { Set("Resegment", value); } }
        public Rect Size { get { return Get<Rect>("Size"); } set { Set("Size", value); } }
        public string[] TextKeys { get { return Get<string[]>("TextKeys"); } set { Set("TextKeys", value); } }
        public bool TrueOnEmpty { get { return Get<bool>("TrueOnEmpty"); } set { Set("TrueOnEmpty", value); } }
        public bool TrueOnNotEmpty { get { return Get<bool>("TrueOnNotEmpty"); } set { Set("TrueOnNotEmpty", value); } }
        public DGraph get_CustomNode(string key) { return GetKeyed<DGraph>("CustomNode", key); }
        public void set_CustomNode(string key, DGraph value) { SetKeyed("CustomNode", key, value); }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-00000000002B")]
    public interface IDTFeatureMatchTextLine
    {
        double Confidence { get; set; }
        Keyed<string, DGraph> CustomNode { get; }
        Rect MaxSize { get; set; }
        Rect MinSize { get; set; }
        bool Positioning { get; set; }
        Rect ROI { get; set; }
        bool Resegment { get; set; }
        Rect Size { get; set; }
        string[] TextLines { get; set; }
        bool TrueOnEmpty { get; set; }
        bool TrueOnNotEmpty { get; set; }
        TRange WordCount { get; set; }
        DGraph get_CustomNode(string key);
        void set_CustomNode(string key, DGraph value);
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class DTFeatureMatchTextLineImpl : CidObject, IDTFeatureMatchTextLine
    {
        internal DTFeatureMatchTextLineImpl() { }
        internal DTFeatureMatchTextLineImpl(DNodeClass node) : base(node) { }
        public double Confidence { get { return Get<double>("Confidence"); } set { Set("Confidence", value); } }
        public Keyed<string, DGraph> CustomNode { get { return new Keyed<string, DGraph>(get_CustomNode, set_CustomNode); } }
        public Rect MaxSize { get { return Get<Rect>("MaxSize"); } set { Set("MaxSize", value); } }
        public Rect MinSize { get { return Get<Rect>("MinSize"); } set { Set("MinSize", value); } }
        public bool Positioning { get { return Get<bool>("Positioning"); } set { Set("Positioning", value); } }
        public Rect ROI { get { return Get<Rect>("ROI"); } set { Set("ROI", value); } }
        public bool Resegment { get { return Get<bool>("Resegment"); } set { Set("Resegment", value); } }
        public Rect Size { get { return Get<Rect>("Size"); } set { Set("Size", value); } }
        public string[] TextLines { get { return Get<string[]>("TextLines"); } set { Set("TextLines", value); } }
        public bool TrueOnEmpty { get { return Get<bool>("TrueOnEmpty"); } set { Set("TrueOnEmpty", value); } }
        public bool TrueOnNotEmpty { get { return Get<bool>("TrueOnNotEmpty"); } set { Set("TrueOnNotEmpty", value); } }
        public TRange WordCount { get { return Get<TRange>("WordCount"); } set { Set("WordCount", value); } }
        public DGraph get_CustomNode(string key) { return GetKeyed<DGraph>("CustomNode", key); }
        public void set_CustomNode(string key, DGraph value) { SetKeyed("CustomNode", key, value); }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-00000000002C")]
    public interface IDTFeatureMatches : IEnumerable
    {
        int Count { get; }
        IDTFeatureMatch Create(string Name, EFeatureMatchType MatchType);
        IDTFeatureMatch Item(object Index);
        Keyed<object, bool> ItemExists { get; }
        IDTFeatureMatchIterator Iterator { get; }
        void Remove(string Name);
        IDTFeatureMatch get_Item(object Index);
        bool get_ItemExists(object Index);
        [System.Runtime.CompilerServices.IndexerName("Entry")] IDTFeatureMatch this[object Index] { get; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class DTFeatureMatchesImpl : CidCollection<IDTFeatureMatch>, IDTFeatureMatches
    {
        internal DTFeatureMatchesImpl() { }
        internal DTFeatureMatchesImpl(DNodeClass node) : base(node) { }
        public IDTFeatureMatch Create(string Name, EFeatureMatchType MatchType) { var item = NewItem(Name, "MatchType", MatchType); return item; }
        public IDTFeatureMatch Item(object Index) { return ItemAt(Index); }
        public Keyed<object, bool> ItemExists { get { return new Keyed<object, bool>(get_ItemExists, null); } }
        public IDTFeatureMatchIterator Iterator { get { return new DTFeatureMatchIteratorImpl(this); } }
        public void Remove(string Name) { RemoveItem(Name); }
        public IDTFeatureMatch get_Item(object Index) { return ItemAt(Index); }
        public bool get_ItemExists(object Index) { return Exists(Index); }
        [System.Runtime.CompilerServices.IndexerName("Entry")] public IDTFeatureMatch this[object Index] { get { return ItemAt(Index); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-00000000002D")]
    public interface IDTFeaturesAnchorPoints
    {
        IDTFeatureMatches FeatureMatches { get; set; }
        string MatchExpression { get; set; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class DTFeaturesAnchorPointsImpl : CidObject, IDTFeaturesAnchorPoints
    {
        internal DTFeaturesAnchorPointsImpl() { }
        internal DTFeaturesAnchorPointsImpl(DNodeClass node) : base(node) { }
        public IDTFeatureMatches FeatureMatches { get { return Get<IDTFeatureMatches>("FeatureMatches"); } set { Set("FeatureMatches", value); } }
        public string MatchExpression { get { return Get<string>("MatchExpression"); } set { Set("MatchExpression", value); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-00000000002E")]
    public interface IDTFeaturesCombination
    {
        IDTFeatureMatches FeatureMatches { get; set; }
        string MatchExpression { get; set; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class DTFeaturesCombinationImpl : CidObject, IDTFeaturesCombination
    {
        internal DTFeaturesCombinationImpl() { }
        internal DTFeaturesCombinationImpl(DNodeClass node) : base(node) { }
        public IDTFeatureMatches FeatureMatches { get { return Get<IDTFeatureMatches>("FeatureMatches"); } set { Set("FeatureMatches", value); } }
        public string MatchExpression { get { return Get<string>("MatchExpression"); } set { Set("MatchExpression", value); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-00000000002F")]
    public interface IDTFeaturesCommonKey
    {
        IDTFeatureMatches FeatureMatches { get; set; }
        string MatchExpression { get; set; }
        string[] TextKeys { get; set; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class DTFeaturesCommonKeyImpl : CidObject, IDTFeaturesCommonKey
    {
        internal DTFeaturesCommonKeyImpl() { }
        internal DTFeaturesCommonKeyImpl(DNodeClass node) : base(node) { }
        public IDTFeatureMatches FeatureMatches { get { return Get<IDTFeatureMatches>("FeatureMatches"); } set { Set("FeatureMatches", value); } }
        public string MatchExpression { get { return Get<string>("MatchExpression"); } set { Set("MatchExpression", value); } }
        public string[] TextKeys { get { return Get<string[]>("TextKeys"); } set { Set("TextKeys", value); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000030")]
    public interface IDTFeaturesDecisionCustom
    {
        IDTFeatureMatches FeatureMatches { get; set; }
        string MatchExpression { get; set; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class DTFeaturesDecisionCustomImpl : CidObject, IDTFeaturesDecisionCustom
    {
        internal DTFeaturesDecisionCustomImpl() { }
        internal DTFeaturesDecisionCustomImpl(DNodeClass node) : base(node) { }
        public IDTFeatureMatches FeatureMatches { get { return Get<IDTFeatureMatches>("FeatureMatches"); } set { Set("FeatureMatches", value); } }
        public string MatchExpression { get { return Get<string>("MatchExpression"); } set { Set("MatchExpression", value); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000031")]
    public interface IDTFeaturesLayout
    {
        IDTFeatureMatches FeatureMatches { get; set; }
        byte[] FingerPrint { get; set; }
        string MatchExpression { get; set; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class DTFeaturesLayoutImpl : CidObject, IDTFeaturesLayout
    {
        internal DTFeaturesLayoutImpl() { }
        internal DTFeaturesLayoutImpl(DNodeClass node) : base(node) { }
        public IDTFeatureMatches FeatureMatches { get { return Get<IDTFeatureMatches>("FeatureMatches"); } set { Set("FeatureMatches", value); } }
        public byte[] FingerPrint { get { return Get<byte[]>("FingerPrint"); } set { Set("FingerPrint", value); } }
        public string MatchExpression { get { return Get<string>("MatchExpression"); } set { Set("MatchExpression", value); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000032")]
    public interface IDTRegionParameter
    {
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class DTRegionParameterImpl : CidObject, IDTRegionParameter
    {
        internal DTRegionParameterImpl() { }
        internal DTRegionParameterImpl(DNodeClass node) : base(node) { }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000033")]
    public interface IDTRegionParameterTemplate
    {
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class DTRegionParameterTemplateImpl : CidObject, IDTRegionParameterTemplate
    {
        internal DTRegionParameterTemplateImpl() { }
        internal DTRegionParameterTemplateImpl(DNodeClass node) : base(node) { }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000034")]
    public interface IDataEvent
    {
        string Comment { get; set; }
        bool CustomEvent { get; set; }
        string Description { get; set; }
        int Index { get; set; }
        string Name { get; set; }
        int ObjectLevel { get; set; }
        ECIDObjectType ObjectType { get; set; }
        string ParameterList { get; set; }
        string Prefix { get; set; }
        string Tag { get; set; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class DataEventImpl : CidObject, IDataEvent
    {
        internal DataEventImpl() { }
        internal DataEventImpl(DNodeClass node) : base(node) { }
        public string Comment { get { return Get<string>("Comment"); } set { Set("Comment", value); } }
        public bool CustomEvent { get { return Get<bool>("CustomEvent"); } set { Set("CustomEvent", value); } }
        public string Description { get { return Get<string>("Description"); } set { Set("Description", value); } }
        public int Index { get { return Get<int>("Index"); } set { Set("Index", value); } }
        public string Name { get { return Get<string>("Name"); } set { Set("Name", value); } }
        public int ObjectLevel { get { return Get<int>("ObjectLevel"); } set { Set("ObjectLevel", value); } }
        public ECIDObjectType ObjectType { get { return Get<ECIDObjectType>("ObjectType"); } set { Set("ObjectType", value); } }
        public string ParameterList { get { return Get<string>("ParameterList"); } set { Set("ParameterList", value); } }
        public string Prefix { get { return Get<string>("Prefix"); } set { Set("Prefix", value); } }
        public string Tag { get { return Get<string>("Tag"); } set { Set("Tag", value); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000035")]
    public interface IDataEvents : IEnumerable
    {
        void Clear();
        int Count { get; }
        IDataEvent Create(string Name, int IndexBefore);
        IDataEvent Item(object Index);
        Keyed<object, bool> ItemExists { get; }
        void Move(int Index, int NewIndex);
        void Remove(int Index);
        IDataEvent get_Item(object Index);
        bool get_ItemExists(object Index);
        [System.Runtime.CompilerServices.IndexerName("Entry")] IDataEvent this[object Index] { get; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class DataEventsImpl : CidCollection<IDataEvent>, IDataEvents
    {
        internal DataEventsImpl() { }
        internal DataEventsImpl(DNodeClass node) : base(node) { }
        public void Clear() { ClearItems(); }
        public IDataEvent Create(string Name, int IndexBefore) { var item = NewItem(Name, "IndexBefore", IndexBefore); return item; }
        public IDataEvent Item(object Index) { return ItemAt(Index); }
        public Keyed<object, bool> ItemExists { get { return new Keyed<object, bool>(get_ItemExists, null); } }
        public void Move(int Index, int NewIndex) { MoveItem(Index, NewIndex); }
        public void Remove(int Index) { RemoveItem(Index); }
        public IDataEvent get_Item(object Index) { return ItemAt(Index); }
        public bool get_ItemExists(object Index) { return Exists(Index); }
        [System.Runtime.CompilerServices.IndexerName("Entry")] public IDataEvent this[object Index] { get { return ItemAt(Index); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000036")]
    public interface IDate
    {
        Rect AnalyzeROI { get; set; }
        Rect BoundingBox { get; set; }
        string Format { get; set; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class DateImpl : CidObject, IDate
    {
        internal DateImpl() { }
        internal DateImpl(DNodeClass node) : base(node) { }
        public Rect AnalyzeROI { get { return Get<Rect>("AnalyzeROI"); } set { Set("AnalyzeROI", value); } }
        public Rect BoundingBox { get { return Get<Rect>("BoundingBox"); } set { Set("BoundingBox", value); } }
        public string Format { get { return Get<string>("Format"); } set { Set("Format", value); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000037")]
    public interface IDateTemplate
    {
        string Format { get; set; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class DateTemplateImpl : CidObject, IDateTemplate
    {
        internal DateTemplateImpl() { }
        internal DateTemplateImpl(DNodeClass node) : base(node) { }
        public string Format { get { return Get<string>("Format"); } set { Set("Format", value); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000038")]
    public interface IDecimal
    {
        Rect AnalyzeROI { get; set; }
        Rect BoundingBox { get; set; }
        int MaxPrecision { get; set; }
        int MinPrecision { get; set; }
        bool OverridePrecision { get; set; }
        int Precision { get; set; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class DecimalImpl : CidObject, IDecimal
    {
        internal DecimalImpl() { }
        internal DecimalImpl(DNodeClass node) : base(node) { }
        public Rect AnalyzeROI { get { return Get<Rect>("AnalyzeROI"); } set { Set("AnalyzeROI", value); } }
        public Rect BoundingBox { get { return Get<Rect>("BoundingBox"); } set { Set("BoundingBox", value); } }
        public int MaxPrecision { get { return Get<int>("MaxPrecision"); } set { Set("MaxPrecision", value); } }
        public int MinPrecision { get { return Get<int>("MinPrecision"); } set { Set("MinPrecision", value); } }
        public bool OverridePrecision { get { return Get<bool>("OverridePrecision"); } set { Set("OverridePrecision", value); } }
        public int Precision { get { return Get<int>("Precision"); } set { Set("Precision", value); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000039")]
    public interface IDecimalTemplate
    {
        int MaxPrecision { get; set; }
        int MinPrecision { get; set; }
        int Precision { get; set; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class DecimalTemplateImpl : CidObject, IDecimalTemplate
    {
        internal DecimalTemplateImpl() { }
        internal DecimalTemplateImpl(DNodeClass node) : base(node) { }
        public int MaxPrecision { get { return Get<int>("MaxPrecision"); } set { Set("MaxPrecision", value); } }
        public int MinPrecision { get { return Get<int>("MinPrecision"); } set { Set("MinPrecision", value); } }
        public int Precision { get { return Get<int>("Precision"); } set { Set("Precision", value); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-00000000003A")]
    public interface IDesignerPlugIn
    {
        string Description { get; set; }
        string DisplayName { get; set; }
        int Index { get; set; }
        string Name { get; set; }
        string ProgID { get; set; }
        EDesignerPlugInType Type { get; set; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class DesignerPlugInImpl : CidObject, IDesignerPlugIn
    {
        internal DesignerPlugInImpl() { }
        internal DesignerPlugInImpl(DNodeClass node) : base(node) { }
        public string Description { get { return Get<string>("Description"); } set { Set("Description", value); } }
        public string DisplayName { get { return Get<string>("DisplayName"); } set { Set("DisplayName", value); } }
        public int Index { get { return Get<int>("Index"); } set { Set("Index", value); } }
        public string Name { get { return Get<string>("Name"); } set { Set("Name", value); } }
        public string ProgID { get { return Get<string>("ProgID"); } set { Set("ProgID", value); } }
        public EDesignerPlugInType Type { get { return Get<EDesignerPlugInType>("Type"); } set { Set("Type", value); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-00000000003B")]
    public interface IDesignerPlugIns : IEnumerable
    {
        void Clear();
        int Count { get; }
        IDesignerPlugIn Create(int IndexBefore);
        IDesignerPlugIn Item(object Index);
        Keyed<object, bool> ItemExists { get; }
        void Move(int Index, int NewIndex);
        void Remove(int Index);
        IDesignerPlugIn get_Item(object Index);
        bool get_ItemExists(object Index);
        [System.Runtime.CompilerServices.IndexerName("Entry")] IDesignerPlugIn this[object Index] { get; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class DesignerPlugInsImpl : CidCollection<IDesignerPlugIn>, IDesignerPlugIns
    {
        internal DesignerPlugInsImpl() { }
        internal DesignerPlugInsImpl(DNodeClass node) : base(node) { }
        public void Clear() { ClearItems(); }
        public IDesignerPlugIn Create(int IndexBefore) { var item = NewItem(null, "IndexBefore", IndexBefore); return item; }
        public IDesignerPlugIn Item(object Index) { return ItemAt(Index); }
        public Keyed<object, bool> ItemExists { get { return new Keyed<object, bool>(get_ItemExists, null); } }
        public void Move(int Index, int NewIndex) { MoveItem(Index, NewIndex); }
        public void Remove(int Index) { RemoveItem(Index); }
        public IDesignerPlugIn get_Item(object Index) { return ItemAt(Index); }
        public bool get_ItemExists(object Index) { return Exists(Index); }
        [System.Runtime.CompilerServices.IndexerName("Entry")] public IDesignerPlugIn this[object Index] { get { return ItemAt(Index); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-00000000003C")]
    public interface IDocument
    {
        void AddPage(string Name);
        bool AllowAttachments { get; set; }
        bool ChangedByClient { get; set; }
        IConstraints Constraints { get; set; }
        Keyed<string, DGraph> CustomNode { get; }
        IDocumentInfos DocumentInfos { get; set; }
        IDocumentParameters DocumentParameters { get; set; }
        string FallbackPage { get; set; }
        object GetBackPages(int lSheets, int lSheetIndex);
        object GetFrontPages(int lSheets, int lSheetIndex);
        int GetMaxSheets();
        int GetMinSheets();
        bool Modified { get; set; }
        string Name { get; set; }
        bool OverrideConstraints { get; set; }
        IPages Pages { get; set; }
        IDocumentParts Parts { get; set; }
        IRegions Regions { get; set; }
        void RemovePage(string Name);
        void Rename(string NewName);
        IScripts Scripts { get; set; }
        bool Selected { get; set; }
        string Tag { get; set; }
        IDocumentTemplate Template { get; set; }
        IVerifyDocument VerifyParameter { get; set; }
        bool Videocoding { get; set; }
        DGraph get_CustomNode(string key);
        void set_CustomNode(string key, DGraph value);
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class DocumentImpl : CidObject, IDocument
    {
        internal DocumentImpl() { }
        internal DocumentImpl(DNodeClass node) : base(node) { }
        public bool AllowAttachments { get { return Get<bool>("AllowAttachments"); } set { Set("AllowAttachments", value); } }
        public bool ChangedByClient { get { return Get<bool>("ChangedByClient"); } set { Set("ChangedByClient", value); } }
        public IConstraints Constraints { get { return Get<IConstraints>("Constraints"); } set { Set("Constraints", value); } }
        public Keyed<string, DGraph> CustomNode { get { return new Keyed<string, DGraph>(get_CustomNode, set_CustomNode); } }
        public IDocumentInfos DocumentInfos { get { return Get<IDocumentInfos>("DocumentInfos"); } set { Set("DocumentInfos", value); } }
        public IDocumentParameters DocumentParameters { get { return Get<IDocumentParameters>("DocumentParameters"); } set { Set("DocumentParameters", value); } }
        public string FallbackPage { get { return Get<string>("FallbackPage"); } set { Set("FallbackPage", value); } }
        public bool Modified { get { return Get<bool>("Modified"); } set { Set("Modified", value); } }
        public string Name { get { return Get<string>("Name"); } set { Set("Name", value); } }
        public bool OverrideConstraints { get { return Get<bool>("OverrideConstraints"); } set { Set("OverrideConstraints", value); } }
        public IPages Pages { get { return Get<IPages>("Pages"); } set { Set("Pages", value); } }
        public IDocumentParts Parts { get { return Get<IDocumentParts>("Parts"); } set { Set("Parts", value); } }
        public IRegions Regions { get { return Get<IRegions>("Regions"); } set { Set("Regions", value); } }
        public void Rename(string NewName) { RenameTo(NewName); }
        public IScripts Scripts { get { return Get<IScripts>("Scripts"); } set { Set("Scripts", value); } }
        public bool Selected { get { return Get<bool>("Selected"); } set { Set("Selected", value); } }
        public string Tag { get { return Get<string>("Tag"); } set { Set("Tag", value); } }
        public IVerifyDocument VerifyParameter { get { return Get<IVerifyDocument>("VerifyParameter"); } set { Set("VerifyParameter", value); } }
        public bool Videocoding { get { return Get<bool>("Videocoding"); } set { Set("Videocoding", value); } }
        public DGraph get_CustomNode(string key) { return GetKeyed<DGraph>("CustomNode", key); }
        public void set_CustomNode(string key, DGraph value) { SetKeyed("CustomNode", key, value); }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-00000000003D")]
    public interface IDocumentInfo
    {
        string Name { get; set; }
        void Rename(string NewName);
        string Tag { get; set; }
        string Value { get; set; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class DocumentInfoImpl : CidObject, IDocumentInfo
    {
        internal DocumentInfoImpl() { }
        internal DocumentInfoImpl(DNodeClass node) : base(node) { }
        public string Name { get { return Get<string>("Name"); } set { Set("Name", value); } }
        public void Rename(string NewName) { RenameTo(NewName); }
        public string Tag { get { return Get<string>("Tag"); } set { Set("Tag", value); } }
        public string Value { get { return Get<string>("Value"); } set { Set("Value", value); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-00000000003E")]
    public interface IDocumentInfos : IEnumerable
    {
        void Clear();
        int Count { get; }
        IDocumentInfo Create(string Name);
        IDocumentInfo Item(object Index);
        Keyed<object, bool> ItemExists { get; }
        void Remove(string Name);
        IDocumentInfo get_Item(object Index);
        bool get_ItemExists(object Index);
        [System.Runtime.CompilerServices.IndexerName("Entry")] IDocumentInfo this[object Index] { get; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class DocumentInfosImpl : CidCollection<IDocumentInfo>, IDocumentInfos
    {
        internal DocumentInfosImpl() { }
        internal DocumentInfosImpl(DNodeClass node) : base(node) { }
        public void Clear() { ClearItems(); }
        public IDocumentInfo Create(string Name) { var item = NewItem(Name); return item; }
        public IDocumentInfo Item(object Index) { return ItemAt(Index); }
        public Keyed<object, bool> ItemExists { get { return new Keyed<object, bool>(get_ItemExists, null); } }
        public void Remove(string Name) { RemoveItem(Name); }
        public IDocumentInfo get_Item(object Index) { return ItemAt(Index); }
        public bool get_ItemExists(object Index) { return Exists(Index); }
        [System.Runtime.CompilerServices.IndexerName("Entry")] public IDocumentInfo this[object Index] { get { return ItemAt(Index); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-00000000003F")]
    public interface IDocumentIterator
    {
        IDocument CurrentItem { get; }
        void Next();
        void Reset();
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class DocumentIteratorImpl : CidIterator<IDocument>, IDocumentIterator
    {
        internal DocumentIteratorImpl(IEnumerable items) : base(items) { }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000040")]
    public interface IDocumentParameter
    {
        string Name { get; set; }
        void Rename(string NewName);
        string Tag { get; set; }
        string Value { get; set; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class DocumentParameterImpl : CidObject, IDocumentParameter
    {
        internal DocumentParameterImpl() { }
        internal DocumentParameterImpl(DNodeClass node) : base(node) { }
        public string Name { get { return Get<string>("Name"); } set { Set("Name", value); } }
        public void Rename(string NewName) { RenameTo(NewName); }
        public string Tag { get { return Get<string>("Tag"); } set { Set("Tag", value); } }
        public string Value { get { return Get<string>("Value"); } set { Set("Value", value); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000041")]
    public interface IDocumentParameters : IEnumerable
    {
        void Clear();
        int Count { get; }
        IDocumentParameter Create(string Name);
        IDocumentParameter Item(object Index);
        Keyed<object, bool> ItemExists { get; }
        void Remove(string Name);
        IDocumentParameter get_Item(object Index);
        bool get_ItemExists(object Index);
        [System.Runtime.CompilerServices.IndexerName("Entry")] IDocumentParameter this[object Index] { get; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class DocumentParametersImpl : CidCollection<IDocumentParameter>, IDocumentParameters
    {
        internal DocumentParametersImpl() { }
        internal DocumentParametersImpl(DNodeClass node) : base(node) { }
        public void Clear() { ClearItems(); }
        public IDocumentParameter Create(string Name) { var item = NewItem(Name); return item; }
        public IDocumentParameter Item(object Index) { return ItemAt(Index); }
        public Keyed<object, bool> ItemExists { get { return new Keyed<object, bool>(get_ItemExists, null); } }
        public void Remove(string Name) { RemoveItem(Name); }
        public IDocumentParameter get_Item(object Index) { return ItemAt(Index); }
        public bool get_ItemExists(object Index) { return Exists(Index); }
        [System.Runtime.CompilerServices.IndexerName("Entry")] public IDocumentParameter this[object Index] { get { return ItemAt(Index); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000042")]
    public interface IDocumentParts
    {
        void Clear();
        int Count { get; }
        int Create(int IndexBefore = -1);
        IEnumerator GetEnumerator();
        IPageLinks Item(int Index);
        void Move(int Index, int NewIndex);
        void Remove(int Index);
        IPageLinks get_Item(int Index);
        [System.Runtime.CompilerServices.IndexerName("Entry")] IPageLinks this[int Index] { get; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class DocumentPartsImpl : CidObject, IDocumentParts
    {
        internal DocumentPartsImpl() { }
        internal DocumentPartsImpl(DNodeClass node) : base(node) { }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000043")]
    public interface IDocumentTemplate
    {
        IConstraints Constraints { get; set; }
        Keyed<string, DGraph> CustomNode { get; }
        string Name { get; set; }
        IRegionTemplateLinks Regions { get; set; }
        void Rename(string NewName);
        IScripts Scripts { get; set; }
        string Tag { get; set; }
        IVerifyDocumentTemplate VerifyParameter { get; set; }
        DGraph get_CustomNode(string key);
        void set_CustomNode(string key, DGraph value);
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class DocumentTemplateImpl : CidObject, IDocumentTemplate
    {
        internal DocumentTemplateImpl() { }
        internal DocumentTemplateImpl(DNodeClass node) : base(node) { }
        public IConstraints Constraints { get { return Get<IConstraints>("Constraints"); } set { Set("Constraints", value); } }
        public Keyed<string, DGraph> CustomNode { get { return new Keyed<string, DGraph>(get_CustomNode, set_CustomNode); } }
        public string Name { get { return Get<string>("Name"); } set { Set("Name", value); } }
        public IRegionTemplateLinks Regions { get { return Get<IRegionTemplateLinks>("Regions"); } set { Set("Regions", value); } }
        public void Rename(string NewName) { RenameTo(NewName); }
        public IScripts Scripts { get { return Get<IScripts>("Scripts"); } set { Set("Scripts", value); } }
        public string Tag { get { return Get<string>("Tag"); } set { Set("Tag", value); } }
        public IVerifyDocumentTemplate VerifyParameter { get { return Get<IVerifyDocumentTemplate>("VerifyParameter"); } set { Set("VerifyParameter", value); } }
        public DGraph get_CustomNode(string key) { return GetKeyed<DGraph>("CustomNode", key); }
        public void set_CustomNode(string key, DGraph value) { SetKeyed("CustomNode", key, value); }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000044")]
    public interface IDocumentTemplateIterator
    {
        IDocumentTemplate CurrentItem { get; }
        void Next();
        void Reset();
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class DocumentTemplateIteratorImpl : CidIterator<IDocumentTemplate>, IDocumentTemplateIterator
    {
        internal DocumentTemplateIteratorImpl(IEnumerable items) : base(items) { }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000045")]
    public interface IDocumentTemplates : IEnumerable
    {
        void Clear();
        int Count { get; }
        IDocumentTemplate Create(string Name);
        IDocumentTemplate Item(object Index);
        Keyed<object, bool> ItemExists { get; }
        IDocumentTemplateIterator Iterator { get; }
        void Remove(string Name);
        IDocumentTemplate get_Item(object Index);
        bool get_ItemExists(object Index);
        [System.Runtime.CompilerServices.IndexerName("Entry")] IDocumentTemplate this[object Index] { get; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class DocumentTemplatesImpl : CidCollection<IDocumentTemplate>, IDocumentTemplates
    {
        internal DocumentTemplatesImpl() { }
        internal DocumentTemplatesImpl(DNodeClass node) : base(node) { }
        public void Clear() { ClearItems(); }
        public IDocumentTemplate Create(string Name) { var item = NewItem(Name); return item; }
        public IDocumentTemplate Item(object Index) { return ItemAt(Index); }
        public Keyed<object, bool> ItemExists { get { return new Keyed<object, bool>(get_ItemExists, null); } }
        public IDocumentTemplateIterator Iterator { get { return new DocumentTemplateIteratorImpl(this); } }
        public void Remove(string Name) { RemoveItem(Name); }
        public IDocumentTemplate get_Item(object Index) { return ItemAt(Index); }
        public bool get_ItemExists(object Index) { return Exists(Index); }
        [System.Runtime.CompilerServices.IndexerName("Entry")] public IDocumentTemplate this[object Index] { get { return ItemAt(Index); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000046")]
    public interface IDocuments : IEnumerable
    {
        void Clear();
        int Count { get; }
        IDocument Create(string Name, string TemplateName);
        void ImportItem(IDocument p0);
        IDocument Item(object Index);
        Keyed<object, bool> ItemExists { get; }
        IDocumentIterator Iterator { get; }
        void Remove(string Name);
        IDocument get_Item(object Index);
        bool get_ItemExists(object Index);
        [System.Runtime.CompilerServices.IndexerName("Entry")] IDocument this[object Index] { get; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class DocumentsImpl : CidCollection<IDocument>, IDocuments
    {
        internal DocumentsImpl() { }
        internal DocumentsImpl(DNodeClass node) : base(node) { }
        public void Clear() { ClearItems(); }
        public IDocument Create(string Name, string TemplateName) { var item = NewItem(Name, "TemplateName", TemplateName); return item; }
        public void ImportItem(IDocument p0) { ImportCopy(p0); }
        public IDocument Item(object Index) { return ItemAt(Index); }
        public Keyed<object, bool> ItemExists { get { return new Keyed<object, bool>(get_ItemExists, null); } }
        public IDocumentIterator Iterator { get { return new DocumentIteratorImpl(this); } }
        public void Remove(string Name) { RemoveItem(Name); }
        public IDocument get_Item(object Index) { return ItemAt(Index); }
        public bool get_ItemExists(object Index) { return Exists(Index); }
        [System.Runtime.CompilerServices.IndexerName("Entry")] public IDocument this[object Index] { get { return ItemAt(Index); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000047")]
    public interface IFormats
    {
        IStringFormats Amount { get; set; }
        IStringFormats Custom { get; set; }
        IStringFormats Date { get; set; }
        IStringFormats Float { get; set; }
        IStringFormats Integer { get; set; }
        IStringFormats Number { get; set; }
        IStringFormats Phone { get; set; }
        IStringFormats Vouchertype { get; set; }
        IStringFormats Zipcode { get; set; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class FormatsImpl : CidObject, IFormats
    {
        internal FormatsImpl() { }
        internal FormatsImpl(DNodeClass node) : base(node) { }
        public IStringFormats Amount { get { return Get<IStringFormats>("Amount"); } set { Set("Amount", value); } }
        public IStringFormats Custom { get { return Get<IStringFormats>("Custom"); } set { Set("Custom", value); } }
        public IStringFormats Date { get { return Get<IStringFormats>("Date"); } set { Set("Date", value); } }
        public IStringFormats Float { get { return Get<IStringFormats>("Float"); } set { Set("Float", value); } }
        public IStringFormats Integer { get { return Get<IStringFormats>("Integer"); } set { Set("Integer", value); } }
        public IStringFormats Number { get { return Get<IStringFormats>("Number"); } set { Set("Number", value); } }
        public IStringFormats Phone { get { return Get<IStringFormats>("Phone"); } set { Set("Phone", value); } }
        public IStringFormats Vouchertype { get { return Get<IStringFormats>("Vouchertype"); } set { Set("Vouchertype", value); } }
        public IStringFormats Zipcode { get { return Get<IStringFormats>("Zipcode"); } set { Set("Zipcode", value); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000048")]
    public interface IGlobalParameter
    {
        Keyed<string, DGraph> CustomNode { get; }
        string RejectChar { get; set; }
        DGraph get_CustomNode(string key);
        void set_CustomNode(string key, DGraph value);
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class GlobalParameterImpl : CidObject, IGlobalParameter
    {
        internal GlobalParameterImpl() { }
        internal GlobalParameterImpl(DNodeClass node) : base(node) { }
        public Keyed<string, DGraph> CustomNode { get { return new Keyed<string, DGraph>(get_CustomNode, set_CustomNode); } }
        public string RejectChar { get { return Get<string>("RejectChar"); } set { Set("RejectChar", value); } }
        public DGraph get_CustomNode(string key) { return GetKeyed<DGraph>("CustomNode", key); }
        public void set_CustomNode(string key, DGraph value) { SetKeyed("CustomNode", key, value); }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000049")]
    public interface IGlobalScripts
    {
        Keyed<string, DGraph> CustomNode { get; }
        IScripts PageScripts { get; set; }
        DGraph get_CustomNode(string key);
        void set_CustomNode(string key, DGraph value);
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class GlobalScriptsImpl : CidObject, IGlobalScripts
    {
        internal GlobalScriptsImpl() { }
        internal GlobalScriptsImpl(DNodeClass node) : base(node) { }
        public Keyed<string, DGraph> CustomNode { get { return new Keyed<string, DGraph>(get_CustomNode, set_CustomNode); } }
        public IScripts PageScripts { get { return Get<IScripts>("PageScripts"); } set { Set("PageScripts", value); } }
        public DGraph get_CustomNode(string key) { return GetKeyed<DGraph>("CustomNode", key); }
        public void set_CustomNode(string key, DGraph value) { SetKeyed("CustomNode", key, value); }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-00000000004A")]
    public interface IHistory : IEnumerable
    {
        void Clear();
        int Count { get; }
        IVersion Item(object Index);
        Keyed<object, bool> ItemExists { get; }
        void Push();
        void Remove(int Index);
        IVersion get_Item(object Index);
        bool get_ItemExists(object Index);
        [System.Runtime.CompilerServices.IndexerName("Entry")] IVersion this[object Index] { get; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class HistoryImpl : CidCollection<IVersion>, IHistory
    {
        internal HistoryImpl() { }
        internal HistoryImpl(DNodeClass node) : base(node) { }
        public void Clear() { ClearItems(); }
        public IVersion Item(object Index) { return ItemAt(Index); }
        public Keyed<object, bool> ItemExists { get { return new Keyed<object, bool>(get_ItemExists, null); } }
        public void Remove(int Index) { RemoveItem(Index); }
        public IVersion get_Item(object Index) { return ItemAt(Index); }
        public bool get_ItemExists(object Index) { return Exists(Index); }
        [System.Runtime.CompilerServices.IndexerName("Entry")] public IVersion this[object Index] { get { return ItemAt(Index); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-00000000004B")]
    public interface ILanguage
    {
        string Name { get; set; }
        void Rename(string NewName);
        string Tag { get; set; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class LanguageImpl : CidObject, ILanguage
    {
        internal LanguageImpl() { }
        internal LanguageImpl(DNodeClass node) : base(node) { }
        public string Name { get { return Get<string>("Name"); } set { Set("Name", value); } }
        public void Rename(string NewName) { RenameTo(NewName); }
        public string Tag { get { return Get<string>("Tag"); } set { Set("Tag", value); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-00000000004C")]
    public interface ILanguages : IEnumerable
    {
        void Clear();
        int Count { get; }
        ILanguage Create(string Name);
        ILanguage Item(object Index);
        Keyed<object, bool> ItemExists { get; }
        void Remove(string Name);
        ILanguage get_Item(object Index);
        bool get_ItemExists(object Index);
        [System.Runtime.CompilerServices.IndexerName("Entry")] ILanguage this[object Index] { get; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class LanguagesImpl : CidCollection<ILanguage>, ILanguages
    {
        internal LanguagesImpl() { }
        internal LanguagesImpl(DNodeClass node) : base(node) { }
        public void Clear() { ClearItems(); }
        public ILanguage Create(string Name) { var item = NewItem(Name); return item; }
        public ILanguage Item(object Index) { return ItemAt(Index); }
        public Keyed<object, bool> ItemExists { get { return new Keyed<object, bool>(get_ItemExists, null); } }
        public void Remove(string Name) { RemoveItem(Name); }
        public ILanguage get_Item(object Index) { return ItemAt(Index); }
        public bool get_ItemExists(object Index) { return Exists(Index); }
        [System.Runtime.CompilerServices.IndexerName("Entry")] public ILanguage this[object Index] { get { return ItemAt(Index); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-00000000004D")]
    public interface ILine
    {
        Rect AnalyzeROI { get; set; }
        Rect BoundingBox { get; set; }
        int Dummy { get; set; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class LineImpl : CidObject, ILine
    {
        internal LineImpl() { }
        internal LineImpl(DNodeClass node) : base(node) { }
        public Rect AnalyzeROI { get { return Get<Rect>("AnalyzeROI"); } set { Set("AnalyzeROI", value); } }
        public Rect BoundingBox { get { return Get<Rect>("BoundingBox"); } set { Set("BoundingBox", value); } }
        public int Dummy { get { return Get<int>("Dummy"); } set { Set("Dummy", value); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-00000000004E")]
    public interface ILineTemplate
    {
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class LineTemplateImpl : CidObject, ILineTemplate
    {
        internal LineTemplateImpl() { }
        internal LineTemplateImpl(DNodeClass node) : base(node) { }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-00000000004F")]
    public interface IMark
    {
        Rect AnalyzeROI { get; set; }
        Rect BoundingBox { get; set; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class MarkImpl : CidObject, IMark
    {
        internal MarkImpl() { }
        internal MarkImpl(DNodeClass node) : base(node) { }
        public Rect AnalyzeROI { get { return Get<Rect>("AnalyzeROI"); } set { Set("AnalyzeROI", value); } }
        public Rect BoundingBox { get { return Get<Rect>("BoundingBox"); } set { Set("BoundingBox", value); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000050")]
    public interface IMarkTemplate
    {
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class MarkTemplateImpl : CidObject, IMarkTemplate
    {
        internal MarkTemplateImpl() { }
        internal MarkTemplateImpl(DNodeClass node) : base(node) { }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000051")]
    public interface IMasterDataColumn
    {
        string DisplayName { get; set; }
        string Name { get; set; }
        void Rename(string NewName);
        string Tag { get; set; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class MasterDataColumnImpl : CidObject, IMasterDataColumn
    {
        internal MasterDataColumnImpl() { }
        internal MasterDataColumnImpl(DNodeClass node) : base(node) { }
        public string DisplayName { get { return Get<string>("DisplayName"); } set { Set("DisplayName", value); } }
        public string Name { get { return Get<string>("Name"); } set { Set("Name", value); } }
        public void Rename(string NewName) { RenameTo(NewName); }
        public string Tag { get { return Get<string>("Tag"); } set { Set("Tag", value); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000052")]
    public interface IMasterDataColumns : IEnumerable
    {
        void Clear();
        int Count { get; }
        IMasterDataColumn Create(string Name);
        IMasterDataColumn Item(object Index);
        Keyed<object, bool> ItemExists { get; }
        void Remove(string Name);
        IMasterDataColumn get_Item(object Index);
        bool get_ItemExists(object Index);
        [System.Runtime.CompilerServices.IndexerName("Entry")] IMasterDataColumn this[object Index] { get; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class MasterDataColumnsImpl : CidCollection<IMasterDataColumn>, IMasterDataColumns
    {
        internal MasterDataColumnsImpl() { }
        internal MasterDataColumnsImpl(DNodeClass node) : base(node) { }
        public void Clear() { ClearItems(); }
        public IMasterDataColumn Create(string Name) { var item = NewItem(Name); return item; }
        public IMasterDataColumn Item(object Index) { return ItemAt(Index); }
        public Keyed<object, bool> ItemExists { get { return new Keyed<object, bool>(get_ItemExists, null); } }
        public void Remove(string Name) { RemoveItem(Name); }
        public IMasterDataColumn get_Item(object Index) { return ItemAt(Index); }
        public bool get_ItemExists(object Index) { return Exists(Index); }
        [System.Runtime.CompilerServices.IndexerName("Entry")] public IMasterDataColumn this[object Index] { get { return ItemAt(Index); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000053")]
    public interface IMasterDataTable
    {
        string DisplayName { get; set; }
        bool IsInternal { get; set; }
        IMasterDataColumns MasterDataColumns { get; set; }
        string Name { get; set; }
        void Rename(string NewName);
        string Tag { get; set; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class MasterDataTableImpl : CidObject, IMasterDataTable
    {
        internal MasterDataTableImpl() { }
        internal MasterDataTableImpl(DNodeClass node) : base(node) { }
        public string DisplayName { get { return Get<string>("DisplayName"); } set { Set("DisplayName", value); } }
        public bool IsInternal { get { return Get<bool>("IsInternal"); } set { Set("IsInternal", value); } }
        public IMasterDataColumns MasterDataColumns { get { return Get<IMasterDataColumns>("MasterDataColumns"); } set { Set("MasterDataColumns", value); } }
        public string Name { get { return Get<string>("Name"); } set { Set("Name", value); } }
        public void Rename(string NewName) { RenameTo(NewName); }
        public string Tag { get { return Get<string>("Tag"); } set { Set("Tag", value); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000054")]
    public interface IMasterDataTables : IEnumerable
    {
        void Clear();
        int Count { get; }
        IMasterDataTable Create(string Name);
        IMasterDataTable Item(object Index);
        Keyed<object, bool> ItemExists { get; }
        void Remove(string Name);
        IMasterDataTable get_Item(object Index);
        bool get_ItemExists(object Index);
        [System.Runtime.CompilerServices.IndexerName("Entry")] IMasterDataTable this[object Index] { get; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class MasterDataTablesImpl : CidCollection<IMasterDataTable>, IMasterDataTables
    {
        internal MasterDataTablesImpl() { }
        internal MasterDataTablesImpl(DNodeClass node) : base(node) { }
        public void Clear() { ClearItems(); }
        public IMasterDataTable Create(string Name) { var item = NewItem(Name); return item; }
        public IMasterDataTable Item(object Index) { return ItemAt(Index); }
        public Keyed<object, bool> ItemExists { get { return new Keyed<object, bool>(get_ItemExists, null); } }
        public void Remove(string Name) { RemoveItem(Name); }
        public IMasterDataTable get_Item(object Index) { return ItemAt(Index); }
        public bool get_ItemExists(object Index) { return Exists(Index); }
        [System.Runtime.CompilerServices.IndexerName("Entry")] public IMasterDataTable this[object Index] { get { return ItemAt(Index); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000055")]
    public interface IMatchParameter
    {
        bool Completion { get; set; }
        int MaxDist { get; set; }
        int MaxDistPerCent { get; set; }
        int MaxLocDist { get; set; }
        int MinLocDist { get; set; }
        int MinNextBestPerCent { get; set; }
        string Name { get; set; }
        bool NoCase { get; set; }
        void Rename(string NewName);
        string Tag { get; set; }
        EMatchParameterType Type { get; set; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class MatchParameterImpl : CidObject, IMatchParameter
    {
        internal MatchParameterImpl() { }
        internal MatchParameterImpl(DNodeClass node) : base(node) { }
        public bool Completion { get { return Get<bool>("Completion"); } set { Set("Completion", value); } }
        public int MaxDist { get { return Get<int>("MaxDist"); } set { Set("MaxDist", value); } }
        public int MaxDistPerCent { get { return Get<int>("MaxDistPerCent"); } set { Set("MaxDistPerCent", value); } }
        public int MaxLocDist { get { return Get<int>("MaxLocDist"); } set { Set("MaxLocDist", value); } }
        public int MinLocDist { get { return Get<int>("MinLocDist"); } set { Set("MinLocDist", value); } }
        public int MinNextBestPerCent { get { return Get<int>("MinNextBestPerCent"); } set { Set("MinNextBestPerCent", value); } }
        public string Name { get { return Get<string>("Name"); } set { Set("Name", value); } }
        public bool NoCase { get { return Get<bool>("NoCase"); } set { Set("NoCase", value); } }
        public void Rename(string NewName) { RenameTo(NewName); }
        public string Tag { get { return Get<string>("Tag"); } set { Set("Tag", value); } }
        public EMatchParameterType Type { get { return Get<EMatchParameterType>("Type"); } set { Set("Type", value); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000056")]
    public interface IMatchParameters : IEnumerable
    {
        void Clear();
        int Count { get; }
        IMatchParameter Create(string Name);
        IMatchParameter Item(object Index);
        Keyed<object, bool> ItemExists { get; }
        void Remove(string Name);
        IMatchParameter get_Item(object Index);
        bool get_ItemExists(object Index);
        [System.Runtime.CompilerServices.IndexerName("Entry")] IMatchParameter this[object Index] { get; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class MatchParametersImpl : CidCollection<IMatchParameter>, IMatchParameters
    {
        internal MatchParametersImpl() { }
        internal MatchParametersImpl(DNodeClass node) : base(node) { }
        public void Clear() { ClearItems(); }
        public IMatchParameter Create(string Name) { var item = NewItem(Name); return item; }
        public IMatchParameter Item(object Index) { return ItemAt(Index); }
        public Keyed<object, bool> ItemExists { get { return new Keyed<object, bool>(get_ItemExists, null); } }
        public void Remove(string Name) { RemoveItem(Name); }
        public IMatchParameter get_Item(object Index) { return ItemAt(Index); }
        public bool get_ItemExists(object Index) { return Exists(Index); }
        [System.Runtime.CompilerServices.IndexerName("Entry")] public IMatchParameter this[object Index] { get { return ItemAt(Index); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000057")]
    public interface IPage
    {
        bool Backpage { get; set; }
        Keyed<string, DGraph> CustomNode { get; }
        IDocumentTemplate DocumentTemplate { get; set; }
        byte[] FingerPrint { get; set; }
        string[] Images { get; set; }
        string Name { get; set; }
        IPageType PageType { get; set; }
        IRegions Regions { get; set; }
        int Registration { get; set; }
        void Rename(string NewName);
        double ResolutionX { get; set; }
        double ResolutionY { get; set; }
        IScripts Scripts { get; set; }
        string Tag { get; set; }
        DGraph get_CustomNode(string key);
        void set_CustomNode(string key, DGraph value);
        [System.Runtime.CompilerServices.IndexerName("CustomNodeEntry")] DGraph this[string Name] { get; set; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class PageImpl : CidObject, IPage
    {
        internal PageImpl() { }
        internal PageImpl(DNodeClass node) : base(node) { }
        public bool Backpage { get { return Get<bool>("Backpage"); } set { Set("Backpage", value); } }
        public Keyed<string, DGraph> CustomNode { get { return new Keyed<string, DGraph>(get_CustomNode, set_CustomNode); } }
        public byte[] FingerPrint { get { return Get<byte[]>("FingerPrint"); } set { Set("FingerPrint", value); } }
        public string[] Images { get { return Get<string[]>("Images"); } set { Set("Images", value); } }
        public string Name { get { return Get<string>("Name"); } set { Set("Name", value); } }
        public IRegions Regions { get { return Get<IRegions>("Regions"); } set { Set("Regions", value); } }
        public int Registration { get { return Get<int>("Registration"); } set { Set("Registration", value); } }
        public void Rename(string NewName) { RenameTo(NewName); }
        public double ResolutionX { get { return Get<double>("ResolutionX"); } set { Set("ResolutionX", value); } }
        public double ResolutionY { get { return Get<double>("ResolutionY"); } set { Set("ResolutionY", value); } }
        public IScripts Scripts { get { return Get<IScripts>("Scripts"); } set { Set("Scripts", value); } }
        public string Tag { get { return Get<string>("Tag"); } set { Set("Tag", value); } }
        public DGraph get_CustomNode(string key) { return GetKeyed<DGraph>("CustomNode", key); }
        public void set_CustomNode(string key, DGraph value) { SetKeyed("CustomNode", key, value); }
        [System.Runtime.CompilerServices.IndexerName("CustomNodeEntry")] public DGraph this[string Name] { get { return get_CustomNode(Name); } set { set_CustomNode(Name, value); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000058")]
    public interface IPageLink
    {
        int MaxOccurrences { get; set; }
        int MinOccurrences { get; set; }
        IPage Page { get; set; }
        string Tag { get; set; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class PageLinkImpl : CidObject, IPageLink
    {
        internal PageLinkImpl() { }
        internal PageLinkImpl(DNodeClass node) : base(node) { }
        public int MaxOccurrences { get { return Get<int>("MaxOccurrences"); } set { Set("MaxOccurrences", value); } }
        public int MinOccurrences { get { return Get<int>("MinOccurrences"); } set { Set("MinOccurrences", value); } }
        public string Tag { get { return Get<string>("Tag"); } set { Set("Tag", value); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000059")]
    public interface IPageLinks : IEnumerable
    {
        IPageLink Add(string Name);
        string AttachmentEnd { get; set; }
        EClassificationStrategy ClassificationStrategy { get; set; }
        void Clear();
        int Count { get; }
        string FollowingPage { get; set; }
        int Index { get; set; }
        IPageLink Item(object Index);
        Keyed<object, bool> ItemExists { get; }
        string Page { get; set; }
        int PageCountAttachedPages { get; set; }
        int PageCountFollowingPages { get; set; }
        string PageTypeSet { get; set; }
        void Remove(string Name);
        IPageLink get_Item(object Index);
        bool get_ItemExists(object Index);
        [System.Runtime.CompilerServices.IndexerName("Entry")] IPageLink this[object Index] { get; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class PageLinksImpl : CidCollection<IPageLink>, IPageLinks
    {
        internal PageLinksImpl() { }
        internal PageLinksImpl(DNodeClass node) : base(node) { }
        public IPageLink Add(string Name) { var item = NewItem(Name); return item; }
        public string AttachmentEnd { get { return Get<string>("AttachmentEnd"); } set { Set("AttachmentEnd", value); } }
        public EClassificationStrategy ClassificationStrategy { get { return Get<EClassificationStrategy>("ClassificationStrategy"); } set { Set("ClassificationStrategy", value); } }
        public void Clear() { ClearItems(); }
        public string FollowingPage { get { return Get<string>("FollowingPage"); } set { Set("FollowingPage", value); } }
        public int Index { get { return Get<int>("Index"); } set { Set("Index", value); } }
        public IPageLink Item(object Index) { return ItemAt(Index); }
        public Keyed<object, bool> ItemExists { get { return new Keyed<object, bool>(get_ItemExists, null); } }
        public string Page { get { return Get<string>("Page"); } set { Set("Page", value); } }
        public int PageCountAttachedPages { get { return Get<int>("PageCountAttachedPages"); } set { Set("PageCountAttachedPages", value); } }
        public int PageCountFollowingPages { get { return Get<int>("PageCountFollowingPages"); } set { Set("PageCountFollowingPages", value); } }
        public string PageTypeSet { get { return Get<string>("PageTypeSet"); } set { Set("PageTypeSet", value); } }
        public void Remove(string Name) { RemoveItem(Name); }
        public IPageLink get_Item(object Index) { return ItemAt(Index); }
        public bool get_ItemExists(object Index) { return Exists(Index); }
        [System.Runtime.CompilerServices.IndexerName("Entry")] public IPageLink this[object Index] { get { return ItemAt(Index); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-00000000005A")]
    public interface IPageType
    {
        void ChangeDecisionType(EDecisionType DecisionType);
        void ChangeFeaturesType(EFeatureType FeatureType);
        IPageTypeCollection Children { get; set; }
        Keyed<string, DGraph> CustomNode { get; }
        object Decision { get; set; }
        EDecisionType DecisionType { get; set; }
        EFeatureType FeatureType { get; set; }
        object Features { get; set; }
        string ImageName { get; set; }
        bool IsAssigned { get; set; }
        void MoveDecision(string sDestPageType);
        string Name { get; set; }
        int ReferenceCount { get; set; }
        void Rename(string NewName);
        double ResolutionX { get; set; }
        double ResolutionY { get; set; }
        bool StandAlone { get; set; }
        string Tag { get; set; }
        DGraph get_CustomNode(string key);
        void set_CustomNode(string key, DGraph value);
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class PageTypeImpl : CidObject, IPageType
    {
        internal PageTypeImpl() { }
        internal PageTypeImpl(DNodeClass node) : base(node) { }
        public IPageTypeCollection Children { get { return Get<IPageTypeCollection>("Children"); } set { Set("Children", value); } }
        public Keyed<string, DGraph> CustomNode { get { return new Keyed<string, DGraph>(get_CustomNode, set_CustomNode); } }
        public EDecisionType DecisionType { get { return Get<EDecisionType>("DecisionType"); } set { Set("DecisionType", value); } }
        public EFeatureType FeatureType { get { return Get<EFeatureType>("FeatureType"); } set { Set("FeatureType", value); } }
        public string ImageName { get { return Get<string>("ImageName"); } set { Set("ImageName", value); } }
        public bool IsAssigned { get { return Get<bool>("IsAssigned"); } set { Set("IsAssigned", value); } }
        public string Name { get { return Get<string>("Name"); } set { Set("Name", value); } }
        public int ReferenceCount { get { return Get<int>("ReferenceCount"); } set { Set("ReferenceCount", value); } }
        public void Rename(string NewName) { RenameTo(NewName); }
        public double ResolutionX { get { return Get<double>("ResolutionX"); } set { Set("ResolutionX", value); } }
        public double ResolutionY { get { return Get<double>("ResolutionY"); } set { Set("ResolutionY", value); } }
        public bool StandAlone { get { return Get<bool>("StandAlone"); } set { Set("StandAlone", value); } }
        public string Tag { get { return Get<string>("Tag"); } set { Set("Tag", value); } }
        public DGraph get_CustomNode(string key) { return GetKeyed<DGraph>("CustomNode", key); }
        public void set_CustomNode(string key, DGraph value) { SetKeyed("CustomNode", key, value); }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-00000000005B")]
    public interface IPageTypeCollection : IEnumerable
    {
        void Add(string Name);
        void Clear();
        int Count { get; }
        IPageType Create(string Name, EFeatureType FeatureType);
        IPageType DefaultItem { get; set; }
        IPageType Item(object Index);
        Keyed<object, bool> ItemExists { get; }
        void Remove(string Name);
        void SetDefaultItem(string newVal);
        IPageType get_Item(object Index);
        bool get_ItemExists(object Index);
        [System.Runtime.CompilerServices.IndexerName("Entry")] IPageType this[object Index] { get; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class PageTypeCollectionImpl : CidCollection<IPageType>, IPageTypeCollection
    {
        internal PageTypeCollectionImpl() { }
        internal PageTypeCollectionImpl(DNodeClass node) : base(node) { }
        public void Add(string Name) { var item = NewItem(Name); }
        public void Clear() { ClearItems(); }
        public IPageType Create(string Name, EFeatureType FeatureType) { var item = NewItem(Name, "FeatureType", FeatureType); return item; }
        public IPageType DefaultItem { get { return Get<IPageType>("DefaultItem"); } set { Set("DefaultItem", value); } }
        public IPageType Item(object Index) { return ItemAt(Index); }
        public Keyed<object, bool> ItemExists { get { return new Keyed<object, bool>(get_ItemExists, null); } }
        public void Remove(string Name) { RemoveItem(Name); }
        public IPageType get_Item(object Index) { return ItemAt(Index); }
        public bool get_ItemExists(object Index) { return Exists(Index); }
        [System.Runtime.CompilerServices.IndexerName("Entry")] public IPageType this[object Index] { get { return ItemAt(Index); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-00000000005C")]
    public interface IPageTypeSet
    {
        Keyed<string, DGraph> CustomNode { get; }
        string DisplayName { get; set; }
        int Index { get; set; }
        string Name { get; set; }
        string[] PageTypeNames { get; set; }
        string Tag { get; set; }
        DGraph get_CustomNode(string key);
        void set_CustomNode(string key, DGraph value);
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class PageTypeSetImpl : CidObject, IPageTypeSet
    {
        internal PageTypeSetImpl() { }
        internal PageTypeSetImpl(DNodeClass node) : base(node) { }
        public Keyed<string, DGraph> CustomNode { get { return new Keyed<string, DGraph>(get_CustomNode, set_CustomNode); } }
        public string DisplayName { get { return Get<string>("DisplayName"); } set { Set("DisplayName", value); } }
        public int Index { get { return Get<int>("Index"); } set { Set("Index", value); } }
        public string Name { get { return Get<string>("Name"); } set { Set("Name", value); } }
        public string[] PageTypeNames { get { return Get<string[]>("PageTypeNames"); } set { Set("PageTypeNames", value); } }
        public string Tag { get { return Get<string>("Tag"); } set { Set("Tag", value); } }
        public DGraph get_CustomNode(string key) { return GetKeyed<DGraph>("CustomNode", key); }
        public void set_CustomNode(string key, DGraph value) { SetKeyed("CustomNode", key, value); }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-00000000005D")]
    public interface IPageTypeSets : IEnumerable
    {
        void Clear();
        int Count { get; }
        IPageTypeSet Create(string Name, int IndexBefore);
        IPageTypeSet Item(object Index);
        Keyed<object, bool> ItemExists { get; }
        void Move(int Index, int NewIndex);
        void Remove(int Index);
        IPageTypeSet get_Item(object Index);
        bool get_ItemExists(object Index);
        [System.Runtime.CompilerServices.IndexerName("Entry")] IPageTypeSet this[object Index] { get; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class PageTypeSetsImpl : CidCollection<IPageTypeSet>, IPageTypeSets
    {
        internal PageTypeSetsImpl() { }
        internal PageTypeSetsImpl(DNodeClass node) : base(node) { }
        public void Clear() { ClearItems(); }
        public IPageTypeSet Create(string Name, int IndexBefore) { var item = NewItem(Name, "IndexBefore", IndexBefore); return item; }
        public IPageTypeSet Item(object Index) { return ItemAt(Index); }
        public Keyed<object, bool> ItemExists { get { return new Keyed<object, bool>(get_ItemExists, null); } }
        public void Move(int Index, int NewIndex) { MoveItem(Index, NewIndex); }
        public void Remove(int Index) { RemoveItem(Index); }
        public IPageTypeSet get_Item(object Index) { return ItemAt(Index); }
        public bool get_ItemExists(object Index) { return Exists(Index); }
        [System.Runtime.CompilerServices.IndexerName("Entry")] public IPageTypeSet this[object Index] { get { return ItemAt(Index); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-00000000005E")]
    public interface IPageTypes : IEnumerable
    {
        int Count { get; }
        IPageType Create(string Name, EFeatureType FeatureType);
        IPageType DecisionTreeRoot { get; set; }
        IPageType Item(object Index);
        Keyed<object, bool> ItemExists { get; }
        void Remove(string Name);
        void SetDecisionTreeRoot(string Name);
        IPageType get_Item(object Index);
        bool get_ItemExists(object Index);
        [System.Runtime.CompilerServices.IndexerName("Entry")] bool this[string Name] { get; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class PageTypesImpl : CidCollection<IPageType>, IPageTypes
    {
        internal PageTypesImpl() { }
        internal PageTypesImpl(DNodeClass node) : base(node) { }
        public IPageType Create(string Name, EFeatureType FeatureType) { var item = NewItem(Name, "FeatureType", FeatureType); return item; }
        public IPageType DecisionTreeRoot { get { return Get<IPageType>("DecisionTreeRoot"); } set { Set("DecisionTreeRoot", value); } }
        public IPageType Item(object Index) { return ItemAt(Index); }
        public Keyed<object, bool> ItemExists { get { return new Keyed<object, bool>(get_ItemExists, null); } }
        public void Remove(string Name) { RemoveItem(Name); }
        public IPageType get_Item(object Index) { return ItemAt(Index); }
        public bool get_ItemExists(object Index) { return Exists(Index); }
        [System.Runtime.CompilerServices.IndexerName("Entry")] public bool this[string Name] { get { return Exists(Name); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-00000000005F")]
    public interface IPages : IEnumerable
    {
        void Clear();
        int Count { get; }
        IPage Create(string Name, string PageTypeName, string DocTemplateName);
        IPage Item(object Index);
        Keyed<object, bool> ItemExists { get; }
        void Remove(string Name);
        IPage get_Item(object Index);
        bool get_ItemExists(object Index);
        [System.Runtime.CompilerServices.IndexerName("Entry")] IPage this[object Index] { get; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class PagesImpl : CidCollection<IPage>, IPages
    {
        internal PagesImpl() { }
        internal PagesImpl(DNodeClass node) : base(node) { }
        public void Clear() { ClearItems(); }
        public IPage Create(string Name, string PageTypeName, string DocTemplateName) { var item = NewItem(Name, "PageTypeName", PageTypeName, "DocTemplateName", DocTemplateName); return item; }
        public IPage Item(object Index) { return ItemAt(Index); }
        public Keyed<object, bool> ItemExists { get { return new Keyed<object, bool>(get_ItemExists, null); } }
        public void Remove(string Name) { RemoveItem(Name); }
        public IPage get_Item(object Index) { return ItemAt(Index); }
        public bool get_ItemExists(object Index) { return Exists(Index); }
        [System.Runtime.CompilerServices.IndexerName("Entry")] public IPage this[object Index] { get { return ItemAt(Index); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000060")]
    public interface IProcessInfo
    {
        Keyed<string, DGraph> CustomNode { get; }
        string Name { get; set; }
        string PageTypeSet { get; set; }
        void Rename(string NewName);
        bool SplitDocAttachments { get; set; }
        bool SplitDocuments { get; set; }
        string Tag { get; set; }
        bool UseFallbackPages { get; set; }
        DGraph get_CustomNode(string key);
        void set_CustomNode(string key, DGraph value);
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class ProcessInfoImpl : CidObject, IProcessInfo
    {
        internal ProcessInfoImpl() { }
        internal ProcessInfoImpl(DNodeClass node) : base(node) { }
        public Keyed<string, DGraph> CustomNode { get { return new Keyed<string, DGraph>(get_CustomNode, set_CustomNode); } }
        public string Name { get { return Get<string>("Name"); } set { Set("Name", value); } }
        public string PageTypeSet { get { return Get<string>("PageTypeSet"); } set { Set("PageTypeSet", value); } }
        public void Rename(string NewName) { RenameTo(NewName); }
        public bool SplitDocAttachments { get { return Get<bool>("SplitDocAttachments"); } set { Set("SplitDocAttachments", value); } }
        public bool SplitDocuments { get { return Get<bool>("SplitDocuments"); } set { Set("SplitDocuments", value); } }
        public string Tag { get { return Get<string>("Tag"); } set { Set("Tag", value); } }
        public bool UseFallbackPages { get { return Get<bool>("UseFallbackPages"); } set { Set("UseFallbackPages", value); } }
        public DGraph get_CustomNode(string key) { return GetKeyed<DGraph>("CustomNode", key); }
        public void set_CustomNode(string key, DGraph value) { SetKeyed("CustomNode", key, value); }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000061")]
    public interface IProcessInfos : IEnumerable
    {
        void Clear();
        int Count { get; }
        IProcessInfo Create(string Name);
        IProcessInfo Item(object Index);
        Keyed<object, bool> ItemExists { get; }
        void Remove(string Name);
        IProcessInfo get_Item(object Index);
        bool get_ItemExists(object Index);
        [System.Runtime.CompilerServices.IndexerName("Entry")] IProcessInfo this[object Index] { get; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class ProcessInfosImpl : CidCollection<IProcessInfo>, IProcessInfos
    {
        internal ProcessInfosImpl() { }
        internal ProcessInfosImpl(DNodeClass node) : base(node) { }
        public void Clear() { ClearItems(); }
        public IProcessInfo Create(string Name) { var item = NewItem(Name); return item; }
        public IProcessInfo Item(object Index) { return ItemAt(Index); }
        public Keyed<object, bool> ItemExists { get { return new Keyed<object, bool>(get_ItemExists, null); } }
        public void Remove(string Name) { RemoveItem(Name); }
        public IProcessInfo get_Item(object Index) { return ItemAt(Index); }
        public bool get_ItemExists(object Index) { return Exists(Index); }
        [System.Runtime.CompilerServices.IndexerName("Entry")] public IProcessInfo this[object Index] { get { return ItemAt(Index); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000062")]
    public interface IRect
    {
        void Assign(Rect p0);
        int Bottom { get; set; }
        void Clear();
        Rect Copy();
        void GetCoordinates(ref int plLeft, ref int plTop, ref int plRight, ref int plBottom);
        int Height();
        bool IsEmpty { get; set; }
        int Left { get; set; }
        int Right { get; set; }
        void SetCoordinates(int lLeft, int lTop, int lRight, int lBottom);
        int Top { get; set; }
        int Width();
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000063"), CoClass(typeof(RectClass))]
    public interface Rect : IRect { }

    [ClassInterface(ClassInterfaceType.None), ProgId("DCID.Rect")]
    public partial class RectClass : CidObject, Rect, IRect
    {
        public RectClass() { }
        internal RectClass(DNodeClass node) : base(node) { }
        public void Assign(Rect p0) { AssignFrom(p0); }
        public int Bottom { get { return Get<int>("Bottom"); } set { Set("Bottom", value); } }
        public void Clear() { ClearData(); }
        public Rect Copy() { return (Rect)CopyObject(); }
        public bool IsEmpty { get { return Get<bool>("IsEmpty"); } set { Set("IsEmpty", value); } }
        public int Left { get { return Get<int>("Left"); } set { Set("Left", value); } }
        public int Right { get { return Get<int>("Right"); } set { Set("Right", value); } }
        public int Top { get { return Get<int>("Top"); } set { Set("Top", value); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000064")]
    public interface IRegion
    {
        string AlternativeRegion { get; set; }
        ICheckScheme CheckScheme { get; set; }
        Keyed<string, DGraph> CustomNode { get; }
        int ImageIndex { get; set; }
        string[] InputFormats { get; set; }
        string Name { get; set; }
        bool OverrideCheckScheme { get; set; }
        bool OverrideSemantics { get; set; }
        bool OverrideValidationScheme { get; set; }
        IPage Page { get; set; }
        EPageAffinityMode PageAffinity { get; set; }
        bool RecoActive { get; set; }
        bool ReferenceExists { get; set; }
        object RegionParameter { get; set; }
        ERegionType RegionType { get; set; }
        void Rename(string NewName);
        int RotationDegree { get; set; }
        ICATFunctions Semantics { get; set; }
        string Tag { get; set; }
        IRegionTemplate Template { get; set; }
        IRegionTemplateLink TemplateLink { get; set; }
        IValidationScheme ValidationScheme { get; set; }
        DGraph get_CustomNode(string key);
        void set_CustomNode(string key, DGraph value);
        [System.Runtime.CompilerServices.IndexerName("CustomNodeEntry")] DGraph this[string Name] { get; set; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class RegionImpl : CidObject, IRegion
    {
        internal RegionImpl() { }
        internal RegionImpl(DNodeClass node) : base(node) { }
        public string AlternativeRegion { get { return Get<string>("AlternativeRegion"); } set { Set("AlternativeRegion", value); } }
        public ICheckScheme CheckScheme { get { return Get<ICheckScheme>("CheckScheme"); } set { Set("CheckScheme", value); } }
        public Keyed<string, DGraph> CustomNode { get { return new Keyed<string, DGraph>(get_CustomNode, set_CustomNode); } }
        public int ImageIndex { get { return Get<int>("ImageIndex"); } set { Set("ImageIndex", value); } }
        public string[] InputFormats { get { return Get<string[]>("InputFormats"); } set { Set("InputFormats", value); } }
        public string Name { get { return Get<string>("Name"); } set { Set("Name", value); } }
        public bool OverrideCheckScheme { get { return Get<bool>("OverrideCheckScheme"); } set { Set("OverrideCheckScheme", value); } }
        public bool OverrideSemantics { get { return Get<bool>("OverrideSemantics"); } set { Set("OverrideSemantics", value); } }
        public bool OverrideValidationScheme { get { return Get<bool>("OverrideValidationScheme"); } set { Set("OverrideValidationScheme", value); } }
        public IPage Page { get { return Get<IPage>("Page"); } set { Set("Page", value); } }
        public EPageAffinityMode PageAffinity { get { return Get<EPageAffinityMode>("PageAffinity"); } set { Set("PageAffinity", value); } }
        public bool RecoActive { get { return Get<bool>("RecoActive"); } set { Set("RecoActive", value); } }
        public bool ReferenceExists { get { return Get<bool>("ReferenceExists"); } set { Set("ReferenceExists", value); } }
        public ERegionType RegionType { get { return Get<ERegionType>("RegionType"); } set { Set("RegionType", value); } }
        public void Rename(string NewName) { RenameTo(NewName); }
        public int RotationDegree { get { return Get<int>("RotationDegree"); } set { Set("RotationDegree", value); } }
        public ICATFunctions Semantics { get { return Get<ICATFunctions>("Semantics"); } set { Set("Semantics", value); } }
        public string Tag { get { return Get<string>("Tag"); } set { Set("Tag", value); } }
        public IRegionTemplateLink TemplateLink { get { return Get<IRegionTemplateLink>("TemplateLink"); } set { Set("TemplateLink", value); } }
        public IValidationScheme ValidationScheme { get { return Get<IValidationScheme>("ValidationScheme"); } set { Set("ValidationScheme", value); } }
        public DGraph get_CustomNode(string key) { return GetKeyed<DGraph>("CustomNode", key); }
        public void set_CustomNode(string key, DGraph value) { SetKeyed("CustomNode", key, value); }
        [System.Runtime.CompilerServices.IndexerName("CustomNodeEntry")] public DGraph this[string Name] { get { return get_CustomNode(Name); } set { set_CustomNode(Name, value); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000065")]
    public interface IRegionTemplate
    {
        ICheckScheme CheckScheme { get; set; }
        Keyed<string, DGraph> CustomNode { get; }
        string[] InputFormats { get; set; }
        bool IsTableColumn { get; set; }
        string Name { get; set; }
        bool NoROI { get; set; }
        EPageAffinityMode PageAffinity { get; set; }
        bool RecoActive { get; set; }
        ERegionKind RegionKind { get; set; }
        object RegionParameter { get; set; }
        ERegionType RegionType { get; set; }
        void Rename(string NewName);
        IScripts Scripts { get; set; }
        ICATFunctions Semantics { get; set; }
        string Tag { get; set; }
        IValidationScheme ValidationScheme { get; set; }
        IVerifyRegion VerifyParameter { get; set; }
        DGraph get_CustomNode(string key);
        void set_CustomNode(string key, DGraph value);
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class RegionTemplateImpl : CidObject, IRegionTemplate
    {
        internal RegionTemplateImpl() { }
        internal RegionTemplateImpl(DNodeClass node) : base(node) { }
        public ICheckScheme CheckScheme { get { return Get<ICheckScheme>("CheckScheme"); } set { Set("CheckScheme", value); } }
        public Keyed<string, DGraph> CustomNode { get { return new Keyed<string, DGraph>(get_CustomNode, set_CustomNode); } }
        public string[] InputFormats { get { return Get<string[]>("InputFormats"); } set { Set("InputFormats", value); } }
        public bool IsTableColumn { get { return Get<bool>("IsTableColumn"); } set { Set("IsTableColumn", value); } }
        public string Name { get { return Get<string>("Name"); } set { Set("Name", value); } }
        public bool NoROI { get { return Get<bool>("NoROI"); } set { Set("NoROI", value); } }
        public EPageAffinityMode PageAffinity { get { return Get<EPageAffinityMode>("PageAffinity"); } set { Set("PageAffinity", value); } }
        public bool RecoActive { get { return Get<bool>("RecoActive"); } set { Set("RecoActive", value); } }
        public ERegionKind RegionKind { get { return Get<ERegionKind>("RegionKind"); } set { Set("RegionKind", value); } }
        public ERegionType RegionType { get { return Get<ERegionType>("RegionType"); } set { Set("RegionType", value); } }
        public void Rename(string NewName) { RenameTo(NewName); }
        public IScripts Scripts { get { return Get<IScripts>("Scripts"); } set { Set("Scripts", value); } }
        public ICATFunctions Semantics { get { return Get<ICATFunctions>("Semantics"); } set { Set("Semantics", value); } }
        public string Tag { get { return Get<string>("Tag"); } set { Set("Tag", value); } }
        public IValidationScheme ValidationScheme { get { return Get<IValidationScheme>("ValidationScheme"); } set { Set("ValidationScheme", value); } }
        public IVerifyRegion VerifyParameter { get { return Get<IVerifyRegion>("VerifyParameter"); } set { Set("VerifyParameter", value); } }
        public DGraph get_CustomNode(string key) { return GetKeyed<DGraph>("CustomNode", key); }
        public void set_CustomNode(string key, DGraph value) { SetKeyed("CustomNode", key, value); }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000066")]
    public interface IRegionTemplateIterator
    {
        IRegionTemplate CurrentItem { get; }
        void Next();
        void Reset();
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class RegionTemplateIteratorImpl : CidIterator<IRegionTemplate>, IRegionTemplateIterator
    {
        internal RegionTemplateIteratorImpl(IEnumerable items) : base(items) { }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000067")]
    public interface IRegionTemplateLink
    {
        bool IsDocumentRegion { get; set; }
        int MaxOccurrences { get; set; }
        int MinOccurrences { get; set; }
        string Tag { get; set; }
        IRegionTemplate Template { get; set; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class RegionTemplateLinkImpl : CidObject, IRegionTemplateLink
    {
        internal RegionTemplateLinkImpl() { }
        internal RegionTemplateLinkImpl(DNodeClass node) : base(node) { }
        public bool IsDocumentRegion { get { return Get<bool>("IsDocumentRegion"); } set { Set("IsDocumentRegion", value); } }
        public int MaxOccurrences { get { return Get<int>("MaxOccurrences"); } set { Set("MaxOccurrences", value); } }
        public int MinOccurrences { get { return Get<int>("MinOccurrences"); } set { Set("MinOccurrences", value); } }
        public string Tag { get { return Get<string>("Tag"); } set { Set("Tag", value); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000068")]
    public interface IRegionTemplateLinkIterator
    {
        IRegionTemplateLink CurrentItem { get; }
        void Next();
        void Reset();
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class RegionTemplateLinkIteratorImpl : CidIterator<IRegionTemplateLink>, IRegionTemplateLinkIterator
    {
        internal RegionTemplateLinkIteratorImpl(IEnumerable items) : base(items) { }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000069")]
    public interface IRegionTemplateLinks : IEnumerable
    {
        IRegionTemplateLink Add(string Name);
        void Clear();
        int Count { get; }
        IRegionTemplateLink Item(object Index);
        Keyed<object, bool> ItemExists { get; }
        IRegionTemplateLinkIterator Iterator { get; }
        void Remove(string Name);
        IRegionTemplateLink get_Item(object Index);
        bool get_ItemExists(object Index);
        [System.Runtime.CompilerServices.IndexerName("Entry")] IRegionTemplateLink this[object Index] { get; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class RegionTemplateLinksImpl : CidCollection<IRegionTemplateLink>, IRegionTemplateLinks
    {
        internal RegionTemplateLinksImpl() { }
        internal RegionTemplateLinksImpl(DNodeClass node) : base(node) { }
        public IRegionTemplateLink Add(string Name) { var item = NewItem(Name); return item; }
        public void Clear() { ClearItems(); }
        public IRegionTemplateLink Item(object Index) { return ItemAt(Index); }
        public Keyed<object, bool> ItemExists { get { return new Keyed<object, bool>(get_ItemExists, null); } }
        public IRegionTemplateLinkIterator Iterator { get { return new RegionTemplateLinkIteratorImpl(this); } }
        public void Remove(string Name) { RemoveItem(Name); }
        public IRegionTemplateLink get_Item(object Index) { return ItemAt(Index); }
        public bool get_ItemExists(object Index) { return Exists(Index); }
        [System.Runtime.CompilerServices.IndexerName("Entry")] public IRegionTemplateLink this[object Index] { get { return ItemAt(Index); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-00000000006A")]
    public interface IRegionTemplates : IEnumerable
    {
        void Clear();
        int Count { get; }
        IRegionTemplate Create(string Name, ERegionType Type);
        IRegionTemplate Item(object Index);
        Keyed<object, bool> ItemExists { get; }
        IRegionTemplateIterator Iterator { get; }
        void Remove(string Name);
        IRegionTemplate get_Item(object Index);
        bool get_ItemExists(object Index);
        [System.Runtime.CompilerServices.IndexerName("Entry")] IRegionTemplate this[object Index] { get; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class RegionTemplatesImpl : CidCollection<IRegionTemplate>, IRegionTemplates
    {
        internal RegionTemplatesImpl() { }
        internal RegionTemplatesImpl(DNodeClass node) : base(node) { }
        public void Clear() { ClearItems(); }
        public IRegionTemplate Create(string Name, ERegionType Type) { var item = NewItem(Name, "RegionType", Type); return item; }
        public IRegionTemplate Item(object Index) { return ItemAt(Index); }
        public Keyed<object, bool> ItemExists { get { return new Keyed<object, bool>(get_ItemExists, null); } }
        public IRegionTemplateIterator Iterator { get { return new RegionTemplateIteratorImpl(this); } }
        public void Remove(string Name) { RemoveItem(Name); }
        public IRegionTemplate get_Item(object Index) { return ItemAt(Index); }
        public bool get_ItemExists(object Index) { return Exists(Index); }
        [System.Runtime.CompilerServices.IndexerName("Entry")] public IRegionTemplate this[object Index] { get { return ItemAt(Index); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-00000000006B")]
    public interface IRegions : IEnumerable
    {
        void Clear();
        int Count { get; }
        IRegion Create(string Name, string TemplateName);
        IRegion Item(object Index);
        Keyed<object, bool> ItemExists { get; }
        void Remove(string Name);
        IRegion get_Item(object Index);
        bool get_ItemExists(object Index);
        [System.Runtime.CompilerServices.IndexerName("Entry")] IRegion this[object Index] { get; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class RegionsImpl : CidCollection<IRegion>, IRegions
    {
        internal RegionsImpl() { }
        internal RegionsImpl(DNodeClass node) : base(node) { }
        public void Clear() { ClearItems(); }
        public IRegion Create(string Name, string TemplateName) { var item = NewItem(Name, "TemplateName", TemplateName); return item; }
        public IRegion Item(object Index) { return ItemAt(Index); }
        public Keyed<object, bool> ItemExists { get { return new Keyed<object, bool>(get_ItemExists, null); } }
        public void Remove(string Name) { RemoveItem(Name); }
        public IRegion get_Item(object Index) { return ItemAt(Index); }
        public bool get_ItemExists(object Index) { return Exists(Index); }
        [System.Runtime.CompilerServices.IndexerName("Entry")] public IRegion this[object Index] { get { return ItemAt(Index); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-00000000006C")]
    public interface IScript
    {
        void Assign(Script p0);
        void Clear();
        bool Encrypted { get; set; }
        string Language { get; set; }
        string Name { get; set; }
        void Rename(string NewName);
        string Tag { get; set; }
        string Text { get; set; }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-00000000006D"), CoClass(typeof(ScriptClass))]
    public interface Script : IScript { }

    [ClassInterface(ClassInterfaceType.None), ProgId("DCID.Script")]
    public partial class ScriptClass : CidObject, Script, IScript
    {
        public ScriptClass() { }
        internal ScriptClass(DNodeClass node) : base(node) { }
        public void Assign(Script p0) { AssignFrom(p0); }
        public void Clear() { ClearData(); }
        public bool Encrypted { get { return Get<bool>("Encrypted"); } set { Set("Encrypted", value); } }
        public string Language { get { return Get<string>("Language"); } set { Set("Language", value); } }
        public string Name { get { return Get<string>("Name"); } set { Set("Name", value); } }
        public void Rename(string NewName) { RenameTo(NewName); }
        public string Tag { get { return Get<string>("Tag"); } set { Set("Tag", value); } }
        public string Text { get { return Get<string>("Text"); } set { Set("Text", value); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-00000000006E")]
    public interface IScripting
    {
        IDataEvents DataEvents { get; set; }
        ECIDScriptEncryptionMode EncryptionMode { get; set; }
        ILanguages Languages { get; set; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class ScriptingImpl : CidObject, IScripting
    {
        internal ScriptingImpl() { }
        internal ScriptingImpl(DNodeClass node) : base(node) { }
        public IDataEvents DataEvents { get { return Get<IDataEvents>("DataEvents"); } set { Set("DataEvents", value); } }
        public ECIDScriptEncryptionMode EncryptionMode { get { return Get<ECIDScriptEncryptionMode>("EncryptionMode"); } set { Set("EncryptionMode", value); } }
        public ILanguages Languages { get { return Get<ILanguages>("Languages"); } set { Set("Languages", value); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-00000000006F")]
    public interface IScripts : IEnumerable
    {
        void Clear();
        int Count { get; }
        Script Create(string Name);
        Script Item(object Index);
        Keyed<object, bool> ItemExists { get; }
        void Remove(string Name);
        Script get_Item(object Index);
        bool get_ItemExists(object Index);
        [System.Runtime.CompilerServices.IndexerName("Entry")] Script this[object Index] { get; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class ScriptsImpl : CidCollection<Script>, IScripts
    {
        internal ScriptsImpl() { }
        internal ScriptsImpl(DNodeClass node) : base(node) { }
        public void Clear() { ClearItems(); }
        public Script Create(string Name) { var item = NewItem(Name); return (Script)(object)item; }
        public Script Item(object Index) { return ItemAt(Index); }
        public Keyed<object, bool> ItemExists { get { return new Keyed<object, bool>(get_ItemExists, null); } }
        public void Remove(string Name) { RemoveItem(Name); }
        public Script get_Item(object Index) { return ItemAt(Index); }
        public bool get_ItemExists(object Index) { return Exists(Index); }
        [System.Runtime.CompilerServices.IndexerName("Entry")] public Script this[object Index] { get { return ItemAt(Index); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000070")]
    public interface IStringFormat
    {
        string Description { get; set; }
        string DisplayName { get; set; }
        string Name { get; set; }
        string RegularExpression { get; set; }
        string Tag { get; set; }
        EStringFormat Type { get; set; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class StringFormatImpl : CidObject, IStringFormat
    {
        internal StringFormatImpl() { }
        internal StringFormatImpl(DNodeClass node) : base(node) { }
        public string Description { get { return Get<string>("Description"); } set { Set("Description", value); } }
        public string DisplayName { get { return Get<string>("DisplayName"); } set { Set("DisplayName", value); } }
        public string Name { get { return Get<string>("Name"); } set { Set("Name", value); } }
        public string RegularExpression { get { return Get<string>("RegularExpression"); } set { Set("RegularExpression", value); } }
        public string Tag { get { return Get<string>("Tag"); } set { Set("Tag", value); } }
        public EStringFormat Type { get { return Get<EStringFormat>("Type"); } set { Set("Type", value); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000071")]
    public interface IStringFormats : IEnumerable
    {
        void Clear();
        int Count { get; }
        IStringFormat Create(string Name, EStringFormat Type);
        IStringFormat Item(object Index);
        Keyed<object, bool> ItemExists { get; }
        void Remove(string Name);
        IStringFormat get_Item(object Index);
        bool get_ItemExists(object Index);
        [System.Runtime.CompilerServices.IndexerName("Entry")] IStringFormat this[object Index] { get; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class StringFormatsImpl : CidCollection<IStringFormat>, IStringFormats
    {
        internal StringFormatsImpl() { }
        internal StringFormatsImpl(DNodeClass node) : base(node) { }
        public void Clear() { ClearItems(); }
        public IStringFormat Create(string Name, EStringFormat Type) { var item = NewItem(Name, "Type", Type); return item; }
        public IStringFormat Item(object Index) { return ItemAt(Index); }
        public Keyed<object, bool> ItemExists { get { return new Keyed<object, bool>(get_ItemExists, null); } }
        public void Remove(string Name) { RemoveItem(Name); }
        public IStringFormat get_Item(object Index) { return ItemAt(Index); }
        public bool get_ItemExists(object Index) { return Exists(Index); }
        [System.Runtime.CompilerServices.IndexerName("Entry")] public IStringFormat this[object Index] { get { return ItemAt(Index); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000072")]
    public interface ISuperTable
    {
        Rect AnalyzeROI { get; set; }
        Rect BoundingBox { get; set; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class SuperTableImpl : CidObject, ISuperTable
    {
        internal SuperTableImpl() { }
        internal SuperTableImpl(DNodeClass node) : base(node) { }
        public Rect AnalyzeROI { get { return Get<Rect>("AnalyzeROI"); } set { Set("AnalyzeROI", value); } }
        public Rect BoundingBox { get { return Get<Rect>("BoundingBox"); } set { Set("BoundingBox", value); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000073")]
    public interface ISuperTableTemplate
    {
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class SuperTableTemplateImpl : CidObject, ISuperTableTemplate
    {
        internal SuperTableTemplateImpl() { }
        internal SuperTableTemplateImpl(DNodeClass node) : base(node) { }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000074")]
    public interface ITable
    {
        Rect AnalyzeROI { get; set; }
        Rect BoundingBox { get; set; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class TableImpl : CidObject, ITable
    {
        internal TableImpl() { }
        internal TableImpl(DNodeClass node) : base(node) { }
        public Rect AnalyzeROI { get { return Get<Rect>("AnalyzeROI"); } set { Set("AnalyzeROI", value); } }
        public Rect BoundingBox { get { return Get<Rect>("BoundingBox"); } set { Set("BoundingBox", value); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000075")]
    public interface ITableRow
    {
        Rect AnalyzeROI { get; set; }
        Rect BoundingBox { get; set; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class TableRowImpl : CidObject, ITableRow
    {
        internal TableRowImpl() { }
        internal TableRowImpl(DNodeClass node) : base(node) { }
        public Rect AnalyzeROI { get { return Get<Rect>("AnalyzeROI"); } set { Set("AnalyzeROI", value); } }
        public Rect BoundingBox { get { return Get<Rect>("BoundingBox"); } set { Set("BoundingBox", value); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000076")]
    public interface ITableRowTemplate
    {
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class TableRowTemplateImpl : CidObject, ITableRowTemplate
    {
        internal TableRowTemplateImpl() { }
        internal TableRowTemplateImpl(DNodeClass node) : base(node) { }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000077")]
    public interface ITableTemplate
    {
        string[] Columns { get; set; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class TableTemplateImpl : CidObject, ITableTemplate
    {
        internal TableTemplateImpl() { }
        internal TableTemplateImpl(DNodeClass node) : base(node) { }
        public string[] Columns { get { return Get<string[]>("Columns"); } set { Set("Columns", value); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000078")]
    public interface IValidationScheme
    {
        bool AllowEmpty { get; set; }
        bool AllowRejects { get; set; }
        void Assign(IValidationScheme p0);
        CATFunction CATFunction { get; set; }
        bool DBIgnoreCase { get; set; }
        int DBLeadingZeros { get; set; }
        string Format { get; set; }
        int MaxLength { get; set; }
        int MinLength { get; set; }
        bool UseBuiltinRule { get; set; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class ValidationSchemeImpl : CidObject, IValidationScheme
    {
        internal ValidationSchemeImpl() { }
        internal ValidationSchemeImpl(DNodeClass node) : base(node) { }
        public bool AllowEmpty { get { return Get<bool>("AllowEmpty"); } set { Set("AllowEmpty", value); } }
        public bool AllowRejects { get { return Get<bool>("AllowRejects"); } set { Set("AllowRejects", value); } }
        public void Assign(IValidationScheme p0) { AssignFrom(p0); }
        public CATFunction CATFunction { get { return Get<CATFunction>("CATFunction"); } set { Set("CATFunction", value); } }
        public bool DBIgnoreCase { get { return Get<bool>("DBIgnoreCase"); } set { Set("DBIgnoreCase", value); } }
        public int DBLeadingZeros { get { return Get<int>("DBLeadingZeros"); } set { Set("DBLeadingZeros", value); } }
        public string Format { get { return Get<string>("Format"); } set { Set("Format", value); } }
        public int MaxLength { get { return Get<int>("MaxLength"); } set { Set("MaxLength", value); } }
        public int MinLength { get { return Get<int>("MinLength"); } set { Set("MinLength", value); } }
        public bool UseBuiltinRule { get { return Get<bool>("UseBuiltinRule"); } set { Set("UseBuiltinRule", value); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000079")]
    public interface IVerifyBase
    {
        bool AllowGroupConfirmation { get; set; }
        int AmountSeparator1 { get; set; }
        int AmountSeparator2 { get; set; }
        int CaptionFontSize { get; set; }
        bool ConfirmationAllDocs { get; set; }
        bool ConfirmationAllGroups { get; set; }
        Keyed<string, DGraph> CustomNode { get; }
        EVerifyDateFieldFormat DateFieldFormat { get; set; }
        int DateSeparator { get; set; }
        int EditFontSize { get; set; }
        int FieldSpacing { get; set; }
        DGraph get_CustomNode(string key);
        void set_CustomNode(string key, DGraph value);
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class VerifyBaseImpl : CidObject, IVerifyBase
    {
        internal VerifyBaseImpl() { }
        internal VerifyBaseImpl(DNodeClass node) : base(node) { }
        public bool AllowGroupConfirmation { get { return Get<bool>("AllowGroupConfirmation"); } set { Set("AllowGroupConfirmation", value); } }
        public int AmountSeparator1 { get { return Get<int>("AmountSeparator1"); } set { Set("AmountSeparator1", value); } }
        public int AmountSeparator2 { get { return Get<int>("AmountSeparator2"); } set { Set("AmountSeparator2", value); } }
        public int CaptionFontSize { get { return Get<int>("CaptionFontSize"); } set { Set("CaptionFontSize", value); } }
        public bool ConfirmationAllDocs { get { return Get<bool>("ConfirmationAllDocs"); } set { Set("ConfirmationAllDocs", value); } }
        public bool ConfirmationAllGroups { get { return Get<bool>("ConfirmationAllGroups"); } set { Set("ConfirmationAllGroups", value); } }
        public Keyed<string, DGraph> CustomNode { get { return new Keyed<string, DGraph>(get_CustomNode, set_CustomNode); } }
        public EVerifyDateFieldFormat DateFieldFormat { get { return Get<EVerifyDateFieldFormat>("DateFieldFormat"); } set { Set("DateFieldFormat", value); } }
        public int DateSeparator { get { return Get<int>("DateSeparator"); } set { Set("DateSeparator", value); } }
        public int EditFontSize { get { return Get<int>("EditFontSize"); } set { Set("EditFontSize", value); } }
        public int FieldSpacing { get { return Get<int>("FieldSpacing"); } set { Set("FieldSpacing", value); } }
        public DGraph get_CustomNode(string key) { return GetKeyed<DGraph>("CustomNode", key); }
        public void set_CustomNode(string key, DGraph value) { SetKeyed("CustomNode", key, value); }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-00000000007A")]
    public interface IVerifyDocument
    {
        IRegion GetRegionByField(IVerifyField p0);
        IVerifyGroups Groups { get; set; }
        IVerifyGroups LocalGroups { get; set; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class VerifyDocumentImpl : CidObject, IVerifyDocument
    {
        internal VerifyDocumentImpl() { }
        internal VerifyDocumentImpl(DNodeClass node) : base(node) { }
        public IVerifyGroups Groups { get { return Get<IVerifyGroups>("Groups"); } set { Set("Groups", value); } }
        public IVerifyGroups LocalGroups { get { return Get<IVerifyGroups>("LocalGroups"); } set { Set("LocalGroups", value); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-00000000007B")]
    public interface IVerifyDocumentTemplate
    {
        IVerifyGroups Groups { get; set; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class VerifyDocumentTemplateImpl : CidObject, IVerifyDocumentTemplate
    {
        internal VerifyDocumentTemplateImpl() { }
        internal VerifyDocumentTemplateImpl(DNodeClass node) : base(node) { }
        public IVerifyGroups Groups { get { return Get<IVerifyGroups>("Groups"); } set { Set("Groups", value); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-00000000007C")]
    public interface IVerifyField
    {
        EVerifyFieldAlignment Alignment { get; set; }
        bool Autoselect { get; set; }
        int BkColor { get; set; }
        bool CaptionBold { get; set; }
        Keyed<string, DGraph> CustomNode { get; }
        EVerifyDateFieldFormat DateFieldFormat { get; set; }
        string DisplayName { get; set; }
        EVerifyImageMode ImageMode { get; set; }
        string Info { get; set; }
        string Name { get; set; }
        Rect ROI { get; set; }
        IRegionTemplate RegionTemplate { get; set; }
        void Rename(string NewName);
        int Separator1 { get; set; }
        int Separator2 { get; set; }
        Rect StaticROI { get; set; }
        string Tag { get; set; }
        bool TextBold { get; set; }
        int Width { get; set; }
        int XPos { get; set; }
        int YPos { get; set; }
        DGraph get_CustomNode(string key);
        void set_CustomNode(string key, DGraph value);
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class VerifyFieldImpl : CidObject, IVerifyField
    {
        internal VerifyFieldImpl() { }
        internal VerifyFieldImpl(DNodeClass node) : base(node) { }
        public EVerifyFieldAlignment Alignment { get { return Get<EVerifyFieldAlignment>("Alignment"); } set { Set("Alignment", value); } }
        public bool Autoselect { get { return Get<bool>("Autoselect"); } set { Set("Autoselect", value); } }
        public int BkColor { get { return Get<int>("BkColor"); } set { Set("BkColor", value); } }
        public bool CaptionBold { get { return Get<bool>("CaptionBold"); } set { Set("CaptionBold", value); } }
        public Keyed<string, DGraph> CustomNode { get { return new Keyed<string, DGraph>(get_CustomNode, set_CustomNode); } }
        public EVerifyDateFieldFormat DateFieldFormat { get { return Get<EVerifyDateFieldFormat>("DateFieldFormat"); } set { Set("DateFieldFormat", value); } }
        public string DisplayName { get { return Get<string>("DisplayName"); } set { Set("DisplayName", value); } }
        public EVerifyImageMode ImageMode { get { return Get<EVerifyImageMode>("ImageMode"); } set { Set("ImageMode", value); } }
        public string Info { get { return Get<string>("Info"); } set { Set("Info", value); } }
        public string Name { get { return Get<string>("Name"); } set { Set("Name", value); } }
        public Rect ROI { get { return Get<Rect>("ROI"); } set { Set("ROI", value); } }
        public void Rename(string NewName) { RenameTo(NewName); }
        public int Separator1 { get { return Get<int>("Separator1"); } set { Set("Separator1", value); } }
        public int Separator2 { get { return Get<int>("Separator2"); } set { Set("Separator2", value); } }
        public Rect StaticROI { get { return Get<Rect>("StaticROI"); } set { Set("StaticROI", value); } }
        public string Tag { get { return Get<string>("Tag"); } set { Set("Tag", value); } }
        public bool TextBold { get { return Get<bool>("TextBold"); } set { Set("TextBold", value); } }
        public int Width { get { return Get<int>("Width"); } set { Set("Width", value); } }
        public int XPos { get { return Get<int>("XPos"); } set { Set("XPos", value); } }
        public int YPos { get { return Get<int>("YPos"); } set { Set("YPos", value); } }
        public DGraph get_CustomNode(string key) { return GetKeyed<DGraph>("CustomNode", key); }
        public void set_CustomNode(string key, DGraph value) { SetKeyed("CustomNode", key, value); }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-00000000007D")]
    public interface IVerifyFields : IEnumerable
    {
        void Clear();
        int Count { get; }
        IVerifyField Create(string Name, string RegionName);
        IVerifyField Item(object Index);
        Keyed<object, bool> ItemExists { get; }
        void MoveIn(IVerifyField p0);
        void Remove(string Name);
        IVerifyField get_Item(object Index);
        bool get_ItemExists(object Index);
        [System.Runtime.CompilerServices.IndexerName("Entry")] IVerifyField this[object Index] { get; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class VerifyFieldsImpl : CidCollection<IVerifyField>, IVerifyFields
    {
        internal VerifyFieldsImpl() { }
        internal VerifyFieldsImpl(DNodeClass node) : base(node) { }
        public void Clear() { ClearItems(); }
        public IVerifyField Create(string Name, string RegionName) { var item = NewItem(Name, "RegionName", RegionName); return item; }
        public IVerifyField Item(object Index) { return ItemAt(Index); }
        public Keyed<object, bool> ItemExists { get { return new Keyed<object, bool>(get_ItemExists, null); } }
        public void Remove(string Name) { RemoveItem(Name); }
        public IVerifyField get_Item(object Index) { return ItemAt(Index); }
        public bool get_ItemExists(object Index) { return Exists(Index); }
        [System.Runtime.CompilerServices.IndexerName("Entry")] public IVerifyField this[object Index] { get { return ItemAt(Index); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-00000000007E")]
    public interface IVerifyGroup
    {
        int CaptionFontSize { get; set; }
        bool Confirmation { get; set; }
        int EditFontSize { get; set; }
        bool FastVerify { get; set; }
        int FieldSpacing { get; set; }
        IVerifyFields Fields { get; set; }
        string FormatString { get; set; }
        EVerifyImageMode ImageMode { get; set; }
        int Index { get; set; }
        string Name { get; set; }
        EVerifySplitterMode SplitterMode { get; set; }
        Rect StaticROI { get; set; }
        string Tag { get; set; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class VerifyGroupImpl : CidObject, IVerifyGroup
    {
        internal VerifyGroupImpl() { }
        internal VerifyGroupImpl(DNodeClass node) : base(node) { }
        public int CaptionFontSize { get { return Get<int>("CaptionFontSize"); } set { Set("CaptionFontSize", value); } }
        public bool Confirmation { get { return Get<bool>("Confirmation"); } set { Set("Confirmation", value); } }
        public int EditFontSize { get { return Get<int>("EditFontSize"); } set { Set("EditFontSize", value); } }
        public bool FastVerify { get { return Get<bool>("FastVerify"); } set { Set("FastVerify", value); } }
        public int FieldSpacing { get { return Get<int>("FieldSpacing"); } set { Set("FieldSpacing", value); } }
        public IVerifyFields Fields { get { return Get<IVerifyFields>("Fields"); } set { Set("Fields", value); } }
        public string FormatString { get { return Get<string>("FormatString"); } set { Set("FormatString", value); } }
        public EVerifyImageMode ImageMode { get { return Get<EVerifyImageMode>("ImageMode"); } set { Set("ImageMode", value); } }
        public int Index { get { return Get<int>("Index"); } set { Set("Index", value); } }
        public string Name { get { return Get<string>("Name"); } set { Set("Name", value); } }
        public EVerifySplitterMode SplitterMode { get { return Get<EVerifySplitterMode>("SplitterMode"); } set { Set("SplitterMode", value); } }
        public Rect StaticROI { get { return Get<Rect>("StaticROI"); } set { Set("StaticROI", value); } }
        public string Tag { get { return Get<string>("Tag"); } set { Set("Tag", value); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-00000000007F")]
    public interface IVerifyGroups : IEnumerable
    {
        void Clear();
        int Count { get; }
        int Create(string Name, int IndexBefore);
        IVerifyGroup Item(object Index);
        Keyed<object, bool> ItemExists { get; }
        void Move(int Index, int NewIndex);
        void Remove(int Index);
        IVerifyGroup get_Item(object Index);
        bool get_ItemExists(object Index);
        [System.Runtime.CompilerServices.IndexerName("Entry")] IVerifyGroup this[object Index] { get; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class VerifyGroupsImpl : CidCollection<IVerifyGroup>, IVerifyGroups
    {
        internal VerifyGroupsImpl() { }
        internal VerifyGroupsImpl(DNodeClass node) : base(node) { }
        public void Clear() { ClearItems(); }
        public int Create(string Name, int IndexBefore) { var item = NewItem(Name, "IndexBefore", IndexBefore); return ItemNodes.Count - 1; }
        public IVerifyGroup Item(object Index) { return ItemAt(Index); }
        public Keyed<object, bool> ItemExists { get { return new Keyed<object, bool>(get_ItemExists, null); } }
        public void Move(int Index, int NewIndex) { MoveItem(Index, NewIndex); }
        public void Remove(int Index) { RemoveItem(Index); }
        public IVerifyGroup get_Item(object Index) { return ItemAt(Index); }
        public bool get_ItemExists(object Index) { return Exists(Index); }
        [System.Runtime.CompilerServices.IndexerName("Entry")] public IVerifyGroup this[object Index] { get { return ItemAt(Index); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000080")]
    public interface IVerifyRegion
    {
        string CharacterFilter { get; set; }
        int MaxLength { get; set; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class VerifyRegionImpl : CidObject, IVerifyRegion
    {
        internal VerifyRegionImpl() { }
        internal VerifyRegionImpl(DNodeClass node) : base(node) { }
        public string CharacterFilter { get { return Get<string>("CharacterFilter"); } set { Set("CharacterFilter", value); } }
        public int MaxLength { get { return Get<int>("MaxLength"); } set { Set("MaxLength", value); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000081")]
    public interface IVersion
    {
        string Description { get; set; }
        int Major { get; set; }
        int Minor { get; set; }
        int Revision { get; set; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class VersionImpl : CidObject, IVersion
    {
        internal VersionImpl() { }
        internal VersionImpl(DNodeClass node) : base(node) { }
        public string Description { get { return Get<string>("Description"); } set { Set("Description", value); } }
        public int Major { get { return Get<int>("Major"); } set { Set("Major", value); } }
        public int Minor { get { return Get<int>("Minor"); } set { Set("Minor", value); } }
        public int Revision { get { return Get<int>("Revision"); } set { Set("Revision", value); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000082")]
    public interface IWord
    {
        Rect AnalyzeROI { get; set; }
        Rect BoundingBox { get; set; }
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class WordImpl : CidObject, IWord
    {
        internal WordImpl() { }
        internal WordImpl(DNodeClass node) : base(node) { }
        public Rect AnalyzeROI { get { return Get<Rect>("AnalyzeROI"); } set { Set("AnalyzeROI", value); } }
        public Rect BoundingBox { get { return Get<Rect>("BoundingBox"); } set { Set("BoundingBox", value); } }
    }

    [ComImport, Guid("7E1D0C00-0000-4000-8000-000000000083")]
    public interface IWordTemplate
    {
    }

    [ClassInterface(ClassInterfaceType.None)]
    internal partial class WordTemplateImpl : CidObject, IWordTemplate
    {
        internal WordTemplateImpl() { }
        internal WordTemplateImpl(DNodeClass node) : base(node) { }
    }

    public abstract partial class CidObject
    {
        static CidObject()
        {
            Register(typeof(IAmount), n => new AmountImpl(n));
            Register(typeof(IAmountTemplate), n => new AmountTemplateImpl(n));
            Register(typeof(IAnchorPoint), n => new AnchorPointImpl(n));
            Register(typeof(IAnchorPoints), n => new AnchorPointsImpl(n));
            Register(typeof(IBaseConfiguration), n => new BaseConfigurationImpl(n));
            Register(typeof(IBlock), n => new BlockImpl(n));
            Register(typeof(IBlockTemplate), n => new BlockTemplateImpl(n));
            Register(typeof(ICATFunction), n => new CATFunctionClass(n));
            Register(typeof(CATFunction), n => new CATFunctionClass(n));
            Register(typeof(ICATFunctionDefinition), n => new CATFunctionDefinitionImpl(n));
            Register(typeof(ICATFunctionDefinitions), n => new CATFunctionDefinitionsImpl(n));
            Register(typeof(ICATFunctions), n => new CATFunctionsImpl(n));
            Register(typeof(ICATParameter), n => new CATParameterImpl(n));
            Register(typeof(ICATParameterDefinition), n => new CATParameterDefinitionImpl(n));
            Register(typeof(ICATParameterDefinitions), n => new CATParameterDefinitionsImpl(n));
            Register(typeof(ICATParameters), n => new CATParametersImpl(n));
            Register(typeof(ICID), n => new CIDClass(n));
            Register(typeof(CID), n => new CIDClass(n));
            Register(typeof(ICheckBoxGroup), n => new CheckBoxGroupImpl(n));
            Register(typeof(ICheckScheme), n => new CheckSchemeImpl(n));
            Register(typeof(IConstraint), n => new ConstraintImpl(n));
            Register(typeof(IConstraints), n => new ConstraintsImpl(n));
            Register(typeof(IControl), n => new ControlImpl(n));
            Register(typeof(ICustomDocLevel), n => new CustomDocLevelImpl(n));
            Register(typeof(ICustomDocLevels), n => new CustomDocLevelsImpl(n));
            Register(typeof(ICustomRegion), n => new CustomRegionImpl(n));
            Register(typeof(ICustomRegionTemplate), n => new CustomRegionTemplateImpl(n));
            Register(typeof(IDBLayout), n => new DBLayoutImpl(n));
            Register(typeof(IDTDecision), n => new DTDecisionImpl(n));
            Register(typeof(IDTDecisionAnchorPoints), n => new DTDecisionAnchorPointsImpl(n));
            Register(typeof(IDTDecisionCombination), n => new DTDecisionCombinationImpl(n));
            Register(typeof(IDTDecisionCommonKey), n => new DTDecisionCommonKeyImpl(n));
            Register(typeof(IDTDecisionCustom), n => new DTDecisionCustomImpl(n));
            Register(typeof(IDTDecisionLayout), n => new DTDecisionLayoutImpl(n));
            Register(typeof(IDTFeature), n => new DTFeatureImpl(n));
            Register(typeof(IDTFeatureMatch), n => new DTFeatureMatchImpl(n));
            Register(typeof(IDTFeatureMatchData), n => new DTFeatureMatchDataImpl(n));
            Register(typeof(IDTFeatureMatchGreyTone), n => new DTFeatureMatchGreyToneImpl(n));
            Register(typeof(IDTFeatureMatchImageSize), n => new DTFeatureMatchImageSizeImpl(n));
            Register(typeof(IDTFeatureMatchIterator), n => new DTFeatureMatchIteratorImpl(n));
            Register(typeof(IDTFeatureMatchObjectShape), n => new DTFeatureMatchObjectShapeImpl(n));
            Register(typeof(IDTFeatureMatchTextKey), n => new DTFeatureMatchTextKeyImpl(n));
            Register(typeof(IDTFeatureMatchTextLine), n => new DTFeatureMatchTextLineImpl(n));
            Register(typeof(IDTFeatureMatches), n => new DTFeatureMatchesImpl(n));
            Register(typeof(IDTFeaturesAnchorPoints), n => new DTFeaturesAnchorPointsImpl(n));
            Register(typeof(IDTFeaturesCombination), n => new DTFeaturesCombinationImpl(n));
            Register(typeof(IDTFeaturesCommonKey), n => new DTFeaturesCommonKeyImpl(n));
            Register(typeof(IDTFeaturesDecisionCustom), n => new DTFeaturesDecisionCustomImpl(n));
            Register(typeof(IDTFeaturesLayout), n => new DTFeaturesLayoutImpl(n));
            Register(typeof(IDTRegionParameter), n => new DTRegionParameterImpl(n));
            Register(typeof(IDTRegionParameterTemplate), n => new DTRegionParameterTemplateImpl(n));
            Register(typeof(IDataEvent), n => new DataEventImpl(n));
            Register(typeof(IDataEvents), n => new DataEventsImpl(n));
            Register(typeof(IDate), n => new DateImpl(n));
            Register(typeof(IDateTemplate), n => new DateTemplateImpl(n));
            Register(typeof(IDecimal), n => new DecimalImpl(n));
            Register(typeof(IDecimalTemplate), n => new DecimalTemplateImpl(n));
            Register(typeof(IDesignerPlugIn), n => new DesignerPlugInImpl(n));
            Register(typeof(IDesignerPlugIns), n => new DesignerPlugInsImpl(n));
            Register(typeof(IDocument), n => new DocumentImpl(n));
            Register(typeof(IDocumentInfo), n => new DocumentInfoImpl(n));
            Register(typeof(IDocumentInfos), n => new DocumentInfosImpl(n));
            Register(typeof(IDocumentIterator), n => new DocumentIteratorImpl(n));
            Register(typeof(IDocumentParameter), n => new DocumentParameterImpl(n));
            Register(typeof(IDocumentParameters), n => new DocumentParametersImpl(n));
            Register(typeof(IDocumentParts), n => new DocumentPartsImpl(n));
            Register(typeof(IDocumentTemplate), n => new DocumentTemplateImpl(n));
            Register(typeof(IDocumentTemplateIterator), n => new DocumentTemplateIteratorImpl(n));
            Register(typeof(IDocumentTemplates), n => new DocumentTemplatesImpl(n));
            Register(typeof(IDocuments), n => new DocumentsImpl(n));
            Register(typeof(IFormats), n => new FormatsImpl(n));
            Register(typeof(IGlobalParameter), n => new GlobalParameterImpl(n));
            Register(typeof(IGlobalScripts), n => new GlobalScriptsImpl(n));
            Register(typeof(IHistory), n => new HistoryImpl(n));
            Register(typeof(ILanguage), n => new LanguageImpl(n));
            Register(typeof(ILanguages), n => new LanguagesImpl(n));
            Register(typeof(ILine), n => new LineImpl(n));
            Register(typeof(ILineTemplate), n => new LineTemplateImpl(n));
            Register(typeof(IMark), n => new MarkImpl(n));
            Register(typeof(IMarkTemplate), n => new MarkTemplateImpl(n));
            Register(typeof(IMasterDataColumn), n => new MasterDataColumnImpl(n));
            Register(typeof(IMasterDataColumns), n => new MasterDataColumnsImpl(n));
            Register(typeof(IMasterDataTable), n => new MasterDataTableImpl(n));
            Register(typeof(IMasterDataTables), n => new MasterDataTablesImpl(n));
            Register(typeof(IMatchParameter), n => new MatchParameterImpl(n));
            Register(typeof(IMatchParameters), n => new MatchParametersImpl(n));
            Register(typeof(IPage), n => new PageImpl(n));
            Register(typeof(IPageLink), n => new PageLinkImpl(n));
            Register(typeof(IPageLinks), n => new PageLinksImpl(n));
            Register(typeof(IPageType), n => new PageTypeImpl(n));
            Register(typeof(IPageTypeCollection), n => new PageTypeCollectionImpl(n));
            Register(typeof(IPageTypeSet), n => new PageTypeSetImpl(n));
            Register(typeof(IPageTypeSets), n => new PageTypeSetsImpl(n));
            Register(typeof(IPageTypes), n => new PageTypesImpl(n));
            Register(typeof(IPages), n => new PagesImpl(n));
            Register(typeof(IProcessInfo), n => new ProcessInfoImpl(n));
            Register(typeof(IProcessInfos), n => new ProcessInfosImpl(n));
            Register(typeof(IRect), n => new RectClass(n));
            Register(typeof(Rect), n => new RectClass(n));
            Register(typeof(IRegion), n => new RegionImpl(n));
            Register(typeof(IRegionTemplate), n => new RegionTemplateImpl(n));
            Register(typeof(IRegionTemplateIterator), n => new RegionTemplateIteratorImpl(n));
            Register(typeof(IRegionTemplateLink), n => new RegionTemplateLinkImpl(n));
            Register(typeof(IRegionTemplateLinkIterator), n => new RegionTemplateLinkIteratorImpl(n));
            Register(typeof(IRegionTemplateLinks), n => new RegionTemplateLinksImpl(n));
            Register(typeof(IRegionTemplates), n => new RegionTemplatesImpl(n));
            Register(typeof(IRegions), n => new RegionsImpl(n));
            Register(typeof(IScript), n => new ScriptClass(n));
            Register(typeof(Script), n => new ScriptClass(n));
            Register(typeof(IScripting), n => new ScriptingImpl(n));
            Register(typeof(IScripts), n => new ScriptsImpl(n));
            Register(typeof(IStringFormat), n => new StringFormatImpl(n));
            Register(typeof(IStringFormats), n => new StringFormatsImpl(n));
            Register(typeof(ISuperTable), n => new SuperTableImpl(n));
            Register(typeof(ISuperTableTemplate), n => new SuperTableTemplateImpl(n));
            Register(typeof(ITable), n => new TableImpl(n));
            Register(typeof(ITableRow), n => new TableRowImpl(n));
            Register(typeof(ITableRowTemplate), n => new TableRowTemplateImpl(n));
            Register(typeof(ITableTemplate), n => new TableTemplateImpl(n));
            Register(typeof(IValidationScheme), n => new ValidationSchemeImpl(n));
            Register(typeof(IVerifyBase), n => new VerifyBaseImpl(n));
            Register(typeof(IVerifyDocument), n => new VerifyDocumentImpl(n));
            Register(typeof(IVerifyDocumentTemplate), n => new VerifyDocumentTemplateImpl(n));
            Register(typeof(IVerifyField), n => new VerifyFieldImpl(n));
            Register(typeof(IVerifyFields), n => new VerifyFieldsImpl(n));
            Register(typeof(IVerifyGroup), n => new VerifyGroupImpl(n));
            Register(typeof(IVerifyGroups), n => new VerifyGroupsImpl(n));
            Register(typeof(IVerifyRegion), n => new VerifyRegionImpl(n));
            Register(typeof(IVersion), n => new VersionImpl(n));
            Register(typeof(IWord), n => new WordImpl(n));
            Register(typeof(IWordTemplate), n => new WordTemplateImpl(n));
        }
    }
}
