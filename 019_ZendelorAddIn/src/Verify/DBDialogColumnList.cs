/*
 * Proxies a remote list of DBDialogColumn items, forwarding reads, removal, clearing and
 * enumeration through reflection. The constructor wraps the contract in a RemoteObject and stores
 * the type found by walking up from its runtime type to Zendelor.AddIn.Verify.DBDialogColumnList.
 * The indexer and Count are resolved as properties and RemoveAt, Clear and GetEnumerator as
 * methods. Each member is looked up once on that stored type, cached in its own field and invoked
 * with this proxy as the target. GetEnumerator's return type lets callers iterate the proxy with
 * foreach directly.
 */
#pragma warning disable 1591
namespace Zendelor.AddIn.Verify {
    
    
    /// <summary>
    /// Visual Studio proxy for instances of an actual addin concrete class.
    /// </summary>
    public class DBDialogColumnList : Microsoft.VisualStudio.Tools.Applications.IProxy {
        
        private global::Microsoft.VisualStudio.Tools.Applications.RemoteObject remoteObject;
        
        private global::System.Type remoteType;
        
        /// <summary>
        /// Lazily filled reflection caches, one per member, holding PropertyInfo for Item and Count
        /// and MethodInfo for the methods.
        /// </summary>
        private global::System.Reflection.MemberInfo __vstaCacheRemoveAt0;
        
        private global::System.Reflection.MemberInfo __vstaCacheClear1;
        
        private global::System.Reflection.MemberInfo __vstaCacheGetEnumerator2;
        
        private global::System.Reflection.MemberInfo __vstaCacheItem3;
        
        private global::System.Reflection.MemberInfo __vstaCacheCount4;
        
        /// <summary>
        /// The type of the remote object. Does not inherit from the remoteObject field, because of interfaces that may not have a
        /// concrete type.
        /// </summary>
        internal global::System.Type RemoteType {
            get {
                return this.remoteType;
            }
            set {
                // Only the first assignment is kept, which fixes the lookup type for the proxy's
                // lifetime.
                if ((this.remoteType == null)) {
                    this.remoteType = value;
                    // Walks base types until the full name matches this list type exactly. The
                    // runtime type's inheritance chain must contain that name.
                    while ((string.CompareOrdinal(this.remoteType.FullName, "Zendelor.AddIn.Verify.DBDialogColumnList") != 0)) {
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
                // Forwards to the wrapped RemoteObject's contract through its IProxy
                // implementation.
                return ((Microsoft.VisualStudio.Tools.Applications.IProxy)(this.RemoteObject)).Contract;
            }
        }

        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Never)]
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public DBDialogColumnList(global::System.AddIn.Contract.IContract contract, global::Microsoft.VisualStudio.Tools.Applications.TypeInfrastructureManager typeInfrastructureManager) {
            this.remoteObject = null;
            if ((contract == null)) {
                throw new global::System.ArgumentNullException("contract");
            }
            if ((typeInfrastructureManager == null)) {
                throw new global::System.ArgumentNullException("typeInfrastructureManager");
            }
            // Obtains the IRemoteObjectContract view of the contract by its assembly-qualified
            // name.
            global::System.AddIn.Contract.Automation.IRemoteObjectContract typedContract = ((global::System.AddIn.Contract.Automation.IRemoteObjectContract)(contract.QueryContract(typeof(global::System.AddIn.Contract.Automation.IRemoteObjectContract).AssemblyQualifiedName)));
            // Cleared before RemoteType is assigned so that the setter's null guard lets the first
            // value through.
            this.remoteType = null;
            this.RemoteObject = new global::Microsoft.VisualStudio.Tools.Applications.RemoteObject(typedContract, typeInfrastructureManager);
            // Must follow the RemoteObject assignment, because the type comes from that object.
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
        
        public Zendelor.AddIn.Verify.DBDialogColumn this[int Index] {
            get {
                // The index is boxed as the single index argument; for example, this[2] passes the
                // array {2}.
                object[] args = new object[] {
                        Index};
                if ((this.__vstaCacheItem3 == null)) {
                    // A C# indexer is reflected as a property named Item, so the lookup matches
                    // Item returning DBDialogColumn with exactly one int parameter.
                    this.__vstaCacheItem3 = this.remoteType.GetProperty("Item", (System.Reflection.BindingFlags.Instance | (System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.GetProperty)), null, typeof(Zendelor.AddIn.Verify.DBDialogColumn), new System.Type[] {
                                typeof(int)}, null);
                }
                // Reads through the cached PropertyInfo with this proxy as the target and casts
                // the result to DBDialogColumn.
                return ((Zendelor.AddIn.Verify.DBDialogColumn)(((System.Reflection.PropertyInfo)(this.__vstaCacheItem3)).GetValue(this, args)));
            }
        }

        public int Count {
            get {
                object[] args = new object[0];
                if ((this.__vstaCacheCount4 == null)) {
                    this.__vstaCacheCount4 = this.remoteType.GetProperty("Count", (System.Reflection.BindingFlags.Instance | (System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.GetProperty)), null, typeof(int), new System.Type[0], null);
                }
                // Unboxes the reflected value to int.
                return ((int)(((System.Reflection.PropertyInfo)(this.__vstaCacheCount4)).GetValue(this, args)));
            }
        }

        public void RemoveAt(int Index) {
            // The single argument array must match the one-int signature used in the lookup below.
            object[] args = new object[] {
                    Index};
            if ((this.__vstaCacheRemoveAt0 == null)) {
                // Resolves a public instance RemoveAt(int) once. The same pattern serves Clear
                // with an empty parameter list.
                this.__vstaCacheRemoveAt0 = this.remoteType.GetMethod("RemoveAt", (System.Reflection.BindingFlags.Public | (System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.InvokeMethod)), null, new System.Type[] {
                            typeof(int)}, null);
            }
            ((System.Reflection.MethodInfo)(this.__vstaCacheRemoveAt0)).Invoke(this, args);
        }

        public void Clear() {
            object[] args = new object[0];
            if ((this.__vstaCacheClear1 == null)) {
                this.__vstaCacheClear1 = this.remoteType.GetMethod("Clear", (System.Reflection.BindingFlags.Public | (System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.InvokeMethod)), null, new System.Type[0], null);
            }
            ((System.Reflection.MethodInfo)(this.__vstaCacheClear1)).Invoke(this, args);
        }

        /// <summary>
        /// Because foreach needs only a public GetEnumerator whose result has MoveNext and Current,
        /// callers can loop over this proxy without it implementing IEnumerable.
        /// </summary>
        public System.Collections.Generic.List<Zendelor.AddIn.Verify.DBDialogColumn>.Enumerator GetEnumerator() {
            object[] args = new object[0];
            if ((this.__vstaCacheGetEnumerator2 == null)) {
                this.__vstaCacheGetEnumerator2 = this.remoteType.GetMethod("GetEnumerator", (System.Reflection.BindingFlags.Public | (System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.InvokeMethod)), null, new System.Type[0], null);
            }
            // The Invoke result arrives boxed; the unboxing cast copies the List enumerator struct
            // out, and the caller iterates that copy.
            return ((System.Collections.Generic.List<Zendelor.AddIn.Verify.DBDialogColumn>.Enumerator)(((System.Reflection.MethodInfo)(this.__vstaCacheGetEnumerator2)).Invoke(this, args)));
        }
    }
}
#pragma warning restore 1591
