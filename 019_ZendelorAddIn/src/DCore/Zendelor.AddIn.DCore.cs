using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using Zendelor.AddIn;

namespace Zendelor.AddIn.DCore
{
    /// <exclude />
    [CLSCompliant(true)]
    [ComVisible(false)]
    public class Controller
    {

        /// <exclude />
        internal Zendelor.DCore.Interop.Controller m_InternalCOMObject;

        /// <exclude />
        [CLSCompliant(false)]
        public Controller(Zendelor.DCore.Interop.Controller value)
        {
            // Two constructors accept both the interface and the coclass; each stores the same
            // field.
            m_InternalCOMObject = value;
        }

        /// <exclude />
        [CLSCompliant(false)]
        public Controller(Zendelor.DCore.Interop.ControllerClass value)
        {
            m_InternalCOMObject = value;
        }


        public string Profile
        {
            get
            {
                return m_InternalCOMObject.Profile;
            }
        }
        /// <summary>The name of the computer running the process</summary>
        public string Name
        {
            get
            {
                return m_InternalCOMObject.Name;
            }
        }
        /// <seealso cref="Component"/>
        public Component Component
        {
            get
            {
                // Unlike the other getters, there is no null test here, so a null COM Component is
                // wrapped rather than giving null.
                return new Component(m_InternalCOMObject.Component);
            }
        }
        /// <seealso cref="Job"/>
        public Job CurrentJob
        {
            get
            {
                if (m_InternalCOMObject.CurrentJob == null)
                {
                    return null;
                }

                return new Job(m_InternalCOMObject.CurrentJob);
            }
        }
        public Config Config
        {
            get
            {
                if (m_InternalCOMObject.Config == null)
                {
                    return null;
                }

                return new Config(m_InternalCOMObject.Config);
            }
        }
        /// <summary>Gets a license parameter value from the controller.</summary>
        /// <param name="ParameterName">: name of the parameter</param>
        public byte[] GetLicenseParameterValue(string ParameterName)
        {
            // Two steps that belong together: the parameter name is set as an extended property
            // first, and the next read returns the value for that name. Another call between them
            // on the same controller could change which name is read.
            m_InternalCOMObject.set_ExtendedProperty("SetLcValueName", ParameterName);
            // The cast fails with InvalidCastException if COM returns anything other than a byte
            // array.
            return (byte[])m_InternalCOMObject.get_ExtendedProperty("GetLcValue");
        }
        /// <summary>Returns the directory the DCore modules are logging to as configured in the core configuration file.</summary>
        public string GetLoggingDirectory()
        {
            // The cast throws if the extended property is not a string.
            return (string)m_InternalCOMObject.get_ExtendedProperty("LogDir");
        }
        /// <summary>Returns an XML-String which contains all license parameters of the DCore system and their state (used or free).</summary>
        public byte[] GetLicenseParameterList()
        {
            // The summary speaks of an XML string, but the value is cast to and returned as a byte
            // array.
            return (byte[])m_InternalCOMObject.get_ExtendedProperty("GetLcValueList");
        }

        /// <seealso cref="Validator"/>
        public Validator Validator
        {
            get
            {
                if (m_InternalCOMObject.Validator == null)
                {
                    return null;
                }

                // The Validator is built from this wrapper, not from the COM Validator; the COM
                // member is only tested for null.
                return new Validator(this);
            }
        }
        /// <seealso cref="DocHandler"/>
        public DocHandler DocHandler
        {
            get
            {
                if (m_InternalCOMObject.DocHandler == null)
                {
                    return null;
                }

                return new DocHandler(m_InternalCOMObject.DocHandler);
            }
        }
        /// <seealso cref="Utilities"/>
        public Utilities Utilities
        {
            get
            {
                if (m_InternalCOMObject.Utilities == null)
                {
                    return null;
                }

                // As with Validator, the wrapper receives the whole controller COM object, and the
                // Utilities member serves only as a null test.
                return new Utilities(m_InternalCOMObject);
            }
        }
        /// <remarks>Possible return values: "Source", "Processor", "Consumer", "QueueManager"</remarks>
        public string ComponentRole
        {
            get
            {
                return m_InternalCOMObject.ComponentRole;
            }
        }
        /// <summary>Returns the version string of DCore.</summary>
        public string CoreVersion
        {
            get
            {
                return m_InternalCOMObject.CoreVersion;
            }
        }

