using System;
using Zendelor.AddIn;
using Zendelor.AddIn.Import;

namespace Zendelor.AddIn
{
    #region SDK defined interfaces
    public partial class ImportApplication : Microsoft.VisualStudio.Tools.Applications.Contract.IEntryPointContract, global::System.AddIn.Contract.IContract, Microsoft.VisualStudio.Tools.Applications.IProxy
    {
        /// <summary>
        /// These factory helpers build the batch-list objects that the OnGetBatchList and
        /// OnGetFirstBatch overrides are expected to return.
        /// </summary>
        public Zendelor.AddIn.Import.BatchList CreateImportBatchList()
        {
            return new Zendelor.AddIn.Import.BatchList();
        }

        public Zendelor.AddIn.Import.BatchListItem CreateImportBatchListItem()
        {
            return new Zendelor.AddIn.Import.BatchListItem();
        }

        public Zendelor.AddIn.Import.BatchListItem CreateImportBatchListItem(string Id, string DisplayName, Zendelor.AddIn.Import.EState State)
        {
            return new Zendelor.AddIn.Import.BatchListItem(Id, DisplayName, State);
        }

        public Zendelor.AddIn.Import.ImportFilterList CreateImportFilterList()
        {
            return new Zendelor.AddIn.Import.ImportFilterList();
        }

        public BRAROZO.X4D.Import.Configuration.Configurations.VSTAAddInConfig GetCurrentChannelConfiguration()
        {
            // The channel comes from the last "_"-separated part of the AppDomain friendly name.
            // For example, "Import_Channel_7" gives "7". A name without "_" leaves the channel
            // unset.
            string friendlyName = System.AppDomain.CurrentDomain.FriendlyName;

            string CurrentChannel = "";

            if (friendlyName.Contains("_"))
            {
                // RemoteEmptyEntries drops empty parts, so a trailing "_" as in "Import_7_" still
                // yields "7" instead of an empty last part.
                String[] nameParts = friendlyName.Split(new string[] { "_" }, StringSplitOptions.RemoveEmptyEntries);
                CurrentChannel = nameParts[nameParts.Length - 1];
            }

            // The configuration is read through the host controller behind App, so App must be
            // reachable before this runs.
            BRAROZO.X4D.Import.Configuration.ConfigurationHandling config = new BRAROZO.X4D.Import.Configuration.ConfigurationHandling(App.m_InternalCOMObject);

            if (config == null)
            {
                return null;
            }

            if (config.ImportConfigurations == null)
            {
                return null;
            }

            // Returns the first add-in configuration whose Id, as text, equals the channel part.
            // Null means no entry matched, or the configuration list could not be read.
            foreach (BRAROZO.X4D.Import.Configuration.Configurations.BasicConfiguration configItem in config.ImportConfigurations)
            {
                // This is an exact type check, so subclasses of VSTAAddInConfig are skipped even
                // though the cast would succeed.
                if (configItem.GetType() == typeof(BRAROZO.X4D.Import.Configuration.Configurations.VSTAAddInConfig))
                {
                    BRAROZO.X4D.Import.Configuration.Configurations.VSTAAddInConfig VSTAConfig = (BRAROZO.X4D.Import.Configuration.Configurations.VSTAAddInConfig)configItem;

                    // The comparison is ordinal and case-sensitive on Id.ToString(). The Id's text
                    // form must therefore match the domain-name suffix character for character.
                    if (VSTAConfig.Id.ToString() == CurrentChannel)
                    {
                        return VSTAConfig;
                    }
                }
            }

            return null;
        }
    }
    #endregion


    #region Import defined interfaces
    public partial class ImportApplication
    {
        /// <summary>
        /// Thrown by every event handler that an add-in must override. Reaching it means the add-in
        /// did not provide that handler.
        /// </summary>
        private const string errorMessageBaseImplementation = "Error: Don't call the base implementation of this method.";

        private Microsoft.VisualStudio.Tools.Applications.RemoteObject remoteObject;

        private System.Type remoteType;

