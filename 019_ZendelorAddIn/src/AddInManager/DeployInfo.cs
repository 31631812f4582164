/*
 * Exposes a deploy-information object that sits behind an add-in contract as a local IDeployInfo
 * proxy. The constructor turns the IContract into an IRemoteObjectContract and wraps it in a
 * RemoteObject. It then starts from that object's runtime type and walks up to the type whose full
 * name matches this class's own, which is the type every member lookup uses. Each property getter
 * and method finds its PropertyInfo or MethodInfo there by name, exact type and public instance
 * binding, keeps it in its own cache field, and invokes it with this proxy as the target.
 */
namespace Zendelor.AddIn.AddInManager {
	/// <summary>
	/// Implements IProxy, which exposes the contract behind the proxy, and IDeployInfo, whose
	/// members are all forwarded by reflection.
	/// </summary>
	public class DeployInfo: Microsoft.VisualStudio.Tools.Applications.IProxy, Zendelor.AddIn.AddInManager.IDeployInfo {
		internal System.Type RemoteType {
			get {
				return this.remoteType;
			}
			// Only the first assignment made while the field is null takes effect, and later ones
			// are ignored. The loop climbs BaseType until the full name equals this class's own,
			// so the supplied type must be, or derive from, a type of that name. For example, a
			// type two levels below it stops after two steps.
			set {
				if ((this.remoteType == null)) {
					this.remoteType = value;
					while ((System.String.CompareOrdinal(this.remoteType.FullName, "Zendelor.AddIn.AddInManager.DeployInfo") != 0)) {
						this.remoteType = this.remoteType.BaseType;
					}
				}
			}
		}
		
		/// <summary>
		/// Wrapper around the remote-object contract, assigned once in the constructor through the
		/// virtual RemoteObject property.
		/// </summary>
		private Microsoft.VisualStudio.Tools.Applications.RemoteObject remoteObject;
		
		/// <summary>
		/// Type that every reflective lookup below runs against; it is null until the constructor
		/// resolves it.
		/// </summary>
		private System.Type remoteType;
		
		/// <summary>
		/// Returns the contract held by the wrapped RemoteObject, read through that object's own
		/// IProxy implementation.
		/// </summary>
		System.AddIn.Contract.IContract Microsoft.VisualStudio.Tools.Applications.IProxy.Contract {
			get {
				return ((Microsoft.VisualStudio.Tools.Applications.IProxy)(this.RemoteObject)).Contract;
			}
		}
		
		/// <summary>
		/// One cache slot per forwarded member, where null means not yet found. The first call of a
		/// member fills its slot, and later calls on the same instance reuse the stored member
		/// instead of searching again.
		/// </summary>
		private System.Reflection.MemberInfo __vstaCacheIsSameFileList0 = null;
		
		
		private System.Reflection.MemberInfo __vstaCacheGetSizeOfFileList1 = null;
		
		
		private System.Reflection.MemberInfo __vstaCacheAddInType2 = null;
		
		
		private System.Reflection.MemberInfo __vstaCacheAddInName3 = null;
		
		
		private System.Reflection.MemberInfo __vstaCacheAssemblySourcePath4 = null;
		
		
		private System.Reflection.MemberInfo __vstaCacheAssemblyDeployPath5 = null;
		
		
		private System.Reflection.MemberInfo __vstaCacheAssemblySize6 = null;
		
		
		private System.Reflection.MemberInfo __vstaCacheAssemblyTimeStamp7 = null;
		
		
		private System.Reflection.MemberInfo __vstaCacheExternalFiles8 = null;
		
