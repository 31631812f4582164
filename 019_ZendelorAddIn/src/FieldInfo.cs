/*
 * Wraps a remote add-in object in a typed proxy whose InOnly, MustBeValid and Name getters are
 * answered by reflection. The constructor turns the supplied contract into a RemoteObject. It then
 * records a type found by walking up from that object's runtime type to the base type named
 * Zendelor.AddIn.AddInManager.FieldInfo. The first time each getter runs, it looks its property up
 * on that recorded type, caches the result in its own field and invokes it with the proxy as the
 * target. RemoteType must be set before any getter runs, and the constructor does this.
 */
#pragma warning disable 1591
namespace Zendelor.AddIn {
    
    
    /// <summary>
    /// Visual Studio proxy for instances of an actual addin concrete class.
    /// </summary>
    public class FieldInfo : Microsoft.VisualStudio.Tools.Applications.IProxy, Zendelor.AddIn.AddInManager.IFieldInfo {
        
        private global::Microsoft.VisualStudio.Tools.Applications.RemoteObject remoteObject;
        
        /// <summary>
        /// The type that every getter searches for its property. It stays null until the
        /// constructor assigns RemoteType, and no getter lookup can run against a null value here.
        /// </summary>
        private global::System.Type remoteType;
        
        /// <summary>
        /// Reflection caches, one per property, filled the first time each getter runs so that each
        /// lookup happens once per proxy instance. They are typed as MemberInfo and cast back to
        /// PropertyInfo where they are used.
        /// </summary>
        private global::System.Reflection.MemberInfo __vstaCacheInOnly1;
        
        private global::System.Reflection.MemberInfo __vstaCacheMustBeValid2;
        
        private global::System.Reflection.MemberInfo __vstaCacheName3;
        
        /// <summary>
        /// The type of the remote object. Does not inherit from the remoteObject field, because of interfaces that may not have a
        /// concrete type.
        /// </summary>
        internal global::System.Type RemoteType {
            get {
                return this.remoteType;
            }
            set {
                // Only the first assignment takes effect, so the resolved type cannot change after
                // construction.
                if ((this.remoteType == null)) {
                    this.remoteType = value;
                    // Climbs BaseType until the full name matches exactly under ordinal
                    // comparison. A runtime type that already has this name stops at once; a type
                    // two levels below it takes two steps. The inheritance chain must contain a
                    // type with this name.
                    while ((string.CompareOrdinal(this.remoteType.FullName, "Zendelor.AddIn.AddInManager.FieldInfo") != 0)) {
                        this.remoteType = this.remoteType.BaseType;
                    }
                }
            }
        }

        /// <summary>
        /// The ContractReference for the remote object.
        /// </summary>
        global::System.AddIn.Contract.IContract Microsoft.VisualStudio.Tools.Applications.IProxy.Contract {
            get {
                // Delegates to the wrapped RemoteObject's own contract through its IProxy
                // implementation.
                return ((Microsoft.VisualStudio.Tools.Applications.IProxy)(this.RemoteObject)).Contract;
            }
        }

        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Never)]
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public FieldInfo(global::System.AddIn.Contract.IContract contract, global::Microsoft.VisualStudio.Tools.Applications.TypeInfrastructureManager typeInfrastructureManager) {
            this.remoteObject = null;
            if ((contract == null)) {
                throw new global::System.ArgumentNullException("contract");
            }
            if ((typeInfrastructureManager == null)) {
                throw new global::System.ArgumentNullException("typeInfrastructureManager");
            }
            global::System.AddIn.Contract.Automation.IRemoteObjectContract typedContract = ((global::System.AddIn.Contract.Automation.IRemoteObjectContract)(contract.QueryContract(typeof(global::System.AddIn.Contract.Automation.IRemoteObjectContract).AssemblyQualifiedName)));
            // Cleared just before RemoteType is assigned so that the setter's null guard accepts
            // the value.
            this.remoteType = null;
            // The RemoteObject must exist before the next line reads its runtime type. Both lines
            // go through the virtual property, so a subclass override is called here, before the
            // subclass constructor body runs.
            this.RemoteObject = new global::Microsoft.VisualStudio.Tools.Applications.RemoteObject(typedContract, typeInfrastructureManager);
            this.RemoteType = this.RemoteObject.GetType();
        }

        /// <summary>
        /// The RemoteObject for the remote object.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Never)]
        [global::System.ComponentModel.BrowsableAttribute(false)]
        protected virtual global::Microsoft.VisualStudio.Tools.Applications.RemoteObject RemoteObject {
            get {
                return this.remoteObject;
            }
            set {
                this.remoteObject = value;
            }
        }

        public bool InOnly {
            get {
                object[] args = new object[0];
                if ((this.__vstaCacheInOnly1 == null)) {
                    this.__vstaCacheInOnly1 = this.remoteType.GetProperty("InOnly", (System.Reflection.BindingFlags.Instance | (System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.GetProperty)), null, typeof(bool), new System.Type[0], null);
                }
                // Reads through the cached PropertyInfo with this proxy, not remoteObject, as the
                // target, then unboxes the result to bool. MustBeValid and Name follow the same
                // pattern with their own cache fields.
                return ((bool)(((System.Reflection.PropertyInfo)(this.__vstaCacheInOnly1)).GetValue(this, args)));
            }
        }

        public bool MustBeValid {
            get {
                object[] args = new object[0];
                if ((this.__vstaCacheMustBeValid2 == null)) {
                    this.__vstaCacheMustBeValid2 = this.remoteType.GetProperty("MustBeValid", (System.Reflection.BindingFlags.Instance | (System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.GetProperty)), null, typeof(bool), new System.Type[0], null);
                }
                return ((bool)(((System.Reflection.PropertyInfo)(this.__vstaCacheMustBeValid2)).GetValue(this, args)));
            }
        }

        public string Name {
            get {
                object[] args = new object[0];
                if ((this.__vstaCacheName3 == null)) {
                    this.__vstaCacheName3 = this.remoteType.GetProperty("Name", (System.Reflection.BindingFlags.Instance | (System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.GetProperty)), null, typeof(string), new System.Type[0], null);
                }
                return ((string)(((System.Reflection.PropertyInfo)(this.__vstaCacheName3)).GetValue(this, args)));
            }
        }
    }
}
#pragma warning restore 1591