        /// <exclude />
        public bool SendJob(
            string Queue,
            SuperDoc SuperDoc,
            int Command
            )
        {
            // A null SuperDoc is forwarded to COM as null.
            return m_InternalCOMObject.SendJob(Queue, SuperDoc == null ? null : SuperDoc.m_InternalCOMObject, Command);
        }

        /// <exclude />
        public bool GetJobEx(
            string JobId
            )
        {
            return m_InternalCOMObject.GetJobEx(JobId);
        }

        /// <exclude />
        public Zendelor.AddIn.LibDGraph2.DGraph GetJobList(
            Zendelor.AddIn.LibDGraph2.DGraph Filter
            )
        {
            Zendelor.LibDGraph2.Interop.DGraph result = m_InternalCOMObject.GetJobList(Filter == null ? null : Filter.m_InternalCOMObject);
            if (result == null)
            {
                return null;
            }
            return new Zendelor.AddIn.LibDGraph2.DGraph(result);
        }

        /// <exclude />
        public int GetJobCount(
            Zendelor.AddIn.LibDGraph2.DGraph Filter
            )
        {
            return m_InternalCOMObject.GetJobCount(Filter == null ? null : Filter.m_InternalCOMObject);
        }

        /// <exclude />
        public string[] GetSuperDocList(
            int DocLevel,
            FilterList Filter,
            SortList Sort,
            int MaxDocs
            )
        {
            // The raw COM result is a variant and is turned into a string array by the Converter.
            return Zendelor.AddIn.Converter.ConvertVariantToStringArray(m_InternalCOMObject.GetSuperDocList(DocLevel, FilterList.GetDCoreRepresentation(Filter), SortList.GetDCoreRepresentation(Sort), MaxDocs));
        }

        /// <exclude />
        public void AddCounterValue(
            string CounterName,
            int Increment
            )
        {
            m_InternalCOMObject.AddCounterValue(CounterName, Increment);
        }

        /// <exclude />
        public int GetDataSpaceUsage()
        {
            return m_InternalCOMObject.GetDataSpaceUsage();
        }

        /// <exclude />
        public bool GetJobByFilter(
            FilterList Filter,
            SortList Sort
            )
        {
            // Filter and sort are changed to their COM form through GetDCoreRepresentation, which
            // also takes null.
            return m_InternalCOMObject.GetJobByFilter(FilterList.GetDCoreRepresentation(Filter), SortList.GetDCoreRepresentation(Sort));
        }

        /// <exclude />
        public int GetJobCountByFilter(
            [global::System.Runtime.InteropServices.Optional]
            FilterList Filter
            )
        {
            // Without a Filter argument, null is handed to GetDCoreRepresentation.
            return m_InternalCOMObject.GetJobCountByFilter(FilterList.GetDCoreRepresentation(Filter));
        }


        /// <exclude />
        public Zendelor.AddIn.LibDGraph2.DGraph GetJobListByFilter(
            FilterList Filter,
            SortList Sort,
            int MaxItems
            )
        {
            Zendelor.LibDGraph2.Interop.DGraph result = m_InternalCOMObject.GetJobListByFilter(FilterList.GetDCoreRepresentation(Filter), SortList.GetDCoreRepresentation(Sort), MaxItems);
            if (result == null)
            {
                return null;
            }
            return new Zendelor.AddIn.LibDGraph2.DGraph(result);
        }

        /// <exclude />
        public bool SwitchClient(
            int ClientId,
            string CIDVersion,
            ESwitchClientOptions Options
            )
        {
            return m_InternalCOMObject.SwitchClient(ClientId, CIDVersion, (int)Options);
        }