        /// <summary>
        /// Each cache field holds reflection metadata looked up on first use, so later calls skip
        /// the GetProperty or GetMethod search. Caching is per instance.
        /// </summary>
        private System.Reflection.MemberInfo __vstaCacheOnAddInInitialized0;
        private System.Reflection.MemberInfo __vstaCacheOnInit1;
        private System.Reflection.MemberInfo __vstaCacheOnGetBatchList3;
        private System.Reflection.MemberInfo __vstaCacheOnGetFirstBatch5;
        private System.Reflection.MemberInfo __vstaCacheOnImportBatch6;
        private System.Reflection.MemberInfo __vstaCacheOnDeleteBatch6;
        private System.Reflection.MemberInfo __vstaCacheOnImportError7;
        private System.Reflection.MemberInfo __vstaCacheOnResumeImport8;
        private System.Reflection.MemberInfo __vstaCacheOnRollBack9;
        private System.Reflection.MemberInfo __vstaCacheApp11;
        private System.Reflection.MemberInfo __vstaCacheComponent12;
        private System.Reflection.MemberInfo __vstaCachePreviousHandlerCalled13;
        private System.Reflection.MemberInfo __vstaCachePreviousHandlerResult14;
        private System.Reflection.MemberInfo __vstaCacheObjectFactory15;

        private Microsoft.VisualStudio.Tools.Applications.ContractLock<global::System.AddIn.Contract.IServiceProviderContract> hostContextLock;

        private Microsoft.VisualStudio.Tools.Applications.ContractLock<Microsoft.VisualStudio.Tools.Applications.Contract.IHostItemProviderContract> itemProviderLock;

        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        [System.ComponentModel.Browsable(false)]
        protected virtual Microsoft.VisualStudio.Tools.Applications.RemoteObject RemoteObject
        {
            get
            {
                return remoteObject;
            }
            set
            {
                remoteObject = value;
            }
        }

        /// <summary>
        /// Field initializers run before either constructor body, so the protected constructor can
        /// use this map without receiving one.
        /// </summary>
        private Microsoft.VisualStudio.Tools.Applications.TypeInfrastructureManager typeInfrastructureManager = Microsoft.VisualStudio.Tools.Applications.ProxyServices.Helper.CDVSTAHostItemsInitializer.GetMap();

        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        [System.ComponentModel.Browsable(false)]
        public ImportApplication(global::System.AddIn.Contract.IContract contract, Microsoft.VisualStudio.Tools.Applications.TypeInfrastructureManager typeInfrastructureManager)
        {
            this.remoteObject = null;
            if ((contract == null))
            {
                throw new System.ArgumentNullException("contract");
            }
            if ((typeInfrastructureManager == null))
            {
                throw new System.ArgumentNullException("typeInfrastructureManager");
            }
            // The remote object is built from the IRemoteObjectContract view of the contract, not
            // from the contract passed in.
            System.AddIn.Contract.Automation.IRemoteObjectContract remoteObjectPrimitiveContract = ((System.AddIn.Contract.Automation.IRemoteObjectContract)(contract.QueryContract(typeof(System.AddIn.Contract.Automation.IRemoteObjectContract).AssemblyQualifiedName)));
            // RemoteType is set only while remoteType is null, so it is cleared first to let the
            // next assignment take effect.
            this.remoteType = null;
            this.RemoteObject = new Microsoft.VisualStudio.Tools.Applications.RemoteObject(remoteObjectPrimitiveContract, typeInfrastructureManager);
            this.RemoteType = this.RemoteObject.GetType();
        }

        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        [System.ComponentModel.Browsable(false)]
        protected ImportApplication(System.AddIn.Contract.Collections.IRemoteArgumentArrayContract initArgs)
        {
            // Argument 0 must be the host's service provider. Every other host object is reached
            // through it.
            global::System.AddIn.Contract.IServiceProviderContract hostItemsServiceContract = ((global::System.AddIn.Contract.IServiceProviderContract)(initArgs.GetItem(0).ContractValue));
            Microsoft.VisualStudio.Tools.Applications.Contract.IHostItemProviderContract hostItemProviderContract = ((Microsoft.VisualStudio.Tools.Applications.Contract.IHostItemProviderContract)(hostItemsServiceContract.QueryService(null, typeof(Microsoft.VisualStudio.Tools.Applications.Contract.IHostItemProviderContract).AssemblyQualifiedName)));
            // The host object is looked up by this type's full name and PrimaryCookie. A subclass
            // can override PrimaryCookie to select a different host item.
            System.AddIn.Contract.Automation.IRemoteObjectContract hostItemUnknownContract = ((System.AddIn.Contract.Automation.IRemoteObjectContract)(hostItemProviderContract.GetHostObject("Zendelor.AddIn.ImportApplication", this.PrimaryCookie).QueryContract(typeof(System.AddIn.Contract.Automation.IRemoteObjectContract).AssemblyQualifiedName)));
            this.remoteType = null;
            this.RemoteObject = new Microsoft.VisualStudio.Tools.Applications.RemoteObject(hostItemUnknownContract, typeInfrastructureManager);
            this.RemoteType = this.RemoteObject.GetType();
            // Both contracts stay locked for the add-in's lifetime and are released only in
            // IEntryPointContract.OnShutdown.
            this.itemProviderLock = new Microsoft.VisualStudio.Tools.Applications.ContractLock<Microsoft.VisualStudio.Tools.Applications.Contract.IHostItemProviderContract>(hostItemProviderContract);
            this.hostContextLock = new Microsoft.VisualStudio.Tools.Applications.ContractLock<global::System.AddIn.Contract.IServiceProviderContract>(hostItemsServiceContract);
            // Registers this instance as the proxy for the host item, so the same contract maps
            // back to this object and not to a new wrapper.
            typeInfrastructureManager.CacheProxy(this, hostItemUnknownContract, typeof(ImportApplication), true);
        }


