// Enumerators that the COM-collection wrappers return from GetEnumerator; each item is wrapped like the
// collection's indexer wraps it.
namespace Zendelor.AddIn
{
    /// <summary>
    /// Enumerates a component's collection, wrapping each item as the collection's indexer wraps it.
    /// </summary>
    public abstract class WrappingEnumerator : System.Collections.IEnumerator
    {
        private readonly System.Collections.IEnumerator m_Enumerator;

        protected WrappingEnumerator(System.Collections.IEnumerator Enumerator)
        {
            m_Enumerator = Enumerator;
        }

        protected abstract object Wrap(object item);

        public object Current
        {
            get { return Wrap(m_Enumerator.Current); }
        }

        public bool MoveNext()
        {
            return m_Enumerator.MoveNext();
        }

        public void Reset()
        {
            m_Enumerator.Reset();
        }
    }
}

namespace Zendelor.AddIn.DCID
{
    /// <summary>
    /// Enumerates AnchorPoints, wrapping each item of the component's enumerator.
    /// </summary>
    public class AnchorPointsEnumerator : WrappingEnumerator
    {
        public AnchorPointsEnumerator(System.Collections.IEnumerator Enumerator) : base(Enumerator) { }

        protected override object Wrap(object item) { return new Zendelor.AddIn.DCID.AnchorPoint((dynamic)item); }
    }

    /// <summary>
    /// Enumerates CATFunctionDefinitions, wrapping each item of the component's enumerator.
    /// </summary>
    public class CATFunctionDefinitionsEnumerator : WrappingEnumerator
    {
        public CATFunctionDefinitionsEnumerator(System.Collections.IEnumerator Enumerator) : base(Enumerator) { }

        protected override object Wrap(object item) { return new Zendelor.AddIn.DCID.CATFunctionDefinition((dynamic)item); }
    }

    /// <summary>
    /// Enumerates CATFunctions, wrapping each item of the component's enumerator.
    /// </summary>
    public class CATFunctionsEnumerator : WrappingEnumerator
    {
        public CATFunctionsEnumerator(System.Collections.IEnumerator Enumerator) : base(Enumerator) { }

        protected override object Wrap(object item) { return new Zendelor.AddIn.DCID.CATFunction((dynamic)item); }
    }

    /// <summary>
    /// Enumerates CATParameterDefinitions, wrapping each item of the component's enumerator.
    /// </summary>
    public class CATParameterDefinitionsEnumerator : WrappingEnumerator
    {
        public CATParameterDefinitionsEnumerator(System.Collections.IEnumerator Enumerator) : base(Enumerator) { }

        protected override object Wrap(object item) { return new Zendelor.AddIn.DCID.CATParameterDefinition((dynamic)item); }
    }

    /// <summary>
    /// Enumerates CATParameters, wrapping each item of the component's enumerator.
    /// </summary>
    public class CATParametersEnumerator : WrappingEnumerator
    {
        public CATParametersEnumerator(System.Collections.IEnumerator Enumerator) : base(Enumerator) { }

        protected override object Wrap(object item) { return new Zendelor.AddIn.DCID.CATParameter((dynamic)item); }
    }

    /// <summary>
    /// Enumerates Constraints, wrapping each item of the component's enumerator.
    /// </summary>
    public class ConstraintsEnumerator : WrappingEnumerator
    {
        public ConstraintsEnumerator(System.Collections.IEnumerator Enumerator) : base(Enumerator) { }

        protected override object Wrap(object item) { return new Constraint((dynamic)item); }
    }

    /// <summary>
    /// Enumerates CustomDocLevels, wrapping each item of the component's enumerator.
    /// </summary>
    public class CustomDocLevelsEnumerator : WrappingEnumerator
    {
        public CustomDocLevelsEnumerator(System.Collections.IEnumerator Enumerator) : base(Enumerator) { }

        protected override object Wrap(object item) { return new CustomDocLevel((dynamic)item); }
    }

    /// <summary>
    /// Enumerates MasterDataTables, wrapping each item of the component's enumerator.
    /// </summary>
    public class MasterDataTablesEnumerator : WrappingEnumerator
    {
        public MasterDataTablesEnumerator(System.Collections.IEnumerator Enumerator) : base(Enumerator) { }

        protected override object Wrap(object item) { return new MasterDataTable((dynamic)item); }
    }

