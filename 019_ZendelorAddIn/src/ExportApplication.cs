using System;
using System.ComponentModel;
using System.Reflection;
using Microsoft.VisualStudio.Tools.Applications.Proxy;
using System.Runtime.InteropServices;
using Microsoft.VisualStudio.Tools.Applications;
using System.Resources;
using System.AddIn.Contract;
using Microsoft.VisualStudio.Tools.Applications.Contract;
using Microsoft.VisualStudio.Tools.Applications.ProxyServices.Helper;

namespace Zendelor.AddIn
{
	public class ExportApplication : Microsoft.VisualStudio.Tools.Applications.Contract.IEntryPointContract, System.AddIn.Contract.IContract, Microsoft.VisualStudio.Tools.Applications.IProxy
	{
		private const string errorMessageBaseImplementation = "Error: Don't call the base implementation of this method.";
		RemoteObject remoteObject = null;
		Type remoteType = null;
		System.Reflection.MemberInfo __vstaCacheOnAddInInitialized0 = null;
		System.Reflection.MemberInfo __vstaCacheOnInitClient1 = null;
		System.Reflection.MemberInfo __vstaCacheOnExportError2 = null;
		System.Reflection.MemberInfo __vstaCacheOnRollBack3 = null;
		System.Reflection.MemberInfo __vstaCacheOnResumeExport4 = null;
		System.Reflection.MemberInfo __vstaCacheOnExportBatch5 = null;
		System.Reflection.MemberInfo __vstaCacheOnFindAcceptedBatches6 = null;
		System.Reflection.MemberInfo __vstaCacheOnCleanUp7 = null;
		System.Reflection.MemberInfo __vstaCacheOnBatchFinished8 = null;

		System.Reflection.MemberInfo __vstaCacheApp11 = null;
		System.Reflection.MemberInfo __vstaCacheComponent12 = null;
		System.Reflection.MemberInfo __vstaCachePreviousHandlerCalled13 = null;
		System.Reflection.MemberInfo __vstaCachePreviousHandlerResult14 = null;
		System.Reflection.MemberInfo __vstaCacheObjectFactory15 = null;

		private ContractLock<IServiceProviderContract> hostContextLock = null;
		private ContractLock<IHostItemProviderContract> itemProviderLock = null;

		private TypeInfrastructureManager typeInfrastructureManager = CDVSTAHostItemsInitializer.GetMap();
		/// <summary>
		/// Each call returns a new, independent list.
		/// </summary>
		public Zendelor.AddIn.Export.ExportFilterSignalList CreateExportFilterSignalList()
		{
			return new Zendelor.AddIn.Export.ExportFilterSignalList();
		}

		public Zendelor.AddIn.Export.ExportFilterList CreateExportFilterList()
		{
			return new Zendelor.AddIn.Export.ExportFilterList();
		}

		void Microsoft.VisualStudio.Tools.Applications.Contract.IEntryPointContract.FinishInitialization()
		{
			FinishInitialization();
		}

		System.AddIn.Contract.Automation.IRemoteObjectContract Microsoft.VisualStudio.Tools.Applications.Contract.IEntryPointContract.GetEntryPointObject()
		{
			// Exposes the runtime type, which may be the derived script class, through the type
			// infrastructure map built at field initialization.
			return new RemoteObjectAdapter(this.GetType(), this, typeInfrastructureManager);
		}

		void Microsoft.VisualStudio.Tools.Applications.Contract.IEntryPointContract.Initialize()
		{
			OnStartup();
		}

		void Microsoft.VisualStudio.Tools.Applications.Contract.IEntryPointContract.InitializeDataBindings()
		{
			InitializeDataBindings();
		}