        /// <summary>
        /// Read from the constructor before any subclass constructor body has run. An override must
        /// not depend on subclass fields set there.
        /// </summary>
        protected virtual string PrimaryCookie
        {
            get
            {
                return "";
            }
        }

        #region Implement interface IEntryPointContract

        void Microsoft.VisualStudio.Tools.Applications.Contract.IEntryPointContract.FinishInitialization()
        {
            this.FinishInitialization();
        }

        System.AddIn.Contract.Automation.IRemoteObjectContract Microsoft.VisualStudio.Tools.Applications.Contract.IEntryPointContract.GetEntryPointObject()
        {
            // Hands the host an adapter over the runtime type, so members declared in the add-in's
            // subclass are visible too.
            return new Microsoft.VisualStudio.Tools.Applications.RemoteObjectAdapter(this.GetType(), this, typeInfrastructureManager);
        }

        /// <summary>
        /// The host's Initialize step is routed to OnStartup.
        /// </summary>
        void Microsoft.VisualStudio.Tools.Applications.Contract.IEntryPointContract.Initialize()
        {
            this.OnStartup();
        }

        void Microsoft.VisualStudio.Tools.Applications.Contract.IEntryPointContract.InitializeDataBindings()
        {
            this.InitializeDataBindings();
        }

        void Microsoft.VisualStudio.Tools.Applications.Contract.IEntryPointContract.OnShutdown()
        {
            // The finally block releases the host locks even if an overriding OnShutdown throws.
            try
            {
                this.OnShutdown();
            }
            finally
            {
                // Each lock is set to null after disposal, so a repeated shutdown does not dispose
                // it twice.
                if ((this.hostContextLock != null))
                {
                    this.hostContextLock.Dispose();
                    this.hostContextLock = null;
                }
                if ((this.itemProviderLock != null))
                {
                    this.itemProviderLock.Dispose();
                    this.itemProviderLock = null;
                }
            }
        }

        #endregion

        #region start Implement interface Icontract

        /// <summary>
        /// The IContract members exist only to satisfy the interface. Any call to them throws.
        /// </summary>
        int global::System.AddIn.Contract.IContract.AcquireLifetimeToken()
        {
            throw new System.Exception("The method or operation is not implemented.");
        }

        int global::System.AddIn.Contract.IContract.GetRemoteHashCode()
        {
            throw new System.Exception("The method or operation is not implemented.");
        }

        global::System.AddIn.Contract.IContract global::System.AddIn.Contract.IContract.QueryContract(string contractIdentifier)
        {
            throw new System.Exception("The method or operation is not implemented.");
        }

        bool global::System.AddIn.Contract.IContract.RemoteEquals(global::System.AddIn.Contract.IContract contract)
        {
            throw new System.Exception("The method or operation is not implemented.");
        }

        string global::System.AddIn.Contract.IContract.RemoteToString()
        {
            throw new System.Exception("The method or operation is not implemented.");
        }

        void global::System.AddIn.Contract.IContract.RevokeLifetimeToken(int token)
        {
            throw new System.Exception("The method or operation is not implemented.");
        }

        internal System.Type RemoteType
        {
            get
            {
                return this.remoteType;
            }
            set
            {
                // Assignable only once. Later sets are ignored, so the first value fixes the type
                // used for every cached lookup.
                if ((this.remoteType == null))
                {
                    this.remoteType = value;
                    // Walks up from the runtime type to the class with this exact full name, so
                    // reflection binds to the declared members and not to a subclass.
                    for (; (string.CompareOrdinal(this.remoteType.FullName, "Zendelor.AddIn.ImportApplication") != 0);)
                    {
                        this.remoteType = this.remoteType.BaseType;
                    }
                }
            }
        }

        System.AddIn.Contract.IContract Microsoft.VisualStudio.Tools.Applications.IProxy.Contract
        {
            get
            {
                // The contract comes from the wrapped RemoteObject, not from this class's own
                // IContract members.
                return ((Microsoft.VisualStudio.Tools.Applications.IProxy)(this.RemoteObject)).Contract;
            }
        }