        /// <exclude />
        public Zendelor.AddIn.LibDGraph2.DGraph SerializeDocument(
            SuperDoc CoreDoc,
            bool Recursive,
            object Properties
            )
        {
            // Properties is an untyped object passed straight to COM.
            Zendelor.LibDGraph2.Interop.DGraph result = m_InternalCOMObject.SerializeDocument(CoreDoc == null ? null : CoreDoc.m_InternalCOMObject, Recursive, Properties);
            if (result == null)
            {
                return null;
            }
            return new Zendelor.AddIn.LibDGraph2.DGraph(result);
        }

        /// <exclude />
        public SuperDoc DeserializeDocument(
            Zendelor.AddIn.LibDGraph2.DGraph dataGraph
            )
        {
            Zendelor.DCore.Interop.SuperDoc result = m_InternalCOMObject.DeserializeDocument(dataGraph == null ? null : dataGraph.m_InternalCOMObject);
            if (result == null)
            {
                return null;
            }
            return new SuperDoc(result);
        }

        /// <exclude />
        public void ProcessBatchScanInfo(
            SuperDoc Batch,
            string xmlBatchScanInfo
            )
        {
            m_InternalCOMObject.ProcessBatchScanInfo(Batch == null ? null : Batch.m_InternalCOMObject, xmlBatchScanInfo);
        }

        /// <exclude />
        public void ReportCustomStatisticEntry(
            EStatisticEntity Entity,
            int EntityId,
            int IntValue1,
            int IntValue2,
            int IntValue3,
            int IntValue4,
            string StringValue1,
            string StringValue2,
            string StringValue3,
            string StringValue4,
            [global::System.Runtime.InteropServices.Optional]
            object BlobValue
            )
        {
            // BlobValue is optional; when it is left out, the Optional attribute lets COM interop
            // supply its missing-value marker.
            m_InternalCOMObject.ReportCustomStatisticEntry((Zendelor.DCore.Interop.EStatisticEntity)Entity, EntityId.ToString(), IntValue1, IntValue2, IntValue3, IntValue4, StringValue1, StringValue2, StringValue3, StringValue4, BlobValue);
        }

        /// <exclude />
        public bool GetJob()
        {
            return m_InternalCOMObject.GetJob();
        }

        /// <exclude />
        public bool CancelJob()
        {
            return m_InternalCOMObject.CancelJob();
        }

        /// <exclude />
        public SuperDoc CreateSuperDoc()
        {
            Zendelor.DCore.Interop.SuperDoc result = m_InternalCOMObject.CreateSuperDoc();
            if (result == null)
            {
                return null;
            }
            return new SuperDoc(result);
        }

        /// <exclude />
        public void LogMessage(
            ELogMsgSource MsgSource,
            ELogMsgCategory MsgCategory,
            string PackageName,
            string FunctionName,
            string MessageText,
            [global::System.Runtime.InteropServices.Optional]
            SuperDoc SuperDoc
            )
        {
            m_InternalCOMObject.LogMessage((Zendelor.DCore.Interop.ELogMsgSource)MsgSource, (Zendelor.DCore.Interop.ELogMsgCategory)MsgCategory, PackageName, FunctionName, MessageText, SuperDoc == null ? null : SuperDoc.m_InternalCOMObject);
        }

        /// <exclude />
        public SuperDoc GetSuperDoc(
            int DocLevel,
            string DocId,
            bool LockIt
            )
        {
            // LockIt is forwarded; whether the lock is taken and how it is released is handled by
            // COM.
            Zendelor.DCore.Interop.SuperDoc result = m_InternalCOMObject.GetSuperDoc(DocLevel, DocId, LockIt);
            if (result == null)
            {
                return null;
            }
            return new SuperDoc(result);
        }

        /// <exclude />
        public bool CommitJob()
        {
            return m_InternalCOMObject.CommitJob();
        }

        /// <exclude />
        public bool RemoveSuperDoc(
            int DocLevel,
            string DocId
            )
        {
            return m_InternalCOMObject.RemoveSuperDoc(DocLevel, DocId);
        }

    }
}
namespace Zendelor.AddIn.DCore
{

    /// <exclude />
    [CLSCompliant(true)]
    [ComVisible(false)]
    public class SuperDoc
    {

