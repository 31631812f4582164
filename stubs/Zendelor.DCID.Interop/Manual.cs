// Stand-in for the capture engine's DCID COM interop assembly: the members that do more than keep a value.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Text;
using Zendelor.LibDGraph2.Interop;

namespace Zendelor.DCID.Interop
{
    public partial class CIDClass
    {
        private DGraphClass ToGraph()
        {
            var g = new DGraphClass();
            g.SetRoot(Node.DeepCopy(g, null, new Dictionary<DNodeClass, DNodeClass>()));
            g.Type = "CID";
            return g;
        }

        private void FromGraph(IDGraph g)
        {
            var root = ((DGraphClass)g).RootNode;
            var copy = root.DeepCopy(Node.m_Graph, null, new Dictionary<DNodeClass, DNodeClass>());
            Node.RemoveAllChildren();
            Node.RemoveAllAttributes();
            foreach (var c in copy.m_Children) { c.m_Parent = Node; Node.m_Children.Add(c); }
            Node.m_Attributes.AddRange(copy.m_Attributes);
        }

        private static EPersistFormat Plain(EPersistFormat f)
        {
            return (f & (EPersistFormat.pfXML | EPersistFormat.pfBinary)) == 0 ? f | EPersistFormat.pfXML : f;
        }

        public EPersistFormat LoadFromFile(string fileName, EPersistFormat eInputFormat = EPersistFormat.pfUnknown)
        {
            var g = new DGraphClass();
            var f = g.LoadFromFile(fileName);
            FromGraph(g);
            return f;
        }

        public EPersistFormat LoadFromBuffer(ref byte[] blobBuffer, EPersistFormat eInputFormat = EPersistFormat.pfUnknown)
        {
            var g = new DGraphClass();
            var f = g.LoadFromBuffer(blobBuffer);
            FromGraph(g);
            return f;
        }

        public void SaveToFile(string cidPath, EPersistFormat eFormat = EPersistFormat.pfXML)
        {
            ToGraph().SaveToFile(Plain(eFormat), cidPath);
        }

        public byte[] SaveToBuffer(EPersistFormat eFormat = EPersistFormat.pfXML)
        {
            return ToGraph().SaveToBuffer(Plain(eFormat));
        }

        public DGraph SaveToGraph() { return ToGraph(); }

        public void LoadFromGraph(DGraph p0)
        {
            if (p0 == null) throw new ArgumentNullException("p0");
            FromGraph(p0);
        }

        /// <summary>Copies a CID file; a split CID keeps its parts in the folder of the same name beside it.</summary>
        public void Backup(string SrcFilePath, string DstFilePath, bool SrcIsSplitted)
        {
            File.Copy(SrcFilePath, DstFilePath, true);
            if (!SrcIsSplitted) return;
            var srcDir = Path.Combine(Path.GetDirectoryName(Path.GetFullPath(SrcFilePath)), Path.GetFileNameWithoutExtension(SrcFilePath));
            if (!Directory.Exists(srcDir)) return;
            var dstDir = Path.Combine(Path.GetDirectoryName(Path.GetFullPath(DstFilePath)), Path.GetFileNameWithoutExtension(DstFilePath));
            Directory.CreateDirectory(dstDir);
            foreach (var f in Directory.GetFiles(srcDir)) File.Copy(f, Path.Combine(dstDir, Path.GetFileName(f)), true);
        }
    }

    internal partial class DocumentImpl
    {
        public IDocumentTemplate Template
        {
            get { return LinkGet<IDocumentTemplate>("TemplateName", c => c.DocumentTemplates); }
            set { LinkSet("TemplateName", value); }
        }

        public void AddPage(string Name)
        {
            if (Pages.get_ItemExists(Name)) throw new ArgumentException("The document holds page " + Name + " already.");
            Pages.Create(Name, null, null);
        }

        public void RemovePage(string Name) { Pages.Remove(Name); }

        /// <summary>Names of the pages that the part of the given sheet links (sheet index from 1; the last part serves all later sheets).</summary>
        private string[] PagesOfSheet(int lSheetIndex, bool back)
        {
            var result = new List<string>();
            var parts = (DocumentPartsImpl)Parts;
            int count = parts.Count;
            if (count == 0 || lSheetIndex < 1) return result.ToArray();
            var links = parts.get_Item(Math.Min(lSheetIndex, count) - 1);
            foreach (IPageLink l in links)
            {
                var page = l.Page;
                if (page != null && page.Backpage == back) result.Add(page.Name);
            }
            return result.ToArray();
        }

        public object GetFrontPages(int lSheets, int lSheetIndex) { return PagesOfSheet(lSheetIndex, false); }
        public object GetBackPages(int lSheets, int lSheetIndex) { return PagesOfSheet(lSheetIndex, true); }