    /// <summary>
    /// Enumerates MatchParameters, wrapping each item of the component's enumerator.
    /// </summary>
    public class MatchParametersEnumerator : WrappingEnumerator
    {
        public MatchParametersEnumerator(System.Collections.IEnumerator Enumerator) : base(Enumerator) { }

        protected override object Wrap(object item) { return new MatchParameter((dynamic)item); }
    }

    /// <summary>
    /// Enumerates PageLinks, wrapping each item of the component's enumerator.
    /// </summary>
    public class PageLinksEnumerator : WrappingEnumerator
    {
        public PageLinksEnumerator(System.Collections.IEnumerator Enumerator) : base(Enumerator) { }

        protected override object Wrap(object item) { return new PageLink((dynamic)item); }
    }

    /// <summary>
    /// Enumerates PageTypeCollection, wrapping each item of the component's enumerator.
    /// </summary>
    public class PageTypeCollectionEnumerator : WrappingEnumerator
    {
        public PageTypeCollectionEnumerator(System.Collections.IEnumerator Enumerator) : base(Enumerator) { }

        protected override object Wrap(object item) { return new PageType((dynamic)item); }
    }

    /// <summary>
    /// Enumerates PageTypeSets, wrapping each item of the component's enumerator.
    /// </summary>
    public class PageTypeSetsEnumerator : WrappingEnumerator
    {
        public PageTypeSetsEnumerator(System.Collections.IEnumerator Enumerator) : base(Enumerator) { }

        protected override object Wrap(object item) { return new PageTypeSet((dynamic)item); }
    }

    /// <summary>
    /// Enumerates PageTypes, wrapping each item of the component's enumerator.
    /// </summary>
    public class PageTypesEnumerator : WrappingEnumerator
    {
        public PageTypesEnumerator(System.Collections.IEnumerator Enumerator) : base(Enumerator) { }

        protected override object Wrap(object item) { return new PageType((dynamic)item); }
    }

    /// <summary>
    /// Enumerates Pages, wrapping each item of the component's enumerator.
    /// </summary>
    public class PagesEnumerator : WrappingEnumerator
    {
        public PagesEnumerator(System.Collections.IEnumerator Enumerator) : base(Enumerator) { }

        protected override object Wrap(object item) { return new Page((dynamic)item); }
    }

    /// <summary>
    /// Enumerates DTFeatureMatches, wrapping each item of the component's enumerator.
    /// </summary>
    public class DTFeatureMatchesEnumerator : WrappingEnumerator
    {
        public DTFeatureMatchesEnumerator(System.Collections.IEnumerator Enumerator) : base(Enumerator) { }

        protected override object Wrap(object item) { return new DTFeatureMatch((dynamic)item); }
    }

    /// <summary>
    /// Enumerates DataEvents, wrapping each item of the component's enumerator.
    /// </summary>
    public class DataEventsEnumerator : WrappingEnumerator
    {
        public DataEventsEnumerator(System.Collections.IEnumerator Enumerator) : base(Enumerator) { }

        protected override object Wrap(object item) { return new DataEvent((dynamic)item); }
    }

    /// <summary>
    /// Enumerates DesignerPlugIns, wrapping each item of the component's enumerator.
    /// </summary>
    public class DesignerPlugInsEnumerator : WrappingEnumerator
    {
        public DesignerPlugInsEnumerator(System.Collections.IEnumerator Enumerator) : base(Enumerator) { }

        protected override object Wrap(object item) { return new DesignerPlugIn((dynamic)item); }
    }

    /// <summary>
    /// Enumerates DocumentInfos, wrapping each item of the component's enumerator.
    /// </summary>
    public class DocumentInfosEnumerator : WrappingEnumerator
    {
        public DocumentInfosEnumerator(System.Collections.IEnumerator Enumerator) : base(Enumerator) { }

        protected override object Wrap(object item) { return new DocumentInfo((dynamic)item); }
    }

    /// <summary>
    /// Enumerates DocumentParameters, wrapping each item of the component's enumerator.
    /// </summary>
    public class DocumentParametersEnumerator : WrappingEnumerator
    {
        public DocumentParametersEnumerator(System.Collections.IEnumerator Enumerator) : base(Enumerator) { }