        /// <exclude />
        internal Zendelor.DCore.Interop.SuperDoc m_InternalCOMObject;

        /// <exclude />
        internal UserPropertyIndexer m_UserPropertyIndexer;

        /// <exclude />
        internal UserPropertySizeIndexer m_UserPropertySizeIndexer;

        /// <exclude />
        [CLSCompliant(false)]
        public SuperDoc(Zendelor.DCore.Interop.SuperDoc value)
        {
            // Both indexer helpers are created once per wrapper, so UserProperty and
            // UserPropertySize always return the same objects.
            m_InternalCOMObject = value;
            m_UserPropertyIndexer = new UserPropertyIndexer(this);
            m_UserPropertySizeIndexer = new UserPropertySizeIndexer(this);
        }

        /// <exclude />
        [CLSCompliant(false)]
        public SuperDoc(Zendelor.DCore.Interop.SuperDocClass value)
        {
            m_InternalCOMObject = value;
            m_UserPropertyIndexer = new UserPropertyIndexer(this);
            m_UserPropertySizeIndexer = new UserPropertySizeIndexer(this);
        }


        /// <summary>The GUID of the document as a string. This is set by the Processor/Source/Consumer from schedule</summary>
        public string Id
        {
            get
            {
                return m_InternalCOMObject.Id;
            }
        }
        /// <summary>The hierarchy level of a document</summary>
        public int Level
        {
            get
            {
                return m_InternalCOMObject.Level;
            }
        }
        /// <summary>The parent document in the document hierarchy. Null if parent doesn't exist</summary>
        public SuperDoc Parent
        {
            get
            {
                if (m_InternalCOMObject.Parent == null)
                {
                    return null;
                }

                // Each read makes a new wrapper, so Parent is never the same wrapper instance as
                // the one that created the child.
                return new SuperDoc(m_InternalCOMObject.Parent);
            }
        }
        public DocCollection Children
        {
            get
            {
                if (m_InternalCOMObject.Children == null)
                {
                    return null;
                }

                return new DocCollection(m_InternalCOMObject.Children);
            }
        }
        /// <summary>The index in the enclosing document (set through Split, TransferChild or Merge)</summary>
        /// <returns Type="Long">
        /// <para>The index in the enclosing document</para>
        /// <para>returns -1 if document is a batch</para>
        /// </returns>
        public int Index
        {
            get
            {
                return m_InternalCOMObject.Index;
            }
        }
        /// <summary>The current processing state of the document</summary>
        public EDocState State
        {
            get
            {
                // Unlike ErrorState, State is passed through without a cast.
                return (Zendelor.AddIn.DCore.EDocState)m_InternalCOMObject.State;
            }
            set
            {
                m_InternalCOMObject.State = (Zendelor.DCore.Interop.EDocState)value;
            }
        }
        /// <summary>The error state of the document</summary>
        /// <seealso cref="PerformAction"/>
        public EErrorState ErrorState
        {
            get
            {
                // Casting between the two enums is by number only; it assumes the managed and
                // interop EErrorState types share values.
                return (EErrorState)m_InternalCOMObject.ErrorState;
            }
            set
            {
                m_InternalCOMObject.ErrorState = (Zendelor.DCore.Interop.EErrorState)value;
            }
        }
        /// <summary>A string containing a description why the document got into an error-state</summary>
        public string ErrorDescription
        {
            get
            {
                return m_InternalCOMObject.ErrorDescription;
            }
            set
            {
                m_InternalCOMObject.ErrorDescription = value;
            }
        }
        /// <summary>Array accessor for userproperties</summary>
        /// <remarks>
        ///  <para>UserProperty[Index] refers to the nth Userproperty in the property ring. Index starts to count with 1.</para>
        ///  <para>UserProperty[PropertyName] refers to the userproperty with the name "PropertyName". The property name must be a string.</para>
        /// </remarks>
        public SuperDoc.UserPropertyIndexer UserProperty
        {
            get
            {
                return m_UserPropertyIndexer;
            }
        }
        /// <summary>Class data for a document</summary>
        public ClassData ClassData
        {
            get
            {
                // There is no null test here, so a null ClassData is wrapped rather than giving
                // null.
                return new ClassData(m_InternalCOMObject.ClassData);
            }
        }
        /// <summary>TRUE, if the document is locked</summary>
        public bool Locked
        {
            get
            {
                return m_InternalCOMObject.Locked;
            }
        }
        /// <summary>The sort priority of a document (within the processing queue). The higher the priority [the higher the numeric value], the faster the rules in the queue will be processed.</summary>
        /// <remarks>
        ///  <para>By default, the document priority is always higher than the priority of the associated job.</para>
        ///  <para>Possible values of the CIM-Element NegativePriority: FALSE: The document priority range is positive.</para>
        ///  <para>TRUE: The document priority range ranges from minus 100 000 000 (2^16) forwards.</para>
        /// </remarks>
        public int Priority
        {
            get
            {
                return m_InternalCOMObject.Priority;
            }
            set
            {
                m_InternalCOMObject.Priority = value;
            }
        }
        /// <summary>The type of document. Set by batchprocessor, cannot be changed afterwards.</summary>
        /// <remarks>
        ///  <para>Possible values:</para>
        ///  <para>DocKind_Batch</para>
        ///  <para>DocKind_Document</para>
        ///  <para>DocKind_Folder</para>
        ///  <para>DocKind_Page</para>
        /// </remarks>
        public EDocKind Kind
        {
            get
            {
                return (Zendelor.AddIn.DCore.EDocKind)m_InternalCOMObject.Kind;
            }
            set
            {
                m_InternalCOMObject.Kind = (Zendelor.DCore.Interop.EDocKind)value;
            }
        }
        /// <summary>The size of a property</summary>
        /// <remarks>
        ///  <para>Returns the size of a user property. If the property is a primitive property with values of fix lenght,</para>
        ///  <para> the returned size is the property value.</para>
        ///  <para>Index based access is not allowed.</para>
        /// </remarks>
        /// <seealso cref="UserProperty"/>
        public SuperDoc.UserPropertySizeIndexer UserPropertySize
        {
            get
            {
                return m_UserPropertySizeIndexer;
            }
        }

