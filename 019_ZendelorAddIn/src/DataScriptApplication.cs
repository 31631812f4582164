using System;
using System.Reflection;
using System.Runtime.InteropServices;

using System.AddIn.Contract;
using System.AddIn.Contract.Automation;
using Microsoft.VisualStudio.Tools.Applications;
using Microsoft.VisualStudio.Tools.Applications.Contract;
using Microsoft.VisualStudio.Tools.Applications.ProxyServices;
using Microsoft.VisualStudio.Tools.Applications.ProxyServices.Helper;

namespace Zendelor.AddIn
{
    /// <summary>
    /// Proxy to the host-side DataScriptApplication: every script-facing member forwards by
    /// reflection through remoteType to the host object.
    /// </summary>
    public class DataScriptApplication : IEntryPointContract, global::System.AddIn.Contract.IContract, global::Microsoft.VisualStudio.Tools.Applications.IProxy
    {
        private global::Microsoft.VisualStudio.Tools.Applications.RemoteObject remoteObject;
        private Type remoteType;

        internal Type RemoteType
        {
            get { return remoteType; }
            set
            {
                // Set once only; later assignments are ignored, which is why both constructors
                // clear remoteType before assigning.
                if (remoteType == null)
                {
                    remoteType = value;
                    // Walks up from the runtime type to the exact host type so reflection lookups
                    // bind to its members, not a subclass's. If no base has this full name,
                    // BaseType reaches null and the next FullName read throws.
                    while (string.CompareOrdinal(remoteType.FullName, "Zendelor.AddIn.DataScriptApplication") != 0)
                        remoteType = remoteType.BaseType;
                }
            }
        }
        /// <summary>
        /// Field initialiser runs before either constructor body, so the protected constructor's
        /// CacheProxy uses this shared map, not a parameter.
        /// </summary>
        TypeInfrastructureManager typeInfrastructureManager = CDVSTAHostItemsInitializer.GetMap();

