// Enumerators that the COM-collection wrappers return from GetEnumerator; each item is wrapped like the
// collection's indexer wraps it.
namespace Zendelor.AddIn.DCID
{
    /// <summary>
    /// Enumerates AnchorPoints, wrapping each item of the component's enumerator.
    /// </summary>
    public class AnchorPointsEnumerator : System.Collections.IEnumerator
    {
        private System.Collections.IEnumerator m_Enumerator;

        public AnchorPointsEnumerator(System.Collections.IEnumerator Enumerator)
        {
            m_Enumerator = Enumerator;
        }

        public object Current
        {
            get { return new Zendelor.AddIn.DCID.AnchorPoint((dynamic)m_Enumerator.Current); }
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

    /// <summary>
    /// Enumerates CATFunctionDefinitions, wrapping each item of the component's enumerator.
    /// </summary>
    public class CATFunctionDefinitionsEnumerator : System.Collections.IEnumerator
    {
        private System.Collections.IEnumerator m_Enumerator;

        public CATFunctionDefinitionsEnumerator(System.Collections.IEnumerator Enumerator)
        {
            m_Enumerator = Enumerator;
        }

        public object Current
        {
            get { return new Zendelor.AddIn.DCID.CATFunctionDefinition((dynamic)m_Enumerator.Current); }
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

    /// <summary>
    /// Enumerates CATFunctions, wrapping each item of the component's enumerator.
    /// </summary>
    public class CATFunctionsEnumerator : System.Collections.IEnumerator
    {
        private System.Collections.IEnumerator m_Enumerator;

        public CATFunctionsEnumerator(System.Collections.IEnumerator Enumerator)
        {
            m_Enumerator = Enumerator;
        }

        public object Current
        {
            get { return new Zendelor.AddIn.DCID.CATFunction((dynamic)m_Enumerator.Current); }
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

    /// <summary>
    /// Enumerates CATParameterDefinitions, wrapping each item of the component's enumerator.
    /// </summary>
    public class CATParameterDefinitionsEnumerator : System.Collections.IEnumerator
    {
        private System.Collections.IEnumerator m_Enumerator;

        public CATParameterDefinitionsEnumerator(System.Collections.IEnumerator Enumerator)
        {
            m_Enumerator = Enumerator;
        }

        public object Current
        {
            get { return new Zendelor.AddIn.DCID.CATParameterDefinition((dynamic)m_Enumerator.Current); }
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

    /// <summary>
    /// Enumerates CATParameters, wrapping each item of the component's enumerator.
    /// </summary>
    public class CATParametersEnumerator : System.Collections.IEnumerator
    {
        private System.Collections.IEnumerator m_Enumerator;

        public CATParametersEnumerator(System.Collections.IEnumerator Enumerator)
        {
            m_Enumerator = Enumerator;
        }

        public object Current
        {
            get { return new Zendelor.AddIn.DCID.CATParameter((dynamic)m_Enumerator.Current); }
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

    /// <summary>
    /// Enumerates Constraints, wrapping each item of the component's enumerator.
    /// </summary>
    public class ConstraintsEnumerator : System.Collections.IEnumerator
    {
        private System.Collections.IEnumerator m_Enumerator;

        public ConstraintsEnumerator(System.Collections.IEnumerator Enumerator)
        {
            m_Enumerator = Enumerator;
        }

        public object Current
        {
            get { return new Constraint((dynamic)m_Enumerator.Current); }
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

    /// <summary>
    /// Enumerates CustomDocLevels, wrapping each item of the component's enumerator.
    /// </summary>
    public class CustomDocLevelsEnumerator : System.Collections.IEnumerator
    {
        private System.Collections.IEnumerator m_Enumerator;

        public CustomDocLevelsEnumerator(System.Collections.IEnumerator Enumerator)
        {
            m_Enumerator = Enumerator;
        }

        public object Current
        {
            get { return new CustomDocLevel((dynamic)m_Enumerator.Current); }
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

    /// <summary>
    /// Enumerates MasterDataTables, wrapping each item of the component's enumerator.
    /// </summary>
    public class MasterDataTablesEnumerator : System.Collections.IEnumerator
    {
        private System.Collections.IEnumerator m_Enumerator;