        #endregion end Implement interface Icontract
    }
    #endregion

    #region SDK defined interfaces
    public partial class ImportApplication
    {
        public Zendelor.AddIn.DCore.Controller App
        {
            // NoOptimization keeps the getter from being inlined or reordered around the pointer
            // handling.
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoOptimization)]
            get
            {
                object[] invokeAttr = new object[0];

                if ((this.__vstaCacheApp11 == null))
                {
                    // Reads a non-public property that returns a raw COM interface pointer.
                    this.__vstaCacheApp11 = remoteType.GetProperty("AppIntPtr", System.Reflection.BindingFlags.NonPublic |
                    System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.GetProperty, null, typeof(IntPtr), new System.Type[0], null);
                }
                IntPtr temp_pIUnknown = ((IntPtr)(((System.Reflection.PropertyInfo)(this.__vstaCacheApp11)).GetValue(this, invokeAttr)));
                // A zero pointer means the host has no controller, and App returns null.
                if ((temp_pIUnknown == IntPtr.Zero))
                {
                    return null; ;
                }
                // The runtime callable wrapper holds its own reference. The reference that came
                // with the pointer is released right after, so the count stays balanced.
                Zendelor.DCore.Interop.Controller temp_IUnknownToInstance = ((Zendelor.DCore.Interop.Controller)(System.Runtime.InteropServices.Marshal.GetObjectForIUnknown(temp_pIUnknown)));
                System.Runtime.InteropServices.Marshal.Release(temp_pIUnknown);
                // Each read creates a new Controller wrapper, so callers should keep the result
                // instead of reading App repeatedly.
                return new Zendelor.AddIn.DCore.Controller(temp_IUnknownToInstance);
            }
        }

        public Zendelor.AddIn.Import.Import Component
        {
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoOptimization)]
            get
            {
                object[] invokeAttr = new object[0];
                if ((this.__vstaCacheComponent12 == null))
                {
                    this.__vstaCacheComponent12 = remoteType.GetProperty("ComponentIntPtr", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.GetProperty, null, typeof(System.IntPtr), new System.Type[0], null);
                }

                IntPtr temp_pIUnknown = ((IntPtr)(((System.Reflection.PropertyInfo)(this.__vstaCacheComponent12)).GetValue(this, invokeAttr)));

                // A zero pointer yields null, the same as in App.
                if ((temp_pIUnknown == IntPtr.Zero))
                {
                    return null; ;
                }

                Zendelor.Import.Interop.Import temp_IUnknownToInstance = ((Zendelor.Import.Interop.Import)(System.Runtime.InteropServices.Marshal.GetObjectForIUnknown(temp_pIUnknown)));

                // Balances the reference delivered with the pointer once the wrapper holds its own
                // reference.
                System.Runtime.InteropServices.Marshal.Release(temp_pIUnknown);


                return new Zendelor.AddIn.Import.Import(temp_IUnknownToInstance);

            }
        }
        /// <summary>
        /// Whether an earlier handler already ran for the current event is reported by the host.
        /// PreviousHandlerResult returns that handler's value, boxed, or whatever the host
        /// supplies.
        /// </summary>
        public bool PreviousHandlerCalled
        {
            get
            {
                object[] invokeAttr = new object[0];
                if ((this.__vstaCachePreviousHandlerCalled13 == null))
                {
                    this.__vstaCachePreviousHandlerCalled13 = remoteType.GetProperty("PreviousHandlerCalled", System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.GetProperty, null, typeof(bool), new System.Type[0], null);
                }
                object temp_prop = (((System.Reflection.PropertyInfo)this.__vstaCachePreviousHandlerCalled13).GetValue(this, invokeAttr));
                return ((bool)(temp_prop));
            }
        }
        public object PreviousHandlerResult
        {
            get
            {
                object[] invokeAttr = new object[0];
                if ((this.__vstaCachePreviousHandlerResult14 == null))
                {
                    this.__vstaCachePreviousHandlerResult14 = remoteType.GetProperty("PreviousHandlerResult", System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.GetProperty, null, typeof(object), new System.Type[0], null);
                }
                return (((System.Reflection.PropertyInfo)this.__vstaCachePreviousHandlerResult14).GetValue(this, invokeAttr));
            }
        }