        /// <summary>Returns the sum of the fields weights of all documents in 'this' document tree </summary>
        /// <remarks>Weights are set by a ruleengine with a field access rule.</remarks>
        public int GetFieldWeights()
        {
            return m_InternalCOMObject.GetFieldWeights();
        }

        /// <summary>Add 'this' documents field weight to the child provided as argument</summary>
        /// <seealso cref="GetFieldWeights"/>
        public void AddFieldWeight(int Weight)
        {
            m_InternalCOMObject.AddFieldWeight(Weight);
        }

        public string PerformAction(
            string ActionName,
            string Parameters
            )
        {
            return m_InternalCOMObject.PerformAction(ActionName, Parameters);
        }

        public bool StartProcessing()
        {
            return m_InternalCOMObject.StartProcessing();
        }

        public void FinishProcessing()
        {
            m_InternalCOMObject.FinishProcessing();
        }

        public void ReportStateChange(
            EStatisticsDocState NewState,
            bool ChangedByUser,
            int EditTime,
            int IdleTime,
            [global::System.Runtime.InteropServices.Optional]
            object CustomValue1,
            [global::System.Runtime.InteropServices.Optional]
            object CustomValue2,
            [global::System.Runtime.InteropServices.Optional]
            object CustomValue3,
            [global::System.Runtime.InteropServices.Optional]
            object CustomValue4,
            [global::System.Runtime.InteropServices.Optional]
            object CustomKeys,
            [global::System.Runtime.InteropServices.Optional]
            object CustomValues
            )
        {
            m_InternalCOMObject.ReportStateChange((Zendelor.DCore.Interop.EStatisticsDocState)NewState, ChangedByUser, EditTime, IdleTime, CustomValue1, CustomValue2, CustomValue3, CustomValue4, CustomKeys, CustomValues);
        }