		void Microsoft.VisualStudio.Tools.Applications.Contract.IEntryPointContract.OnShutdown()
		{
			// The catch rethrows unchanged, so an override that throws still propagates to the
			// host. The finally block releases both locks whether or not the override succeeds,
			// and setting them to null makes a repeated shutdown a no-op.
			try
			{
				OnShutdown();
			}
			catch
			{
				throw;
			}
			finally
			{
				if (hostContextLock != null)
				{
					hostContextLock.Dispose();
					hostContextLock = null;
				}
				if (itemProviderLock != null)
				{
					itemProviderLock.Dispose();
					itemProviderLock = null;
				}
			}
		}

		/// <summary>
		/// Only the entry-point contract is served directly. Every IContract member here always
		/// throws.
		/// </summary>
		int global::System.AddIn.Contract.IContract.AcquireLifetimeToken()
		{
			throw new System.Exception("The method or operation is not implemented."); 
		}

		int global::System.AddIn.Contract.IContract.GetRemoteHashCode()
		{
			throw new System.Exception("The method or operation is not implemented."); 
		}

		IContract global::System.AddIn.Contract.IContract.QueryContract(string contractIdentifier)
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

		internal Type RemoteType
		{
			get
			{
				return remoteType; 
			}
			set
			{
				// Set-once rule: both constructors clear remoteType just before assigning
				// RemoteType, because otherwise this guard would keep a stale type.
				if (remoteType == null)
				{
					remoteType = value;
					// The walk stops at the first type whose full name is exactly
					// "Zendelor.AddIn.ExportApplication", so reflection lookups later resolve
					// against this class's members rather than a derived script class. If no base
					// type matches, BaseType eventually becomes null and the loop throws a
					// NullReferenceException. The setter only takes effect while remoteType is
					// null, so later assignments are ignored.
					while (string.CompareOrdinal(remoteType.FullName, "Zendelor.AddIn.ExportApplication") != 0)
						remoteType = remoteType.BaseType;
				}
			}
		}

