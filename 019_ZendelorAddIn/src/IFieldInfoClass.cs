/*
 * Proxies a remote add-in object through the IFieldInfo interface rather than through a concrete
 * class, reading InOnly, MustBeValid and Name by reflection. The constructor wraps the supplied
 * contract in a RemoteObject and passes that object's runtime type to RemoteType. When the runtime
 * type is not the interface itself, RemoteType narrows it to the implemented interface, so every
 * later property lookup is made against the interface's members. Each getter resolves its
 * PropertyInfo once, caches it and invokes it with this proxy as the target. Because the lookups
 * depend on RemoteType, the constructor sets it last.
 */
#pragma warning disable 1591
namespace Zendelor.AddIn {
    
    
    /// <summary>
    /// Visual Studio proxy for instances of a COM-exposed default COM interface named Zendelor.AddIn.AddInManager.IFieldInfo.
    /// </summary>
    [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Never)]
    [global::System.ComponentModel.BrowsableAttribute(false)]
    public class IFieldInfoClass : Microsoft.VisualStudio.Tools.Applications.IProxy, global::Zendelor.AddIn.AddInManager.IFieldInfo {
        
        private global::Microsoft.VisualStudio.Tools.Applications.RemoteObject remoteObject;
        
        /// <summary>
        /// Holds either the runtime type itself, when it is the interface, or the interface found
        /// on it. Getters search only this type.
        /// </summary>
        private global::System.Type remoteType;
        
        /// <summary>
        /// Per-property reflection caches, each filled on first read and reused afterwards.
        /// </summary>
        private global::System.Reflection.MemberInfo __vstaCacheInOnly0;
        
        private global::System.Reflection.MemberInfo __vstaCacheMustBeValid1;
        
        private global::System.Reflection.MemberInfo __vstaCacheName2;
        
        /// <summary>
        /// The type of the remote object. Does not inherit from the remoteObject field, because of interfaces that may not have a
        /// concrete type.
        /// </summary>
        internal global::System.Type RemoteType {
            get {
                return this.remoteType;
            }
            set {
                // Only the first non-null assignment is kept; later assignments are ignored.
                if ((this.remoteType == null)) {
                    this.remoteType = value;
                    // Unlike the base-type walk used for concrete classes, a class type that
                    // implements IFieldInfo is replaced here by the interface type returned from
                    // GetInterface. For example, a remote class implementing the interface yields
                    // the interface, whose InOnly, MustBeValid and Name are then looked up.
                    // GetInterface returns null when the type does not implement an interface by
                    // that name.
                    if ((string.CompareOrdinal(this.remoteType.FullName, "Zendelor.AddIn.AddInManager.IFieldInfo") != 0)) {
                        this.remoteType = this.remoteType.GetInterface("Zendelor.AddIn.AddInManager.IFieldInfo");
                    }
                }
            }
        }

        /// <summary>
        /// The ContractReference for the remote object.
        /// </summary>
        global::System.AddIn.Contract.IContract Microsoft.VisualStudio.Tools.Applications.IProxy.Contract {
            get {
                // Returns the wrapped RemoteObject's contract by casting it to IProxy.
                return ((Microsoft.VisualStudio.Tools.Applications.IProxy)(this.RemoteObject)).Contract;
            }
        }

        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Never)]
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public IFieldInfoClass(global::System.AddIn.Contract.IContract contract, global::Microsoft.VisualStudio.Tools.Applications.TypeInfrastructureManager typeInfrastructureManager) {
            // remoteObject is cleared before the argument checks, so a failed check leaves no
            // half-built state behind.
            this.remoteObject = null;
            if ((contract == null)) {
                throw new global::System.ArgumentNullException("contract");
            }
            if ((typeInfrastructureManager == null)) {
                throw new global::System.ArgumentNullException("typeInfrastructureManager");
            }
            // Asks the contract for its IRemoteObjectContract view, naming it by
            // assembly-qualified type name, and casts the answer.
            global::System.AddIn.Contract.Automation.IRemoteObjectContract typedContract = ((global::System.AddIn.Contract.Automation.IRemoteObjectContract)(contract.QueryContract(typeof(global::System.AddIn.Contract.Automation.IRemoteObjectContract).AssemblyQualifiedName)));
            // Must be null so that the RemoteType setter on the next-but-one line accepts the
            // first value.
            this.remoteType = null;
            this.RemoteObject = new global::Microsoft.VisualStudio.Tools.Applications.RemoteObject(typedContract, typeInfrastructureManager);
            // Runs after RemoteObject is assigned, because the type is read from that object.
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
                if ((this.__vstaCacheInOnly0 == null)) {
                    // Requires a public instance property named InOnly of type bool with no index
                    // parameters on the resolved interface type.
                    this.__vstaCacheInOnly0 = this.remoteType.GetProperty("InOnly", (System.Reflection.BindingFlags.Instance | (System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.GetProperty)), null, typeof(bool), new System.Type[0], null);
                }
                // Invokes the property with this proxy as the target and an empty index-argument
                // array, then unboxes the result to bool.
                return ((bool)(((System.Reflection.PropertyInfo)(this.__vstaCacheInOnly0)).GetValue(this, args)));
            }
        }
        
        public bool MustBeValid {
            get {
                object[] args = new object[0];
                if ((this.__vstaCacheMustBeValid1 == null)) {
                    this.__vstaCacheMustBeValid1 = this.remoteType.GetProperty("MustBeValid", (System.Reflection.BindingFlags.Instance | (System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.GetProperty)), null, typeof(bool), new System.Type[0], null);
                }
                return ((bool)(((System.Reflection.PropertyInfo)(this.__vstaCacheMustBeValid1)).GetValue(this, args)));
            }
        }
        
        public string Name {
            get {
                object[] args = new object[0];
                if ((this.__vstaCacheName2 == null)) {
                    // Same lookup pattern, matching a string-typed property. The cast yields null
                    // when the reflected value is null.
                    this.__vstaCacheName2 = this.remoteType.GetProperty("Name", (System.Reflection.BindingFlags.Instance | (System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.GetProperty)), null, typeof(string), new System.Type[0], null);
                }
                return ((string)(((System.Reflection.PropertyInfo)(this.__vstaCacheName2)).GetValue(this, args)));
            }
        }
    }
}
#pragma warning restore 1591