#if DCONTEXTENGINE // Zendelor.AddIn.ObjectFactory (032) needs 050_DContextEngine
        public Zendelor.AddIn.ObjectFactory ObjectFactory
        {
            get
            {
                object[] invokeAttr = new object[0];
                if ((this.__vstaCacheObjectFactory15 == null))
                {
                    this.__vstaCacheObjectFactory15 = remoteType.GetProperty("ObjectFactory", System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.GetProperty, null, typeof(Zendelor.AddIn.ObjectFactory), new System.Type[0], null);
                }

                // The host returns the factory object itself. It is used as-is and not copied.
                ObjectFactory cachedReturnValue = ((Zendelor.AddIn.ObjectFactory)(((System.Reflection.PropertyInfo)(this.__vstaCacheObjectFactory15)).GetValue(this, invokeAttr)));

                // App is assigned on every read, so each access also builds a new Controller
                // through the App getter. A null App is passed through unchanged.
                cachedReturnValue.App = App;

                return cachedReturnValue;
            }
        }
#endif
        protected virtual void OnStartup()
        {
        }
        protected virtual void InitializeDataBindings()
        {
        }
        protected virtual void FinishInitialization()
        {
        }
        /// <summary>
        /// Overrides should call this base method, or the remote object is never disposed.
        /// </summary>
        protected virtual void OnShutdown()
        {
            // Null check plus reset makes repeated shutdown harmless.
            if ((this.remoteObject != null))
            {
                this.remoteObject.Dispose();
                this.remoteObject = null;
            }
        }
        /// <summary>
        /// Unlike the X4D event handlers, this one has an empty default, so add-ins need not
        /// override it.
        /// </summary>
        public virtual void OnAddInInitialized(Zendelor.AddIn.EAddInStartMode StartMode)
        {
        }
        /// <summary>
        /// Handlers marked with X4DEventAttribute have no usable default. An add-in must override
        /// each one the host will raise.
        /// </summary>
        [Zendelor.AddIn.X4DEventAttribute()]
        public virtual Zendelor.AddIn.Import.BatchList OnGetBatchList()
        {
            throw new System.Exception(errorMessageBaseImplementation);
        }
        [Zendelor.AddIn.X4DEventAttribute()]
        public virtual Zendelor.AddIn.Import.BatchListItem OnGetFirstBatch()
        {
            throw new System.Exception(errorMessageBaseImplementation);
        }
        [Zendelor.AddIn.X4DEventAttribute()]
        public virtual Zendelor.AddIn.Import.EImportScriptResult OnImportBatch(string Id)
        {
            throw new System.Exception(errorMessageBaseImplementation);
        }
        [Zendelor.AddIn.X4DEventAttribute()]
        public virtual Zendelor.AddIn.Import.EImportScriptResult OnDeleteBatch(string Id)
        {
            throw new System.Exception(errorMessageBaseImplementation);
        }
        [Zendelor.AddIn.X4DEventAttribute()]
        public virtual Zendelor.AddIn.Import.EImportScriptResult OnImportError(int ErrNumber, string Id)
        {
            throw new System.Exception(errorMessageBaseImplementation);
        }
        [Zendelor.AddIn.X4DEventAttribute()]
        public virtual Zendelor.AddIn.Import.EImportScriptResult OnInit()
        {
            throw new System.Exception(errorMessageBaseImplementation);
        }
        [Zendelor.AddIn.X4DEventAttribute()]
        public virtual Zendelor.AddIn.Import.EImportScriptResult OnResumeImport()
        {
            throw new System.Exception(errorMessageBaseImplementation);
        }
        [Zendelor.AddIn.X4DEventAttribute()]
        public virtual Zendelor.AddIn.Import.EImportScriptResult OnRollBack()
        {
            throw new System.Exception(errorMessageBaseImplementation);
        }
    }
    #endregion

    #region misc
    /// <summary>
    /// This proxy exposes a host field dictionary by binding each member through reflection on
    /// first use.
    /// </summary>
    public class FieldDictionaryIntPtr : Microsoft.VisualStudio.Tools.Applications.IProxy
    {
        private Microsoft.VisualStudio.Tools.Applications.RemoteObject remoteObject;

        private System.Reflection.MemberInfo __vstaCacheGetEntryType0;
        private System.Reflection.MemberInfo __vstaCacheGetFieldIntPtr1;
        private System.Reflection.MemberInfo __vstaCacheGetFieldArrayIntPtr2;
        private System.Reflection.MemberInfo __vstaCacheContainsKey5;
        private System.Reflection.MemberInfo __vstaCacheContainsValue6;
        private System.Reflection.MemberInfo __vstaCacheItem8;
        private System.Reflection.MemberInfo __vstaCacheCount9;
        private System.Reflection.MemberInfo __vstaCacheKeys10;
        private System.Reflection.MemberInfo __vstaCacheValues11;

        [System.ComponentModel.Browsable(false)]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        public FieldDictionaryIntPtr(global::System.AddIn.Contract.IContract contract, Microsoft.VisualStudio.Tools.Applications.TypeInfrastructureManager typeInfrastructureManager)
        {
            this.remoteObject = null;
            if ((contract == null))
            {
                throw new System.ArgumentNullException("contract");
            }
            if ((typeInfrastructureManager == null))
            {
                throw new System.ArgumentNullException("typeInfrastructureManager");
            }
            System.AddIn.Contract.Automation.IRemoteObjectContract remoteObjectPrimitiveContract = ((System.AddIn.Contract.Automation.IRemoteObjectContract)(contract.QueryContract(typeof(System.AddIn.Contract.Automation.IRemoteObjectContract).AssemblyQualifiedName)));
            this.remoteType = null;
            this.RemoteObject = new Microsoft.VisualStudio.Tools.Applications.RemoteObject(remoteObjectPrimitiveContract, typeInfrastructureManager);
            // RemoteType is fixed here, and every later member lookup uses this type.
            this.RemoteType = this.RemoteObject.GetType();
        }

        [System.ComponentModel.Browsable(false)]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        protected virtual Microsoft.VisualStudio.Tools.Applications.RemoteObject RemoteObject
        {
            get
            {
                return remoteObject;
            }
            set
            {
                remoteObject = value;
            }
        }

        private System.Type remoteType;

        #region start Implement interface Icontract

        System.AddIn.Contract.IContract Microsoft.VisualStudio.Tools.Applications.IProxy.Contract
        {
            get
            {
                return ((Microsoft.VisualStudio.Tools.Applications.IProxy)(this.RemoteObject)).Contract;
            }
        }

        internal System.Type RemoteType
        {
            get
            {
                return this.remoteType;
            }
            set
            {
                if ((this.remoteType == null))
                {
                    this.remoteType = value;
                    // Walks base types until the exact name matches, so lookups bind to the
                    // declared dictionary class.
                    for (; (string.CompareOrdinal(this.remoteType.FullName, "Zendelor.AddIn.FieldDictionaryIntPtr") != 0);)
                    {
                        this.remoteType = this.remoteType.BaseType;
                    }
                }
            }
        }
        #endregion end Implement interface Icontract


        public object this[string Key]
        {
            get
            {
                // The key travels as the single index argument of the remote Item property.
                object[] invokeAttr = new object[1];
                invokeAttr[0] = Key;
                if ((this.__vstaCacheItem8 == null))
                {
                    // The getter and setter share one cache field. Whichever runs first stores the
                    // PropertyInfo, and the other reuses it.
                    this.__vstaCacheItem8 = remoteType.GetProperty("Item", (System.Reflection.BindingFlags.Public | (System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.GetProperty)), null, typeof(object), new System.Type[1] {
                typeof(string)}, null);
                }
                return (((System.Reflection.PropertyInfo)this.__vstaCacheItem8).GetValue(this, invokeAttr));
            }
            set
            {
                object[] invokeAttr = new object[1];
                invokeAttr[0] = Key;

                if ((this.__vstaCacheItem8 == null))
                {
                    // Only reached when the getter has not run yet. Afterwards the cached
                    // PropertyInfo from either path is used for SetValue.
                    this.__vstaCacheItem8 = remoteType.GetProperty("Item", (System.Reflection.BindingFlags.Public | (System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.SetProperty)), null, typeof(object), new System.Type[1] {
                typeof(string)}, null);
                }

                ((System.Reflection.PropertyInfo)(this.__vstaCacheItem8)).SetValue(this, value, invokeAttr);
            }
        }
        public int Count
        {
            get
            {
                object[] invokeAttr = new object[0];
                if ((this.__vstaCacheCount9 == null))
                {
                    this.__vstaCacheCount9 = remoteType.GetProperty("Count", System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.GetProperty, null, typeof(int), new System.Type[0], null);
                }
                // The cast unboxes the result directly, so the remote property must return an int.
                return ((int)(((System.Reflection.PropertyInfo)(this.__vstaCacheCount9)).GetValue(this, invokeAttr)));
            }
        }
        public string[] Keys
        {
            get
            {
                object[] invokeAttr = new object[0];
                if ((this.__vstaCacheKeys10 == null))
                {
                    this.__vstaCacheKeys10 = remoteType.GetProperty("Keys", System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.GetProperty, null, typeof(string[]), new System.Type[0], null);
                }
                return ((string[])(((System.Reflection.PropertyInfo)(this.__vstaCacheKeys10)).GetValue(this, invokeAttr)));
            }
        }
        public object[] Values
        {
            get
            {
                object[] invokeAttr = new object[0];
                if ((this.__vstaCacheValues11 == null))
                {
                    this.__vstaCacheValues11 = remoteType.GetProperty("Values", System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.GetProperty, null, typeof(object[]), new System.Type[0], null);
                }
                return ((object[])(((System.Reflection.PropertyInfo)(this.__vstaCacheValues11)).GetValue(this, invokeAttr)));
            }
        }
        public EFieldEntryType GetEntryType(string Key)
        {
            object[] invokeAttr = new object[1];
            invokeAttr[0] = Key;
            if ((this.__vstaCacheGetEntryType0 == null))
            {
                this.__vstaCacheGetEntryType0 = remoteType.GetMethod("GetEntryType", (System.Reflection.BindingFlags.InvokeMethod | (System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.Instance)), null, new System.Type[1] {
                typeof(string)}, null);
            }
            return ((EFieldEntryType)(((System.Reflection.MethodInfo)(this.__vstaCacheGetEntryType0)).Invoke(this, invokeAttr)));
        }
        public System.IntPtr GetFieldIntPtr(string Key)
        {
            object[] invokeAttr = new object[1];
            invokeAttr[0] = Key;
            if ((this.__vstaCacheGetFieldIntPtr1 == null))
            {
                this.__vstaCacheGetFieldIntPtr1 = remoteType.GetMethod("GetFieldIntPtr", (System.Reflection.BindingFlags.InvokeMethod | (System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.Instance)), null, new System.Type[1] {
                typeof(string)}, null);
            }
            return ((System.IntPtr)(((System.Reflection.MethodInfo)(this.__vstaCacheGetFieldIntPtr1)).Invoke(this, invokeAttr)));
        }
        /// <summary>
        /// Despite the name, the result is an int array and not an IntPtr array. The cast requires
        /// the remote method to return exactly int[].
        /// </summary>
        public int[] GetFieldArrayIntPtr(string Key)
        {
            object[] invokeAttr = new object[1];
            invokeAttr[0] = Key;
            if ((this.__vstaCacheGetFieldArrayIntPtr2 == null))
            {
                this.__vstaCacheGetFieldArrayIntPtr2 = remoteType.GetMethod("GetFieldArrayIntPtr", (System.Reflection.BindingFlags.InvokeMethod | (System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.Instance)), null, new System.Type[1] {
                typeof(string)}, null);
            }
            // The value is cast, not converted, so any other runtime array type fails here.
            return ((int[])(((System.Reflection.MethodInfo)(this.__vstaCacheGetFieldArrayIntPtr2)).Invoke(this, invokeAttr)));
        }
        public bool ContainsKey(string Key)
        {
            object[] invokeAttr = new object[1];
            invokeAttr[0] = Key;
            if ((this.__vstaCacheContainsKey5 == null))
            {
                this.__vstaCacheContainsKey5 = remoteType.GetMethod("ContainsKey", (System.Reflection.BindingFlags.InvokeMethod | (System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.Instance)), null, new System.Type[1] {
                typeof(string)}, null);
            }
            return ((bool)(((System.Reflection.MethodInfo)(this.__vstaCacheContainsKey5)).Invoke(this, invokeAttr)));
        }
        /// <summary>
        /// The lookup binds to the overload taking object, so any value type passed in arrives
        /// boxed.
        /// </summary>
        public bool ContainsValue(object Value)
        {
            object[] invokeAttr = new object[1];
            invokeAttr[0] = Value;
            if ((this.__vstaCacheContainsValue6 == null))
            {
                this.__vstaCacheContainsValue6 = remoteType.GetMethod("ContainsValue", (System.Reflection.BindingFlags.InvokeMethod | (System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.Instance)), null, new System.Type[1] {
                typeof(object)}, null);
            }
            return ((bool)(((System.Reflection.MethodInfo)(this.__vstaCacheContainsValue6)).Invoke(this, invokeAttr)));
        }
    }
    /// <summary>
    /// This proxy exposes the host constraint list by index, by name and by existence check.
    /// </summary>
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
    [System.ComponentModel.Browsable(false)]
    public class IConstraintInfoListClass : Microsoft.VisualStudio.Tools.Applications.IProxy, Zendelor.AddIn.AddInManager.IConstraintInfoList
    {

        private Microsoft.VisualStudio.Tools.Applications.RemoteObject remoteObject;

        private System.Reflection.MemberInfo __vstaCacheExists0;
        private System.Reflection.MemberInfo __vstaCacheItem1;
        private System.Reflection.MemberInfo __vstaCacheItem2;

        #region start Implement interface Icontract

        System.AddIn.Contract.IContract Microsoft.VisualStudio.Tools.Applications.IProxy.Contract
        {
            get
            {
                return ((Microsoft.VisualStudio.Tools.Applications.IProxy)(this.RemoteObject)).Contract;
            }
        }

        internal System.Type RemoteType
        {
            get
            {
                return this.remoteType;
            }
            set
            {
                if ((this.remoteType == null))
                {
                    this.remoteType = value;
                    // If the runtime type is not the interface itself, the interface is looked up
                    // by this name on it. The value of that lookup becomes the type for all member
                    // bindings.
                    if ((string.CompareOrdinal(remoteType.FullName, "Zendelor.AddIn.AddInManager.IConstraintInfoList") != 0))
                    {
                        this.remoteType = remoteType.GetInterface("Zendelor.AddIn.AddInManager.IConstraintInfoList");
                    }
                }
            }
        }
        #endregion end Implement interface Icontract


        [System.ComponentModel.Browsable(false)]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        public IConstraintInfoListClass(global::System.AddIn.Contract.IContract contract, Microsoft.VisualStudio.Tools.Applications.TypeInfrastructureManager typeInfrastructureManager)
        {
            this.remoteObject = null;
            if ((contract == null))
            {
                throw new System.ArgumentNullException("contract");
            }
            if ((typeInfrastructureManager == null))
            {
                throw new System.ArgumentNullException("typeInfrastructureManager");
            }
            System.AddIn.Contract.Automation.IRemoteObjectContract remoteObjectPrimitiveContract = ((System.AddIn.Contract.Automation.IRemoteObjectContract)(contract.QueryContract(typeof(System.AddIn.Contract.Automation.IRemoteObjectContract).AssemblyQualifiedName)));
            this.remoteType = null;
            this.RemoteObject = new Microsoft.VisualStudio.Tools.Applications.RemoteObject(remoteObjectPrimitiveContract, typeInfrastructureManager);
            this.RemoteType = this.RemoteObject.GetType();
        }

        [System.ComponentModel.Browsable(false)]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        protected virtual Microsoft.VisualStudio.Tools.Applications.RemoteObject RemoteObject
        {
            get
            {
                return remoteObject;
            }
            set
            {
                remoteObject = value;
            }
        }
        private System.Type remoteType;

        /// <summary>
        /// The int and string indexers each cache their own PropertyInfo, because they bind to
        /// different Item overloads.
        /// </summary>
        public Zendelor.AddIn.AddInManager.ConstraintInfo this[int index]
        {
            get
            {
                object[] invokeAttr = new object[1];
                invokeAttr[0] = index;
                if ((this.__vstaCacheItem1 == null))
                {
                    this.__vstaCacheItem1 = remoteType.GetProperty("Item", (System.Reflection.BindingFlags.Public | (System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.GetProperty)), null, typeof(Zendelor.AddIn.AddInManager.ConstraintInfo), new System.Type[1] {
                typeof(int)}, null);
                }
                return ((Zendelor.AddIn.AddInManager.ConstraintInfo)(((System.Reflection.PropertyInfo)(this.__vstaCacheItem1)).GetValue(this, invokeAttr)));
            }
        }
        public Zendelor.AddIn.AddInManager.ConstraintInfo this[string index]
        {
            get
            {
                object[] invokeAttr = new object[1];
                invokeAttr[0] = index;
                if ((this.__vstaCacheItem2 == null))
                {
                    this.__vstaCacheItem2 = remoteType.GetProperty("Item", (System.Reflection.BindingFlags.Public | (System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.GetProperty)), null, typeof(Zendelor.AddIn.AddInManager.ConstraintInfo), new System.Type[1] {
                typeof(string)}, null);
                }
                return ((Zendelor.AddIn.AddInManager.ConstraintInfo)(((System.Reflection.PropertyInfo)(this.__vstaCacheItem2)).GetValue(this, invokeAttr)));
            }
        }
        /// <summary>
        /// ConstraintName is passed as given. How names are matched is decided by the remote
        /// implementation.
        /// </summary>
        public bool Exists(string ConstraintName)
        {
            object[] invokeAttr = new object[1];
            invokeAttr[0] = ConstraintName;
            if ((this.__vstaCacheExists0 == null))
            {
                this.__vstaCacheExists0 = remoteType.GetMethod("Exists", (System.Reflection.BindingFlags.InvokeMethod | (System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.Instance)), null, new System.Type[1] {
                typeof(string)}, null);
            }
            return ((bool)(((System.Reflection.MethodInfo)(this.__vstaCacheExists0)).Invoke(this, invokeAttr)));
        }
    }


    #endregion
}