        /// <summary>Each part stands for one sheet; a part whose links all allow zero occurrences is optional.</summary>
        public int GetMinSheets()
        {
            int min = 0;
            var parts = (DocumentPartsImpl)Parts;
            for (int i = 0; i < parts.Count; i++)
            {
                foreach (IPageLink l in parts.get_Item(i)) if (l.MinOccurrences > 0) { min = i + 1; break; }
            }
            return min;
        }

        public int GetMaxSheets() { return Parts.Count; }

        public string SaveToString() { return Encoding.UTF8.GetString(SaveToBuffer()); }
        public void LoadFromString(string sInfo) { LoadFromBuffer(Encoding.UTF8.GetBytes(sInfo ?? "")); }

        public byte[] SaveToBuffer()
        {
            var g = new DGraphClass();
            g.SetRoot(Node.DeepCopy(g, null, new Dictionary<DNodeClass, DNodeClass>()));
            return g.SaveToXMLBuffer();
        }

        /// <summary>Takes over the data of a saved document; the name stays.</summary>
        public void LoadFromBuffer(byte[] p0)
        {
            var g = new DGraphClass();
            g.LoadFromBuffer(p0);
            var src = new DocumentImpl(g.RootNode);
            AssignFrom(src);
        }
    }

    internal partial class VerifyDocumentImpl
    {
        public IRegion GetRegionByField(IVerifyField p0)
        {
            if (p0 == null) return null;
            var docNode = Node.m_Parent;
            if (docNode == null) return null;
            var doc = Wrap<IDocument>(docNode);
            var name = p0.RegionTemplate != null ? p0.RegionTemplate.Name : p0.Name;
            return doc.Regions.get_ItemExists(name) ? doc.Regions.get_Item(name) : null;
        }
    }

    /// <summary>The parts of a document: one list of page links per part.</summary>
    internal partial class DocumentPartsImpl
    {
        private List<DNodeClass> PartNodes { get { return Node.m_Children.FindAll(c => c.m_Type == "PART"); } }

        public int Count { get { return PartNodes.Count; } }

        public IPageLinks get_Item(int Index)
        {
            var parts = PartNodes;
            if (Index < 0 || Index >= parts.Count) throw new ArgumentOutOfRangeException("Index");
            return Wrap<IPageLinks>(parts[Index]);
        }

        [System.Runtime.CompilerServices.IndexerName("Entry")]
        public IPageLinks this[int Index] { get { return get_Item(Index); } }
        public IPageLinks Item(int Index) { return get_Item(Index); }

        public int Create(int IndexBefore = -1)
        {
            var parts = PartNodes;
            int at = IndexBefore >= 0 && IndexBefore < parts.Count ? Node.m_Children.IndexOf(parts[IndexBefore]) : -1;
            Node.AddChild("PART", at);
            return at < 0 ? parts.Count : IndexBefore;
        }

        public void Remove(int Index) { PartNodes[Index].RemoveFromGraph(); }
        public void Clear() { foreach (var p in PartNodes) p.RemoveFromGraph(); }

        public void Move(int Index, int NewIndex)
        {
            var parts = PartNodes;
            var n = parts[Index];
            n.RemoveFromGraph();
            parts.RemoveAt(Index);
            int at = NewIndex >= 0 && NewIndex < parts.Count ? Node.m_Children.IndexOf(parts[NewIndex]) : -1;
            n.m_Parent = Node;
            if (at < 0) Node.m_Children.Add(n); else Node.m_Children.Insert(at, n);
        }

        public override IEnumerator GetEnumerator()
        {
            var list = new List<IPageLinks>();
            foreach (var p in PartNodes) list.Add(Wrap<IPageLinks>(p));
            return list.GetEnumerator();
        }
    }


    public partial class CATFunctionClass
    {
        public void CreateParameter(bool IsPlaceholder, string Value)
        {
            var p = ((CATParametersImpl)Parameters).NewItem(null, "IsPlaceholder", IsPlaceholder);
            p.Value = Value;
        }
    }

    public partial class RectClass
    {
        public void SetCoordinates(int left, int top, int right, int bottom)
        {
            Left = left; Top = top; Right = right; Bottom = bottom;
            IsEmpty = right <= left || bottom <= top;
        }

        public void GetCoordinates(ref int plLeft, ref int plTop, ref int plRight, ref int plBottom)
        {
            plLeft = Left; plTop = Top; plRight = Right; plBottom = Bottom;
        }

        public int Width() { return Right - Left; }
        public int Height() { return Bottom - Top; }
    }

    internal partial class VerifyFieldsImpl
    {
        /// <summary>Moves a field of another group into this one.</summary>
        public void MoveIn(IVerifyField p0)
        {
            var src = (CidObject)p0;
            ImportCopy(p0);
            if (src.Node.m_Parent != Node) src.Node.RemoveFromGraph();
        }
    }

