/*
 * Proxies a remote dialog configuration, exposing table name, column list, sort, focus, result
 * limit and autostart settings and a method that adds a column. The constructor wraps the contract
 * in a RemoteObject and records the type reached by walking up from its runtime type to
 * Zendelor.AddIn.Verify.DBDialogConfig. Each property and AddNewColumn resolve their reflection
 * member on that recorded type the first time they are used. They cache it in a dedicated field
 * and invoke it with this proxy as the target. Read-write properties share one cache field between
 * getter and setter, so whichever accessor runs first performs the lookup. Columns is read-only
 * and returns a DBDialogColumnList proxy.
 */
#pragma warning disable 1591
namespace Zendelor.AddIn.Verify {
    
    
    /// <summary>
    /// Visual Studio proxy for instances of an actual addin concrete class.
    /// </summary>
    public class DBDialogConfig : Microsoft.VisualStudio.Tools.Applications.IProxy {
        
        private global::Microsoft.VisualStudio.Tools.Applications.RemoteObject remoteObject;
        
        /// <summary>
        /// The lookup type for every member; it must be set before any property or AddNewColumn is
        /// used, and the constructor does this.
        /// </summary>
        private global::System.Type remoteType;
        
        /// <summary>
        /// Reflection caches for the properties, each shared by a property's getter and setter.
        /// They hold PropertyInfo values typed as MemberInfo.
        /// </summary>
        private global::System.Reflection.MemberInfo __vstaCacheTableName2;
        
        private global::System.Reflection.MemberInfo __vstaCacheColumns3;
        
        private global::System.Reflection.MemberInfo __vstaCacheSortBy4;
        
        private global::System.Reflection.MemberInfo __vstaCacheStartFocus5;
        
        private global::System.Reflection.MemberInfo __vstaCacheMaxDBReturnItems6;
        
        private global::System.Reflection.MemberInfo __vstaCacheAutostart7;
        
        /// <summary>
        /// MethodInfo cache for AddNewColumn, resolved on the first call.
        /// </summary>
        private global::System.Reflection.MemberInfo __vstaCacheAddNewColumn0;
        