        /// <summary>All changes to the document (including changes to the children collection will be written back to the database.</summary>
        /// <remarks>This function commits all changes to a document to the database. This function is deprecated. CommitTree is provided for support of Zendelor DCIC version 1.1</remarks>
        public void Commit()
        {
            m_InternalCOMObject.Commit();
        }

        /// <summary>Creates a new document (which is handled internally like a batch) under the current document and appends it at the end of the children collection of the document.</summary>
        /// <seealso cref="Children"/>
        public SuperDoc CreateChild()
        {
            Zendelor.DCore.Interop.SuperDoc result = m_InternalCOMObject.CreateChild();
            if (result == null)
            {
                return null;
            }
            return new SuperDoc(result);
        }

        /// <summary>Removes the Child at the specified index. The complete subdocument tree under the removed document is removed as well.</summary>
        /// <seealso cref="CreateChild"/>
        /// <seealso cref="Split"/>
        public void RemoveChild(int Index)
        {
            m_InternalCOMObject.RemoveChild(Index);
        }

        /// <summary>Moves the child tree specified by the indes to a new document (which is handled internally like a batch) which than is added to the end of the children collection of the original (=calling) document.</summary>
        /// <seealso cref="Merge"/>
        public SuperDoc Split(int Index)
        {
            Zendelor.DCore.Interop.SuperDoc result = m_InternalCOMObject.Split(Index);
            if (result == null)
            {
                return null;
            }
            return new SuperDoc(result);
        }

        /// <summary>Moves the subtree under the document provided as argument to the end of the childrne collection of the 'mother-document'. The argument document will no more be valid.</summary>
        /// <seealso cref="TransferChild"/>
        /// <seealso cref="Split"/>
        public void Merge(SuperDoc SecondDoc)
        {
            // A null SecondDoc is forwarded to COM as null; per the summary, the merged document
            // must not be used afterwards.
            m_InternalCOMObject.Merge(SecondDoc == null ? null : SecondDoc.m_InternalCOMObject);
        }

        /// <summary>Moves the document at specified index to a new parent document and appends it to the end of the child collection of that document</summary>
        /// <seealso cref="Split"/>
        /// <seealso cref="Merge"/>
        public void TransferChild(
            int Index,
            SuperDoc NewParent,
            int NewIndex = -1
            )
        {
            // NewIndex defaults to -1, which is forwarded as is; the summary describes appending
            // to the end.
            m_InternalCOMObject.TransferChild(Index, NewParent == null ? null : NewParent.m_InternalCOMObject, NewIndex);
        }

        /// <exclude />
        public void CommitTree()
        {
            m_InternalCOMObject.CommitTree();
        }

        /// <exclude />
        public void Dispose()
        {
            // Calls the COM Dispose; this class does not implement IDisposable, so using blocks
            // will not call it.
            m_InternalCOMObject.Dispose();
        }

        /// <exclude />
        public class UserPropertyIndexer
        {

            /// <exclude />
            private SuperDoc m_Owner;

            /// <exclude />
            public UserPropertyIndexer(SuperDoc Owner)
            {
                m_Owner = Owner;
            }

            /// <exclude />
            public object this[string PropertyName]
            {
                get
                {
                    return m_Owner.m_InternalCOMObject.get_UserProperty(PropertyName);
                }
                set
                {
                    // Values are passed through Converter.EnsureAllowedObjectType before being
                    // written, so the stored type can differ from what was assigned.
                    m_Owner.m_InternalCOMObject.set_UserProperty(PropertyName, Zendelor.AddIn.Converter.EnsureAllowedObjectType(value));
                }
            }


        }

        /// <exclude />
        public class UserPropertySizeIndexer
        {

            /// <exclude />
            private SuperDoc m_Owner;

            /// <exclude />
            public UserPropertySizeIndexer(SuperDoc Owner)
            {
                m_Owner = Owner;
            }

            /// <exclude />
            public int this[string PropertyName]
            {
                get
                {
                    // Only lookup by name is exposed; per the property remarks, access by index is
                    // not allowed.
                    return m_Owner.m_InternalCOMObject.get_UserPropertySize(PropertyName);
                }
            }


        }

    }
}