        #region Constructors

        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Never),
         global::System.ComponentModel.BrowsableAttribute(false)]
        public DataScriptApplication(global::System.AddIn.Contract.IContract contract, global::Microsoft.VisualStudio.Tools.Applications.TypeInfrastructureManager typeInfrastructureManager)
        {
            // Cleared before the null checks, so a thrown ArgumentNullException leaves no half-set
            // remote object.
            this.remoteObject = null;
            if (null == contract)
                throw new global::System.ArgumentNullException("contract");
            if (null == typeInfrastructureManager)
                throw new global::System.ArgumentNullException("typeInfrastructureManager");
            // The host contract must support IRemoteObjectContract; the explicit cast throws if
            // QueryContract returns something else.
            global::System.AddIn.Contract.Automation.IRemoteObjectContract remoteObjectContract = (global::System.AddIn.Contract.Automation.IRemoteObjectContract)contract.QueryContract(typeof(global::System.AddIn.Contract.Automation.IRemoteObjectContract).AssemblyQualifiedName);
            remoteType = null;
            this.RemoteObject = new global::Microsoft.VisualStudio.Tools.Applications.RemoteObject(remoteObjectContract, typeInfrastructureManager);
            RemoteType = RemoteObject.GetType();
        }

        /// <summary>
        /// This constructor lets us create a proxy for the contained class.  The cookie is used to match up the 
        /// particular host object.
        /// 
        /// The object that is passed in via the initArgs is the host context object.  This is used in building up a 
        /// link back to the host appdomain where the host object is held.
        /// 
        /// Upon construction we also lock in the host context object and host item provider objects for the duration
        /// of the object lifecycle.
        /// 
        /// This constructor is marked protected so that it can be used in subclasses to tailor the construction
        /// of the current object.
        /// </summary>
        /// <param name="initArgs"></param>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Never),
         global::System.ComponentModel.BrowsableAttribute(false)]
        protected DataScriptApplication(global::System.AddIn.Contract.Collections.IRemoteArgumentArrayContract initArgs)
        {
            // Slot 0 of initArgs must hold the host context; any other contract type fails the
            // cast.
            global::System.AddIn.Contract.IServiceProviderContract hostContext = (global::System.AddIn.Contract.IServiceProviderContract)initArgs.GetItem(0).ContractValue;
            global::Microsoft.VisualStudio.Tools.Applications.Contract.IHostItemProviderContract itemProvider = (global::Microsoft.VisualStudio.Tools.Applications.Contract.IHostItemProviderContract)hostContext.QueryService(null, typeof(global::Microsoft.VisualStudio.Tools.Applications.Contract.IHostItemProviderContract).AssemblyQualifiedName);
            // The cookie picks which host object of this type is returned; subclasses override
            // PrimaryCookie to bind to their own instance.
            global::System.AddIn.Contract.Automation.IRemoteObjectContract remoteObjectContract = (global::System.AddIn.Contract.Automation.IRemoteObjectContract)itemProvider.GetHostObject("Zendelor.AddIn.DataScriptApplication", this.PrimaryCookie).QueryContract(typeof(global::System.AddIn.Contract.Automation.IRemoteObjectContract).AssemblyQualifiedName);
            remoteType = null;
            this.RemoteObject = new global::Microsoft.VisualStudio.Tools.Applications.RemoteObject(remoteObjectContract, typeInfrastructureManager);
            RemoteType = RemoteObject.GetType();
            // Locks keep the item provider and host context alive across the app domain boundary
            // until OnShutdown releases them.
            this.itemProviderLock = new global::Microsoft.VisualStudio.Tools.Applications.ContractLock<global::Microsoft.VisualStudio.Tools.Applications.Contract.IHostItemProviderContract>(itemProvider);
            this.hostContextLock = new global::Microsoft.VisualStudio.Tools.Applications.ContractLock<global::System.AddIn.Contract.IServiceProviderContract>(hostContext);
            // Registers this proxy for the remote contract so the infrastructure hands back this
            // instance rather than building a new one.
            typeInfrastructureManager.CacheProxy(this, remoteObjectContract, typeof(Zendelor.AddIn.DataScriptApplication), true);
        }
        #endregion

        #region Properties

        /// <summary>
        /// Since we are dealing with a compiled class in the runtime, we need to be able to create new cookies for 
        /// each instance of this class.
        /// </summary>
        protected virtual String PrimaryCookie
        {
            // Base class uses the empty cookie; subclasses supply their own.
            get { return ""; }
        }

        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Never),
         global::System.ComponentModel.BrowsableAttribute(false)]
        protected virtual global::Microsoft.VisualStudio.Tools.Applications.RemoteObject RemoteObject
        {
            get { return remoteObject; }
            set { remoteObject = value; }
        }

        /// <summary>
        /// Each __vstaCache field holds the member looked up on first use, so reflection binding
        /// happens once per instance.
        /// </summary>
        MemberInfo __vstaCacheApp7;
        /// <summary>
        /// Handle to the application interface
        /// </summary>
        public global::Zendelor.AddIn.DCore.Controller App
        {
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoOptimization)]
            get
            {
                object[] __args_local = new object[0];
                // Binds the non-public AppIntPtr property returning IntPtr.
                if (((MemberInfo)(object)__vstaCacheApp7 == null)) { __vstaCacheApp7 = (MemberInfo)(object)this.remoteType.GetProperty("AppIntPtr", (System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.GetProperty | System.Reflection.BindingFlags.Instance), null, typeof(System.IntPtr), new Type[0], null); }
                global::System.IntPtr __intptr_local = (global::System.IntPtr)((((PropertyInfo)(object)__vstaCacheApp7).GetValue(this, __args_local)));
                // A zero pointer means no application is available; callers must handle null.
                if (__intptr_local == IntPtr.Zero)
                {
                    return null;
                }
                // GetObjectForIUnknown adds its own reference to the COM object, so the pointer's
                // reference is released next to keep the count balanced.
                global::Zendelor.DCore.Interop.Controller obj = (global::Zendelor.DCore.Interop.Controller)System.Runtime.InteropServices.Marshal.GetObjectForIUnknown(__intptr_local);
                System.Runtime.InteropServices.Marshal.Release(__intptr_local);
                // Each call builds a new wrapper around the COM object.
                return new global::Zendelor.AddIn.DCore.Controller(obj);
            }
        }
        MemberInfo __vstaCachePreviousHandlerCalled8;
        /// <summary>
        /// Lets us know if the previous handler used this result (i.e. did we even need to do anything)
        /// </summary>
        public bool PreviousHandlerCalled
        {
            get
            {
                object[] __args_local = new object[0];
                // Lookup requires the host property to be public, instance and exactly bool; a
                // mismatch leaves the cache null and the GetValue call throws.
                if (((MemberInfo)(object)__vstaCachePreviousHandlerCalled8 == null)) { __vstaCachePreviousHandlerCalled8 = (MemberInfo)(object)this.remoteType.GetProperty("PreviousHandlerCalled", (System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.GetProperty), null, typeof(bool), new Type[0], null); }
                return (bool)((((PropertyInfo)(object)__vstaCachePreviousHandlerCalled8).GetValue(this, __args_local)));
            }
        }

        MemberInfo __vstaCachePreviousHandlerResult9;
        /// <summary>
        /// If we decide to use the PreviousHandlerResult then what is that result
        /// </summary>
        public object PreviousHandlerResult
        {
            get
            {
                object[] __args_local = new object[0];
                // Declared type must be object exactly for the lookup to bind.
                if (((MemberInfo)(object)__vstaCachePreviousHandlerResult9 == null)) { __vstaCachePreviousHandlerResult9 = (MemberInfo)(object)this.remoteType.GetProperty("PreviousHandlerResult", (System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.GetProperty), null, typeof(object), new Type[0], null); }
                return (((PropertyInfo)(object)__vstaCachePreviousHandlerResult9).GetValue(this, __args_local));
            }
        }

        MemberInfo __vstaCacheObjectFactory10;
        /// <summary>
        /// Access point to the components that make up Zendelor
        /// </summary>