        /// <summary>
        /// The type of the remote object. Does not inherit from the remoteObject field, because of interfaces that may not have a
        /// concrete type.
        /// </summary>
        internal global::System.Type RemoteType {
            get {
                return this.remoteType;
            }
            set {
                // Ignores every assignment after the first, so the recorded type stays fixed.
                if ((this.remoteType == null)) {
                    this.remoteType = value;
                    // Climbs BaseType until the full name equals this configuration type under
                    // ordinal comparison. The runtime type must have such an ancestor or be that
                    // type.
                    while ((string.CompareOrdinal(this.remoteType.FullName, "Zendelor.AddIn.Verify.DBDialogConfig") != 0)) {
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
                // Returns the wrapped RemoteObject's contract via its IProxy implementation.
                return ((Microsoft.VisualStudio.Tools.Applications.IProxy)(this.RemoteObject)).Contract;
            }
        }

        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Never)]
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public DBDialogConfig(global::System.AddIn.Contract.IContract contract, global::Microsoft.VisualStudio.Tools.Applications.TypeInfrastructureManager typeInfrastructureManager) {
            // The field is cleared first, and remoteType is cleared below, so construction starts
            // from a known empty state.
            this.remoteObject = null;
            if ((contract == null)) {
                throw new global::System.ArgumentNullException("contract");
            }
            if ((typeInfrastructureManager == null)) {
                throw new global::System.ArgumentNullException("typeInfrastructureManager");
            }
            // Requests the IRemoteObjectContract view by assembly-qualified name and casts the
            // returned contract to it.
            global::System.AddIn.Contract.Automation.IRemoteObjectContract typedContract = ((global::System.AddIn.Contract.Automation.IRemoteObjectContract)(contract.QueryContract(typeof(global::System.AddIn.Contract.Automation.IRemoteObjectContract).AssemblyQualifiedName)));
            this.remoteType = null;
            // Goes through the virtual RemoteObject property, so a subclass override is invoked
            // during base construction.
            this.RemoteObject = new global::Microsoft.VisualStudio.Tools.Applications.RemoteObject(typedContract, typeInfrastructureManager);
            // Must follow the previous line, because the recorded type is derived from the
            // RemoteObject just created.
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

        public string TableName {
            get {
                object[] args = new object[0];
                if ((this.__vstaCacheTableName2 == null)) {
                    // Finds a public instance string property named TableName without index
                    // parameters.
                    this.__vstaCacheTableName2 = this.remoteType.GetProperty("TableName", (System.Reflection.BindingFlags.Instance | (System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.GetProperty)), null, typeof(string), new System.Type[0], null);
                }
                // Reads with this proxy as the target and casts to string; a null reflected value
                // stays null.
                return ((string)(((System.Reflection.PropertyInfo)(this.__vstaCacheTableName2)).GetValue(this, args)));
            }
            set {
                // Empty index arguments: TableName is not indexed, so SetValue receives only the
                // new value.
                object[] args = new object[0];
                // Shares the cache with the getter; if the getter ran first, its PropertyInfo is
                // reused here. The same property is found either way, because the name, type and
                // empty parameter list are identical.
                if ((this.__vstaCacheTableName2 == null)) {
                    this.__vstaCacheTableName2 = this.remoteType.GetProperty("TableName", (System.Reflection.BindingFlags.Instance | (System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.SetProperty)), null, typeof(string), new System.Type[0], null);
                }
                ((System.Reflection.PropertyInfo)(this.__vstaCacheTableName2)).SetValue(this, value, args);
            }
        }

        public Zendelor.AddIn.Verify.DBDialogColumnList Columns {
            get {
                object[] args = new object[0];
                if ((this.__vstaCacheColumns3 == null)) {
                    // Matches a property typed DBDialogColumnList with no parameters. There is no
                    // setter, so the list is changed only through the returned proxy's RemoveAt
                    // and Clear.
                    this.__vstaCacheColumns3 = this.remoteType.GetProperty("Columns", (System.Reflection.BindingFlags.Instance | (System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.GetProperty)), null, typeof(Zendelor.AddIn.Verify.DBDialogColumnList), new System.Type[0], null);
                }
                // Casts the reflected value to the DBDialogColumnList proxy type.
                return ((Zendelor.AddIn.Verify.DBDialogColumnList)(((System.Reflection.PropertyInfo)(this.__vstaCacheColumns3)).GetValue(this, args)));
            }
        }

        public int SortBy {
            get {
                object[] args = new object[0];
                if ((this.__vstaCacheSortBy4 == null)) {
                    this.__vstaCacheSortBy4 = this.remoteType.GetProperty("SortBy", (System.Reflection.BindingFlags.Instance | (System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.GetProperty)), null, typeof(int), new System.Type[0], null);
                }
                // Unboxes the reflected value to int.
                return ((int)(((System.Reflection.PropertyInfo)(this.__vstaCacheSortBy4)).GetValue(this, args)));
            }
            set {
                object[] args = new object[0];
                if ((this.__vstaCacheSortBy4 == null)) {
                    // The setter passes any int straight through. For example, setting SortBy to 3
                    // calls SetValue(this, 3, empty args) and makes no range check of its own.
                    this.__vstaCacheSortBy4 = this.remoteType.GetProperty("SortBy", (System.Reflection.BindingFlags.Instance | (System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.SetProperty)), null, typeof(int), new System.Type[0], null);
                }
                ((System.Reflection.PropertyInfo)(this.__vstaCacheSortBy4)).SetValue(this, value, args);
            }
        }

        public int StartFocus {
            get {
                object[] args = new object[0];
                if ((this.__vstaCacheStartFocus5 == null)) {
                    this.__vstaCacheStartFocus5 = this.remoteType.GetProperty("StartFocus", (System.Reflection.BindingFlags.Instance | (System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.GetProperty)), null, typeof(int), new System.Type[0], null);
                }
                // Same get pattern as SortBy, using its own cache field.
                return ((int)(((System.Reflection.PropertyInfo)(this.__vstaCacheStartFocus5)).GetValue(this, args)));
            }
            set {
                object[] args = new object[0];
                if ((this.__vstaCacheStartFocus5 == null)) {
                    // Same set pattern as SortBy. The first accessor used on StartFocus fills the
                    // shared cache.
                    this.__vstaCacheStartFocus5 = this.remoteType.GetProperty("StartFocus", (System.Reflection.BindingFlags.Instance | (System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.SetProperty)), null, typeof(int), new System.Type[0], null);
                }
                ((System.Reflection.PropertyInfo)(this.__vstaCacheStartFocus5)).SetValue(this, value, args);
            }
        }

        public int MaxDBReturnItems {
            get {
                object[] args = new object[0];
                if ((this.__vstaCacheMaxDBReturnItems6 == null)) {
                    // Looks up the int-typed MaxDBReturnItems once and reuses the result for both
                    // reads and writes.
                    this.__vstaCacheMaxDBReturnItems6 = this.remoteType.GetProperty("MaxDBReturnItems", (System.Reflection.BindingFlags.Instance | (System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.GetProperty)), null, typeof(int), new System.Type[0], null);
                }
                return ((int)(((System.Reflection.PropertyInfo)(this.__vstaCacheMaxDBReturnItems6)).GetValue(this, args)));
            }
            set {
                object[] args = new object[0];
                if ((this.__vstaCacheMaxDBReturnItems6 == null)) {
                    // Writes the value unchanged through the shared cached PropertyInfo. Zero or
                    // negative values are forwarded as given.
                    this.__vstaCacheMaxDBReturnItems6 = this.remoteType.GetProperty("MaxDBReturnItems", (System.Reflection.BindingFlags.Instance | (System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.SetProperty)), null, typeof(int), new System.Type[0], null);
                }
                ((System.Reflection.PropertyInfo)(this.__vstaCacheMaxDBReturnItems6)).SetValue(this, value, args);
            }
        }

        public bool Autostart {
            get {
                object[] args = new object[0];
                if ((this.__vstaCacheAutostart7 == null)) {
                    this.__vstaCacheAutostart7 = this.remoteType.GetProperty("Autostart", (System.Reflection.BindingFlags.Instance | (System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.GetProperty)), null, typeof(bool), new System.Type[0], null);
                }
                // Unboxes the reflected value to bool.
                return ((bool)(((System.Reflection.PropertyInfo)(this.__vstaCacheAutostart7)).GetValue(this, args)));
            }
            set {
                object[] args = new object[0];
                if ((this.__vstaCacheAutostart7 == null)) {
                    // Setter lookup for Autostart, reached only when the getter has not already
                    // filled the cache.
                    this.__vstaCacheAutostart7 = this.remoteType.GetProperty("Autostart", (System.Reflection.BindingFlags.Instance | (System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.SetProperty)), null, typeof(bool), new System.Type[0], null);
                }
                ((System.Reflection.PropertyInfo)(this.__vstaCacheAutostart7)).SetValue(this, value, args);
            }
        }
        
        public Zendelor.AddIn.Verify.DBDialogColumn AddNewColumn(string DBColumn, string DisplayName, string StartValue, Zendelor.AddIn.DCAT.EDBSearchMode DBSearchMode, bool AsterixBeforeSearchText, bool AsterixAfterSearchText, int ColumnWidth, bool ColumnVisible) {
            // Arguments are boxed in declaration order, which must match the parameter-type array
            // below. For example, AddNewColumn("ID", "Key", "A", mode, false, true, 80, true)
            // passes {"ID", "Key", "A", mode, false, true, 80, true}.
            object[] args = new object[] {
                    DBColumn,
                    DisplayName,
                    StartValue,
                    DBSearchMode,
                    AsterixBeforeSearchText,
                    AsterixAfterSearchText,
                    ColumnWidth,
                    ColumnVisible};
            if ((this.__vstaCacheAddNewColumn0 == null)) {
                // Resolves the overload whose parameter types are exactly string, string, string,
                // EDBSearchMode, bool, bool, int, bool, in that order. A change to the signature
                // must update this array and the argument array together.
                this.__vstaCacheAddNewColumn0 = this.remoteType.GetMethod("AddNewColumn", (System.Reflection.BindingFlags.Public | (System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.InvokeMethod)), null, new System.Type[] {
                            typeof(string),
                            typeof(string),
                            typeof(string),
                            typeof(Zendelor.AddIn.DCAT.EDBSearchMode),
                            typeof(bool),
                            typeof(bool),
                            typeof(int),
                            typeof(bool)}, null);
            }
            // Invokes the cached method with this proxy as the target and casts the result to
            // DBDialogColumn; a null result stays null.
            return ((Zendelor.AddIn.Verify.DBDialogColumn)(((System.Reflection.MethodInfo)(this.__vstaCacheAddNewColumn0)).Invoke(this, args)));
        }
    }
}
#pragma warning restore 1591
