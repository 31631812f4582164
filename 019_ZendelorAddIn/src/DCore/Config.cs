/*
 * Wraps a COM configuration object from the interop layer in a CLS-compliant class whose members
 * forward to the object held in m_InternalCOMObject. Simple values pass straight through. COM
 * objects returned by the core come back as new add-in wrappers, and lists or variants are turned
 * into add-in types by Converter, RowElements, FilterList, SortList and similar helpers. Values
 * written as parameters are first passed through Converter.EnsureAllowedObjectType.
 * IsFeatureSupported answers a fixed set of feature names itself and defers to the core for every
 * other name.
 */
using Zendelor.DCore.Interop;
using System;
using CID = Zendelor.AddIn.DCID.CID;
using DNode = Zendelor.AddIn.LibDGraph2.DNode;

namespace Zendelor.AddIn.DCore
{
    #region System usings

    #endregion

    #region User usings

    #endregion

    /// <summary>
    /// Proxy class to fullfill CLR Compliant guidelines
    /// 
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(false)]
    [global::System.CLSCompliant(true)]  
    public class Config
    {

        #region Constructors

        /// <summary>
        /// Initialization constructor
        /// </summary>
        /// <param name="value"></param>
        [global::System.CLSCompliant(false)]
        public Config(Zendelor.DCore.Interop.Config value)
        {
            // Both constructors only store the COM reference and make no call on it, so a null
            // value is accepted here and surfaces as a NullReferenceException on the first member
            // access.
            m_InternalCOMObject = value;
        }

        [global::System.CLSCompliant(false)]
        public Config(Zendelor.DCore.Interop.ConfigClass value)
        {
            m_InternalCOMObject = value;
        }

        /// <summary>
        /// Every member of this wrapper reads from or writes to this one COM reference; it is
        /// internal, so other code in the assembly can reach the underlying object, as the other
        /// wrappers here do with their own fields.
        /// </summary>
        internal Zendelor.DCore.Interop.Config m_InternalCOMObject;

        #endregion


        #region Public Methods

        #endregion


        #region Public Properties

        public CID CID
        {
            get
            {
                // The COM property is read twice, once for the null test and once to wrap it. Each
                // read of this property builds a new CID wrapper, so two reads never return the
                // same reference.
                return (m_InternalCOMObject.CID == null) ? null : new global::Zendelor.AddIn.DCID.CID(m_InternalCOMObject.CID);
            }

        }

        public int DocLevelCount
        {
            get
            {
				return m_InternalCOMObject.DocLevelCount;
            }
        }

        public DNode DocLevelInfo
        {
            get
            {
                // As with CID, a null from the core stays null and anything else gets a fresh
                // DNode wrapper on each read.
                return (m_InternalCOMObject.DocLevelInfo == null) ? null : new global::Zendelor.AddIn.LibDGraph2.DNode(m_InternalCOMObject.DocLevelInfo);
            }

        }

        public bool ClientDbExists
        {
            get
            {
				return m_InternalCOMObject.ClientDbExists;
            }
        }

        public int ClientId
        {
            get
            {
				return m_InternalCOMObject.ClientId;
            }
        }

        public string ClientName
        {
            get
            {
				return m_InternalCOMObject.ClientName;
            }
        }

        public int InstanceId
        {
            get
            {
				return m_InternalCOMObject.InstanceId;
            }
        }

        public int ConnectionHandle
        {
            get
            {
				return m_InternalCOMObject.ConnectionHandle;
            }
        }
        // Provides an abstraction layer for the isFeatureSupported method
        public bool IsFeatureSupported(string FeatureName)
        {
            #region feature enhancements

            // Names are compared with ignoreCase set, so "context::forverifyonly::irecoitem
            // peekfieldtext(int,int,bool)" also matches. A null FeatureName sorts before every
            // string in string.Compare and so matches none of these checks.
            if (string.Compare(FeatureName, "Context::ForVerifyOnly::IRecoItem PeekFieldText(int,int,bool)", true) == 0 )
            {
              return true;
            }

            #region TABLEFINDER support
            // Each name in this list returns true without consulting the core, even on a core that
            // lacks the eSupportsCore340 feature required by the fallback below.
            if (string.Compare(FeatureName, "TableFinder::string get_SearchConfiguration", true) == 0)
            {
              return true;
            }

            if (string.Compare(FeatureName, "TableFinder::string set_SearchConfiguration", true) == 0)
            {
              return true;
            }

            if (string.Compare(FeatureName, "TableFinder::HashSet<string> get_BelowRegions", true) == 0)
            {
              return true;
            }

            // Only letter case is ignored; spacing inside the signature still counts, so
            // "TableFinder::void DoSearch( )" with a space falls through to the core.
            if (string.Compare(FeatureName, "TableFinder::void DoSearch()", true) == 0)
            {
              return true;
            }

            if (string.Compare(FeatureName, "TableFinder::void DoSearch(string)", true) == 0)
            {
              return true;
            }

            if (string.Compare(FeatureName, "TableFinder::void DoSearchGoodLines()", true) == 0)
            {
              return true;
            }

            if (string.Compare(FeatureName, "TableFinder::void DoSearchGoodLines(string)", true) == 0)
            {
              return true;
            }

            if (string.Compare(FeatureName, "TableFinder::int PropagateDown(string,List<Zendelor.AddIn.DCore.SimpleMatch>,bool)", true) == 0)
            {
              return true;
            }

            if (string.Compare(FeatureName, "TableFinder::int PropagateDown(string,Zendelor.AddIn.DCore.SearchResult,bool)", true) == 0)
            {
              return true;
            }

            if (string.Compare(FeatureName, "TableFinder::int PropagateUp(string,List<Zendelor.AddIn.DCore.SimpleMatch>)", true) == 0)
            {
              return true;
            }

            if (string.Compare(FeatureName, "TableFinder::int PropagateUp(string,Zendelor.AddIn.DCore.SearchResult)", true) == 0)
            {
              return true;
            }
          #endregion TABLEFINDER support

          #region VATIDFINDER support
            if (string.Compare(FeatureName, "VATIdFinder::HashSet<string> get_OptionalCountryCodes", true) == 0)
            {
                return true;
            }
            #endregion VATIDFINDER support

            #region TRAINING API support
            if (string.Compare(FeatureName, "Training::string CheckIfReloadFieldsAvailableExt(Zendelor.AddIn.DCore.SuperDoc,Zendelor.AddIn.DRID.RID,DContext.Context.ETrainingReloadMode)", true) == 0)
            {
                return true;
            }
            #endregion TRAINING API support
            #endregion feature enhancements

            #region VERIFYCORE API support
            // The get_ and set_ forms of SuperDocFilterProperty are separate entries, so a caller
            // must ask about each accessor it needs.
            if (string.Compare(FeatureName, "VerifyCore::string get_SuperDocFilterProperty", true) == 0)
            {
                return true;
            }

            if (string.Compare(FeatureName, "VerifyCore::string set_SuperDocFilterProperty", true) == 0)
            {
                return true;
            }

            if (string.Compare(FeatureName, "VerifyCore::void SetImageTypeVisible(string,bool)", true) == 0)
            {
                return true;
            }
            if (string.Compare(FeatureName, "VerifyCore::bool IsImageTypeVisible(string)", true) == 0)
            {
                return true;
            }
            #endregion VERIFYCORE API support
            
            // Names not listed above are answered by the core, but only when it reports
            // eSupportsCore340. Otherwise the method throws NotSupportedException rather than
            // returning false; Validator's private check catches this and reports false.
            if (m_InternalCOMObject.SupportsFeature(Zendelor.DCore.Interop.ECoreFeature.eSupportsCore340))
              return m_InternalCOMObject.IsFeatureSupported(FeatureName);

            throw new NotSupportedException(@"""IsFeatureSupported"" is not supported by the current DCore version.");
        }
        public int SetUserParameter(string TableName, int RowId, string ParameterName, object Value)
        {
            // Value goes through Converter.EnsureAllowedObjectType before reaching the COM object,
            // as in SetGlobalParameter and SetClientParameter, and the core's int result is
            // returned unchanged.
            return m_InternalCOMObject.SetUserParameter(TableName, RowId, ParameterName, Converter.EnsureAllowedObjectType(Value));
        }
        public void DeleteUserParameterTableRow(string TableName, int RowId)
        {
            m_InternalCOMObject.DeleteUserParameterTableRow(TableName, RowId);
        }
        public int AddUserParameterTableRow(string TableName, RowElements Parameters)
        {
            // The row's values reach the core in the form built by
            // RowElements.GetDCoreRepresentation, and the core's int result is returned as is.
            return m_InternalCOMObject.AddUserParameterTableRow(TableName, RowElements.GetDCoreRepresentation(Parameters));
        }
        public string DocPropertyType(int DocLevel, string PropertyName)
        {
            // The core reports a variant type code, which Converter.ConvertVBVarTypeToType maps to
            // a .NET Type. The caller receives that type's FullName string, not the Type itself.
            return Converter.ConvertVBVarTypeToType(m_InternalCOMObject.DocPropertyType(DocLevel, PropertyName)).FullName;
        }
        public int DocPropertyMaxSize(int DocLevel, string PropertyName)
        {
            return m_InternalCOMObject.DocPropertyMaxSize(DocLevel, PropertyName);
        }
        public RowElements GetUserParameters(string TableName, int RowId, string[] Parameters)
        {
            // The same Parameters array goes to the core and to
            // RowElements.CreateFromDCoreRepresentation, together with the core's result cast to
            // object[]. A result that is not an object array throws InvalidCastException at that
            // cast.
            return RowElements.CreateFromDCoreRepresentation(Parameters, (object[])m_InternalCOMObject.GetUserParameters(TableName, RowId ,Parameters));
        }
        public void SetUserParameters(string TableName, int RowId, RowElements Parameters)
        {
            m_InternalCOMObject.SetUserParameters(TableName, RowId, RowElements.GetDCoreRepresentation(Parameters));
        }
        public object GetGlobalParameter(string ParameterName)
        {
            // Returned as the raw COM value with no conversion, unlike the setter, which filters
            // Value through Converter.EnsureAllowedObjectType.
            return m_InternalCOMObject.GetGlobalParameter(ParameterName);
        }
        public void SetGlobalParameter(string ParameterName, object Value)
        {
            m_InternalCOMObject.SetGlobalParameter(ParameterName, Converter.EnsureAllowedObjectType(Value));
        }
        public bool SupportsFeature(ECoreFeature RequestedFeature)
        {
            // RequestedFeature is cast by numeric value to the interop ECoreFeature, so a request
            // names the same feature only where both enums share numbering.
            return m_InternalCOMObject.SupportsFeature((Zendelor.DCore.Interop.ECoreFeature)RequestedFeature);
        }
        public string GetComponentRoleDisplayName()
        {
            return m_InternalCOMObject.GetComponentRoleDisplayName();
        }
        public QueueInfoListItem GetQueueInfo()
        {
            return QueueInfoListItem.CreateQueueInfoListItemFromDCoreRepresentation(m_InternalCOMObject.GetQueueInfo());
        }
        public QueueInfoList GetQueueList()
        {
            return new QueueInfoList(m_InternalCOMObject.GetQueueList());
        }
        public ClientList GetClientList()
        {
            return new ClientList(m_InternalCOMObject.GetClientList());
        }
        public string GetClientNameById(int ClientId)
        {
            return m_InternalCOMObject.GetClientNameById(ClientId);
        }
        public int GetClientIdByName(string ClientName)
        {
            return m_InternalCOMObject.GetClientIdByName(ClientName);
        }
        public bool DocPropertyExists(int DocLevel, string PropertyName)
        {
            return m_InternalCOMObject.DocPropertyExists(DocLevel, PropertyName);
        }
        public object GetClientParameter(int ClientId, string ParameterName)
        {
            return m_InternalCOMObject.GetClientParameter(ClientId, ParameterName);
        }
        public void SetClientParameter(int ClientId, string ParameterName, object Value)
        {
            m_InternalCOMObject.SetClientParameter(ClientId, ParameterName, Converter.EnsureAllowedObjectType(Value));
        }
        public string[] GetUserParameterTableList()
        {
            // The core returns a variant that Converter.ConvertVariantToStringArray turns into
            // string[]; GetUserParameterRowList does the same for row ids with
            // ConvertVariantToIntArray.
            return Converter.ConvertVariantToStringArray(m_InternalCOMObject.GetUserParameterTableList());
        }
        public TableLayout GetUserParameterTableLayout(string TableName)
        {
            return new TableLayout(m_InternalCOMObject.GetUserParameterTableLayout(TableName));
        }
        /// <summary>
        /// Filter and Sort are marked Optional and are converted by their own
        /// GetDCoreRepresentation helpers. MaxRows defaults to -1 and is passed on unchanged,
        /// leaving its meaning to the core.
        /// </summary>
        public int[] GetUserParameterRowList(string TableName, [System.Runtime.InteropServices.Optional] FilterList Filter, [System.Runtime.InteropServices.Optional] SortList Sort, int MaxRows = -1)
        {
            return Converter.ConvertVariantToIntArray(m_InternalCOMObject.GetUserParameterRowList(TableName, FilterList.GetDCoreRepresentation(Filter), SortList.GetDCoreRepresentation(Sort), MaxRows));
        }
        public object GetUserParameter(string TableName, int RowId, string ParameterName)
        {
            return m_InternalCOMObject.GetUserParameter(TableName, RowId, ParameterName);
        }

      #endregion
    }
}