		[System.ComponentModel.Browsable(false)]
		[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
		public DeployInfo(System.AddIn.Contract.IContract contract, Microsoft.VisualStudio.Tools.Applications.TypeInfrastructureManager typeInfrastructureManager) {
			this.remoteObject = null;
			if ((contract == null)) {
				throw new System.ArgumentNullException("contract");
			}
			if ((typeInfrastructureManager == null)) {
				throw new System.ArgumentNullException("typeInfrastructureManager");
			}
			System.AddIn.Contract.Automation.IRemoteObjectContract remoteObjectContract;
			// Asks the contract for its IRemoteObjectContract view, naming that interface by its
			// assembly-qualified name, and casts the answer.
			remoteObjectContract = ((System.AddIn.Contract.Automation.IRemoteObjectContract)(contract.QueryContract(typeof(System.AddIn.Contract.Automation.IRemoteObjectContract).AssemblyQualifiedName)));
			// Clearing the field lets the one-time RemoteType setter accept the resolved type.
			// RemoteObject has to be assigned before RemoteType, because the type is read from
			// that object. Both steps go through the virtual property, so a derived override of
			// RemoteObject runs here, before any derived constructor body.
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
		/// Looks up a public instance property with no index parameters and exact type EAddInType,
		/// reads it with this proxy as the target, and casts the boxed result back to the enum.
		/// </summary>
		public Zendelor.AddIn.AddInManager.EAddInType AddInType {
			get {
				System.Object[] args = new System.Object[0];
				if ((this.__vstaCacheAddInType2 == null)) {
					this.__vstaCacheAddInType2 = this.remoteType.GetProperty("AddInType", (System.Reflection.BindingFlags.GetProperty | (System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Public)), null, typeof(Zendelor.AddIn.AddInManager.EAddInType), new System.Type[0], null);
				}
				return ((Zendelor.AddIn.AddInManager.EAddInType)(((System.Reflection.PropertyInfo)(this.__vstaCacheAddInType2)).GetValue(this, args)));
			}
		}
		
		public System.String AddInName {
			get {
				System.Object[] args = new System.Object[0];
				if ((this.__vstaCacheAddInName3 == null)) {
					this.__vstaCacheAddInName3 = this.remoteType.GetProperty("AddInName", (System.Reflection.BindingFlags.GetProperty | (System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Public)), null, typeof(System.String), new System.Type[0], null);
				}
				return ((System.String)(((System.Reflection.PropertyInfo)(this.__vstaCacheAddInName3)).GetValue(this, args)));
			}
		}
		
		public System.String AssemblySourcePath {
			get {
				System.Object[] args = new System.Object[0];
				if ((this.__vstaCacheAssemblySourcePath4 == null)) {
					this.__vstaCacheAssemblySourcePath4 = this.remoteType.GetProperty("AssemblySourcePath", (System.Reflection.BindingFlags.GetProperty | (System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Public)), null, typeof(System.String), new System.Type[0], null);
				}
				return ((System.String)(((System.Reflection.PropertyInfo)(this.__vstaCacheAssemblySourcePath4)).GetValue(this, args)));
			}
		}
		
		public System.String AssemblyDeployPath {
			get {
				System.Object[] args = new System.Object[0];
				if ((this.__vstaCacheAssemblyDeployPath5 == null)) {
					this.__vstaCacheAssemblyDeployPath5 = this.remoteType.GetProperty("AssemblyDeployPath", (System.Reflection.BindingFlags.GetProperty | (System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Public)), null, typeof(System.String), new System.Type[0], null);
				}
				return ((System.String)(((System.Reflection.PropertyInfo)(this.__vstaCacheAssemblyDeployPath5)).GetValue(this, args)));
			}
		}
		
		/// <summary>
		/// The reflective read returns object, so the result is unboxed to Int64. The lookup
		/// accepts only a property typed exactly Int64.
		/// </summary>
		public System.Int64 AssemblySize {
			get {
				System.Object[] args = new System.Object[0];
				if ((this.__vstaCacheAssemblySize6 == null)) {
					this.__vstaCacheAssemblySize6 = this.remoteType.GetProperty("AssemblySize", (System.Reflection.BindingFlags.GetProperty | (System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Public)), null, typeof(System.Int64), new System.Type[0], null);
				}
				return ((System.Int64)(((System.Reflection.PropertyInfo)(this.__vstaCacheAssemblySize6)).GetValue(this, args)));
			}
		}
		
		public System.DateTime AssemblyTimeStamp {
			get {
				System.Object[] args = new System.Object[0];
				if ((this.__vstaCacheAssemblyTimeStamp7 == null)) {
					this.__vstaCacheAssemblyTimeStamp7 = this.remoteType.GetProperty("AssemblyTimeStamp", (System.Reflection.BindingFlags.GetProperty | (System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Public)), null, typeof(System.DateTime), new System.Type[0], null);
				}
				return ((System.DateTime)(((System.Reflection.PropertyInfo)(this.__vstaCacheAssemblyTimeStamp7)).GetValue(this, args)));
			}
		}
		
		/// <summary>
		/// Returns the array exactly as the reflective read produces it, cast to
		/// IExternalFileInfo[].
		/// </summary>
		public Zendelor.AddIn.AddInManager.IExternalFileInfo[] ExternalFiles {
			get {
				System.Object[] args = new System.Object[0];
				if ((this.__vstaCacheExternalFiles8 == null)) {
					this.__vstaCacheExternalFiles8 = this.remoteType.GetProperty("ExternalFiles", (System.Reflection.BindingFlags.GetProperty | (System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Public)), null, typeof(Zendelor.AddIn.AddInManager.IExternalFileInfo[]), new System.Type[0], null);
				}
				return ((Zendelor.AddIn.AddInManager.IExternalFileInfo[])(((System.Reflection.PropertyInfo)(this.__vstaCacheExternalFiles8)).GetValue(this, args)));
			}
		}
		
		/// <summary>
		/// TargetInfo is forwarded as the single element of the argument array. The method is
		/// matched by name and by its one parameter type, IDeployInfo, and its boxed Boolean result
		/// is unboxed.
		/// </summary>
		public System.Boolean IsSameFileList(Zendelor.AddIn.AddInManager.IDeployInfo TargetInfo) {
			System.Object[] args = new System.Object[] {
					TargetInfo};
			if ((this.__vstaCacheIsSameFileList0 == null)) {
				this.__vstaCacheIsSameFileList0 = this.remoteType.GetMethod("IsSameFileList", (System.Reflection.BindingFlags.InvokeMethod | (System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Public)), null, new System.Type[] {
							typeof(Zendelor.AddIn.AddInManager.IDeployInfo)}, null);
			}
			return ((System.Boolean)(((System.Reflection.MethodInfo)(this.__vstaCacheIsSameFileList0)).Invoke(this, args)));
		}
		
		/// <summary>
		/// The empty Type array selects the parameterless overload, and the Int64 result is unboxed
		/// from the invocation.
		/// </summary>
		public System.Int64 GetSizeOfFileList() {
			System.Object[] args = new System.Object[0];
			if ((this.__vstaCacheGetSizeOfFileList1 == null)) {
				this.__vstaCacheGetSizeOfFileList1 = this.remoteType.GetMethod("GetSizeOfFileList", (System.Reflection.BindingFlags.InvokeMethod | (System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Public)), null, new System.Type[0], null);
			}
			return ((System.Int64)(((System.Reflection.MethodInfo)(this.__vstaCacheGetSizeOfFileList1)).Invoke(this, args)));
		}
	}
}