        protected override object Wrap(object item) { return new DocumentParameter((dynamic)item); }
    }

    /// <summary>
    /// Enumerates DocumentParts, wrapping each item of the component's enumerator.
    /// </summary>
    public class DocumentPartsEnumerator : WrappingEnumerator
    {
        public DocumentPartsEnumerator(System.Collections.IEnumerator Enumerator) : base(Enumerator) { }

        protected override object Wrap(object item) { return new PageLinks((dynamic)item); }
    }

    /// <summary>
    /// Enumerates DocumentTemplates, wrapping each item of the component's enumerator.
    /// </summary>
    public class DocumentTemplatesEnumerator : WrappingEnumerator
    {
        public DocumentTemplatesEnumerator(System.Collections.IEnumerator Enumerator) : base(Enumerator) { }

        protected override object Wrap(object item) { return new DocumentTemplate((dynamic)item); }
    }

    /// <summary>
    /// Enumerates Documents, wrapping each item of the component's enumerator.
    /// </summary>
    public class DocumentsEnumerator : WrappingEnumerator
    {
        public DocumentsEnumerator(System.Collections.IEnumerator Enumerator) : base(Enumerator) { }

        protected override object Wrap(object item) { return new Document((dynamic)item); }
    }

    /// <summary>
    /// Enumerates History, wrapping each item of the component's enumerator.
    /// </summary>
    public class HistoryEnumerator : WrappingEnumerator
    {
        public HistoryEnumerator(System.Collections.IEnumerator Enumerator) : base(Enumerator) { }

        protected override object Wrap(object item) { return new Version((dynamic)item); }
    }

    /// <summary>
    /// Enumerates Languages, wrapping each item of the component's enumerator.
    /// </summary>
    public class LanguagesEnumerator : WrappingEnumerator
    {
        public LanguagesEnumerator(System.Collections.IEnumerator Enumerator) : base(Enumerator) { }

        protected override object Wrap(object item) { return new Language((dynamic)item); }
    }

    /// <summary>
    /// Enumerates MasterDataColumns, wrapping each item of the component's enumerator.
    /// </summary>
    public class MasterDataColumnsEnumerator : WrappingEnumerator
    {
        public MasterDataColumnsEnumerator(System.Collections.IEnumerator Enumerator) : base(Enumerator) { }

        protected override object Wrap(object item) { return new MasterDataColumn((dynamic)item); }
    }

    /// <summary>
    /// Enumerates ProcessInfos, wrapping each item of the component's enumerator.
    /// </summary>
    public class ProcessInfosEnumerator : WrappingEnumerator
    {
        public ProcessInfosEnumerator(System.Collections.IEnumerator Enumerator) : base(Enumerator) { }

        protected override object Wrap(object item) { return new ProcessInfo((dynamic)item); }
    }

    /// <summary>
    /// Enumerates RegionTemplateLinks, wrapping each item of the component's enumerator.
    /// </summary>
    public class RegionTemplateLinksEnumerator : WrappingEnumerator
    {
        public RegionTemplateLinksEnumerator(System.Collections.IEnumerator Enumerator) : base(Enumerator) { }

        protected override object Wrap(object item) { return new RegionTemplateLink((dynamic)item); }
    }

    /// <summary>
    /// Enumerates RegionTemplates, wrapping each item of the component's enumerator.
    /// </summary>
    public class RegionTemplatesEnumerator : WrappingEnumerator
    {
        public RegionTemplatesEnumerator(System.Collections.IEnumerator Enumerator) : base(Enumerator) { }

        protected override object Wrap(object item) { return new RegionTemplate((dynamic)item); }
    }

    /// <summary>
    /// Enumerates Regions, wrapping each item of the component's enumerator.
    /// </summary>
    public class RegionsEnumerator : WrappingEnumerator
    {
        public RegionsEnumerator(System.Collections.IEnumerator Enumerator) : base(Enumerator) { }

        protected override object Wrap(object item) { return new Region((dynamic)item); }
    }

    /// <summary>
    /// Enumerates Scripts, wrapping each item of the component's enumerator.
    /// </summary>
    public class ScriptsEnumerator : WrappingEnumerator
    {
        public ScriptsEnumerator(System.Collections.IEnumerator Enumerator) : base(Enumerator) { }

        protected override object Wrap(object item) { return new Script((dynamic)item); }
    }

