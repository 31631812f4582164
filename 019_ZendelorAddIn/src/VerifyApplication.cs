namespace Zendelor.AddIn
{
    using System;
    using System.ComponentModel;
    using System.Xml.Serialization;
    using Microsoft.VisualStudio.Tools.Applications;
    using Microsoft.VisualStudio.Tools.Applications.ProxyServices;
    using Microsoft.VisualStudio.Tools.Applications.ProxyServices.Helper;
    using Microsoft.VisualStudio.Tools.Applications.Contract;
    using System.AddIn.Contract;
    using System.AddIn.Contract.Automation;
    using Microsoft.VisualStudio.Tools.Applications.Contract.EventHandling;

    public class VerifyApplication: IEntryPointContract, IContract, IProxy
    {
        /// <summary>
        /// Error message indicating that the base implementation of a method should not be called.
        /// </summary>
        private const string errorMessageBaseImplementation = "Error: Don't call the base implementation of this method.";
        private System.Reflection.MemberInfo __vstaCacheCreateNewDBDialogConfig;

        private TypeInfrastructureManager typeInfrastructureManager = CDVSTAHostItemsInitializer.GetMap();
        private RemoteObject remoteObject = null;
        private Type remoteType = null;
        private System.Reflection.MemberInfo __vstaCacheOnAddInInitialized0;
        private System.Reflection.MemberInfo __vstaCacheOnFieldActivated1;
        private System.Reflection.MemberInfo __vstaCacheOnFieldChange2;
        private System.Reflection.MemberInfo __vstaCacheOnFieldExit3;
        private System.Reflection.MemberInfo __vstaCacheOnFieldGetCompletions4;
        private System.Reflection.MemberInfo __vstaCacheOnCreateField5;
        private System.Reflection.MemberInfo __vstaCacheOnGetDocumentDisplayName6;
        private System.Reflection.MemberInfo __vstaCacheOnGetFieldDisplayName7;
        private System.Reflection.MemberInfo __vstaCacheOnPrepareDocEnter8;
        private System.Reflection.MemberInfo __vstaCacheOnDocEnter9;
        private System.Reflection.MemberInfo __vstaCacheOnDocExit10;
        private System.Reflection.MemberInfo __vstaCacheOnLeaveSuperDoc11;
        private System.Reflection.MemberInfo __vstaCacheOnLeaveIncompleteDoc12;
        private System.Reflection.MemberInfo __vstaCacheOnJobLoad13;
        private System.Reflection.MemberInfo __vstaCacheOnJobCancel14;
        private System.Reflection.MemberInfo __vstaCacheOnJobCommit15;
        private System.Reflection.MemberInfo __vstaCacheOnLeaveIncompleteJob16;
        private System.Reflection.MemberInfo __vstaCacheOnSuperDocSelected17;
        private System.Reflection.MemberInfo __vstaCacheOnJobListPrepare18;
        private System.Reflection.MemberInfo __vstaCacheOnEndNavigation19;
        private System.Reflection.MemberInfo __vstaCacheOnGroupCreated20;
        private System.Reflection.MemberInfo __vstaCacheOnChangeUILanguage20;
        private System.Reflection.MemberInfo __vstaCacheOnMouseClick21;
        private System.Reflection.MemberInfo __vstaCacheOnMouseClickEx22;
        private System.Reflection.MemberInfo __vstaCacheOnSelectImageRect23;
        private System.Reflection.MemberInfo __vstaCacheOnSelectImageRectEx24;
        private System.Reflection.MemberInfo __vstaCacheOnPrepareDBSearch25;
        private System.Reflection.MemberInfo __vstaCacheOnSelectRow26;
        private System.Reflection.MemberInfo __vstaCacheOnStart27;
        private System.Reflection.MemberInfo __vstaCacheOnExit28;
        private System.Reflection.MemberInfo __vstaCacheApp29;
        private System.Reflection.MemberInfo __vstaCacheComponent30;
        private System.Reflection.MemberInfo __vstaCachePreviousHandlerCalled31;
        private System.Reflection.MemberInfo __vstaCachePreviousHandlerResult32;
        private System.Reflection.MemberInfo __vstaCacheObjectFactory33;
        
        public Zendelor.AddIn.Verify.DBDialogConfig CreateVerifyDBDialogConfig() {
            object[] objs = new object[0];
            // The method is looked up by name with no parameters only on first use; the cached
            // MethodInfo is reused after that. It is invoked on this proxy, so it depends on
            // remoteType having been set by a constructor.
            if ((this.__vstaCacheCreateNewDBDialogConfig == null)) {
                this.__vstaCacheCreateNewDBDialogConfig = this.remoteType.GetMethod("CreateVerifyDBDialogConfig", (System.Reflection.BindingFlags.Public | (System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.InvokeMethod)), null, new System.Type[0], null);
            }
            // The cast requires the remote method to return a DBDialogConfig or null. Any other
            // type throws InvalidCastException.
            return ((Zendelor.AddIn.Verify.DBDialogConfig)(((System.Reflection.MethodInfo)(this.__vstaCacheCreateNewDBDialogConfig)).Invoke(this, objs)));
        }


        #region IEntryPointContract Members
        
        void IEntryPointContract.FinishInitialization()
        {
            this.FinishInitialization();
        }
        
        System.AddIn.Contract.Automation.IRemoteObjectContract IEntryPointContract.GetEntryPointObject()
        {
            // Exposes this proxy itself, typed by its runtime class, so the host sees a subclass's
            // overridden handlers.
            return new RemoteObjectAdapter(this.GetType(), this, typeInfrastructureManager);
        }
        
        void IEntryPointContract.Initialize()
        {
            // The contract's Initialize is routed to OnStartup. At that point the host may not be
            // fully loaded yet.
            this.OnStartup();
        }
        
        void IEntryPointContract.InitializeDataBindings()
        {
            this.InitializeDataBindings();
        }
        
        void IEntryPointContract.OnShutdown()
        {
            // The locks are released in the finally block, so they are freed even when an
            // overridden OnShutdown throws. Each one is set to null afterwards, so a second
            // shutdown does nothing.
            try
            {
                this.OnShutdown();
            }
            finally
            {
                if ((hostContextLock != null))
                {
                    hostContextLock.Dispose();
                    hostContextLock = null;
                }
                if ((itemProviderLock != null))
                {
                    itemProviderLock.Dispose();
                    itemProviderLock = null;
                }
            }
        }
        #endregion
        
        int System.AddIn.Contract.IContract.AcquireLifetimeToken()
        {
            throw new System.Exception("The method or operation is not implemented.");
        }
        
        int System.AddIn.Contract.IContract.GetRemoteHashCode()
        {
            throw new System.Exception("The method or operation is not implemented.");
        }
        
        System.AddIn.Contract.IContract System.AddIn.Contract.IContract.QueryContract(string contractIdentifier)
        {
            throw new System.Exception("The method or operation is not implemented.");
        }
        
        bool System.AddIn.Contract.IContract.RemoteEquals(System.AddIn.Contract.IContract contract)
        {
            throw new System.Exception("The method or operation is not implemented.");
        }
        
        string System.AddIn.Contract.IContract.RemoteToString()
        {
            throw new System.Exception("The method or operation is not implemented.");
        }
        
        void System.AddIn.Contract.IContract.RevokeLifetimeToken(int token)
        {
            throw new System.Exception("The method or operation is not implemented.");
        }

        internal Type RemoteType
        {
            get
            {
                return this.remoteType;
            }
            set
            {
                // Set only once. Later assignments are ignored, so the type chosen the first time
                // stays fixed for the life of the proxy.
                if ((remoteType == null))
                {
                    this.remoteType = value;
                    //unwrap vsta wrappers until the actual type is found
                    while (String.CompareOrdinal(this.remoteType.FullName, "Zendelor.AddIn.VerifyApplication") != 0)
                    {
                        this.remoteType = this.remoteType.BaseType;
                    }
                }
            }
        }
        #region IProxy Members
        
        System.AddIn.Contract.IContract IProxy.Contract
        {
            get
            {
                return ((IProxy)(this.RemoteObject)).Contract;
            }
        }
        #endregion
        
        #region Constructors
        /// <summary>
        /// Creates a proxy instance that connects to a remote object using the given contract and type infrastructure manager.
        /// </summary>
        /// <param name="contract">The contract for the remote object.</param>
        /// <param name="typeInfrastructureManager">Class that encapsulates the type adapters.</param>
        [EditorBrowsableAttribute(EditorBrowsableState.Never)]
        [BrowsableAttribute(false)]
        public VerifyApplication(System.AddIn.Contract.IContract contract, TypeInfrastructureManager typeInfrastructureManager)
        {
            // Both arguments are needed to build the remote object, so null is rejected up front
            // rather than failing later deep inside the adapter.
            if ((contract == null))
            {
                throw new System.ArgumentNullException("contract");
            }
            if ((typeInfrastructureManager == null))
            {
                throw new System.ArgumentNullException("typeInfrastructureManager");
            }
            System.AddIn.Contract.Automation.IRemoteObjectContract remoteObjectContract = ((System.AddIn.Contract.Automation.IRemoteObjectContract)(contract.QueryContract(typeof(IRemoteObjectContract).AssemblyQualifiedName)));
            // Cleared first so that the RemoteType setter's only-once check accepts the value on
            // the next lines.
            this.remoteType = null;
            this.RemoteObject = new RemoteObject(remoteObjectContract, typeInfrastructureManager);
            // The type of the RemoteObject instance is resolved through the setter, which walks up
            // to the host type. Every later reflection lookup depends on this, so it must come
            // after RemoteObject is assigned.
            this.RemoteType = RemoteObject.GetType();
        }
        /// <summary>
        /// Creates a proxy instance that connects to a remote object using the given argument array.
        /// </summary>
        /// <param name="initArgs">Array that contains information about the remote object and how to connect to it.</param>
        [EditorBrowsableAttribute(EditorBrowsableState.Never)]
        [BrowsableAttribute(false)]
        protected VerifyApplication(System.AddIn.Contract.Collections.IRemoteArgumentArrayContract initArgs)
        {
            // Slot 0 of the init arguments is expected to carry the host's service provider. The
            // item provider, and through it the host object, are reached from there.
            IServiceProviderContract serviceProviderRemoteBase = ((IServiceProviderContract)initArgs.GetItem(0).ContractValue);
            IHostItemProviderContract itemProvider = ((IHostItemProviderContract)(serviceProviderRemoteBase.QueryService(null, typeof(IHostItemProviderContract).AssemblyQualifiedName)));
            // The host object is found by its full type name together with PrimaryCookie, which a
            // subclass may override to choose a different host item.
            IRemoteObjectContract remoteObjectContract = ((IRemoteObjectContract)(itemProvider.GetHostObject("Zendelor.AddIn.VerifyApplication", PrimaryCookie).QueryContract(typeof(IRemoteObjectContract).AssemblyQualifiedName)));
            // Cleared for the same reason as in the other constructor, so the RemoteType setter
            // will accept the new type.
            this.remoteType = null;
            this.RemoteObject = new RemoteObject(remoteObjectContract, typeInfrastructureManager);
            this.RemoteType = RemoteObject.GetType();
            // Keep contract locks on the item provider and the service provider so that both stay
            // alive while the add-in runs. They are disposed in IEntryPointContract.OnShutdown.
            this.itemProviderLock = new ContractLock<IHostItemProviderContract>(itemProvider);
            this.hostContextLock = new ContractLock<IServiceProviderContract>(serviceProviderRemoteBase);
            // Registers this instance as the proxy for the remote contract, so the type
            // infrastructure can reuse it instead of building a new proxy.
            typeInfrastructureManager.CacheProxy(this, remoteObjectContract, typeof(VerifyApplication), true);
            }
        #endregion
        #region IEntryPointContract Members

        /// <summary>
        /// An empty cookie is used unless a subclass overrides it. The constructor passes this
        /// value when asking for the host object.
        /// </summary>
        protected virtual string PrimaryCookie {
            get { return ""; }
        }
        /// <summary>Gets or sets the remote object.</summary>
        [EditorBrowsableAttribute(EditorBrowsableState.Never)]
        [BrowsableAttribute(false)]
        protected virtual RemoteObject RemoteObject {
            get {
                return remoteObject;
            }
            set {
                remoteObject = value;
            }
        }
#pragma warning disable 0414
        private ContractLock<Microsoft.VisualStudio.Tools.Applications.Contract.IHostItemProviderContract> itemProviderLock;
        private ContractLock<System.AddIn.Contract.IServiceProviderContract> hostContextLock;
#pragma warning restore 0414
        public Zendelor.AddIn.DCore.Controller App {
            // Optimization is turned off for this getter, which keeps its body from being inlined
            // or reordered around the reflection and COM calls.
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.NoOptimization)]
            get {
                object[] objs = new object[0];
                // Read the host's pointer-valued property, not a proxied object, so the add-in can
                // wrap the raw COM controller itself. The lookup is NonPublic because the host
                // exposes it internally, and the MemberInfo is cached after the first call, so
                // later reads skip reflection lookup.
                if ((this.__vstaCacheApp29 == null)) { this.__vstaCacheApp29 = this.remoteType.GetProperty("AppIntPtr", (System.Reflection.BindingFlags.NonPublic 
                                | (System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.GetProperty)), null, typeof(System.IntPtr), new System.Type[0], null); }
                System.IntPtr ptr = ((System.IntPtr)(((System.Reflection.PropertyInfo)(this.__vstaCacheApp29)).GetValue(this, objs)));
                // A zero pointer means the host has no controller to offer, so callers must handle
                // a null App rather than expect a wrapper.
                if ((ptr == System.IntPtr.Zero)) {
                    return null;
                }
                // GetObjectForIUnknown adds its own reference to the COM object, so the reference
                // handed over with the pointer is released on the next line. Dropping that Release
                // would leak one host reference per read, and releasing before wrapping could free
                // the object while it is still in use.
                Zendelor.DCore.Interop.Controller obj = ((Zendelor.DCore.Interop.Controller)(System.Runtime.InteropServices.Marshal.GetObjectForIUnknown(ptr)));
                System.Runtime.InteropServices.Marshal.Release(ptr);
                return new Zendelor.AddIn.DCore.Controller(obj);
            }
        }
        
        public Zendelor.AddIn.Verify.VerifyCore Component {
            // Optimization is turned off here as well, matching App.
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.NoOptimization)]
            get {
                object[] objs = new object[0];
                if ((this.__vstaCacheComponent30 == null)) { this.__vstaCacheComponent30 = this.remoteType.GetProperty("ComponentIntPtr", (System.Reflection.BindingFlags.NonPublic 
                                | (System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.GetProperty)), null, typeof(System.IntPtr), new System.Type[0], null); }
                System.IntPtr ptr = ((System.IntPtr)(((System.Reflection.PropertyInfo)(this.__vstaCacheComponent30)).GetValue(this, objs)));
                // A zero pointer yields null, so Component can be null, just as App can.
                if ((ptr == System.IntPtr.Zero)) {
                    return null;
                }
                // Follows the same ownership rule as App: wrap the pointer first, then release the
                // reference that came with it.
                Zendelor.Verify.Interop.IVerifyCore obj = ((Zendelor.Verify.Interop.IVerifyCore)(System.Runtime.InteropServices.Marshal.GetObjectForIUnknown(ptr)));
                System.Runtime.InteropServices.Marshal.Release(ptr);
                return new Zendelor.AddIn.Verify.VerifyCore(obj);
            }
        }
        
        public bool PreviousHandlerCalled {
            get {
                object[] objs = new object[0];
                if ((this.__vstaCachePreviousHandlerCalled31 == null)) { this.__vstaCachePreviousHandlerCalled31 = this.remoteType.GetProperty("PreviousHandlerCalled", (System.Reflection.BindingFlags.Public 
                                | (System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.GetProperty)), null, typeof(bool), new System.Type[0], null); }
                // The value is read from the host through reflection on every access, so it always
                // reflects the current host state rather than a value cached on the proxy.
                return ((bool)(((System.Reflection.PropertyInfo)(this.__vstaCachePreviousHandlerCalled31)).GetValue(this, objs)));
            }
        }
        
        public object PreviousHandlerResult {
            get {
                object[] objs = new object[0];
                if ((this.__vstaCachePreviousHandlerResult32 == null)) { this.__vstaCachePreviousHandlerResult32 = this.remoteType.GetProperty("PreviousHandlerResult", (System.Reflection.BindingFlags.Public 
                                | (System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.GetProperty)), null, typeof(object), new System.Type[0], null); }
                // Returned as a plain object. The caller has to cast it to the type the previous
                // handler produced.
                return (((System.Reflection.PropertyInfo)this.__vstaCachePreviousHandlerResult32).GetValue(this, objs));
            }
        }
        