		System.AddIn.Contract.IContract Microsoft.VisualStudio.Tools.Applications.IProxy.Contract
		{
			get
			{
				return ((IProxy)this.RemoteObject).Contract; 
			}
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		public ExportApplication(System.AddIn.Contract.IContract contract, TypeInfrastructureManager typeInfrastructureManager)
		{
			this.remoteObject = null;
			if (contract == null)
				throw new ArgumentNullException("contract");
			if (typeInfrastructureManager == null)
				throw new ArgumentNullException("typeInfrastructureManager"); 
			System.AddIn.Contract.Automation.IRemoteObjectContract local_remoteObjectContract = (System.AddIn.Contract.Automation.IRemoteObjectContract)contract.QueryContract(typeof(System.AddIn.Contract.Automation.IRemoteObjectContract).AssemblyQualifiedName);
			this.remoteType = null;
			this.RemoteObject = new RemoteObject(local_remoteObjectContract, typeInfrastructureManager);
			this.RemoteType = this.RemoteObject.GetType();
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		protected ExportApplication(System.AddIn.Contract.Collections.IRemoteArgumentArrayContract initArgs)
		{
			// Argument 0 of initArgs must be the host's service provider contract; any other
			// layout fails the cast.
			IServiceProviderContract context = (IServiceProviderContract)initArgs.GetItem(0).ContractValue;
			IHostItemProviderContract HIPContract = (IHostItemProviderContract)context.QueryService(null, typeof(IHostItemProviderContract).AssemblyQualifiedName);
			// The host object is requested by this class's full name together with PrimaryCookie,
			// so a derived class can select a different host item by overriding the cookie.
			System.AddIn.Contract.Automation.IRemoteObjectContract local_remoteObjectContract = (System.AddIn.Contract.Automation.IRemoteObjectContract)HIPContract.GetHostObject("Zendelor.AddIn.ExportApplication", PrimaryCookie).QueryContract(typeof(System.AddIn.Contract.Automation.IRemoteObjectContract).AssemblyQualifiedName);
			this.remoteType = null;
			this.RemoteObject = new RemoteObject(local_remoteObjectContract, typeInfrastructureManager);
			this.RemoteType = this.RemoteObject.GetType();
			// The locks keep the host contracts alive for the add-in's lifetime. They are released
			// only in the OnShutdown path of IEntryPointContract.
			this.itemProviderLock = new ContractLock<IHostItemProviderContract>(HIPContract);
			this.hostContextLock = new ContractLock<IServiceProviderContract>(context);
			// The final true argument is passed through to CacheProxy unchanged. This registration
			// happens only on the host-started path, not in the public constructor.
			typeInfrastructureManager.CacheProxy(this, local_remoteObjectContract, typeof(ExportApplication), true);
		}

		/// <summary>
		/// Defaults to an empty cookie; overriding it changes which host object the protected
		/// constructor binds to.
		/// </summary>
		protected virtual string PrimaryCookie
		{
			 get {
				return "";
			}
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		protected virtual Microsoft.VisualStudio.Tools.Applications.RemoteObject RemoteObject
		{
			get
			{
				return this.remoteObject; 
			}
			set
			{
				this.remoteObject = value; 
			}
		}



		public Zendelor.AddIn.DCore.Controller App 
		{
			// NoOptimization is applied only to the App and Component getters, which handle raw
			// COM pointers.
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoOptimization)]
			get
			{
				object[] args_3 = new object[0];
				if (__vstaCacheApp11 == null)
				{
					// The member is looked up once and cached. Binding is to the non-public IntPtr
					// property on remoteType, so that property's name and return type must stay
					// exactly as written here.
					__vstaCacheApp11 = remoteType.GetProperty("AppIntPtr", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.GetProperty, null, typeof(IntPtr), new Type[0], null);
				}
				IntPtr retVal_3 = ((IntPtr)((System.Reflection.PropertyInfo)__vstaCacheApp11).GetValue(this, args_3));
				// A zero pointer means no controller is available, so the property returns null
				// instead of building a wrapper around nothing.
				if (retVal_3 == IntPtr.Zero)
					return null;
				Zendelor.DCore.Interop.Controller idp_retVal_3 = (Zendelor.DCore.Interop.Controller)Marshal.GetObjectForIUnknown(retVal_3);
				// GetObjectForIUnknown holds its own reference to the COM object, so the reference
				// carried by the returned pointer is released here. Dropping this call would leak
				// one COM reference on every read of App.
				Marshal.Release(retVal_3);
				return  new Zendelor.AddIn.DCore.Controller(idp_retVal_3);
			}
			
		}


		public Zendelor.AddIn.Export.Export Component 
		{
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoOptimization)]
			get
			{
				object[] args_4 = new object[0];
				if (__vstaCacheComponent12 == null)
				{
					__vstaCacheComponent12 = remoteType.GetProperty("ComponentIntPtr", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.GetProperty, null, typeof(IntPtr), new Type[0], null);
				}
				IntPtr retVal_4 = ((IntPtr)((System.Reflection.PropertyInfo)__vstaCacheComponent12).GetValue(this, args_4));
				if (retVal_4 == IntPtr.Zero)
					return null;
				Zendelor.Export.Interop.Export idp_retVal_4 = (Zendelor.Export.Interop.Export)Marshal.GetObjectForIUnknown(retVal_4);
				// Same reference balance as in App: the runtime callable wrapper keeps the object
				// alive, and the pointer's own reference is released.
				Marshal.Release(retVal_4);
				return  new Zendelor.AddIn.Export.Export(idp_retVal_4);
			}
			
		}


		public bool PreviousHandlerCalled 
		{
			get
			{
				object[] args_5 = new object[0];
				if (__vstaCachePreviousHandlerCalled13 == null)
				{
					__vstaCachePreviousHandlerCalled13 = remoteType.GetProperty("PreviousHandlerCalled", System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.GetProperty, null, typeof(bool), new Type[0], null);
				}
				return ((bool)((System.Reflection.PropertyInfo)__vstaCachePreviousHandlerCalled13).GetValue(this, args_5));
			}
			
		}