        public MasterDataTablesEnumerator(System.Collections.IEnumerator Enumerator)
        {
            m_Enumerator = Enumerator;
        }

        public object Current
        {
            get { return new MasterDataTable((dynamic)m_Enumerator.Current); }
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

    /// <summary>
    /// Enumerates MatchParameters, wrapping each item of the component's enumerator.
    /// </summary>
    public class MatchParametersEnumerator : System.Collections.IEnumerator
    {
        private System.Collections.IEnumerator m_Enumerator;

        public MatchParametersEnumerator(System.Collections.IEnumerator Enumerator)
        {
            m_Enumerator = Enumerator;
        }

        public object Current
        {
            get { return new MatchParameter((dynamic)m_Enumerator.Current); }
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

    /// <summary>
    /// Enumerates PageLinks, wrapping each item of the component's enumerator.
    /// </summary>
    public class PageLinksEnumerator : System.Collections.IEnumerator
    {
        private System.Collections.IEnumerator m_Enumerator;

        public PageLinksEnumerator(System.Collections.IEnumerator Enumerator)
        {
            m_Enumerator = Enumerator;
        }

        public object Current
        {
            get { return new PageLink((dynamic)m_Enumerator.Current); }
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

    /// <summary>
    /// Enumerates PageTypeCollection, wrapping each item of the component's enumerator.
    /// </summary>
    public class PageTypeCollectionEnumerator : System.Collections.IEnumerator
    {
        private System.Collections.IEnumerator m_Enumerator;

        public PageTypeCollectionEnumerator(System.Collections.IEnumerator Enumerator)
        {
            m_Enumerator = Enumerator;
        }

        public object Current
        {
            get { return new PageType((dynamic)m_Enumerator.Current); }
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

    /// <summary>
    /// Enumerates PageTypeSets, wrapping each item of the component's enumerator.
    /// </summary>
    public class PageTypeSetsEnumerator : System.Collections.IEnumerator
    {
        private System.Collections.IEnumerator m_Enumerator;

        public PageTypeSetsEnumerator(System.Collections.IEnumerator Enumerator)
        {
            m_Enumerator = Enumerator;
        }

        public object Current
        {
            get { return new PageTypeSet((dynamic)m_Enumerator.Current); }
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

    /// <summary>
    /// Enumerates PageTypes, wrapping each item of the component's enumerator.
    /// </summary>
    public class PageTypesEnumerator : System.Collections.IEnumerator
    {
        private System.Collections.IEnumerator m_Enumerator;

        public PageTypesEnumerator(System.Collections.IEnumerator Enumerator)
        {
            m_Enumerator = Enumerator;
        }

        public object Current
        {
            get { return new PageType((dynamic)m_Enumerator.Current); }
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

    /// <summary>
    /// Enumerates Pages, wrapping each item of the component's enumerator.
    /// </summary>
    public class PagesEnumerator : System.Collections.IEnumerator
    {
        private System.Collections.IEnumerator m_Enumerator;

        public PagesEnumerator(System.Collections.IEnumerator Enumerator)
        {
            m_Enumerator = Enumerator;
        }

        public object Current
        {
            get { return new Page((dynamic)m_Enumerator.Current); }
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

    /// <summary>
    /// Enumerates DTFeatureMatches, wrapping each item of the component's enumerator.
    /// </summary>
    public class DTFeatureMatchesEnumerator : System.Collections.IEnumerator
    {
        private System.Collections.IEnumerator m_Enumerator;

        public DTFeatureMatchesEnumerator(System.Collections.IEnumerator Enumerator)
        {
            m_Enumerator = Enumerator;
        }

        public object Current
        {
            get { return new DTFeatureMatch((dynamic)m_Enumerator.Current); }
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

    /// <summary>
    /// Enumerates DataEvents, wrapping each item of the component's enumerator.
    /// </summary>
    public class DataEventsEnumerator : System.Collections.IEnumerator
    {
        private System.Collections.IEnumerator m_Enumerator;

        public DataEventsEnumerator(System.Collections.IEnumerator Enumerator)
        {
            m_Enumerator = Enumerator;
        }