    internal partial class PageTypesImpl
    {
        public void SetDecisionTreeRoot(string Name)
        {
            if (!Exists(Name)) throw new ArgumentException("No page type " + Name);
            Set("DecisionTreeRoot", Name);
        }
    }

    internal partial class PageTypeCollectionImpl
    {
        public void SetDefaultItem(string newVal)
        {
            if (!Exists(newVal)) throw new ArgumentException("No page type " + newVal);
            Set("DefaultItem", newVal);
        }
    }

    internal partial class PageTypeImpl
    {
        private static readonly Dictionary<EDecisionType, Type> s_Decisions = new Dictionary<EDecisionType, Type>
        {
            { EDecisionType.ciDecisionCombination, typeof(IDTDecisionCombination) },
            { EDecisionType.ciDecisionLayout, typeof(IDTDecisionLayout) },
            { EDecisionType.ciDecisionCommonKey, typeof(IDTDecisionCommonKey) },
            { EDecisionType.ciDecisionAnchorPoints, typeof(IDTDecisionAnchorPoints) },
            { EDecisionType.ciDecisionCustom, typeof(IDTDecisionCustom) },
        };

        private static readonly Dictionary<EFeatureType, Type> s_Features = new Dictionary<EFeatureType, Type>
        {
            { EFeatureType.ciFeaturesCombination, typeof(IDTFeaturesCombination) },
            { EFeatureType.ciFeaturesLayout, typeof(IDTFeaturesLayout) },
            { EFeatureType.ciFeaturesCommonKey, typeof(IDTFeaturesCommonKey) },
            { EFeatureType.ciFeaturesAnchorPoints, typeof(IDTFeaturesAnchorPoints) },
            { EFeatureType.ciFeaturesDecisionCustom, typeof(IDTFeaturesDecisionCustom) },
        };

        /// <summary>The decision object of the kind DecisionType names (null for none).</summary>
        public object Decision
        {
            get { Type t; return s_Decisions.TryGetValue(DecisionType, out t) ? Wrap(t, Child("Decision", true)) : null; }
            set { Write(Child("Decision", true), typeof(object), value); }
        }

        /// <summary>The features object of the kind FeatureType names (null for none).</summary>
        public object Features
        {
            get { Type t; return s_Features.TryGetValue(FeatureType, out t) ? Wrap(t, Child("Features", true)) : null; }
            set { Write(Child("Features", true), typeof(object), value); }
        }

        /// <summary>A new decision kind starts with empty decision data.</summary>
        public void ChangeDecisionType(EDecisionType DecisionType)
        {
            if (this.DecisionType == DecisionType) return;
            var n = Child("Decision", false);
            if (n != null) n.RemoveFromGraph();
            this.DecisionType = DecisionType;
        }

        public void ChangeFeaturesType(EFeatureType FeatureType)
        {
            if (this.FeatureType == FeatureType) return;
            var n = Child("Features", false);
            if (n != null) n.RemoveFromGraph();
            this.FeatureType = FeatureType;
        }

        /// <summary>Hands the decision (kind and data) to another page type of the CID.</summary>
        public void MoveDecision(string sDestPageType)
        {
            var cid = Cid;
            var destNode = cid == null ? null : FindItem(cid.PageTypes, sDestPageType);
            if (destNode == null) throw new ArgumentException("No page type " + sDestPageType);
            var dest = Wrap<PageTypeImpl>(destNode);
            dest.ChangeDecisionType(DecisionType);
            var mine = Child("Decision", false);
            if (mine != null) Write(dest.Child("Decision", true), typeof(object), Wrap(typeof(IDTDecision), mine));
            ChangeDecisionType(EDecisionType.ciDecisionNone);
        }
    }

    internal partial class DTFeatureMatchImpl
    {
        private static readonly Dictionary<EFeatureMatchType, Type> s_Data = new Dictionary<EFeatureMatchType, Type>
        {
            { EFeatureMatchType.ciMatchImageSize, typeof(IDTFeatureMatchImageSize) },
            { EFeatureMatchType.ciMatchTextKey, typeof(IDTFeatureMatchTextKey) },
            { EFeatureMatchType.ciMatchTextLine, typeof(IDTFeatureMatchTextLine) },
            { EFeatureMatchType.ciMatchObjectShape, typeof(IDTFeatureMatchObjectShape) },
            { EFeatureMatchType.ciMatchGreyTone, typeof(IDTFeatureMatchGreyTone) },
        };

        /// <summary>The match data of the kind MatchType names.</summary>
        public object FeatureMatchData
        {
            get { Type t; return s_Data.TryGetValue(MatchType, out t) ? Wrap(t, Child("FeatureMatchData", true)) : null; }
            set { Write(Child("FeatureMatchData", true), typeof(object), value); }
        }
    }