    /// <summary>
    /// Enumerates StringFormats, wrapping each item of the component's enumerator.
    /// </summary>
    public class StringFormatsEnumerator : WrappingEnumerator
    {
        public StringFormatsEnumerator(System.Collections.IEnumerator Enumerator) : base(Enumerator) { }

        protected override object Wrap(object item) { return new StringFormat((dynamic)item); }
    }

    /// <summary>
    /// Enumerates VerifyFields, wrapping each item of the component's enumerator.
    /// </summary>
    public class VerifyFieldsEnumerator : WrappingEnumerator
    {
        public VerifyFieldsEnumerator(System.Collections.IEnumerator Enumerator) : base(Enumerator) { }

        protected override object Wrap(object item) { return new VerifyField((dynamic)item); }
    }

    /// <summary>
    /// Enumerates VerifyGroups, wrapping each item of the component's enumerator.
    /// </summary>
    public class VerifyGroupsEnumerator : WrappingEnumerator
    {
        public VerifyGroupsEnumerator(System.Collections.IEnumerator Enumerator) : base(Enumerator) { }

        protected override object Wrap(object item) { return new VerifyGroup((dynamic)item); }
    }
}

namespace Zendelor.AddIn.DRID
{
    /// <summary>
    /// Enumerates Columns, wrapping each item of the component's enumerator.
    /// </summary>
    public class ColumnsEnumerator : WrappingEnumerator
    {
        public ColumnsEnumerator(System.Collections.IEnumerator Enumerator) : base(Enumerator) { }

        protected override object Wrap(object item) { return new Zendelor.AddIn.DRID.Column((dynamic)item); }
    }

    /// <summary>
    /// Enumerates Fields, wrapping each item of the component's enumerator.
    /// </summary>
    public class FieldsEnumerator : WrappingEnumerator
    {
        public FieldsEnumerator(System.Collections.IEnumerator Enumerator) : base(Enumerator) { }

        protected override object Wrap(object item) { return new Zendelor.AddIn.DRID.Field((dynamic)item); }
    }

    /// <summary>
    /// Enumerates RegionList, wrapping each item of the component's enumerator.
    /// </summary>
    public class RegionListEnumerator : WrappingEnumerator
    {
        public RegionListEnumerator(System.Collections.IEnumerator Enumerator) : base(Enumerator) { }

        protected override object Wrap(object item) { return new Region((dynamic)item); }
    }

    /// <summary>
    /// Enumerates Regions, wrapping each item of the component's enumerator.
    /// </summary>
    public class RegionsEnumerator : WrappingEnumerator
    {
        public RegionsEnumerator(System.Collections.IEnumerator Enumerator) : base(Enumerator) { }

        protected override object Wrap(object item) { return new Zendelor.AddIn.DRID.Region((dynamic)item); }
    }

    /// <summary>
    /// Enumerates Rows, wrapping each item of the component's enumerator.
    /// </summary>
    public class RowsEnumerator : WrappingEnumerator
    {
        public RowsEnumerator(System.Collections.IEnumerator Enumerator) : base(Enumerator) { }

        protected override object Wrap(object item) { return new Zendelor.AddIn.DRID.Row((dynamic)item); }
    }

    /// <summary>
    /// Enumerates Sheets, wrapping each item of the component's enumerator.
    /// </summary>
    public class SheetsEnumerator : WrappingEnumerator
    {
        public SheetsEnumerator(System.Collections.IEnumerator Enumerator) : base(Enumerator) { }

        protected override object Wrap(object item) { return new Sheet((dynamic)item); }
    }

    /// <summary>
    /// Enumerates StringDictionary, wrapping each item of the component's enumerator.
    /// </summary>
    public class StringDictionaryEnumerator : WrappingEnumerator
    {
        public StringDictionaryEnumerator(System.Collections.IEnumerator Enumerator) : base(Enumerator) { }

        protected override object Wrap(object item) { return (string)item; }
    }

    /// <summary>
    /// Enumerates Values, wrapping each item of the component's enumerator.
    /// </summary>
    public class ValuesEnumerator : WrappingEnumerator
    {
        public ValuesEnumerator(System.Collections.IEnumerator Enumerator) : base(Enumerator) { }

        protected override object Wrap(object item) { return new Value((dynamic)item); }
    }
}