        public object Current
        {
            get { return new DataEvent((dynamic)m_Enumerator.Current); }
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

    /// <summary>
    /// Enumerates DesignerPlugIns, wrapping each item of the component's enumerator.
    /// </summary>
    public class DesignerPlugInsEnumerator : System.Collections.IEnumerator
    {
        private System.Collections.IEnumerator m_Enumerator;

        public DesignerPlugInsEnumerator(System.Collections.IEnumerator Enumerator)
        {
            m_Enumerator = Enumerator;
        }

        public object Current
        {
            get { return new DesignerPlugIn((dynamic)m_Enumerator.Current); }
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

    /// <summary>
    /// Enumerates DocumentInfos, wrapping each item of the component's enumerator.
    /// </summary>
    public class DocumentInfosEnumerator : System.Collections.IEnumerator
    {
        private System.Collections.IEnumerator m_Enumerator;

        public DocumentInfosEnumerator(System.Collections.IEnumerator Enumerator)
        {
            m_Enumerator = Enumerator;
        }

        public object Current
        {
            get { return new DocumentInfo((dynamic)m_Enumerator.Current); }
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

    /// <summary>
    /// Enumerates DocumentParameters, wrapping each item of the component's enumerator.
    /// </summary>
    public class DocumentParametersEnumerator : System.Collections.IEnumerator
    {
        private System.Collections.IEnumerator m_Enumerator;

        public DocumentParametersEnumerator(System.Collections.IEnumerator Enumerator)
        {
            m_Enumerator = Enumerator;
        }

        public object Current
        {
            get { return new DocumentParameter((dynamic)m_Enumerator.Current); }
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

    /// <summary>
    /// Enumerates DocumentParts, wrapping each item of the component's enumerator.
    /// </summary>
    public class DocumentPartsEnumerator : System.Collections.IEnumerator
    {
        private System.Collections.IEnumerator m_Enumerator;

        public DocumentPartsEnumerator(System.Collections.IEnumerator Enumerator)
        {
            m_Enumerator = Enumerator;
        }

        public object Current
        {
            get { return new PageLinks((dynamic)m_Enumerator.Current); }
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

    /// <summary>
    /// Enumerates DocumentTemplates, wrapping each item of the component's enumerator.
    /// </summary>
    public class DocumentTemplatesEnumerator : System.Collections.IEnumerator
    {
        private System.Collections.IEnumerator m_Enumerator;

        public DocumentTemplatesEnumerator(System.Collections.IEnumerator Enumerator)
        {
            m_Enumerator = Enumerator;
        }

        public object Current
        {
            get { return new DocumentTemplate((dynamic)m_Enumerator.Current); }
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

    /// <summary>
    /// Enumerates Documents, wrapping each item of the component's enumerator.
    /// </summary>
    public class DocumentsEnumerator : System.Collections.IEnumerator
    {
        private System.Collections.IEnumerator m_Enumerator;

        public DocumentsEnumerator(System.Collections.IEnumerator Enumerator)
        {
            m_Enumerator = Enumerator;
        }

        public object Current
        {
            get { return new Document((dynamic)m_Enumerator.Current); }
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

    /// <summary>
    /// Enumerates History, wrapping each item of the component's enumerator.
    /// </summary>
    public class HistoryEnumerator : System.Collections.IEnumerator
    {
        private System.Collections.IEnumerator m_Enumerator;

        public HistoryEnumerator(System.Collections.IEnumerator Enumerator)
        {
            m_Enumerator = Enumerator;
        }

        public object Current
        {
            get { return new Version((dynamic)m_Enumerator.Current); }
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

    /// <summary>
    /// Enumerates Languages, wrapping each item of the component's enumerator.
    /// </summary>
    public class LanguagesEnumerator : System.Collections.IEnumerator
    {
        private System.Collections.IEnumerator m_Enumerator;

        public LanguagesEnumerator(System.Collections.IEnumerator Enumerator)
        {
            m_Enumerator = Enumerator;
        }

        public object Current
        {
            get { return new Language((dynamic)m_Enumerator.Current); }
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

    /// <summary>
    /// Enumerates MasterDataColumns, wrapping each item of the component's enumerator.
    /// </summary>
    public class MasterDataColumnsEnumerator : System.Collections.IEnumerator
    {
        private System.Collections.IEnumerator m_Enumerator;