#if DCONTEXTENGINE // Zendelor.AddIn.ObjectFactory (032) needs 050_DContextEngine
        public ObjectFactory ObjectFactory {
            get {
                object[] objs = new object[0];
                if ((this.__vstaCacheObjectFactory33 == null)) { this.__vstaCacheObjectFactory33 = this.remoteType.GetProperty("ObjectFactory", (System.Reflection.BindingFlags.Public 
                                | (System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.GetProperty)), null, typeof(Zendelor.AddIn.ObjectFactory), new System.Type[0], null); }
                Zendelor.AddIn.ObjectFactory retValue = ((Zendelor.AddIn.ObjectFactory)(((System.Reflection.PropertyInfo)(this.__vstaCacheObjectFactory33)).GetValue(this, objs)));
                // Every read attaches a freshly built controller wrapper to the returned factory,
                // so each call costs one more App lookup and COM wrap. If the remote property
                // returns null, this line throws a NullReferenceException.
                retValue.App = this.App;
                return retValue;
            }
        }
#endif
        
        #region Event Handlers
        /// <summary>
        /// Called on add-in loading. The host application is not initialized yet and it may not be fully loaded.
        /// </summary>
        protected virtual void OnStartup() {
        }
        
        /// <summary>
        /// Initializes the full databinding infrastructure.
        /// </summary>
        protected virtual void InitializeDataBindings() {
        }
        
        /// <summary>
        /// Called after document customization has been completely done (code-behind added).
        /// </summary>
        protected virtual void FinishInitialization() {
        }
        
        /// <summary>
        /// Called when the host application is shutting down.
        /// </summary>
        protected virtual void OnShutdown() {
            // Disposes the remote connection once and sets it to null. After this runs, App,
            // Component and the other reflected members cannot reach the host. An override that
            // skips the base call leaves the connection open.
            if ((remoteObject != null)) {
                remoteObject.Dispose();
                remoteObject = null;
            }
        }

        /// <summary>
        /// This is the only event handler here with an empty base, so calling base from an override
        /// is harmless.
        /// </summary>
        public virtual void OnAddInInitialized(EAddInStartMode StartMode) {
        }

        /// <summary>
        /// Handlers marked with this attribute throw if their base is called. An override must not
        /// call base and must supply the full behavior, including any return value.
        /// </summary>
        [X4DEventAttribute]
        public virtual void OnAddTableRow(int RowIndex) {
            throw new System.Exception(VerifyApplication.errorMessageBaseImplementation);
        }

        [X4DEventAttribute]
        public virtual void OnChangeUILanguage() {
            throw new System.Exception(VerifyApplication.errorMessageBaseImplementation);
        }

        [X4DEventAttribute]
        public virtual bool OnCreateField(string FieldName) {
            throw new System.Exception(VerifyApplication.errorMessageBaseImplementation);
        }

        [X4DEventAttribute]
        public virtual void OnDeleteTableRow(int RowIndex) {
            throw new System.Exception(VerifyApplication.errorMessageBaseImplementation);
        }

        [X4DEventAttribute]
        public virtual void OnDocEnter() {
            throw new System.Exception(VerifyApplication.errorMessageBaseImplementation);
        }

        [X4DEventAttribute]
        public virtual void OnDocExit(bool DocCheck) {
            throw new System.Exception(VerifyApplication.errorMessageBaseImplementation);
        }

        [X4DEventAttribute]
        public virtual void OnEndNavigation(Zendelor.AddIn.Verify.ENavigationMode Mode) {
            throw new System.Exception(VerifyApplication.errorMessageBaseImplementation);
        }

        [X4DEventAttribute]
        public virtual void OnExit() {
            throw new System.Exception(VerifyApplication.errorMessageBaseImplementation);
        }

        [X4DEventAttribute]
        public virtual void OnFieldActivated(Zendelor.AddIn.Verify.Control FieldControl) {
            throw new System.Exception(VerifyApplication.errorMessageBaseImplementation);
        }

        [X4DEventAttribute]
        public virtual void OnFieldChange(Zendelor.AddIn.Verify.Control FieldControl) {
            throw new System.Exception(VerifyApplication.errorMessageBaseImplementation);
        }

        [X4DEventAttribute]
        public virtual Zendelor.AddIn.Verify.EReturnValue OnFieldExit(Zendelor.AddIn.DRID.Field Field) {
            throw new System.Exception(VerifyApplication.errorMessageBaseImplementation);
        }

        [X4DEventAttribute]
        public virtual string[] OnFieldGetCompletions(Zendelor.AddIn.DRID.Field Field) {
            throw new System.Exception(VerifyApplication.errorMessageBaseImplementation);
        }

        [X4DEventAttribute]
        public virtual string OnGetDocumentDisplayName(string DocumentName) {
            throw new System.Exception(VerifyApplication.errorMessageBaseImplementation);
        }

        [X4DEventAttribute]
        public virtual string OnGetFieldDisplayName(string FieldName) {
            throw new System.Exception(VerifyApplication.errorMessageBaseImplementation);
        }

        [X4DEventAttribute]
        public virtual void OnGroupCreated() {
            throw new System.Exception(VerifyApplication.errorMessageBaseImplementation);
        }

        [X4DEventAttribute]
        public virtual void OnImageRotated(Zendelor.AddIn.DCore.Sheet sender, Zendelor.AddIn.Verify.OnImageRotatedEventArgs e) {
            throw new System.Exception(VerifyApplication.errorMessageBaseImplementation);
        }

        [X4DEventAttribute]
        public virtual void OnJobCancel() {
            throw new System.Exception(VerifyApplication.errorMessageBaseImplementation);
        }

        [X4DEventAttribute]
        public virtual void OnJobCommit() {
            throw new System.Exception(VerifyApplication.errorMessageBaseImplementation);
        }

        [X4DEventAttribute]
        public virtual void OnJobListPrepare(Zendelor.AddIn.LibDGraph2.DGraph Graph) {
            throw new System.Exception(VerifyApplication.errorMessageBaseImplementation);
        }

        [X4DEventAttribute]
        public virtual void OnJobLoad() {
            throw new System.Exception(VerifyApplication.errorMessageBaseImplementation);
        }

        [X4DEventAttribute]
        public virtual Zendelor.AddIn.Verify.EReturnValue OnLeaveIncompleteDoc() {
            throw new System.Exception(VerifyApplication.errorMessageBaseImplementation);
        }

        [X4DEventAttribute]
        public virtual Zendelor.AddIn.Verify.EReturnValue OnLeaveIncompleteJob() {
            throw new System.Exception(VerifyApplication.errorMessageBaseImplementation);
        }

        [X4DEventAttribute]
        public virtual Zendelor.AddIn.Verify.EReturnValue OnLeaveSuperDoc(Zendelor.AddIn.DCore.SuperDoc Superdoc) {
            throw new System.Exception(VerifyApplication.errorMessageBaseImplementation);
        }

        [X4DEventAttribute]
        public virtual void OnMouseClick(int x, int y) {
            throw new System.Exception(VerifyApplication.errorMessageBaseImplementation);
        }

        [X4DEventAttribute]
        public virtual void OnMouseClickEx(int x, int y, Zendelor.AddIn.Verify.EKeyShift Flags) {
            throw new System.Exception(VerifyApplication.errorMessageBaseImplementation);
        }

        [X4DEventAttribute]
        public virtual Zendelor.AddIn.Verify.EPeekTextReturnValue OnPeekText(Zendelor.AddIn.Verify.Control sender, Zendelor.AddIn.Verify.OnPeekTextEventArgs e) {
            throw new System.Exception(VerifyApplication.errorMessageBaseImplementation);
        }

        [X4DEventAttribute]
        public virtual Zendelor.AddIn.Verify.DBDialogConfig OnPrepareDBSearch(Zendelor.AddIn.DRID.Field Field) {
            throw new System.Exception(VerifyApplication.errorMessageBaseImplementation);
        }

        [X4DEventAttribute]
        public virtual void OnPrepareDocEnter(Zendelor.AddIn.DCore.SuperDoc Superdoc, bool Rebuild) {
            throw new System.Exception(VerifyApplication.errorMessageBaseImplementation);
        }

        [X4DEventAttribute]
        public virtual Zendelor.AddIn.Verify.EPrepareFieldCompletionReturnValue OnPrepareFieldCompletions(Zendelor.AddIn.Verify.Control sender, Zendelor.AddIn.Verify.OnPrepareFieldCompletionsEventArgs e) {
            throw new System.Exception(VerifyApplication.errorMessageBaseImplementation);
        }

        [X4DEventAttribute]
        public virtual bool OnSelectImageRect(Zendelor.AddIn.Verify.Rect Rect) {
            throw new System.Exception(VerifyApplication.errorMessageBaseImplementation);
        }

        [X4DEventAttribute]
        public virtual bool OnSelectImageRectEx(Zendelor.AddIn.Verify.Rect Rect, Zendelor.AddIn.Verify.EKeyShift Flags) {
            throw new System.Exception(VerifyApplication.errorMessageBaseImplementation);
        }

        [X4DEventAttribute]
        public virtual void OnSelectRow(Zendelor.AddIn.DRID.Field Field, int Row) {
            throw new System.Exception(VerifyApplication.errorMessageBaseImplementation);
        }

        [X4DEventAttribute]
        public virtual void OnStart() {
            throw new System.Exception(VerifyApplication.errorMessageBaseImplementation);
        }

        [X4DEventAttribute]
        public virtual void OnSuperDocSelected(Zendelor.AddIn.DCore.SuperDoc Superdoc) {
            throw new System.Exception(VerifyApplication.errorMessageBaseImplementation);
        }

        #endregion
        #endregion
    }
}
