namespace Microsoft.VisualStudio.Tools.Applications.ProxyServices.Helper {
    using System;
    using System.CodeDom.Compiler;
    using Microsoft.VisualStudio.Tools.Applications.Adapter.CodeGeneration;
    using Microsoft.VisualStudio.Tools.Applications.Contract.CodeGeneration;
    using Zendelor;
    using System.Drawing;
    using Microsoft.VisualStudio.Tools.Applications.Adapter;
    using AddInManager = Zendelor.AddIn.AddInManager;
    using AddIn = Zendelor.AddIn;
    using Verify = Zendelor.AddIn.Verify;
    using Import = Zendelor.AddIn.Import;

    [System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling", Justification="Generated code.")]
    [System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Design", "CA1053:StaticHolderTypesShouldNotHaveConstructors", Justification="Generated code.")]
    [System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Usage", "CA1801:ReviewUnusedParameters", Justification="Generated code.")]
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
    [System.ComponentModel.Browsable(false)]
    public sealed class CDVSTAHostItemsInitializer {
        /// <summary>
        /// This is a workaround to allow a consumer to get the TypeInfrastructureManager
        ///   outside the lifecycle of this class.
        /// </summary>
        internal static TypeInfrastructureManager m_TypeInfrastructureManager;
        
        /// <summary>
        /// TypeInfrastructureManager that contains the Map.
        /// </summary>
        internal static TypeInfrastructureManager GetMap() {
            // The map is built and filled only once, on the first call. Later calls get the same
            // instance, so AddTypesToMap never runs twice against it and never re-adds keys that
            // are already there.
            if ((m_TypeInfrastructureManager == null)) {
                m_TypeInfrastructureManager = new TypeInfrastructureManager();
                AddTypesToMap(m_TypeInfrastructureManager);
                // The resolve handler is attached only after the map is filled, so it cannot be
                // asked to resolve types the map does not hold yet. The handler reads the static
                // field, which is assigned two lines above, before this subscription.
                m_TypeInfrastructureManager.ProxyResolve += typeInfrastructureManager_ProxyResolve;
            }
            // The same static instance is returned to every caller and is also exposed through
            // m_TypeInfrastructureManager, so a change made by one consumer is seen by all of
            // them.
            return m_TypeInfrastructureManager;
        }
        
        [System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Usage", "CA1801:ReviewUnusedParameters", Justification="Generated code.")]
        private static object typeInfrastructureManager_ProxyUnresolved(object sender, ProxyResolveEventArgs e) {
            return null;
        }
        
        [System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity", Justification="Generated code.")]
        private static object typeInfrastructureManager_ProxyResolve(object sender, ProxyResolveEventArgs e) {
#if DCONTEXTENGINE // Zendelor.AddIn.ObjectFactory (032) needs 050_DContextEngine
            if ((e.ExpectedType.FullName == "Zendelor.AddIn.ObjectFactory")) {
                // The proxy is bound to the remote adapter from the event arguments and to the
                // shared map, so it can resolve further types it returns.
                return new Zendelor.AddIn.ObjectFactory(e.Adapter, m_TypeInfrastructureManager);
            }
#endif
            if ((e.ExpectedType.FullName == "Zendelor.AddIn.Verify.DBDialogConfig")) {
                return new Zendelor.AddIn.Verify.DBDialogConfig(e.Adapter, m_TypeInfrastructureManager);
            }
            if ((e.ExpectedType.FullName == "Zendelor.AddIn.XClassify.Classifier")) {
                return new Zendelor.AddIn.XClassify.Classifier(e.Adapter, m_TypeInfrastructureManager);
            }
            if ((e.ExpectedType.FullName == "Zendelor.AddIn.Verify.DBDialogColumnList")) {
                return new Zendelor.AddIn.Verify.DBDialogColumnList(e.Adapter, m_TypeInfrastructureManager);
            }
            if ((e.ExpectedType.FullName == "Zendelor.AddIn.Verify.DBDialogColumn")) {
                return new Zendelor.AddIn.Verify.DBDialogColumn(e.Adapter, m_TypeInfrastructureManager);
            }
            if ((e.ExpectedType.FullName == "Zendelor.AddIn.Import.BatchList")) {
                // BatchList and BatchListItem are created empty, without the adapter, because
                // AddTypesToMap registers them as NonProxiableType. They are plain local objects,
                // not proxies over a remote adapter.
                return new global::Zendelor.AddIn.Import.BatchList();
            }
            if ((e.ExpectedType.FullName == "Zendelor.AddIn.Import.BatchListItem")) {
                return new global::Zendelor.AddIn.Import.BatchListItem();
            }
            return null;
        }
        
        [System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Usage", "CA1801:ReviewUnusedParameters", Justification="Generated code.")]
        private static System.AddIn.Contract.IContract typeInfrastructureManager_AdapterResolve(object sender, AdapterResolveEventArgs e) {
            return null;
        }
        
        [System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity", Justification="Generated code.")]
        [System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling", Justification="Generated code.")]
        public static TypeInfrastructureManager AddTypesToMap(TypeInfrastructureManager typeInfrastructureManager) {
            // Each type is registered in two maps, from canonical name to type and from type back
            // to canonical name. Both lines of a pair must use the exact same string, or a value
            // sent one way cannot be resolved when it comes back. The part before the comma,
            // DVSTAHostItems or ElteZo, is part of the key and must match what the script
            // side uses.
            typeInfrastructureManager.CanonicalNameToTypeMap.Add("DVSTAHostItems, Zendelor.AddIn.VerifyApplication", typeof(AddIn.VerifyApplication));
            typeInfrastructureManager.TypeToCanonicalNameMap.Add(typeof(AddIn.VerifyApplication), "DVSTAHostItems, Zendelor.AddIn.VerifyApplication");
            typeInfrastructureManager.CanonicalNameToTypeMap.Add("DVSTAHostItems, Zendelor.AddIn.ExportApplication", typeof(AddIn.ExportApplication));
            typeInfrastructureManager.TypeToCanonicalNameMap.Add(typeof(AddIn.ExportApplication), "DVSTAHostItems, Zendelor.AddIn.ExportApplication");
            typeInfrastructureManager.CanonicalNameToTypeMap.Add("DVSTAHostItems, Zendelor.AddIn.ImportApplication", typeof(AddIn.ImportApplication));
            typeInfrastructureManager.TypeToCanonicalNameMap.Add(typeof(AddIn.ImportApplication), "DVSTAHostItems, Zendelor.AddIn.ImportApplication");
            typeInfrastructureManager.CanonicalNameToTypeMap.Add("DVSTAHostItems, Zendelor.AddIn.DataScriptApplication", typeof(AddIn.DataScriptApplication));
            typeInfrastructureManager.TypeToCanonicalNameMap.Add(typeof(AddIn.DataScriptApplication), "DVSTAHostItems, Zendelor.AddIn.DataScriptApplication");
            // Enums are registered in the name-to-type map wrapped in NonProxiableType, but in the
            // type-to-name map under the bare enum type. A lookup by the real enum type therefore
            // finds the name, and a lookup by the name yields the wrapper.
            typeInfrastructureManager.CanonicalNameToTypeMap.Add("ElteZo, Zendelor.AddIn.EAddInStartMode", typeof(NonProxiableType<AddIn.EAddInStartMode>));
            typeInfrastructureManager.TypeToCanonicalNameMap.Add(typeof(AddIn.EAddInStartMode), "ElteZo, Zendelor.AddIn.EAddInStartMode");
            typeInfrastructureManager.CanonicalNameToTypeMap.Add("ElteZo, Zendelor.AddIn.EDataHandlerType", typeof(NonProxiableType<AddIn.EDataHandlerType>));
            typeInfrastructureManager.TypeToCanonicalNameMap.Add(typeof(AddIn.EDataHandlerType), "ElteZo, Zendelor.AddIn.EDataHandlerType");
            typeInfrastructureManager.CanonicalNameToTypeMap.Add("ElteZo, Zendelor.AddIn.EConstraintType", typeof(NonProxiableType<AddIn.EConstraintType>));
            typeInfrastructureManager.TypeToCanonicalNameMap.Add(typeof(AddIn.EConstraintType), "ElteZo, Zendelor.AddIn.EConstraintType");
            typeInfrastructureManager.CanonicalNameToTypeMap.Add("ElteZo, Zendelor.AddIn.EValidatingConstraintReturnValue", typeof(NonProxiableType<AddIn.EValidatingConstraintReturnValue>));
            typeInfrastructureManager.TypeToCanonicalNameMap.Add(typeof(AddIn.EValidatingConstraintReturnValue), "ElteZo, Zendelor.AddIn.EValidatingConstraintReturnValue");
            typeInfrastructureManager.CanonicalNameToTypeMap.Add("ElteZo, Zendelor.AddIn.EBlankPageDetectionResult", typeof(NonProxiableType<AddIn.EBlankPageDetectionResult>));
            typeInfrastructureManager.TypeToCanonicalNameMap.Add(typeof(AddIn.EBlankPageDetectionResult), "ElteZo, Zendelor.AddIn.EBlankPageDetectionResult");
            typeInfrastructureManager.CanonicalNameToTypeMap.Add("ElteZo, Zendelor.AddIn.EGeneratingConstraintReturnValue", typeof(NonProxiableType<AddIn.EGeneratingConstraintReturnValue>));
            typeInfrastructureManager.TypeToCanonicalNameMap.Add(typeof(AddIn.EGeneratingConstraintReturnValue), "ElteZo, Zendelor.AddIn.EGeneratingConstraintReturnValue");
            typeInfrastructureManager.CanonicalNameToTypeMap.Add("ElteZo, Zendelor.AddIn.AddInManager.EComponentHandlerType", typeof(NonProxiableType<AddInManager.EComponentHandlerType>));
            typeInfrastructureManager.TypeToCanonicalNameMap.Add(typeof(AddIn.AddInManager.EComponentHandlerType), "ElteZo, Zendelor.AddIn.AddInManager.EComponentHandlerType");
            typeInfrastructureManager.CanonicalNameToTypeMap.Add("ElteZo, Zendelor.AddIn.AddInManager.EConstraintReturnValue", typeof(NonProxiableType<AddInManager.EConstraintReturnValue>));
            typeInfrastructureManager.TypeToCanonicalNameMap.Add(typeof(AddIn.AddInManager.EConstraintReturnValue), "ElteZo, Zendelor.AddIn.AddInManager.EConstraintReturnValue");
            typeInfrastructureManager.CanonicalNameToTypeMap.Add("DVSTAHostItems, Zendelor.AddIn.Verify.EReturnValue", typeof(NonProxiableType<Verify.EReturnValue>));
            typeInfrastructureManager.TypeToCanonicalNameMap.Add(typeof(AddIn.Verify.EReturnValue), "DVSTAHostItems, Zendelor.AddIn.Verify.EReturnValue");
            typeInfrastructureManager.CanonicalNameToTypeMap.Add("DVSTAHostItems, Zendelor.AddIn.Verify.EPrepareFieldCompletionReturnValue", typeof(NonProxiableType<Verify.EPrepareFieldCompletionReturnValue>));
            typeInfrastructureManager.TypeToCanonicalNameMap.Add(typeof(AddIn.Verify.EPrepareFieldCompletionReturnValue), "DVSTAHostItems, Zendelor.AddIn.Verify.EPrepareFieldCompletionReturnValue");
            typeInfrastructureManager.CanonicalNameToTypeMap.Add("DVSTAHostItems, Zendelor.AddIn.Verify.EPeekTextReturnValue", typeof(NonProxiableType<Verify.EPeekTextReturnValue>));
            typeInfrastructureManager.TypeToCanonicalNameMap.Add(typeof(AddIn.Verify.EPeekTextReturnValue), "DVSTAHostItems, Zendelor.AddIn.Verify.EPeekTextReturnValue");
            // ObjectFactory is registered here under its own type, as ProxyResolve builds it as an
            // adapter-backed proxy. Both entries refer to the same full name, so a change to one
            // should be checked against the other.
#if DCONTEXTENGINE // Zendelor.AddIn.ObjectFactory (032) needs 050_DContextEngine
            typeInfrastructureManager.CanonicalNameToTypeMap.Add("DVSTAHostItems, Zendelor.AddIn.ObjectFactory", typeof(global::Zendelor.AddIn.ObjectFactory));
            typeInfrastructureManager.TypeToCanonicalNameMap.Add(typeof(AddIn.ObjectFactory), "DVSTAHostItems, Zendelor.AddIn.ObjectFactory");
#endif
            typeInfrastructureManager.CanonicalNameToTypeMap.Add("DVSTAHostItems, Zendelor.AddIn.FieldDictionaryIntPtr", typeof(global::Zendelor.AddIn.FieldDictionaryIntPtr));
            typeInfrastructureManager.TypeToCanonicalNameMap.Add(typeof(AddIn.FieldDictionaryIntPtr), "DVSTAHostItems, Zendelor.AddIn.FieldDictionaryIntPtr");
            typeInfrastructureManager.CanonicalNameToTypeMap.Add("DVSTAHostItems, Zendelor.AddIn.EFieldEntryType", typeof(NonProxiableType<AddIn.EFieldEntryType>));
            typeInfrastructureManager.TypeToCanonicalNameMap.Add(typeof(AddIn.EFieldEntryType), "DVSTAHostItems, Zendelor.AddIn.EFieldEntryType");
            typeInfrastructureManager.CanonicalNameToTypeMap.Add("DVSTAHostItems, Zendelor.AddIn.Import.EImportScriptResult", typeof(NonProxiableType<Import.EImportScriptResult>));
            typeInfrastructureManager.TypeToCanonicalNameMap.Add(typeof(AddIn.Import.EImportScriptResult), "DVSTAHostItems, Zendelor.AddIn.Import.EImportScriptResult");
            typeInfrastructureManager.CanonicalNameToTypeMap.Add("DVSTAHostItems, Zendelor.AddIn.Import.EState", typeof(NonProxiableType<Import.EState>));
            typeInfrastructureManager.TypeToCanonicalNameMap.Add(typeof(AddIn.Import.EState), "DVSTAHostItems, Zendelor.AddIn.Import.EState");
            // BatchList and BatchListItem are non-proxiable in this map, which matches
            // ProxyResolve creating them locally with their parameterless constructors.
            typeInfrastructureManager.CanonicalNameToTypeMap.Add("DVSTAHostItems, Zendelor.AddIn.Import.BatchList", typeof(NonProxiableType<global::Zendelor.AddIn.Import.BatchList>));
            typeInfrastructureManager.TypeToCanonicalNameMap.Add(typeof(global::Zendelor.AddIn.Import.BatchList), "DVSTAHostItems, Zendelor.AddIn.Import.BatchList");
            typeInfrastructureManager.CanonicalNameToTypeMap.Add("DVSTAHostItems, Zendelor.AddIn.Import.BatchListItem", typeof(NonProxiableType<global::Zendelor.AddIn.Import.BatchListItem>));
            typeInfrastructureManager.TypeToCanonicalNameMap.Add(typeof(global::Zendelor.AddIn.Import.BatchListItem), "DVSTAHostItems, Zendelor.AddIn.Import.BatchListItem");
            typeInfrastructureManager.CanonicalNameToTypeMap.Add("DVSTAHostItems, Zendelor.AddIn.Export.EExportScriptResult", typeof(NonProxiableType<AddIn.Export.EExportScriptResult>));
            typeInfrastructureManager.TypeToCanonicalNameMap.Add(typeof(AddIn.Export.EExportScriptResult), "DVSTAHostItems, Zendelor.AddIn.Export.EExportScriptResult");
            typeInfrastructureManager.CanonicalNameToTypeMap.Add("DVSTAHostItems, Zendelor.AddIn.Export.EFailedEvent", typeof(NonProxiableType<AddIn.Export.EFailedEvent>));
            typeInfrastructureManager.TypeToCanonicalNameMap.Add(typeof(AddIn.Export.EFailedEvent), "DVSTAHostItems, Zendelor.AddIn.Export.EFailedEvent");
            typeInfrastructureManager.CanonicalNameToTypeMap.Add("DVSTAHostItems, Zendelor.AddIn.Verify.DBDialogConfig", typeof(global::Zendelor.AddIn.Verify.DBDialogConfig));
            typeInfrastructureManager.TypeToCanonicalNameMap.Add(typeof(AddIn.Verify.DBDialogConfig), "DVSTAHostItems, Zendelor.AddIn.Verify.DBDialogConfig");
            typeInfrastructureManager.CanonicalNameToTypeMap.Add("DVSTAHostItems, Zendelor.AddIn.XClassify.Classifier", typeof(global::Zendelor.AddIn.XClassify.Classifier));
            typeInfrastructureManager.TypeToCanonicalNameMap.Add(typeof(AddIn.XClassify.Classifier), "DVSTAHostItems, Zendelor.AddIn.XClassify.Classifier");
            typeInfrastructureManager.CanonicalNameToTypeMap.Add("DVSTAHostItems, Zendelor.AddIn.Verify.DBDialogColumn", typeof(global::Zendelor.AddIn.Verify.DBDialogColumn));
            typeInfrastructureManager.TypeToCanonicalNameMap.Add(typeof(AddIn.Verify.DBDialogColumn), "DVSTAHostItems, Zendelor.AddIn.Verify.DBDialogColumn");
            typeInfrastructureManager.CanonicalNameToTypeMap.Add("DVSTAHostItems, Zendelor.AddIn.Verify.DBDialogColumnList", typeof(global::Zendelor.AddIn.Verify.DBDialogColumnList));
            typeInfrastructureManager.TypeToCanonicalNameMap.Add(typeof(AddIn.Verify.DBDialogColumnList), "DVSTAHostItems, Zendelor.AddIn.Verify.DBDialogColumnList");
            typeInfrastructureManager.CanonicalNameToTypeMap.Add("DVSTAHostItems, Zendelor.AddIn.DCAT.EDBSearchMode", typeof(NonProxiableType<AddIn.DCAT.EDBSearchMode>));
            typeInfrastructureManager.TypeToCanonicalNameMap.Add(typeof(AddIn.DCAT.EDBSearchMode), "DVSTAHostItems, Zendelor.AddIn.DCAT.EDBSearchMode");
            typeInfrastructureManager.CanonicalNameToTypeMap.Add("ElteZo, Zendelor.AddIn.AddInManager.ConstraintInfoList", typeof(global::Zendelor.AddIn.AddInManager.ConstraintInfoList));
            typeInfrastructureManager.TypeToCanonicalNameMap.Add(typeof(AddInManager.ConstraintInfoList), "ElteZo, Zendelor.AddIn.AddInManager.ConstraintInfoList");
            // Interfaces are mapped by name to their concrete *Class types so that a name can be
            // turned into a type that can be instantiated. The reverse map keys on the interface
            // itself, so values typed as the interface still find their name.
            typeInfrastructureManager.CanonicalNameToTypeMap.Add("ElteZo, Zendelor.AddIn.AddInManager.IConstraintInfoList", typeof(AddInManager.IConstraintInfoListClass));
            typeInfrastructureManager.TypeToCanonicalNameMap.Add(typeof(AddIn.AddInManager.IConstraintInfoList), "ElteZo, Zendelor.AddIn.AddInManager.IConstraintInfoList");
            typeInfrastructureManager.CanonicalNameToTypeMap.Add("ElteZo, Zendelor.AddIn.AddInManager.ConstraintInfo", typeof(AddInManager.ConstraintInfo));
            typeInfrastructureManager.TypeToCanonicalNameMap.Add(typeof(AddIn.AddInManager.ConstraintInfo), "ElteZo, Zendelor.AddIn.AddInManager.ConstraintInfo");
            typeInfrastructureManager.CanonicalNameToTypeMap.Add("ElteZo, Zendelor.AddIn.AddInManager.IConstraintInfo", typeof(AddInManager.IConstraintInfoClass));
            typeInfrastructureManager.TypeToCanonicalNameMap.Add(typeof(AddIn.AddInManager.IConstraintInfo), "ElteZo, Zendelor.AddIn.AddInManager.IConstraintInfo");
            typeInfrastructureManager.CanonicalNameToTypeMap.Add("ElteZo, Zendelor.AddIn.AddInManager.FieldInfoList", typeof(AddInManager.FieldInfoList));
            typeInfrastructureManager.TypeToCanonicalNameMap.Add(typeof(AddIn.AddInManager.FieldInfoList), "ElteZo, Zendelor.AddIn.AddInManager.FieldInfoList");
            typeInfrastructureManager.CanonicalNameToTypeMap.Add("ElteZo, Zendelor.AddIn.AddInManager.IFieldInfoList", typeof(AddInManager.IFieldInfoListClass));
            typeInfrastructureManager.TypeToCanonicalNameMap.Add(typeof(AddIn.AddInManager.IFieldInfoList), "ElteZo, Zendelor.AddIn.AddInManager.IFieldInfoList");
            typeInfrastructureManager.CanonicalNameToTypeMap.Add("ElteZo, Zendelor.AddIn.AddInManager.FieldInfo", typeof(AddInManager.FieldInfo));
            typeInfrastructureManager.TypeToCanonicalNameMap.Add(typeof(AddIn.AddInManager.FieldInfo), "ElteZo, Zendelor.AddIn.AddInManager.FieldInfo");
            typeInfrastructureManager.CanonicalNameToTypeMap.Add("ElteZo, Zendelor.AddIn.AddInManager.IFieldInfo", typeof(AddInManager.IFieldInfoClass));
            typeInfrastructureManager.TypeToCanonicalNameMap.Add(typeof(AddIn.AddInManager.IFieldInfo), "ElteZo, Zendelor.AddIn.AddInManager.IFieldInfo");
            // The argument instance is returned, not a copy, so callers can chain this call or
            // pass in a manager they own.
            return typeInfrastructureManager;
        }
    }
}

namespace Zendelor.AddIn.Import
{
    #region Namespaces

    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using Microsoft.VisualStudio.Tools.Applications.Adapter;
    using Microsoft.VisualStudio.Tools.Applications.Adapter.CodeGeneration;
    using System.ComponentModel;
    using System.Drawing;
    using System.Drawing.Design;

    #endregion

    /// <summary>
    /// The Dcore.Import object is the hostitem side programming interface which executes the configured import scripts to import files.
    /// </summary>
    /// <remarks>
    /// One Dcore.Import item is executed per configured import channel. The status of the hostitem is changed during execution by assigning new item values to the hostitem property State, which can contain one of the predefined status values Idle, FileExists or NewData.
    /// In the default import configuration:
    /// In a default import configuration (in which no import script is configured), processing is started per channel upon event (watching folder message), by software timer (polling) or by manual start.
    /// In the event handlers ProcessFileExistsEvent and ProcessNewDataEvent, which are called upon occurrence of the events, the ActiveBatch property is used to check whether a file transmitted by the import cycle is available. If not (the Null value is returned), the import cycle is stopped for the time being.. It can then be started again when a corresponding watching folder message arrives or new data is generated..
    /// Otherwise, the input file is assigned to the ActiveBatch._Doc object, the file is copied to the error folder in the event of an error, and the file is added as the PageContent property if an image file was imported. This is followed by the STA scripts for mapping, metadata and validation for archiving.
    /// In an import configuration based on import scripts:
    /// The processes in a user-defined import configuration are managed by four predefined event handlers which are always downloaded cyclically to the hostitem: ProcessFileExistsEvent, ProcessNewDataEvent, DoTimerEvent, and the new CycleFinishedEvent.
    /// The scripts can implement further event handlers as desired; the event handlers are registered with the COM application at run time via the Event Registration array.
    /// In the script template, the synchronous part of the import is implemented in the ProcessFileExistsEvent and ProcessNewDataEvent event handlers. After the importer has placed new data to be processed in the internal import buffer or file system, the ProcessFileExistsEvent and ProcessNewDataEvent event handlers are called. These manage the creation of the new batches with their documents, their import buffers and the naming of the batches. As already in X4D version 3.2 and earlier versions, the ActiveBatch property is used to transfer a new batch and the import buffers. The methods SwapToBackBuffer, (in ProcessFileExistsEvent) and SwapToFrontBuffer  (in ProcessNewDataEvent) prepare the file transfer into the import processing.
    /// The asynchronous import part is called from the predefined event handler DoTimerEvent. The entry points to this are the methods in the internal Import object: Import.StartTimer, Import.StopTimer, Import.IsBusy. They facilitate the start and waiting phases necessary for integration of external processes.
    /// After the asynchronous processing phase has been concluded, the CycleFinishedEvent is called, in which the documents of the batch are resolved, stored in the file system, metadata is distributed to the automation platform, and the STA scripts for mapping, metadata and validation for archiving are called. All these functions are predefined and do not have to be implemented in the import script template.
    /// Batches cannot be saved between calls to event handlers and therefore cannot be accessed by batch variables.
    /// </remarks>
    [CLSCompliant(true)]
    [ComVisible(false)]
    public class Import {
        /// <summary>
        /// All members forward to this COM object. The constructor does not check for null, so a
        /// null value fails on the first member call, not at construction.
        /// </summary>
        internal global::Zendelor.Import.Interop.Import m_InternalCOMObject;
        [CLSCompliant(false)]
        public Import(global::Zendelor.Import.Interop.Import value) {
            m_InternalCOMObject = value;
        }
        /// <summary>
        /// The method creates a batch for the documents to be imported.
        /// </summary>
        /// <returns>
        /// If the method is executed successfully, the created object is returned, otherwise the result is Null.
        /// </returns>
        /// <remarks>
        /// Prerequisite: The scripting interface in the general X4D system administration is activated (parameter Import Scripting).
        /// The Host Item Property ActiveBatch property is used to assign a new batch to the document currently being imported. In the import examples provided with X4D, the responsibility for assigning a new batch to the document to be processed lies with the import script, that is, the example scripts expect the CreateBatch method to be called after a file has been imported (within the ProcessFileExistsEvent event handler). DeleteBatch or CommitBatch should not be called in this event handler.
        /// </remarks>
        public global::Zendelor.AddIn.DCore.SuperDoc CreateBatch() {
            // The method is called late-bound through reflection with an empty argument array, so
            // the result arrives as object and must be checked and cast here.
            object retVal = typeof(global::Zendelor.Import.Interop.Import).InvokeMember("CreateBatch", (System.Reflection.BindingFlags.Instance | (System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.InvokeMethod)), null, this.m_InternalCOMObject, new object[0]);
            // A null result means no batch was created, and the caller receives null instead of a
            // wrapper around null.
            if ((retVal==null)) {
                return null;
            }else {
                // The result is cast to the interop SuperDoc before it is wrapped. Any other
                // runtime type throws InvalidCastException here.
                return new global::Zendelor.AddIn.DCore.SuperDoc(((global::Zendelor.DCore.Interop.SuperDoc)(retVal)));
            }
        }
        /// <summary>
        /// The method generates an entry in the X4D log file.
        /// </summary>
        /// <remarks>
        /// The depth of detail of statistics recording depends on the X4D configuration of the channel.
        /// </remarks>
        public void SendLogMessage(string sMessageText, [Optional()] global::Zendelor.AddIn.DCore.ELogMsgCategory MsgCategory, [Optional()] string sFunctionName) {
            // Optional arguments the script leaves out reach the COM call with their default
            // values: the first enum member and a null string.
            this.m_InternalCOMObject.SendLogMessage(sMessageText, MsgCategory, sFunctionName);
            sMessageText = string.Empty;
            sFunctionName = string.Empty;
        }
        /// <summary>
        /// The method deletes a batch and the associated documents.
        /// </summary>
        /// <returns>
        /// Return value:
        /// True
        /// False
        /// </returns>
        /// <remarks>
        /// With the import configuration based on import scripts, the hostitem must be set back to the Idle state after deletion (variable Import.State = ehsIdle).
        /// </remarks>
        public bool DeleteBatch() {
            object retVal = typeof(global::Zendelor.Import.Interop.Import).InvokeMember("DeleteBatch", (System.Reflection.BindingFlags.Instance | (System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.InvokeMethod)), null, this.m_InternalCOMObject, new object[0]);
// The result is unboxed straight to bool. A null or non-bool result from the COM side throws here
// instead of returning false.
return ((bool)(retVal));
        }
        /// <summary>
        /// The method transfers a batch with the associated documents and the associated reference documents from the import process to the export process.
        /// </summary>
        /// <returns>
        /// True
        /// False
        /// </returns>
        public bool CommitBatch() {
            object retVal = typeof(global::Zendelor.Import.Interop.Import).InvokeMember("CommitBatch", (System.Reflection.BindingFlags.Instance | (System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.InvokeMethod)), null, this.m_InternalCOMObject, new object[0]);
// Same unboxing as DeleteBatch, so a null or non-bool result throws instead of yielding false.
return ((bool)(retVal));
        }
        /// <summary>
        /// The method adds a pixeldata file to the PageContent of the archive page document and the status is null.
        /// </summary>
        /// <remarks>
        /// The method can only be used to import images.
        /// </remarks>
        public void AssignBLOB(global::Zendelor.AddIn.DCore.SuperDoc PageSuperDoc, string PropName, string FileName) {
            // A null page document is passed on as null instead of being dereferenced, so it is up
            // to the COM side how to handle the missing page.
            this.m_InternalCOMObject.AssignBLOB(PageSuperDoc==null ? null : PageSuperDoc.m_InternalCOMObject, PropName, FileName);
        }
        /// <summary>
        /// The property provides information on the configured import extensions.
        /// </summary>
        public global::Zendelor.AddIn.Import.Extensions Extensions {
            get {
// The property is read through reflection on the interop type. If the property name changes on
// that type, GetProperty returns null and this line throws NullReferenceException.
object retVal = typeof(global::Zendelor.Import.Interop.Import).GetProperty("Extensions").GetValue(this.m_InternalCOMObject, null);
                // A missing extensions object is returned as null and is not wrapped.
                if ((retVal == null)) {
                    return null;
                }
                else {
                    return new global::Zendelor.AddIn.Import.Extensions(((global::Zendelor.Import.Interop.Extensions)(retVal)));
                }
            }
        }
        /// <summary>
        /// (obsolete) The method adds a file as BLOB to the given document.
        /// </summary>
        [Obsolete("This method is only presented to edit X4D 3.x import configurations on X4D 4.0 systems.\r\nThe X4D 4.0 platform does not contain runtime code for this function. \r\nUse AssignBLOB(DCore.SuperDoc PageSuperDoc , System.String PropName, System.String FileName) instead.")]
        public bool AssignBLOB(global::Zendelor.AddIn.DCore.SuperDoc doc, string PropName, string path, int DataType, [Optional()] short Index) {
            // The omitted Index argument is passed as zero. The bool result comes straight from
            // the COM call.
            return this.m_InternalCOMObject.AssignBLOB(doc==null ? null : doc.m_InternalCOMObject, PropName, path, DataType, Index);
        }
        /// <summary>
        /// (obsolete) The method returns whether the import runs with a user interface.
        /// </summary>
        [Obsolete("This method is only presented to edit X4D 3.x import configurations on X4D 4.0 systems.\r\nThe X4D 4.0 platform does not contain runtime code for this function. \r\nThere is no Import version with GUI anymore.")]
        public bool HasGUI() {
            return this.m_InternalCOMObject.HasGUI();
        }
        /// <summary>
        /// (obsolete) The property returns the application path.
        /// </summary>
        [Obsolete("This method is only presented to edit X4D 3.x import configurations on X4D 4.0 systems.\r\nThe X4D 4.0 platform does not contain runtime code for this function. \r\nUse App.GetType().Assemply.CodeBase instead.")]
        public string AppPath {
            get {
                return this.m_InternalCOMObject.AppPath;
            }
        }
        /// <summary>
        /// (obsolete) The property returns the global variables of the import scripts.
        /// </summary>
        [Obsolete("This method is only presented to edit X4D 3.x import configurations on X4D 4.0 systems.\r\nThe X4D 4.0 platform does not contain runtime code for this function. \r\nUse channel configuration instead.")]
        public global::Zendelor.AddIn.Import.GlobalVariables GlobalVariables {
            get {
                // The COM property is read twice, once for the null test and once for wrapping, so
                // each access is a separate call into the COM object.
                if ((this.m_InternalCOMObject.GlobalVariables == null)) {
                    return null;
                }
                return new global::Zendelor.AddIn.Import.GlobalVariables(this.m_InternalCOMObject.GlobalVariables);
            }
        }
        /// <summary>
        /// (obsolete) The property returns the utility object of the import.
        /// </summary>
        [Obsolete("This method is only presented to edit X4D 3.x import configurations on X4D 4.0 systems.\r\nThe X4D 4.0 platform does not contain runtime code for this function. ")]
        public global::Zendelor.AddIn.Import.Utils Utils {
            get {
                // The property is read through reflection like Extensions, but the result is
                // wrapped without a null test.
                object retVal = typeof(global::Zendelor.Import.Interop.Import).GetProperty("Utils").GetValue(this.m_InternalCOMObject, null);
                return new global::Zendelor.AddIn.Import.Utils(((global::Zendelor.Import.Interop.Utils)(retVal)));
            }
        }
        /// <summary>
        /// (obsolete) The property returns the signal object of the import.
        /// </summary>
        [Obsolete("This method is only presented to edit X4D 3.x import configurations on X4D 4.0 systems.\r\nThe X4D 4.0 platform does not contain runtime code for this function. \r\nThe import state of batches should be handled by the addin script.")]
        public global::Zendelor.AddIn.Import.Signal Signal {
            get {
                // Same double read as GlobalVariables: a null signal is returned as null,
                // otherwise a new wrapper is created on each access.
                if ((this.m_InternalCOMObject.Signal == null)) {
                    return null;
                }
                return new global::Zendelor.AddIn.Import.Signal(this.m_InternalCOMObject.Signal);
            }
        }
        /// <summary>
        /// (obsolete) The property returns the retry counter.
        /// </summary>
        [Obsolete("This method is only presented to edit X4D 3.x import configurations on X4D 4.0 systems.\r\nThe X4D 4.0 platform does not contain runtime code for this function. \r\nThe retry counter is not set by import. Use local variables instead.")]
        public int RetryCounter {
            get {
                return this.m_InternalCOMObject.RetryCounter;
            }
        }
        /// <summary>
        /// (obsolete) The property returns the retry delay.
        /// </summary>
        [Obsolete("This method is only presented to edit X4D 3.x import configurations on X4D 4.0 systems.\r\nThe X4D 4.0 platform does not contain runtime code for this function. \r\nThe retry delay is not set by import. Use local variables instead.")]
        public int RetryDelay {
            get {
                return this.m_InternalCOMObject.RetryDelay;
            }
        }
        /// <summary>
        /// (obsolete) The property returns the state of the timer.
        /// </summary>
        [Obsolete("This method is only presented to edit X4D 3.x import configurations on X4D 4.0 systems.\r\nThe X4D 4.0 platform does not contain runtime code for this function.")]
        public bool TimerState {
            get {
                return this.m_InternalCOMObject.TimerState;
            }
        }
        /// <summary>
        /// (obsolete) The method returns the custom list with the given name.
        /// </summary>
        [Obsolete("This class is only presented to edit X4D 3.x import configurations on X4D 4.0 systems.\r\nThe X4D 4.0 platform does not contain runtime code for this class. \r\nUse System.Collections.Generic.List<T> instead.")]
        public global::Zendelor.AddIn.Import.List GetCustomList(string Name, bool bGlobal) {
            // Each call returns a new wrapper, even for the same list name, so wrappers must not
            // be compared by reference.
            global::Zendelor.Import.Interop.List retVal = this.m_InternalCOMObject.GetCustomList(Name, bGlobal);
            if ((retVal == null)) {
                return null;
            }
            return new global::Zendelor.AddIn.Import.List(retVal);
        }
        /// <summary>
        /// (obsolete) The method creates an image control.
        /// </summary>
        [Obsolete("This class is only presented to edit X4D 3.x import configurations on X4D 4.0 systems.\r\nThe X4D 4.0 platform does not contain runtime code for this class.")]
        public global::Zendelor.AddIn.Import.Image CreateImageControl() {
            // A null control from the COM side is returned as null and is not wrapped.
            global::Zendelor.Import.Interop.Image retVal = this.m_InternalCOMObject.CreateImageControl();
            if ((retVal == null)) {
                return null;
            }
            return new global::Zendelor.AddIn.Import.Image(retVal);
        }
    }

    /// <summary>
    /// The #Dcore.Import.Signal item stands for an abstract input model for the import scripts.
    /// </summary>
    /// <remarks>
    /// If properties change, the affected event handlers are called.
    /// </remarks>
    [Obsolete("This class is only presented to edit X4D 3.x import configurations on X4D 4.0 systems.\r\nThe X4D 4.0 platform does not contain runtime code for this class.")]
    [CLSCompliant(true)]
    [ComVisible(false)]
    public class Signal {
        internal global::Zendelor.Import.Interop.Signal m_InternalCOMObject;
        [Obsolete("This class is only presented to edit X4D 3.x import configurations on X4D 4.0 systems.\r\nThe X4D 4.0 platform does not contain runtime code for this class.")]
        [CLSCompliant(false)]
        public Signal(global::Zendelor.Import.Interop.Signal value) {
            // The wrapper keeps the reference it is given as is and does not check it for null.
            m_InternalCOMObject = value;
        }
        /// <summary>
        /// (obsolete) The property returns the state of the import state machine.
        /// </summary>
        [Obsolete("This class is only presented to edit X4D 3.x import configurations on X4D 4.0 systems.\r\nThe X4D 4.0 platform does not contain runtime code for this class.")]
        public int State {
            get {
                return this.m_InternalCOMObject.State;
            }
            set {
                this.m_InternalCOMObject.State = value;
            }
        }
        /// <summary>
        /// (obsolete) This method changes the host item for import scripting and is retained to edit X4D 3.x import configurations.
        /// </summary>
        [Obsolete("This class is only presented to edit X4D 3.x import configurations on X4D 4.0 systems.\r\nThe X4D 4.0 platform does not contain runtime code for this class.")]
        public bool SetValue([Optional()] string BatchId, [Optional()] global::Zendelor.AddIn.Import.EState State, [Optional()] string sParam1, [Optional()] string sParam2, int lParam1 = -1, int lParam2 = -1) {
            // The integer parameters default to -1 when left out, while omitted strings pass as
            // null and an omitted State passes as the first enum member.
            return this.m_InternalCOMObject.SetValue(BatchId, (BRAROZO.X4D.Import.Common.ESTATE)State, sParam1, sParam2, lParam1, lParam2);
        }
        /// <summary>
        /// (obsolete) The method returns the information on the ESignalAttribute selected by the comparison, 
        /// as described in the attribute, to the import scripts.
        /// </summary>
        /// <remarks>
        /// This method is retained to edit X4D 3.x import configurations.
        /// </remarks>
        [Obsolete("This class is only presented to edit X4D 3.x import configurations on X4D 4.0 systems.\r\nThe X4D 4.0 platform does not contain runtime code for this class.")]
        public object GetValue(global::Zendelor.AddIn.Import.ESignalAttribute eAttribute) {
            // The value comes back as a plain object. Its runtime type depends on the attribute
            // asked for and must be cast by the caller.
            return this.m_InternalCOMObject.GetValue((Zendelor.Import.Interop.ESIGNALATTRIBUTE)eAttribute);
        }
        /// <summary>
        /// (obsolete)
        /// This method deletes the object.
        /// </summary>
        [Obsolete("This class is only presented to edit X4D 3.x import configurations on X4D 4.0 systems.\r\nThe X4D 4.0 platform does not contain runtime code for this class.")]
        public void Delete() {
            this.m_InternalCOMObject.Delete();
        }
    }

    /// <summary>
    /// The Dcore.Import.GlobalVariables object allows the import scripts to read or write global variables for storage in the hostitem.
    /// </summary>
    /// <remarks>
    /// These variables can be used by all event handlers and during all stages of an import cycle in the import process. The variables stored in the channel using are made available by the new, channel-specific, persistent memory and are therefore retained during a service restart.
    /// The variables can only take one of a selection of .NET-Types - error messages "Invalid variable type" are generated when saving is triggered by WriteHostItemData.
    /// The global variables for the import scripts must be saved by the GlobalVariables method GetValue and SetValue before calling the Apply method in WriteHostItemData.
    /// </remarks>
    [CLSCompliant(true)]
    [Obsolete("This method is only presented to edit X4D 3.x import configurations on X4D 4.0 systems.\r\nThe X4D 4.0 platform does not contain runtime code for this function. \r\nUse channel configuration instead.")]
    [ComVisible(false)]
    public class GlobalVariables {
        internal global::Zendelor.Import.Interop.GlobalVariables m_InternalCOMObject;
        [CLSCompliant(false)]
        public GlobalVariables(global::Zendelor.Import.Interop.GlobalVariables value) {
            // The constructor does not check for null. Property getters on Import return null
            // instead of calling this with null.
            m_InternalCOMObject = value;
        }
        /// <summary>
        /// The method returns the specified global variable in the variant data type. 
        /// The method is used either to return the value of a variable or to test whether a variable is defined.
        /// </summary>
        /// <remarks>
        /// This method is retained to edit X4D 3.x import configurations.
        /// </remarks>
        [Obsolete("This method is only presented to edit X4D 3.x import configurations on X4D 4.0 systems.\r\nThe X4D 4.0 platform does not contain runtime code for this function. \r\nUse channel configuration instead.")]
        public object GetValue(string sValueName) {
            // The value is returned untyped. Per the class remarks, it is used both to read a
            // variable and to test whether it is defined.
            return this.m_InternalCOMObject.GetValue(sValueName);
        }
        /// <summary>
        /// The method defines a global variable or assigns a new value to an existing global variable.
        /// </summary>
        [Obsolete("This method is only presented to edit X4D 3.x import configurations on X4D 4.0 systems.\r\nThe X4D 4.0 platform does not contain runtime code for this function. \r\nUse channel configuration instead.")]
        public void SetValue(string sValueName, object ValueContent) {
            // The value passes through Converter.EnsureAllowedObjectType before it reaches the COM
            // side, so only the value that call returns is stored. It is not guaranteed to be the
            // original object.
            this.m_InternalCOMObject.SetValue(sValueName, Converter.EnsureAllowedObjectType(ValueContent));
        }
        /// <summary>
        /// The method removes the specified global variable if it exists.
        /// This method is retained to edit X4D 3.x import configurations.
        /// </summary>
        [Obsolete("This method is only presented to edit X4D 3.x import configurations on X4D 4.0 systems.\r\nThe X4D 4.0 platform does not contain runtime code for this function. \r\nUse channel configuration instead.")]
        public void RemoveValue(string sValueName) {
            // Per the summary, removing a name that does not exist is meant to be allowed, and the
            // call is forwarded unchanged.
            this.m_InternalCOMObject.RemoveValue(sValueName);
        }
    }
}
