/*
 * Wraps remote add-in objects in local proxy classes for a field list, field info and deploy info,
 * each built from an add-in contract and a TypeInfrastructureManager. Each constructor asks the
 * contract for its IRemoteObjectContract, wraps it in a RemoteObject, and fixes the proxy's remote
 * type once from that object's type. Class proxies climb the base chain to a named class, while
 * interface proxies switch to a named interface. After that, every member looks up its matching
 * property or method on that remote type the first time it is used and keeps the MemberInfo in its
 * own field. It then invokes the member with this proxy as the target and casts the returned
 * object to the declared type.
 */
using Microsoft.VisualStudio.Tools.Applications;
using System;
using System.Runtime.CompilerServices;
using System.ComponentModel;
using System.Collections.Generic;
using System.AddIn.Contract.Automation;
using System.Collections;
using System.Reflection;

namespace Zendelor.AddIn.AddInManager
{
	/// <summary>
	/// Proxy class FieldInfoList
	/// This class is used internally to get the supported surface of a corresponding real remote object.
	/// Do not use this class directly to invoke methods or get prooerty values. 
	/// </summary>
	public class FieldInfoList:IProxy
               , IEnumerable<FieldInfo>, IEnumerable, IFieldInfoList
	{
		/// <summary>
		/// Set in the constructor and read only through the RemoteObject property by
		/// IProxy.Contract. The reflection calls below pass this proxy as the target, not this
		/// field.
		/// </summary>
		private RemoteObject remoteObject = null;
		/// <summary>
		/// Type that every lazy member lookup in this class runs against. It is written only
		/// through the RemoteType setter, which ignores any value once the field is non-null.
		/// </summary>
		private Type remoteType = null;
		internal System.Type RemoteType
		{
			get
			{
				return this.remoteType;
			}
			// Set-once rule: the first assignment wins and later assignments are silently dropped,
			// so the type cannot change after construction. Assigning null while the field is null
			// reaches FullName on null and throws NullReferenceException.
			set
			{
				if (this.remoteType == null)
				{
					this.remoteType = value;
					// Walks up the base-type chain until it reaches the type named
					// "Zendelor.AddIn.AddInManager.FieldInfoList", so later reflection lookups bind
					// to that type's members and not to a derived type's. If no type in the chain
					// has that name, BaseType eventually becomes null and the next FullName read
					// throws NullReferenceException.
					while (string.CompareOrdinal(this.remoteType.FullName, "Zendelor.AddIn.AddInManager.FieldInfoList") != 0) {
						this.remoteType = this.remoteType.BaseType;
					}
				}
			}
		}
		/// <summary>
		/// Gets the proxied remote object's contract.
		/// </summary>
		System.AddIn.Contract.IContract IProxy.Contract
		{
			// Reports the contract held by the wrapped RemoteObject. The contract passed to the
			// constructor is not kept by this class, so this is the only path to it.
			get
			{
				return ((IProxy)this.RemoteObject).Contract;
			}
		}
		// Constructor.
		[EditorBrowsableAttribute(EditorBrowsableState.Never)]
		[BrowsableAttribute(false)]
		public FieldInfoList(System.AddIn.Contract.IContract contract, TypeInfrastructureManager typeInfrastructureManager)
		{
			this.remoteObject = null;
			// Both arguments are checked before the contract is queried, so a null argument throws
			// ArgumentNullException before anything is created or assigned.
			if (contract == null) {
				throw new System.ArgumentNullException("contract");
			}
			if (typeInfrastructureManager == null) {
				throw new System.ArgumentNullException("typeInfrastructureManager");
			}
			// Queries by the assembly-qualified name of IRemoteObjectContract. The explicit cast
			// throws InvalidCastException for an object of another type, while a null result
			// passes through the cast into the RemoteObject constructor.
			System.AddIn.Contract.Automation.IRemoteObjectContract remoteObject = ((System.AddIn.Contract.Automation.IRemoteObjectContract)(contract.QueryContract(typeof(System.AddIn.Contract.Automation.IRemoteObjectContract).AssemblyQualifiedName)));
			// Clearing the field here lets the set-once RemoteType setter accept the value
			// assigned two lines below.
			this.remoteType = null;
			// Must come before the next line, because RemoteType is derived from the type of the
			// object stored here.
			this.RemoteObject = new RemoteObject(remoteObject, typeInfrastructureManager);
			this.RemoteType = RemoteObject.GetType();
		}
		// Gets or sets the remote object. 
		[EditorBrowsableAttribute(EditorBrowsableState.Never)]
		[BrowsableAttribute(false)]
		protected virtual RemoteObject RemoteObject
		{
			// Virtual, so a derived class can override it. IProxy.Contract reads through this
			// property, so an override changes which contract the proxy reports.
			get {
				return this.remoteObject;
			}
			set {
				this.remoteObject = value;
			}
		}
		/// <summary>
		/// Instance field, so every FieldInfoList proxy repeats the lookup on its own first read of
		/// the int indexer.
		/// </summary>
		private MemberInfo __vstaCacheItem7;
		/// <summary>
		/// Reads the remote Item property overload taking one int. For this[3], invokeParams
		/// becomes {3}, and the lookup matches name Item, return type FieldInfo and parameter types
		/// {int}. The boxed result is then cast back to FieldInfo.
		/// </summary>
		public FieldInfo this[int index]
		{
			get {
				object[] invokeParams=new object[1];
				invokeParams[0] = index;
				// The lookup runs only while the cache is null, and there is no lock, so
				// concurrent first reads may each look up and store the member. If no property
				// matches, GetProperty returns null, the cache stays null and the GetValue call
				// throws NullReferenceException, with the lookup retried on the next read.
				if ((this.__vstaCacheItem7 == null)) {
					this.__vstaCacheItem7 = this.remoteType.GetProperty("Item", (System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.GetProperty | System.Reflection.BindingFlags.Instance), null, typeof(FieldInfo), new Type[] {
								typeof(int)}, null);
				}
				return ((FieldInfo)(((System.Reflection.PropertyInfo)(this.__vstaCacheItem7)).GetValue(this, invokeParams)));
			}
		}
		private MemberInfo __vstaCacheItem8;
		/// <summary>
		/// Same steps as the int indexer, but the Type array {string} selects the string overload
		/// of Item. A call like this["Count"] therefore caches its own PropertyInfo, separate from
		/// the one the int indexer keeps.
		/// </summary>
		public FieldInfo this[string index]
		{
			get {
				object[] invokeParams=new object[1];
				invokeParams[0] = index;
				if ((this.__vstaCacheItem8 == null)) {
					this.__vstaCacheItem8 = this.remoteType.GetProperty("Item", (System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.GetProperty | System.Reflection.BindingFlags.Instance), null, typeof(FieldInfo), new Type[] {
								typeof(string)}, null);
				}
				return ((FieldInfo)(((System.Reflection.PropertyInfo)(this.__vstaCacheItem8)).GetValue(this, invokeParams)));
			}
		}
		private MemberInfo __vstaCacheGetEnumerator0;
		/// <summary>
		/// The non-generic enumerator is found through the IEnumerable interface on the remote
		/// type. This targets the GetEnumerator that interface declares, not the public generic
		/// method that the next method looks up by plain name. If the remote type does not report
		/// that interface, GetInterface returns null and the lookup throws NullReferenceException.
		/// </summary>
		System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
		{
			object[] invokeParams=new object[0];
			if ((this.__vstaCacheGetEnumerator0 == null)) {
				this.__vstaCacheGetEnumerator0 = this.remoteType.GetInterface("System.Collections.IEnumerable").GetMethod("GetEnumerator", (System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.InvokeMethod | System.Reflection.BindingFlags.Instance), null, new Type[0], null);
			}
			return ((System.Collections.IEnumerator)(((MethodInfo)(this.__vstaCacheGetEnumerator0)).Invoke(this, invokeParams)));
		}
		private MemberInfo __vstaCacheGetEnumerator5;
		/// <summary>
		/// The empty Type array selects the parameterless public GetEnumerator. The returned object
		/// must be an IEnumerator&lt;FieldInfo&gt;, or the cast throws InvalidCastException.
		/// </summary>
		public System.Collections.Generic.IEnumerator<FieldInfo> GetEnumerator()
		{
			object[] invokeParams=new object[0];
			if ((this.__vstaCacheGetEnumerator5 == null)) {
				this.__vstaCacheGetEnumerator5 = this.remoteType.GetMethod("GetEnumerator", (System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.InvokeMethod | System.Reflection.BindingFlags.Instance), null, new Type[0], null);
			}
			return ((System.Collections.Generic.IEnumerator<FieldInfo>)(((MethodInfo)(this.__vstaCacheGetEnumerator5)).Invoke(this, invokeParams)));
		}
		private MemberInfo __vstaCacheExists6;
		/// <summary>
		/// FieldName is passed unchanged, including null, as the only argument. The method is
		/// matched on a single string parameter.
		/// </summary>
		public bool Exists(string FieldName)
		{
			object[] invokeParams=new object[1];
			invokeParams[0] = FieldName;
			if ((this.__vstaCacheExists6 == null)) {
				this.__vstaCacheExists6 = this.remoteType.GetMethod("Exists", (System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.InvokeMethod | System.Reflection.BindingFlags.Instance), null, new Type[] {
							typeof(string)}, null);
			}
			// The boxed result is unboxed to bool, so a null return throws NullReferenceException
			// and any other boxed type throws InvalidCastException.
			return ((bool)(((MethodInfo)(this.__vstaCacheExists6)).Invoke(this, invokeParams)));
		}
	}
	/// <summary>
	/// Proxy for the IFieldInfo interface. Unlike FieldInfo, its remote type is resolved to the
	/// interface rather than found by climbing base classes, while it exposes the same three
	/// read-only properties.
	/// </summary>
	[EditorBrowsableAttribute(EditorBrowsableState.Never)]
	[BrowsableAttribute(false)]
	public class IFieldInfoClass:IProxy
               , IFieldInfo
	{
		private RemoteObject remoteObject = null;
		private Type remoteType = null;
		internal System.Type RemoteType
		{
			get
			{
				return this.remoteType;
			}
			set
			{
				if (this.remoteType == null)
				{
					this.remoteType = value;
					// An interface proxy expects the remote type to be the IFieldInfo interface
					// itself. For any other type, it switches to that interface on that type.
					if (string.CompareOrdinal(this.remoteType.FullName, "Zendelor.AddIn.AddInManager.IFieldInfo") != 0) {
						// If the type does not report IFieldInfo, GetInterface returns null and
						// the field stays null. The setter's guard would then accept a later
						// assignment, and any member lookup before that throws
						// NullReferenceException.
						this.remoteType = this.remoteType.GetInterface("Zendelor.AddIn.AddInManager.IFieldInfo");
					}
				}
			}
		}
		/// <summary>
		/// Gets the proxied remote object's contract.
		/// </summary>
		System.AddIn.Contract.IContract IProxy.Contract
		{
			get
			{
				// Like the other proxies, this reports the contract held by the wrapped
				// RemoteObject.
				return ((IProxy)this.RemoteObject).Contract;
			}
		}
		// Constructor.
		[EditorBrowsableAttribute(EditorBrowsableState.Never)]
		[BrowsableAttribute(false)]
		public IFieldInfoClass(System.AddIn.Contract.IContract contract, TypeInfrastructureManager typeInfrastructureManager)
		{
			this.remoteObject = null;
			// Same order as FieldInfoList: validate both arguments, query for
			// IRemoteObjectContract, wrap it, then resolve the type through the setter.
			if (contract == null) {
				throw new System.ArgumentNullException("contract");
			}
			if (typeInfrastructureManager == null) {
				throw new System.ArgumentNullException("typeInfrastructureManager");
			}
			System.AddIn.Contract.Automation.IRemoteObjectContract remoteObject = ((System.AddIn.Contract.Automation.IRemoteObjectContract)(contract.QueryContract(typeof(System.AddIn.Contract.Automation.IRemoteObjectContract).AssemblyQualifiedName)));
			this.remoteType = null;
			this.RemoteObject = new RemoteObject(remoteObject, typeInfrastructureManager);
			// The setter receives the RemoteObject's own type and narrows it to the IFieldInfo
			// interface.
			this.RemoteType = RemoteObject.GetType();
		}
		// Gets or sets the remote object. 
		[EditorBrowsableAttribute(EditorBrowsableState.Never)]
		[BrowsableAttribute(false)]
		protected virtual RemoteObject RemoteObject
		{
			get {
				return this.remoteObject;
			}
			set {
				this.remoteObject = value;
			}
		}
		private MemberInfo __vstaCacheInOnly0;
		/// <summary>
		/// Each property caches its own PropertyInfo, matched by name, return type and an empty
		/// parameter list. A remote property with the same name but a different return type is not
		/// found.
		/// </summary>
		public bool InOnly
		{
			get {
				object[] invokeParams=new object[0];
				if ((this.__vstaCacheInOnly0 == null)) {
					this.__vstaCacheInOnly0 = this.remoteType.GetProperty("InOnly", (System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.GetProperty | System.Reflection.BindingFlags.Instance), null, typeof(bool), new Type[0], null);
				}
				// The boxed bool is unboxed, so a null value from GetValue throws
				// NullReferenceException.
				return ((bool)(((System.Reflection.PropertyInfo)(this.__vstaCacheInOnly0)).GetValue(this, invokeParams)));
			}
		}
		private MemberInfo __vstaCacheMustBeValid1;
		public bool MustBeValid
		{
			get {
				object[] invokeParams=new object[0];
				if ((this.__vstaCacheMustBeValid1 == null)) {
					this.__vstaCacheMustBeValid1 = this.remoteType.GetProperty("MustBeValid", (System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.GetProperty | System.Reflection.BindingFlags.Instance), null, typeof(bool), new Type[0], null);
				}
				return ((bool)(((System.Reflection.PropertyInfo)(this.__vstaCacheMustBeValid1)).GetValue(this, invokeParams)));
			}
		}
		private MemberInfo __vstaCacheName2;
		/// <summary>
		/// A null string from the remote property passes through the cast and is returned as null.
		/// </summary>
		public string Name
		{
			get {
				object[] invokeParams=new object[0];
				if ((this.__vstaCacheName2 == null)) {
					this.__vstaCacheName2 = this.remoteType.GetProperty("Name", (System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.GetProperty | System.Reflection.BindingFlags.Instance), null, typeof(string), new Type[0], null);
				}
				return ((string)(((System.Reflection.PropertyInfo)(this.__vstaCacheName2)).GetValue(this, invokeParams)));
			}
		}
	}
	/// <summary>
	/// Proxy class FieldInfo
	/// This class is used internally to get the supported surface of a corresponding real remote object.
	/// Do not use this class directly to invoke methods or get prooerty values. 
	/// </summary>
	public class FieldInfo:IProxy
               , IFieldInfo
	{
		private RemoteObject remoteObject = null;
		private Type remoteType = null;
		internal System.Type RemoteType
		{
			get
			{
				return this.remoteType;
			}
			set
			{
				// Unlike IFieldInfoClass, this resolves to the concrete FieldInfo class, so
				// members are looked up on that class instead of on the interface.
				if (this.remoteType == null)
				{
					this.remoteType = value;
					// Climbs to the exact "Zendelor.AddIn.AddInManager.FieldInfo" type. If that
					// name never appears in the chain, the loop runs off the root and throws
					// NullReferenceException.
					while (string.CompareOrdinal(this.remoteType.FullName, "Zendelor.AddIn.AddInManager.FieldInfo") != 0) {
						this.remoteType = this.remoteType.BaseType;
					}
				}
			}
		}
		/// <summary>
		/// Gets the proxied remote object's contract.
		/// </summary>
		System.AddIn.Contract.IContract IProxy.Contract
		{
			get
			{
				return ((IProxy)this.RemoteObject).Contract;
			}
		}
		// Constructor.
		[EditorBrowsableAttribute(EditorBrowsableState.Never)]
		[BrowsableAttribute(false)]
		public FieldInfo(System.AddIn.Contract.IContract contract, TypeInfrastructureManager typeInfrastructureManager)
		{
			this.remoteObject = null;
			if (contract == null) {
				throw new System.ArgumentNullException("contract");
			}
			if (typeInfrastructureManager == null) {
				throw new System.ArgumentNullException("typeInfrastructureManager");
			}
			System.AddIn.Contract.Automation.IRemoteObjectContract remoteObject = ((System.AddIn.Contract.Automation.IRemoteObjectContract)(contract.QueryContract(typeof(System.AddIn.Contract.Automation.IRemoteObjectContract).AssemblyQualifiedName)));
			this.remoteType = null;
			this.RemoteObject = new RemoteObject(remoteObject, typeInfrastructureManager);
			// The base-chain walk runs here, inside the constructor. A type whose chain never
			// reaches FieldInfo therefore makes construction itself throw.
			this.RemoteType = RemoteObject.GetType();
		}
		// Gets or sets the remote object. 
		[EditorBrowsableAttribute(EditorBrowsableState.Never)]
		[BrowsableAttribute(false)]
		protected virtual RemoteObject RemoteObject
		{
			get {
				return this.remoteObject;
			}
			set {
				this.remoteObject = value;
			}
		}
		/// <summary>
		/// Cache fields are per instance and separate from those in IFieldInfoClass, so each
		/// FieldInfo proxy performs its own lookups on first use.
		/// </summary>
		private MemberInfo __vstaCacheInOnly1;
		public bool InOnly
		{
			get {
				object[] invokeParams=new object[0];
				if ((this.__vstaCacheInOnly1 == null)) {
					this.__vstaCacheInOnly1 = this.remoteType.GetProperty("InOnly", (System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.GetProperty | System.Reflection.BindingFlags.Instance), null, typeof(bool), new Type[0], null);
				}
				// Unboxed to bool as in the interface proxy; a null value throws
				// NullReferenceException.
				return ((bool)(((System.Reflection.PropertyInfo)(this.__vstaCacheInOnly1)).GetValue(this, invokeParams)));
			}
		}
		private MemberInfo __vstaCacheMustBeValid2;
		public bool MustBeValid
		{
			get {
				object[] invokeParams=new object[0];
				if ((this.__vstaCacheMustBeValid2 == null)) {
					this.__vstaCacheMustBeValid2 = this.remoteType.GetProperty("MustBeValid", (System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.GetProperty | System.Reflection.BindingFlags.Instance), null, typeof(bool), new Type[0], null);
				}
				return ((bool)(((System.Reflection.PropertyInfo)(this.__vstaCacheMustBeValid2)).GetValue(this, invokeParams)));
			}
		}
		private MemberInfo __vstaCacheName3;
		public string Name
		{
			get {
				object[] invokeParams=new object[0];
				if ((this.__vstaCacheName3 == null)) {
					this.__vstaCacheName3 = this.remoteType.GetProperty("Name", (System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.GetProperty | System.Reflection.BindingFlags.Instance), null, typeof(string), new Type[0], null);
				}
				// Returned as given, so a null name stays null.
				return ((string)(((System.Reflection.PropertyInfo)(this.__vstaCacheName3)).GetValue(this, invokeParams)));
			}
		}
	}
	/// <summary>
	/// Proxy for IDeployInfo, resolved to that interface like IFieldInfoClass. It exposes
	/// deployment properties plus two methods, all through the same cached reflection pattern.
	/// </summary>
	[EditorBrowsableAttribute(EditorBrowsableState.Never)]
	[BrowsableAttribute(false)]
	public class IDeployInfoClass:IProxy
               , IDeployInfo
	{
		private RemoteObject remoteObject = null;
		private Type remoteType = null;
		internal System.Type RemoteType
		{
			get
			{
				return this.remoteType;
			}
			set
			{
				if (this.remoteType == null)
				{
					this.remoteType = value;
					// Same rule as the other interface proxy. The type is kept only if it is
					// IDeployInfo; otherwise that interface is looked up on it.
					if (string.CompareOrdinal(this.remoteType.FullName, "Zendelor.AddIn.AddInManager.IDeployInfo") != 0) {
						// A null result here leaves every member below failing with
						// NullReferenceException on first use.
						this.remoteType = this.remoteType.GetInterface("Zendelor.AddIn.AddInManager.IDeployInfo");
					}
				}
			}
		}
		/// <summary>
		/// Gets the proxied remote object's contract.
		/// </summary>
		System.AddIn.Contract.IContract IProxy.Contract
		{
			get
			{
				return ((IProxy)this.RemoteObject).Contract;
			}
		}
		// Constructor.
		[EditorBrowsableAttribute(EditorBrowsableState.Never)]
		[BrowsableAttribute(false)]
		public IDeployInfoClass(System.AddIn.Contract.IContract contract, TypeInfrastructureManager typeInfrastructureManager)
		{
			this.remoteObject = null;
			if (contract == null) {
				throw new System.ArgumentNullException("contract");
			}
			if (typeInfrastructureManager == null) {
				throw new System.ArgumentNullException("typeInfrastructureManager");
			}
			// The cast and null behaviour are the same as in the other constructors; only the
			// wrapped type differs.
			System.AddIn.Contract.Automation.IRemoteObjectContract remoteObject = ((System.AddIn.Contract.Automation.IRemoteObjectContract)(contract.QueryContract(typeof(System.AddIn.Contract.Automation.IRemoteObjectContract).AssemblyQualifiedName)));
			this.remoteType = null;
			this.RemoteObject = new RemoteObject(remoteObject, typeInfrastructureManager);
			// After this line the proxy's remote type is either IDeployInfo or null, depending on
			// what the interface lookup found.
			this.RemoteType = RemoteObject.GetType();
		}
		// Gets or sets the remote object. 
		[EditorBrowsableAttribute(EditorBrowsableState.Never)]
		[BrowsableAttribute(false)]
		protected virtual RemoteObject RemoteObject
		{
			get {
				return this.remoteObject;
			}
			set {
				this.remoteObject = value;
			}
		}
		private MemberInfo __vstaCacheAddInType2;
		/// <summary>
		/// Unboxes the returned object to the EAddInType enum, so a null return throws
		/// NullReferenceException.
		/// </summary>
		public EAddInType AddInType
		{
			get {
				object[] invokeParams=new object[0];
				if ((this.__vstaCacheAddInType2 == null)) {
					this.__vstaCacheAddInType2 = this.remoteType.GetProperty("AddInType", (System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.GetProperty | System.Reflection.BindingFlags.Instance), null, typeof(EAddInType), new Type[0], null);
				}
				return ((EAddInType)(((System.Reflection.PropertyInfo)(this.__vstaCacheAddInType2)).GetValue(this, invokeParams)));
			}
		}
		private MemberInfo __vstaCacheAddInName3;
		/// <summary>
		/// Strings from this and the two path properties below are returned as given, with null
		/// passed through.
		/// </summary>
		public string AddInName
		{
			get {
				object[] invokeParams=new object[0];
				if ((this.__vstaCacheAddInName3 == null)) {
					this.__vstaCacheAddInName3 = this.remoteType.GetProperty("AddInName", (System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.GetProperty | System.Reflection.BindingFlags.Instance), null, typeof(string), new Type[0], null);
				}
				return ((string)(((System.Reflection.PropertyInfo)(this.__vstaCacheAddInName3)).GetValue(this, invokeParams)));
			}
		}
		private MemberInfo __vstaCacheAssemblySourcePath4;
		public string AssemblySourcePath
		{
			get {
				object[] invokeParams=new object[0];
				if ((this.__vstaCacheAssemblySourcePath4 == null)) {
					this.__vstaCacheAssemblySourcePath4 = this.remoteType.GetProperty("AssemblySourcePath", (System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.GetProperty | System.Reflection.BindingFlags.Instance), null, typeof(string), new Type[0], null);
				}
				return ((string)(((System.Reflection.PropertyInfo)(this.__vstaCacheAssemblySourcePath4)).GetValue(this, invokeParams)));
			}
		}
		private MemberInfo __vstaCacheAssemblyDeployPath5;
		public string AssemblyDeployPath
		{
			get {
				object[] invokeParams=new object[0];
				if ((this.__vstaCacheAssemblyDeployPath5 == null)) {
					this.__vstaCacheAssemblyDeployPath5 = this.remoteType.GetProperty("AssemblyDeployPath", (System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.GetProperty | System.Reflection.BindingFlags.Instance), null, typeof(string), new Type[0], null);
				}
				return ((string)(((System.Reflection.PropertyInfo)(this.__vstaCacheAssemblyDeployPath5)).GetValue(this, invokeParams)));
			}
		}
		private MemberInfo __vstaCacheExternalFiles6;
		/// <summary>
		/// The lookup requires the remote property to be declared exactly as IExternalFileInfo[].
		/// The result is a plain reference cast, so a null array is returned as null.
		/// </summary>
		public Zendelor.AddIn.AddInManager.IExternalFileInfo[] ExternalFiles
		{
			get {
				object[] invokeParams=new object[0];
				if ((this.__vstaCacheExternalFiles6 == null)) {
					this.__vstaCacheExternalFiles6 = this.remoteType.GetProperty("ExternalFiles", (System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.GetProperty | System.Reflection.BindingFlags.Instance), null, typeof(Zendelor.AddIn.AddInManager.IExternalFileInfo[]), new Type[0], null);
				}
				return ((Zendelor.AddIn.AddInManager.IExternalFileInfo[])(((System.Reflection.PropertyInfo)(this.__vstaCacheExternalFiles6)).GetValue(this, invokeParams)));
			}
		}
		private MemberInfo __vstaCacheAssemblySize7;
		/// <summary>
		/// The (long) cast unboxes exactly: a boxed int would throw InvalidCastException rather
		/// than widen, and null throws NullReferenceException.
		/// </summary>
		public long AssemblySize
		{
			get {
				object[] invokeParams=new object[0];
				if ((this.__vstaCacheAssemblySize7 == null)) {
					this.__vstaCacheAssemblySize7 = this.remoteType.GetProperty("AssemblySize", (System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.GetProperty | System.Reflection.BindingFlags.Instance), null, typeof(long), new Type[0], null);
				}
				return ((long)(((System.Reflection.PropertyInfo)(this.__vstaCacheAssemblySize7)).GetValue(this, invokeParams)));
			}
		}
		private MemberInfo __vstaCacheAssemblyTimeStamp8;
		/// <summary>
		/// Unboxed to DateTime, so a null return throws NullReferenceException.
		/// </summary>
		public System.DateTime AssemblyTimeStamp
		{
			get {
				object[] invokeParams=new object[0];
				if ((this.__vstaCacheAssemblyTimeStamp8 == null)) {
					this.__vstaCacheAssemblyTimeStamp8 = this.remoteType.GetProperty("AssemblyTimeStamp", (System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.GetProperty | System.Reflection.BindingFlags.Instance), null, typeof(System.DateTime), new Type[0], null);
				}
				return ((System.DateTime)(((System.Reflection.PropertyInfo)(this.__vstaCacheAssemblyTimeStamp8)).GetValue(this, invokeParams)));
			}
		}
		private MemberInfo __vstaCacheIsSameFileList0;
		/// <summary>
		/// TargetInfo goes into the argument array as given, so it may be another proxy, any
		/// IDeployInfo, or null. The method is matched on one parameter declared as IDeployInfo.
		/// </summary>
		public bool IsSameFileList(IDeployInfo TargetInfo)
		{
			object[] invokeParams=new object[1];
			invokeParams[0] = TargetInfo;
			if ((this.__vstaCacheIsSameFileList0 == null)) {
				this.__vstaCacheIsSameFileList0 = this.remoteType.GetMethod("IsSameFileList", (System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.InvokeMethod | System.Reflection.BindingFlags.Instance), null, new Type[] {
							typeof(IDeployInfo)}, null);
			}
			return ((bool)(((MethodInfo)(this.__vstaCacheIsSameFileList0)).Invoke(this, invokeParams)));
		}
		private MemberInfo __vstaCacheGetSizeOfFileList1;
		/// <summary>
		/// A parameterless call whose result is unboxed to long, with the same exact-type rule as
		/// AssemblySize.
		/// </summary>
		public long GetSizeOfFileList()
		{
			object[] invokeParams=new object[0];
			if ((this.__vstaCacheGetSizeOfFileList1 == null)) {
				this.__vstaCacheGetSizeOfFileList1 = this.remoteType.GetMethod("GetSizeOfFileList", (System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.InvokeMethod | System.Reflection.BindingFlags.Instance), null, new Type[0], null);
			}
			// The MethodInfo cache is filled on the first call and reused afterwards, so later
			// calls skip the GetMethod lookup.
			return ((long)(((MethodInfo)(this.__vstaCacheGetSizeOfFileList1)).Invoke(this, invokeParams)));
		}
	}
}