    internal partial class HistoryImpl
    {
        /// <summary>Keeps a copy of the current version of the CID's control data.</summary>
        public void Push()
        {
            var control = Node.m_Parent == null ? null : Wrap<IControl>(Node.m_Parent);
            if (control == null) throw new InvalidOperationException("The history belongs to no control data.");
            var v = control.CurrentVersion;
            var item = NewItem(null);
            AssignOn((CidObject)(object)item, (CidObject)v);
        }

        private static void AssignOn(CidObject target, CidObject source) { target.AssignFrom(source); }
    }

    internal partial class PageImpl
    {
        public IDocumentTemplate DocumentTemplate
        {
            get { return LinkGet<IDocumentTemplate>("DocTemplateName", c => c.DocumentTemplates); }
            set { LinkSet("DocTemplateName", value); }
        }

        public IPageType PageType
        {
            get { return LinkGet<IPageType>("PageTypeName", c => c.PageTypes); }
            set { LinkSet("PageTypeName", value); }
        }
    }

    internal partial class PageLinkImpl
    {
        public IPage Page
        {
            get { return LinkGet<IPage>("Name", c => c.Pages); }
            set { LinkSet("Name", value); }
        }
    }

    internal partial class RegionTemplateLinkImpl
    {
        public IRegionTemplate Template
        {
            get { return LinkGet<IRegionTemplate>("Name", c => c.RegionTemplates); }
            set { LinkSet("Name", value); }
        }
    }

    internal partial class RegionImpl
    {
        public IRegionTemplate Template
        {
            get { return LinkGet<IRegionTemplate>("TemplateName", c => c.RegionTemplates); }
            set { LinkSet("TemplateName", value); }
        }
    }

    internal partial class VerifyFieldImpl
    {
        public IRegionTemplate RegionTemplate
        {
            get { return LinkGet<IRegionTemplate>("RegionName", c => c.RegionTemplates); }
            set { LinkSet("RegionName", value); }
        }
    }
}

namespace Zendelor.DCID.Interop
{
    /// <summary>The region parameter object is of the kind the region type names.</summary>
    internal static class RegionParameters
    {
        public static readonly Dictionary<ERegionType, Type> Templates = new Dictionary<ERegionType, Type>
        {
            { ERegionType.ciWord, typeof(IWordTemplate) }, { ERegionType.ciLine, typeof(ILineTemplate) },
            { ERegionType.ciBlock, typeof(IBlockTemplate) }, { ERegionType.ciTableRow, typeof(ITableRowTemplate) },
            { ERegionType.ciTable, typeof(ITableTemplate) }, { ERegionType.ciSuperTable, typeof(ISuperTableTemplate) },
            { ERegionType.ciAmount, typeof(IAmountTemplate) }, { ERegionType.ciDate, typeof(IDateTemplate) },
            { ERegionType.ciMark, typeof(IMarkTemplate) }, { ERegionType.ciCustomRegion, typeof(ICustomRegionTemplate) },
            { ERegionType.ciDecimal, typeof(IDecimalTemplate) },
        };

        public static readonly Dictionary<ERegionType, Type> Regions = new Dictionary<ERegionType, Type>
        {
            { ERegionType.ciWord, typeof(IWord) }, { ERegionType.ciLine, typeof(ILine) },
            { ERegionType.ciBlock, typeof(IBlock) }, { ERegionType.ciTableRow, typeof(ITableRow) },
            { ERegionType.ciTable, typeof(ITable) }, { ERegionType.ciSuperTable, typeof(ISuperTable) },
            { ERegionType.ciAmount, typeof(IAmount) }, { ERegionType.ciDate, typeof(IDate) },
            { ERegionType.ciMark, typeof(IMark) }, { ERegionType.ciCustomRegion, typeof(ICustomRegion) },
            { ERegionType.ciDecimal, typeof(IDecimal) }, { ERegionType.ciCheckBoxGroup, typeof(ICheckBoxGroup) },
        };
    }

    internal partial class RegionTemplateImpl
    {
        public object RegionParameter
        {
            get { Type t; return RegionParameters.Templates.TryGetValue(RegionType, out t) ? Wrap(t, Child("RegionParameter", true)) : null; }
            set { Write(Child("RegionParameter", true), typeof(object), value); }
        }
    }

    internal partial class RegionImpl
    {
        public object RegionParameter
        {
            get { Type t; return RegionParameters.Regions.TryGetValue(RegionType, out t) ? Wrap(t, Child("RegionParameter", true)) : null; }
            set { Write(Child("RegionParameter", true), typeof(object), value); }
        }
    }
}