		public object PreviousHandlerResult 
		{
			get
			{
				object[] args_6 = new object[0];
				if (__vstaCachePreviousHandlerResult14 == null)
				{
					__vstaCachePreviousHandlerResult14 = remoteType.GetProperty("PreviousHandlerResult", System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.GetProperty, null, typeof(object), new Type[0], null);
				}
				return (((System.Reflection.PropertyInfo)__vstaCachePreviousHandlerResult14).GetValue(this, args_6));
			}
			
		}


#if DCONTEXTENGINE // Zendelor.AddIn.ObjectFactory (032) needs 050_DContextEngine
		public Zendelor.AddIn.ObjectFactory ObjectFactory 
		{
			get
			{
				object[] args_7 = new object[0];
				if (__vstaCacheObjectFactory15 == null)
				{
					__vstaCacheObjectFactory15 = remoteType.GetProperty("ObjectFactory", System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.GetProperty, null, typeof(Zendelor.AddIn.ObjectFactory), new Type[0], null);
				}
				Zendelor.AddIn.ObjectFactory retVal_7 = ((Zendelor.AddIn.ObjectFactory)((System.Reflection.PropertyInfo)__vstaCacheObjectFactory15).GetValue(this, args_7));
				//Necessary for chaining business logic DLLs
				retVal_7.App = @App;
				return retVal_7;
			}
			
		}
#endif


		protected virtual void OnStartup() { } 

		protected virtual void InitializeDataBindings() { } 

		protected virtual void FinishInitialization() { } 

		/// <summary>
		/// Overrides should call the base method, because it disposes the remote object and clears
		/// the reference so it is disposed only once.
		/// </summary>
		protected virtual void OnShutdown()
		{
			if (this.remoteObject != null)
			{
				this.remoteObject.Dispose();
				this.remoteObject = null;
			}
		}

		public virtual void OnAddInInitialized(EAddInStartMode StartMode) { } 

		/// <summary>
		/// The base handlers always throw, so a script must override every event it subscribes to
		/// and must not call base.
		/// </summary>
		[X4DEvent()]
		public virtual Zendelor.AddIn.Export.EExportScriptResult OnBatchFinished(Zendelor.AddIn.DCore.SuperDoc Batch) 
		{ 
			throw new System.Exception(errorMessageBaseImplementation);
		}
		[X4DEvent()]
		public virtual Zendelor.AddIn.Export.EExportScriptResult OnCleanUp(string BatchId, string ResultDescription) 
		{ 
			throw new System.Exception(errorMessageBaseImplementation);
		}
		[X4DEvent()]
		public virtual Zendelor.AddIn.Export.EExportScriptResult OnExportBatch(string ResultDescription) 
		{ 
			throw new System.Exception(errorMessageBaseImplementation);
		}
		[X4DEvent()]
		public virtual Zendelor.AddIn.Export.EExportScriptResult OnExportError(Zendelor.AddIn.Export.EFailedEvent LastCallFunc, string BatchId, int ErrNumber, string ResultDescription) 
		{ 
			throw new System.Exception(errorMessageBaseImplementation);
		}
		[X4DEvent()]
		public virtual Zendelor.AddIn.Export.EExportScriptResult OnFindAcceptedBatches(string ResultDescription) 
		{ 
			throw new System.Exception(errorMessageBaseImplementation);
		}
		[X4DEvent()]
		public virtual Zendelor.AddIn.Export.EExportScriptResult OnInitClient(int ClientID, string ResultDescription) 
		{ 
			throw new System.Exception(errorMessageBaseImplementation);
		}
		[X4DEvent()]
		public virtual Zendelor.AddIn.Export.EExportScriptResult OnResumeExport(string BatchId) 
		{ 
			throw new System.Exception(errorMessageBaseImplementation);
		}
		[X4DEvent()]
		public virtual Zendelor.AddIn.Export.EExportScriptResult OnRollBack(string BatchId, bool Delete, string ResultDescription) 
		{ 
			throw new System.Exception(errorMessageBaseImplementation);
		}
	}
}
