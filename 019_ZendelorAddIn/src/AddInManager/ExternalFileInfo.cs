/*
 * Provides two local IExternalFileInfo proxies for a file-information object reached through an
 * add-in contract; they differ mainly in the type that their reflective calls bind to.
 * IExternalFileInfoClass resolves the interface of that name from the remote object's type.
 * ExternalFileInfo instead walks the base-type chain to the class whose full name matches its own.
 * In both, the constructor wraps the contract's IRemoteObjectContract in a RemoteObject before
 * resolving the type. Each forwarded member finds its PropertyInfo or MethodInfo on first use,
 * keeps it in a private cache field, and invokes it with the proxy itself as the target.
 */
namespace Zendelor.AddIn.AddInManager {
	/// <summary>
	/// These two attributes hide the class from designers and from editor completion, although it
	/// stays public.
	/// </summary>
	[System.ComponentModel.Browsable(false)]
	[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
	public class IExternalFileInfoClass: Microsoft.VisualStudio.Tools.Applications.IProxy, Zendelor.AddIn.AddInManager.IExternalFileInfo {
		internal System.Type RemoteType {
			get {
				return this.remoteType;
			}
			// Accepts only the first value given while the field is null. If the given type is not
			// itself the interface of that full name, GetInterface swaps it for the interface of
			// that name that the type implements. Member lookups below therefore search the
			// interface's members rather than the concrete type's. GetInterface gives null when
			// the type implements no interface of that name, which leaves the field null.
			set {
				if ((this.remoteType == null)) {
					this.remoteType = value;
					if ((System.String.CompareOrdinal(this.remoteType.FullName, "Zendelor.AddIn.AddInManager.IExternalFileInfo") != 0)) {
						this.remoteType = this.remoteType.GetInterface("Zendelor.AddIn.AddInManager.IExternalFileInfo");
					}
				}
			}
		}
		
		/// <summary>
		/// Wrapper around the queried remote-object contract; the constructor assigns it through
		/// the RemoteObject property.
		/// </summary>
		private Microsoft.VisualStudio.Tools.Applications.RemoteObject remoteObject;
		
		/// <summary>
		/// Resolved interface type that every lookup in this class uses.
		/// </summary>
		private System.Type remoteType;
		
		/// <summary>
		/// Exposes the contract of the wrapped RemoteObject, reached by casting it to IProxy.
		/// </summary>
		System.AddIn.Contract.IContract Microsoft.VisualStudio.Tools.Applications.IProxy.Contract {
			get {
				return ((Microsoft.VisualStudio.Tools.Applications.IProxy)(this.RemoteObject)).Contract;
			}
		}
		
		/// <summary>
		/// Cache for the IsSameFile MethodInfo. It is typed as MemberInfo and cast to MethodInfo at
		/// the call site. The five fields below hold PropertyInfo objects for the getters in the
		/// same way.
		/// </summary>
		private System.Reflection.MemberInfo __vstaCacheIsSameFile0 = null;
		
		
		private System.Reflection.MemberInfo __vstaCacheName1 = null;
		
		
		private System.Reflection.MemberInfo __vstaCacheSourcePath2 = null;
		
		
		private System.Reflection.MemberInfo __vstaCacheDeployPath3 = null;
		
		
		private System.Reflection.MemberInfo __vstaCacheFileSize4 = null;
		
		
		private System.Reflection.MemberInfo __vstaCacheFileTimeStamp5 = null;
		
		[System.ComponentModel.Browsable(false)]
		[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
		public IExternalFileInfoClass(System.AddIn.Contract.IContract contract, Microsoft.VisualStudio.Tools.Applications.TypeInfrastructureManager typeInfrastructureManager) {
			this.remoteObject = null;
			if ((contract == null)) {
				throw new System.ArgumentNullException("contract");
			}
			if ((typeInfrastructureManager == null)) {
				throw new System.ArgumentNullException("typeInfrastructureManager");
			}
			System.AddIn.Contract.Automation.IRemoteObjectContract remoteObjectContract;
			remoteObjectContract = ((System.AddIn.Contract.Automation.IRemoteObjectContract)(contract.QueryContract(typeof(System.AddIn.Contract.Automation.IRemoteObjectContract).AssemblyQualifiedName)));
			this.remoteType = null;
			this.RemoteObject = new Microsoft.VisualStudio.Tools.Applications.RemoteObject(remoteObjectContract, typeInfrastructureManager);
			this.RemoteType = this.RemoteObject.GetType();
		}
		
		[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
		[System.ComponentModel.Browsable(false)]
		protected virtual Microsoft.VisualStudio.Tools.Applications.RemoteObject RemoteObject {
			get {
				return this.remoteObject;
			}
			set {
				this.remoteObject = value;
			}
		}
		
		/// <summary>
		/// Finds a public instance String property called Name with no index parameters on the
		/// resolved interface, then reads it through this proxy. The empty args array stands for
		/// the absent index arguments.
		/// </summary>
		public System.String Name {
			get {
				System.Object[] args = new System.Object[0];
				if ((this.__vstaCacheName1 == null)) {
					this.__vstaCacheName1 = this.remoteType.GetProperty("Name", (System.Reflection.BindingFlags.GetProperty | (System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Public)), null, typeof(System.String), new System.Type[0], null);
				}
				return ((System.String)(((System.Reflection.PropertyInfo)(this.__vstaCacheName1)).GetValue(this, args)));
			}
		}
		
		public System.String SourcePath {
			get {
				System.Object[] args = new System.Object[0];
				if ((this.__vstaCacheSourcePath2 == null)) {
					this.__vstaCacheSourcePath2 = this.remoteType.GetProperty("SourcePath", (System.Reflection.BindingFlags.GetProperty | (System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Public)), null, typeof(System.String), new System.Type[0], null);
				}
				return ((System.String)(((System.Reflection.PropertyInfo)(this.__vstaCacheSourcePath2)).GetValue(this, args)));
			}
		}
		
		public System.String DeployPath {
			get {
				System.Object[] args = new System.Object[0];
				if ((this.__vstaCacheDeployPath3 == null)) {
					this.__vstaCacheDeployPath3 = this.remoteType.GetProperty("DeployPath", (System.Reflection.BindingFlags.GetProperty | (System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Public)), null, typeof(System.String), new System.Type[0], null);
				}
				return ((System.String)(((System.Reflection.PropertyInfo)(this.__vstaCacheDeployPath3)).GetValue(this, args)));
			}
		}
		
		/// <summary>
		/// The reflective read returns object, so the value is unboxed here. The lookup requires
		/// the property type to be exactly Int64.
		/// </summary>
		public System.Int64 FileSize {
			get {
				System.Object[] args = new System.Object[0];
				if ((this.__vstaCacheFileSize4 == null)) {
					this.__vstaCacheFileSize4 = this.remoteType.GetProperty("FileSize", (System.Reflection.BindingFlags.GetProperty | (System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Public)), null, typeof(System.Int64), new System.Type[0], null);
				}
				return ((System.Int64)(((System.Reflection.PropertyInfo)(this.__vstaCacheFileSize4)).GetValue(this, args)));
			}
		}
		
		/// <summary>
		/// The result is unboxed to DateTime in the same way, and the lookup demands that exact
		/// property type.
		/// </summary>
		public System.DateTime FileTimeStamp {
			get {
				System.Object[] args = new System.Object[0];
				if ((this.__vstaCacheFileTimeStamp5 == null)) {
					this.__vstaCacheFileTimeStamp5 = this.remoteType.GetProperty("FileTimeStamp", (System.Reflection.BindingFlags.GetProperty | (System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Public)), null, typeof(System.DateTime), new System.Type[0], null);
				}
				return ((System.DateTime)(((System.Reflection.PropertyInfo)(this.__vstaCacheFileTimeStamp5)).GetValue(this, args)));
			}
		}
		
		/// <summary>
		/// Forwards TargetInfo as the only argument. Overload selection rests on the Type array
		/// holding IExternalFileInfo, so a remote method with a different parameter type is not
		/// matched.
		/// </summary>
		public System.Boolean IsSameFile(Zendelor.AddIn.AddInManager.IExternalFileInfo TargetInfo) {
			System.Object[] args = new System.Object[] {
					TargetInfo};
			if ((this.__vstaCacheIsSameFile0 == null)) {
				this.__vstaCacheIsSameFile0 = this.remoteType.GetMethod("IsSameFile", (System.Reflection.BindingFlags.InvokeMethod | (System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Public)), null, new System.Type[] {
							typeof(Zendelor.AddIn.AddInManager.IExternalFileInfo)}, null);
			}
			return ((System.Boolean)(((System.Reflection.MethodInfo)(this.__vstaCacheIsSameFile0)).Invoke(this, args)));
		}
	}
	/// <summary>
	/// Forwards the same members as IExternalFileInfoClass, but its lookups run against the class
	/// found in the base-type chain. It also carries no attributes that hide it from designers.
	/// </summary>
	public class ExternalFileInfo: Microsoft.VisualStudio.Tools.Applications.IProxy, Zendelor.AddIn.AddInManager.IExternalFileInfo {
		internal System.Type RemoteType {
			get {
				return this.remoteType;
			}
			// The first value wins. The loop moves to BaseType until the full name equals this
			// class's own, so the supplied type must be that class or derive from it. For example,
			// a type that derives from it directly stops after one step.
			set {
				if ((this.remoteType == null)) {
					this.remoteType = value;
					while ((System.String.CompareOrdinal(this.remoteType.FullName, "Zendelor.AddIn.AddInManager.ExternalFileInfo") != 0)) {
						this.remoteType = this.remoteType.BaseType;
					}
				}
			}
		}
		
		private Microsoft.VisualStudio.Tools.Applications.RemoteObject remoteObject;
		
		private System.Type remoteType;
		
		System.AddIn.Contract.IContract Microsoft.VisualStudio.Tools.Applications.IProxy.Contract {
			get {
				return ((Microsoft.VisualStudio.Tools.Applications.IProxy)(this.RemoteObject)).Contract;
			}
		}
		
		private System.Reflection.MemberInfo __vstaCacheIsSameFile0 = null;
		
		
		private System.Reflection.MemberInfo __vstaCacheName1 = null;
		
		
		private System.Reflection.MemberInfo __vstaCacheSourcePath2 = null;
		
		
		private System.Reflection.MemberInfo __vstaCacheDeployPath3 = null;
		
		
		private System.Reflection.MemberInfo __vstaCacheFileSize4 = null;
		
		
		private System.Reflection.MemberInfo __vstaCacheFileTimeStamp5 = null;
		
		[System.ComponentModel.Browsable(false)]
		[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
		public ExternalFileInfo(System.AddIn.Contract.IContract contract, Microsoft.VisualStudio.Tools.Applications.TypeInfrastructureManager typeInfrastructureManager) {
			this.remoteObject = null;
			if ((contract == null)) {
				throw new System.ArgumentNullException("contract");
			}
			if ((typeInfrastructureManager == null)) {
				throw new System.ArgumentNullException("typeInfrastructureManager");
			}
			System.AddIn.Contract.Automation.IRemoteObjectContract remoteObjectContract;
			remoteObjectContract = ((System.AddIn.Contract.Automation.IRemoteObjectContract)(contract.QueryContract(typeof(System.AddIn.Contract.Automation.IRemoteObjectContract).AssemblyQualifiedName)));
			this.remoteType = null;
			this.RemoteObject = new Microsoft.VisualStudio.Tools.Applications.RemoteObject(remoteObjectContract, typeInfrastructureManager);
			this.RemoteType = this.RemoteObject.GetType();
		}
		
		[System.ComponentModel.Browsable(false)]
		[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
		protected virtual Microsoft.VisualStudio.Tools.Applications.RemoteObject RemoteObject {
			get {
				return this.remoteObject;
			}
			set {
				this.remoteObject = value;
			}
		}
		
		/// <summary>
		/// These getters match those of IExternalFileInfoClass, except that each PropertyInfo comes
		/// from the resolved class rather than from the interface.
		/// </summary>
		public System.String Name {
			get {
				System.Object[] args = new System.Object[0];
				if ((this.__vstaCacheName1 == null)) {
					this.__vstaCacheName1 = this.remoteType.GetProperty("Name", (System.Reflection.BindingFlags.GetProperty | (System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Public)), null, typeof(System.String), new System.Type[0], null);
				}
				return ((System.String)(((System.Reflection.PropertyInfo)(this.__vstaCacheName1)).GetValue(this, args)));
			}
		}
		
		public System.String SourcePath {
			get {
				System.Object[] args = new System.Object[0];
				if ((this.__vstaCacheSourcePath2 == null)) {
					this.__vstaCacheSourcePath2 = this.remoteType.GetProperty("SourcePath", (System.Reflection.BindingFlags.GetProperty | (System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Public)), null, typeof(System.String), new System.Type[0], null);
				}
				return ((System.String)(((System.Reflection.PropertyInfo)(this.__vstaCacheSourcePath2)).GetValue(this, args)));
			}
		}
		
		public System.String DeployPath {
			get {
				System.Object[] args = new System.Object[0];
				if ((this.__vstaCacheDeployPath3 == null)) {
					this.__vstaCacheDeployPath3 = this.remoteType.GetProperty("DeployPath", (System.Reflection.BindingFlags.GetProperty | (System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Public)), null, typeof(System.String), new System.Type[0], null);
				}
				return ((System.String)(((System.Reflection.PropertyInfo)(this.__vstaCacheDeployPath3)).GetValue(this, args)));
			}
		}
		
		public System.Int64 FileSize {
			get {
				System.Object[] args = new System.Object[0];
				if ((this.__vstaCacheFileSize4 == null)) {
					this.__vstaCacheFileSize4 = this.remoteType.GetProperty("FileSize", (System.Reflection.BindingFlags.GetProperty | (System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Public)), null, typeof(System.Int64), new System.Type[0], null);
				}
				return ((System.Int64)(((System.Reflection.PropertyInfo)(this.__vstaCacheFileSize4)).GetValue(this, args)));
			}
		}
		
		public System.DateTime FileTimeStamp {
			get {
				System.Object[] args = new System.Object[0];
				if ((this.__vstaCacheFileTimeStamp5 == null)) {
					this.__vstaCacheFileTimeStamp5 = this.remoteType.GetProperty("FileTimeStamp", (System.Reflection.BindingFlags.GetProperty | (System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Public)), null, typeof(System.DateTime), new System.Type[0], null);
				}
				return ((System.DateTime)(((System.Reflection.PropertyInfo)(this.__vstaCacheFileTimeStamp5)).GetValue(this, args)));
			}
		}
		
		/// <summary>
		/// Passes the argument through unchanged inside a one-element array and returns the remote
		/// method's Boolean after unboxing it.
		/// </summary>
		public System.Boolean IsSameFile(Zendelor.AddIn.AddInManager.IExternalFileInfo TargetInfo) {
			System.Object[] args = new System.Object[] {
					TargetInfo};
			if ((this.__vstaCacheIsSameFile0 == null)) {
				this.__vstaCacheIsSameFile0 = this.remoteType.GetMethod("IsSameFile", (System.Reflection.BindingFlags.InvokeMethod | (System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Public)), null, new System.Type[] {
							typeof(Zendelor.AddIn.AddInManager.IExternalFileInfo)}, null);
			}
			return ((System.Boolean)(((System.Reflection.MethodInfo)(this.__vstaCacheIsSameFile0)).Invoke(this, args)));
		}
	}
}