#if DCONTEXTENGINE // Zendelor.AddIn.ObjectFactory (032) needs 050_DContextEngine
        public global::Zendelor.AddIn.ObjectFactory ObjectFactory
        {
            get
            {
                object[] __args_local = new object[0];
                if (((MemberInfo)(object)__vstaCacheObjectFactory10 == null)) { __vstaCacheObjectFactory10 = (MemberInfo)(object)this.remoteType.GetProperty("ObjectFactory", (System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.GetProperty), null, typeof(global::Zendelor.AddIn.ObjectFactory), new Type[0], null); }
                global::Zendelor.AddIn.ObjectFactory __ret_local = (global::Zendelor.AddIn.ObjectFactory)((((PropertyInfo)(object)__vstaCacheObjectFactory10).GetValue(this, __args_local)));
                // The factory comes back without the application handle, so it is filled in on
                // every read; this also runs App's COM round trip each time.
                __ret_local.App = App; // need to set the SCrypt App
                return __ret_local;
            }
        }
#endif

        #endregion

        #region Methods

        /// <summary>
        /// Called after the application is started up.
        /// Add initialization code here.
        /// </summary>
        virtual protected void OnStartup()
        {
            //This method needs to exist, even if it does nothing.
        }

        /// <summary>
        /// This method is called to create the databindings specifed in the form.
        /// </summary>
        virtual protected void InitializeDataBindings()
        {
            //This method needs to exist, even if it does nothing.
        }

        /// <summary>
        /// This method is called after all other initialization (i.e.  InitializeDataBindings) is completed
        /// </summary>
        virtual protected void FinishInitialization()
        {
            // This method needs to exist, even if it does nothing.
        }

        /// <summary>
        /// Called when the application is about to shut down.
        /// Add clean-up code here.
        /// </summary>
        virtual protected void OnShutdown()
        {
            // Dispose once and clear, so repeated shutdown calls do nothing further.
            if (remoteObject != null)
            {
                remoteObject.Dispose();
                remoteObject = null;
            }
        }

        MemberInfo __vstaCacheAddConstraintEntry3;
        /// <summary>
        /// Add a new entry into the constraint table.  This is based on the Constraint tables only and
        /// will not be applied prior to using the constraint.
        /// </summary>
        /// <param name="HandlerType">Type of handler (DataDefiniton, Data, SQLData, Runtime)</param>
        /// <param name="DocumentName">Name of the document to apply to</param>
        /// <param name="ConstraintName">Name of the constraint in the constraint table</param>
        /// <param name="MethodName">Name of the method to call on this object instance</param>
        /// <param name="ConstraintType">Type of the constraint</param>
        /// <param name="Priority">Priority of the constraint (not unique)</param>
        /// <returns>Returns ConstraintInfo to hold onto to be used in AddFieldToConstraint</returns>		
        public global::Zendelor.AddIn.AddInManager.ConstraintInfo AddConstraintEntry(global::Zendelor.AddIn.EDataHandlerType HandlerType, String DocumentName, String ConstraintName, String MethodName, global::Zendelor.AddIn.EConstraintType ConstraintType, Int32 Priority)
        {
            // Argument order must match the Type array passed to GetMethod below.
            object[] __args_local = new object[6];
            __args_local[0] = HandlerType;
            __args_local[1] = DocumentName;
            __args_local[2] = ConstraintName;
            __args_local[3] = MethodName;
            __args_local[4] = ConstraintType;
            __args_local[5] = Priority;
            if (((MemberInfo)(object)__vstaCacheAddConstraintEntry3 == null)) { __vstaCacheAddConstraintEntry3 = (MemberInfo)(object)this.remoteType.GetMethod("AddConstraintEntry", (System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.InvokeMethod), null, new Type[] {
                        typeof(global::Zendelor.AddIn.EDataHandlerType), 
                        typeof(String), 
                        typeof(String), 
                        typeof(String), 
                        typeof(global::Zendelor.AddIn.EConstraintType), 
                        typeof(Int32)}, null); }
            // The returned ConstraintInfo is the handle AddFieldToConstraint expects; it is passed
            // back to the host unchanged.
            global::Zendelor.AddIn.AddInManager.ConstraintInfo __ret_local = (global::Zendelor.AddIn.AddInManager.ConstraintInfo)((((MethodInfo)(object)__vstaCacheAddConstraintEntry3).Invoke(this, __args_local)));
            return __ret_local;
        }

        MemberInfo __vstaCacheAddConstraintNoExecutionEntry4;
        /// <summary>
        /// Add an entry into the constraint tables but with no execution.  Use this routine when you are using 
        /// the SequentialValidation handler and its priorities, and you do not really know the execution priorities.
        /// </summary>
        /// <param name="HandlerType">Type of handler (DataDefiniton, Data, SQLData, Runtime)</param>
        /// <param name="DocumentName">Name of the document to apply to</param>
        /// <param name="ConstraintName">Name of the constraint in the constraint table</param>
        public void AddConstraintNoExecutionEntry(global::Zendelor.AddIn.EDataHandlerType HandlerType, String DocumentName, String ConstraintName)
        {
            object[] __args_local = new object[3];
            __args_local[0] = HandlerType;
            __args_local[1] = DocumentName;
            __args_local[2] = ConstraintName;
            // Overload is chosen by exact parameter types, so changing a signature here without
            // matching the host breaks the lookup.
            if (((MemberInfo)(object)__vstaCacheAddConstraintNoExecutionEntry4 == null)) { __vstaCacheAddConstraintNoExecutionEntry4 = (MemberInfo)(object)this.remoteType.GetMethod("AddConstraintNoExecutionEntry", (System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.InvokeMethod), null, new Type[] {
                        typeof(global::Zendelor.AddIn.EDataHandlerType), 
                        typeof(String), 
                        typeof(String)}, null); }
            ((MethodInfo)(object)__vstaCacheAddConstraintNoExecutionEntry4).Invoke(this, __args_local);
        }

        MemberInfo __vstaCacheAddFieldToConstraint5;
        /// <summary>
        /// Adds a field into the constraint table.  These fields will all be filled prior to the execution
        /// of the constraint if the CheckRequired field is set to true.
        /// </summary>
        /// <param name="cInfo">ConstraintInfo object from the AddConstraintEntry method</param>
        /// <param name="Name">Name of the field to add</param>
        /// <param name="MustBeValid">True if the field must be valid, false otherwise</param>
        /// <param name="InOnly">True if this is only the input field (if true, this field will not be saved)</param>
        /// <returns>Entry just added</returns>		
        public global::Zendelor.AddIn.AddInManager.FieldInfo AddFieldToConstraint(global::Zendelor.AddIn.AddInManager.ConstraintInfo cInfo, String Name, Boolean MustBeValid, Boolean InOnly)
        {
            object[] __args_local = new object[4];
            __args_local[0] = cInfo;
            __args_local[1] = Name;
            __args_local[2] = MustBeValid;
            __args_local[3] = InOnly;
            // Binding is by name and these four exact types; the cInfo passed should be one
            // returned by AddConstraintEntry.
            if (((MemberInfo)(object)__vstaCacheAddFieldToConstraint5 == null)) { __vstaCacheAddFieldToConstraint5 = (MemberInfo)(object)(this.remoteType.GetMethod("AddFieldToConstraint", (System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.InvokeMethod), null, new Type[] {
                        typeof(global::Zendelor.AddIn.AddInManager.ConstraintInfo), 
                        typeof(String), 
                        typeof(Boolean), 
                        typeof(Boolean)}, null)); }
            global::Zendelor.AddIn.AddInManager.FieldInfo __ret_local = (global::Zendelor.AddIn.AddInManager.FieldInfo)((((MethodInfo)(object)__vstaCacheAddFieldToConstraint5).Invoke(this, __args_local)));
            return __ret_local;
        }

        MemberInfo __vstaCacheSeal6;
        /// <summary>
        /// Call this method after the initial adding of all constraint hooks so that no new constraint hooks are added later.
        ///
        /// This method can be called multiple times per document without error.
        ///
        /// Also, any attempt to add a constraint will fail if Seal has already been called.
        ///
        /// </summary>		
        public void Seal()
        {
            object[] __args_local = new object[0];
            // Seal takes no arguments, hence the empty Type array.
            if (((MemberInfo)(object)__vstaCacheSeal6 == null)) { __vstaCacheSeal6 = (MemberInfo)(object)this.remoteType.GetMethod("Seal", (System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.InvokeMethod), null, new Type[0], null); }
            ((MethodInfo)(object)__vstaCacheSeal6).Invoke(this, __args_local);
        }
        #endregion Methods

        /// <summary>
        /// The explicit IEntryPointContract members route host lifecycle calls to the virtual hooks
        /// subclasses override.
        /// </summary>
        void IEntryPointContract.FinishInitialization()
        {
            this.FinishInitialization();
        }

        global::System.AddIn.Contract.Automation.IRemoteObjectContract IEntryPointContract.GetEntryPointObject()
        {
            // Uses the runtime type, so members declared in a script subclass are visible to the
            // host.
            return new RemoteObjectAdapter(this.GetType(), this, typeInfrastructureManager);
        }

        void IEntryPointContract.Initialize()
        {
            this.OnStartup();
        }

        void IEntryPointContract.InitializeDataBindings()
        {
            this.InitializeDataBindings();
        }
        void IEntryPointContract.OnShutdown()
        {
            // Subclass shutdown errors are traced and rethrown, but the finally still releases
            // both contract locks.
            try
            {
                this.OnShutdown();
            }
            catch
            {
                _t.safeTrace("DataScriptApplication::IEntryPointContract.OnShutdown", "exception");
                throw;
            }
            finally
            {
                // Host context lock released before the item provider lock; each is nulled so a
                // second shutdown skips it.
                if (this.hostContextLock != null)
                {
                    this.hostContextLock.Dispose();
                    this.hostContextLock = null;
                }

                if (this.itemProviderLock != null)
                {
                    this.itemProviderLock.Dispose();
                    this.itemProviderLock = null;
                }
            }
        }

        /// <summary>
        /// IContract members throw when called; lifetime and identity go through the wrapped remote
        /// object's contract instead.
        /// </summary>
        int global::System.AddIn.Contract.IContract.AcquireLifetimeToken()
        {
            throw new global::System.Exception("The method or operation is not implemented.");
        }

        int global::System.AddIn.Contract.IContract.GetRemoteHashCode()
        {
            throw new global::System.Exception("The method or operation is not implemented.");
        }

        global::System.AddIn.Contract.IContract global::System.AddIn.Contract.IContract.QueryContract(string contractIdentifier)
        {
            throw new global::System.Exception("The method or operation is not implemented.");
        }

        bool global::System.AddIn.Contract.IContract.RemoteEquals(global::System.AddIn.Contract.IContract contract)
        {
            throw new global::System.Exception("The method or operation is not implemented.");
        }

        string global::System.AddIn.Contract.IContract.RemoteToString()
        {
            throw new global::System.Exception("The method or operation is not implemented.");
        }

        void global::System.AddIn.Contract.IContract.RevokeLifetimeToken(int token)
        {
            throw new global::System.Exception("The method or operation is not implemented.");
        }

        private MemberInfo __vstaCacheOnAddInInitialized0;
        public virtual void OnAddInInitialized(Zendelor.AddIn.EAddInStartMode StartMode) { }

        /// <summary>
        /// Hands out the contract of the wrapped remote object rather than this object.
        /// </summary>
        global::System.AddIn.Contract.IContract global::Microsoft.VisualStudio.Tools.Applications.IProxy.Contract
        {
            get
            {
                return ((global::Microsoft.VisualStudio.Tools.Applications.IProxy)this.RemoteObject).Contract;
            }
        }

        private ContractLock<global::System.AddIn.Contract.IServiceProviderContract> hostContextLock;
        private ContractLock<global::Microsoft.VisualStudio.Tools.Applications.Contract.IHostItemProviderContract> itemProviderLock;
    }
}