        public MasterDataColumnsEnumerator(System.Collections.IEnumerator Enumerator)
        {
            m_Enumerator = Enumerator;
        }

        public object Current
        {
            get { return new MasterDataColumn((dynamic)m_Enumerator.Current); }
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

    /// <summary>
    /// Enumerates ProcessInfos, wrapping each item of the component's enumerator.
    /// </summary>
    public class ProcessInfosEnumerator : System.Collections.IEnumerator
    {
        private System.Collections.IEnumerator m_Enumerator;

        public ProcessInfosEnumerator(System.Collections.IEnumerator Enumerator)
        {
            m_Enumerator = Enumerator;
        }

        public object Current
        {
            get { return new ProcessInfo((dynamic)m_Enumerator.Current); }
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

    /// <summary>
    /// Enumerates RegionTemplateLinks, wrapping each item of the component's enumerator.
    /// </summary>
    public class RegionTemplateLinksEnumerator : System.Collections.IEnumerator
    {
        private System.Collections.IEnumerator m_Enumerator;

        public RegionTemplateLinksEnumerator(System.Collections.IEnumerator Enumerator)
        {
            m_Enumerator = Enumerator;
        }

        public object Current
        {
            get { return new RegionTemplateLink((dynamic)m_Enumerator.Current); }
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

    /// <summary>
    /// Enumerates RegionTemplates, wrapping each item of the component's enumerator.
    /// </summary>
    public class RegionTemplatesEnumerator : System.Collections.IEnumerator
    {
        private System.Collections.IEnumerator m_Enumerator;

        public RegionTemplatesEnumerator(System.Collections.IEnumerator Enumerator)
        {
            m_Enumerator = Enumerator;
        }

        public object Current
        {
            get { return new RegionTemplate((dynamic)m_Enumerator.Current); }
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

    /// <summary>
    /// Enumerates Regions, wrapping each item of the component's enumerator.
    /// </summary>
    public class RegionsEnumerator : System.Collections.IEnumerator
    {
        private System.Collections.IEnumerator m_Enumerator;

        public RegionsEnumerator(System.Collections.IEnumerator Enumerator)
        {
            m_Enumerator = Enumerator;
        }

        public object Current
        {
            get { return new Region((dynamic)m_Enumerator.Current); }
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

    /// <summary>
    /// Enumerates Scripts, wrapping each item of the component's enumerator.
    /// </summary>
    public class ScriptsEnumerator : System.Collections.IEnumerator
    {
        private System.Collections.IEnumerator m_Enumerator;

        public ScriptsEnumerator(System.Collections.IEnumerator Enumerator)
        {
            m_Enumerator = Enumerator;
        }

        public object Current
        {
            get { return new Script((dynamic)m_Enumerator.Current); }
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

    /// <summary>
    /// Enumerates StringFormats, wrapping each item of the component's enumerator.
    /// </summary>
    public class StringFormatsEnumerator : System.Collections.IEnumerator
    {
        private System.Collections.IEnumerator m_Enumerator;

        public StringFormatsEnumerator(System.Collections.IEnumerator Enumerator)
        {
            m_Enumerator = Enumerator;
        }

        public object Current
        {
            get { return new StringFormat((dynamic)m_Enumerator.Current); }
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

    /// <summary>
    /// Enumerates VerifyFields, wrapping each item of the component's enumerator.
    /// </summary>
    public class VerifyFieldsEnumerator : System.Collections.IEnumerator
    {
        private System.Collections.IEnumerator m_Enumerator;

        public VerifyFieldsEnumerator(System.Collections.IEnumerator Enumerator)
        {
            m_Enumerator = Enumerator;
        }

        public object Current
        {
            get { return new VerifyField((dynamic)m_Enumerator.Current); }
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

    /// <summary>
    /// Enumerates VerifyGroups, wrapping each item of the component's enumerator.
    /// </summary>
    public class VerifyGroupsEnumerator : System.Collections.IEnumerator
    {
        private System.Collections.IEnumerator m_Enumerator;

        public VerifyGroupsEnumerator(System.Collections.IEnumerator Enumerator)
        {
            m_Enumerator = Enumerator;
        }

        public object Current
        {
            get { return new VerifyGroup((dynamic)m_Enumerator.Current); }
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

namespace Zendelor.AddIn.DRID
{
    /// <summary>
    /// Enumerates Columns, wrapping each item of the component's enumerator.
    /// </summary>
    public class ColumnsEnumerator : System.Collections.IEnumerator
    {
        private System.Collections.IEnumerator m_Enumerator;

        public ColumnsEnumerator(System.Collections.IEnumerator Enumerator)
        {
            m_Enumerator = Enumerator;
        }

        public object Current
        {
            get { return new Zendelor.AddIn.DRID.Column((dynamic)m_Enumerator.Current); }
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

    /// <summary>
    /// Enumerates Fields, wrapping each item of the component's enumerator.
    /// </summary>
    public class FieldsEnumerator : System.Collections.IEnumerator
    {
        private System.Collections.IEnumerator m_Enumerator;

        public FieldsEnumerator(System.Collections.IEnumerator Enumerator)
        {
            m_Enumerator = Enumerator;
        }

        public object Current
        {
            get { return new Zendelor.AddIn.DRID.Field((dynamic)m_Enumerator.Current); }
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

    /// <summary>
    /// Enumerates RegionList, wrapping each item of the component's enumerator.
    /// </summary>
    public class RegionListEnumerator : System.Collections.IEnumerator
    {
        private System.Collections.IEnumerator m_Enumerator;

        public RegionListEnumerator(System.Collections.IEnumerator Enumerator)
        {
            m_Enumerator = Enumerator;
        }

        public object Current
        {
            get { return new Region((dynamic)m_Enumerator.Current); }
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

    /// <summary>
    /// Enumerates Regions, wrapping each item of the component's enumerator.
    /// </summary>
    public class RegionsEnumerator : System.Collections.IEnumerator
    {
        private System.Collections.IEnumerator m_Enumerator;

        public RegionsEnumerator(System.Collections.IEnumerator Enumerator)
        {
            m_Enumerator = Enumerator;
        }

        public object Current
        {
            get { return new Zendelor.AddIn.DRID.Region((dynamic)m_Enumerator.Current); }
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

    /// <summary>
    /// Enumerates Rows, wrapping each item of the component's enumerator.
    /// </summary>
    public class RowsEnumerator : System.Collections.IEnumerator
    {
        private System.Collections.IEnumerator m_Enumerator;

        public RowsEnumerator(System.Collections.IEnumerator Enumerator)
        {
            m_Enumerator = Enumerator;
        }

        public object Current
        {
            get { return new Zendelor.AddIn.DRID.Row((dynamic)m_Enumerator.Current); }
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

    /// <summary>
    /// Enumerates Sheets, wrapping each item of the component's enumerator.
    /// </summary>
    public class SheetsEnumerator : System.Collections.IEnumerator
    {
        private System.Collections.IEnumerator m_Enumerator;

        public SheetsEnumerator(System.Collections.IEnumerator Enumerator)
        {
            m_Enumerator = Enumerator;
        }

        public object Current
        {
            get { return new Sheet((dynamic)m_Enumerator.Current); }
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

    /// <summary>
    /// Enumerates StringDictionary, wrapping each item of the component's enumerator.
    /// </summary>
    public class StringDictionaryEnumerator : System.Collections.IEnumerator
    {
        private System.Collections.IEnumerator m_Enumerator;

        public StringDictionaryEnumerator(System.Collections.IEnumerator Enumerator)
        {
            m_Enumerator = Enumerator;
        }

        public object Current
        {
            get { return (string)m_Enumerator.Current; }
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

    /// <summary>
    /// Enumerates Values, wrapping each item of the component's enumerator.
    /// </summary>
    public class ValuesEnumerator : System.Collections.IEnumerator
    {
        private System.Collections.IEnumerator m_Enumerator;

        public ValuesEnumerator(System.Collections.IEnumerator Enumerator)
        {
            m_Enumerator = Enumerator;
        }

        public object Current
        {
            get { return new Value((dynamic)m_Enumerator.Current); }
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

