/*
 * Caller-side proxies for constraint lists, constraints and field lists whose real objects sit
 * behind a System.AddIn contract. Each class takes an IContract, asks it for an
 * IRemoteObjectContract, wraps that in a RemoteObject and records a reflection Type for it. Every
 * public member then finds the same-named member on that Type once, caches it, and invokes it with
 * its own arguments. The I…Class proxies resolve the Type through the named interface, while
 * ConstraintInfoList and ConstraintInfo walk base types to the named class. Indexers and Fields
 * return ConstraintInfo, FieldInfoList and FieldInfo, so moving from a list to an item to its
 * fields goes through proxies like these.
 */
namespace Zendelor.AddIn.AddInManager
{
    using System;
    using System.AddIn.Contract;
    using System.AddIn.Contract.Automation;
    using System.Collections;
    using System.Collections.Generic;
    using System.ComponentModel;
    using Microsoft.VisualStudio.Tools.Applications;
    
    
    /// <summary>
    /// Interface-shaped proxy for IConstraintInfoList that forwards its indexers and Exists by
    /// reflection to the remote object. It is hidden from designers and IntelliSense by the two
    /// attributes.
    /// </summary>
    [EditorBrowsableAttribute(EditorBrowsableState.Never)]
    [BrowsableAttribute(false)]
    public class IConstraintInfoListClass : IProxy, IConstraintInfoList
    {
        
        /// <summary>
        /// Wrapper around the contract's IRemoteObjectContract. It is set once in the constructor
        /// and read by IProxy.Contract.
        /// </summary>
        private RemoteObject remoteObject = null;
        
        /// <summary>
        /// Reflection type that every cached member lookup below is resolved against. It is
        /// narrowed to the IConstraintInfoList interface by the RemoteType setter.
        /// </summary>
        private Type remoteType = null;
        
        /// <summary>
        /// Lazily filled cache for the Exists(string) MethodInfo. It stays null until the first
        /// Exists call.
        /// </summary>
        private System.Reflection.MemberInfo __vstaCacheExists0;
        
        /// <summary>
        /// Separate caches for the two Item indexers. They cannot share one field because the int
        /// and string overloads are different PropertyInfo objects.
        /// </summary>
        private System.Reflection.MemberInfo __vstaCacheItem1;
        
        private System.Reflection.MemberInfo __vstaCacheItem2;
        
        /// <summary>
        /// Write-once type holder. The setter ignores every assignment after the first non-null
        /// one, so later writes cannot move lookups to another type.
        /// </summary>
        internal Type RemoteType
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
                    // Ordinal comparison means the name must match exactly, including case. If the
                    // runtime type already is the interface, it is kept as is.
                    if ((string.CompareOrdinal(this.remoteType.FullName, "Zendelor.AddIn.AddInManager.IConstraintInfoList") != 0))
                    {
                        // Type.GetInterface returns null when no implemented interface has this
                        // name, and remoteType would then be null for all member lookups.
                        this.remoteType = this.remoteType.GetInterface("Zendelor.AddIn.AddInManager.IConstraintInfoList");
                    }
                }
            }
        }
        
        /// <summary>
        /// Explicit IProxy member, reachable only through an IProxy reference. It hands out the
        /// wrapped RemoteObject's contract, not the IContract given to the constructor.
        /// </summary>
        System.AddIn.Contract.IContract IProxy.Contract
        {
            get
            {
                return ((IProxy)(this.RemoteObject)).Contract;
            }
        }
        
        /// <summary>
        /// Builds the proxy from a contract. The two null checks run before any query, so a null
        /// argument throws ArgumentNullException without touching the contract.
        /// </summary>
        [EditorBrowsableAttribute(EditorBrowsableState.Never)]
        [BrowsableAttribute(false)]
        public IConstraintInfoListClass(System.AddIn.Contract.IContract contract, TypeInfrastructureManager typeInfrastructureManager)
        {
            // Clears the backing field before validation, so a thrown argument check leaves no
            // wrapper set.
            this.remoteObject = null;
            if ((contract == null))
            {
                throw new System.ArgumentNullException("contract");
            }
            if ((typeInfrastructureManager == null))
            {
                throw new System.ArgumentNullException("typeInfrastructureManager");
            }
            // Looks up the remote-object facet of the contract by the assembly-qualified name of
            // IRemoteObjectContract. The explicit cast throws InvalidCastException if the returned
            // contract is of another type.
            System.AddIn.Contract.Automation.IRemoteObjectContract reference = ((System.AddIn.Contract.Automation.IRemoteObjectContract)(contract.QueryContract(typeof(System.AddIn.Contract.Automation.IRemoteObjectContract).AssemblyQualifiedName)));
            // Clearing remoteType here is what lets the write-once RemoteType setter below accept
            // the new value.
            this.remoteType = null;
            // RemoteObject must be assigned before RemoteType, because the next line reads its
            // type.
            this.RemoteObject = new RemoteObject(reference, typeInfrastructureManager);
            // The recorded type comes from the RemoteObject wrapper's GetType. The setter then
            // narrows it to the interface by name.
            this.RemoteType = this.RemoteObject.GetType();
        }

        /// <summary>
        /// Virtual so a derived proxy can supply its own wrapper. Because the constructor goes
        /// through this property, a derived override runs before that class's constructor body.
        /// </summary>
        [BrowsableAttribute(false)]
        [EditorBrowsableAttribute(EditorBrowsableState.Never)]
        protected virtual RemoteObject RemoteObject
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
        
        /// <summary>
        /// Integer indexer. For example, this[2] packs {2} as the argument array, finds Item(int)
        /// returning ConstraintInfo on the remote type, and reads it with that array.
        /// </summary>
        public ConstraintInfo this[int index]
        {
            get
            {
                object[] parameters = new object[] {
                        index};
                // The lookup runs only on the first access. Later calls reuse the cached
                // PropertyInfo and skip reflection search.
                if ((this.__vstaCacheItem1 == null))
                {
                    // Item is the default name C# gives indexers. Filtering by return type and a
                    // single int parameter selects this overload over the string one.
                    this.__vstaCacheItem1 = this.remoteType.GetProperty("Item", (System.Reflection.BindingFlags.Public 
                                    | (System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.GetProperty)), null, typeof(ConstraintInfo), new System.Type[] {
                                typeof(int)}, null);
                }
                // The proxy itself, not remoteObject, is the target passed to GetValue. The boxed
                // result is cast to ConstraintInfo.
                return ((ConstraintInfo)(((System.Reflection.PropertyInfo)(this.__vstaCacheItem1)).GetValue(this, parameters)));
            }
        }
        
        /// <summary>
        /// String-keyed indexer. It follows the same lookup-and-cache path as the integer one, but
        /// uses its own cache field and a string parameter type.
        /// </summary>
        public ConstraintInfo this[string index]
        {
            get
            {
                object[] parameters = new object[] {
                        index};
                if ((this.__vstaCacheItem2 == null))
                {
                    this.__vstaCacheItem2 = this.remoteType.GetProperty("Item", (System.Reflection.BindingFlags.Public 
                                    | (System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.GetProperty)), null, typeof(ConstraintInfo), new System.Type[] {
                                typeof(string)}, null);
                }
                return ((ConstraintInfo)(((System.Reflection.PropertyInfo)(this.__vstaCacheItem2)).GetValue(this, parameters)));
            }
        }
        
        /// <summary>
        /// Forwards Exists with the constraint name as the single argument. The remote bool result
        /// is unboxed on return.
        /// </summary>
        public bool Exists(string ConstraintName)
        {
            object[] parameters = new object[] {
                    ConstraintName};
            if ((this.__vstaCacheExists0 == null))
            {
                // InvokeMethod plus the exact string signature makes GetMethod return only the
                // one-argument public instance overload.
                this.__vstaCacheExists0 = this.remoteType.GetMethod("Exists", (System.Reflection.BindingFlags.Public 
                                | (System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.InvokeMethod)), null, new System.Type[] {
                            typeof(string)}, null);
            }
            // Casting the object returned by Invoke to bool unboxes it.
            return ((bool)(((System.Reflection.MethodInfo)(this.__vstaCacheExists0)).Invoke(this, parameters)));
        }
    }
    
    /// <summary>
    /// Class-shaped proxy for the constraint list. Besides the IConstraintInfoList members, it also
    /// offers generic and non-generic enumeration forwarded to the remote object.
    /// </summary>
    public class ConstraintInfoList : IProxy, IEnumerable<ConstraintInfo>, IEnumerable, IConstraintInfoList
    {
        
        private RemoteObject remoteObject = null;
        
        private Type remoteType = null;
        
        /// <summary>
        /// Caches for the non-generic and generic GetEnumerator. They are kept apart because each
        /// is found by a different lookup.
        /// </summary>
        private System.Reflection.MemberInfo __vstaCacheGetEnumerator0;
        
        private System.Reflection.MemberInfo __vstaCacheGetEnumerator5;
        
        /// <summary>
        /// Caches for Exists and for the int and string Item overloads, filled on first use.
        /// </summary>
        private System.Reflection.MemberInfo __vstaCacheExists6;
        
        private System.Reflection.MemberInfo __vstaCacheItem7;
        
        private System.Reflection.MemberInfo __vstaCacheItem8;
        
        /// <summary>
        /// Unlike the interface proxies, this setter walks up the class chain instead of asking for
        /// an interface.
        /// </summary>
        internal Type RemoteType
        {
            get
            {
                return this.remoteType;
            }
            set
            {
                // The type can only be assigned once; later assignments leave remoteType
                // unchanged.
                if ((this.remoteType == null))
                {
                    this.remoteType = value;
                    // Steps through BaseType until the ordinal full name matches. A type two
                    // levels below ConstraintInfoList takes two steps. The runtime type must have
                    // this exact name somewhere in its base chain for the loop to stop.
                    while ((string.CompareOrdinal(this.remoteType.FullName, "Zendelor.AddIn.AddInManager.ConstraintInfoList") != 0))
                    {
                        this.remoteType = this.remoteType.BaseType;
                    }
                }
            }
        }
        
        /// <summary>
        /// Returns the contract of the wrapped RemoteObject through its own IProxy implementation.
        /// </summary>
        System.AddIn.Contract.IContract IProxy.Contract
        {
            get
            {
                return ((IProxy)(this.RemoteObject)).Contract;
            }
        }
        
        /// <summary>
        /// Same construction sequence as the interface proxies: validate both arguments, query
        /// IRemoteObjectContract, wrap it, then record the type.
        /// </summary>
        [BrowsableAttribute(false)]
        [EditorBrowsableAttribute(EditorBrowsableState.Never)]
        public ConstraintInfoList(System.AddIn.Contract.IContract contract, TypeInfrastructureManager typeInfrastructureManager)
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
            System.AddIn.Contract.Automation.IRemoteObjectContract reference = ((System.AddIn.Contract.Automation.IRemoteObjectContract)(contract.QueryContract(typeof(System.AddIn.Contract.Automation.IRemoteObjectContract).AssemblyQualifiedName)));
            // Must be null before the RemoteType assignment, or the write-once setter would keep
            // the old value.
            this.remoteType = null;
            this.RemoteObject = new RemoteObject(reference, typeInfrastructureManager);
            // This runs the base-type walk in the RemoteType setter on the wrapper's reported
            // type.
            this.RemoteType = this.RemoteObject.GetType();
        }
        
        /// <summary>
        /// Protected virtual accessor for the wrapper. The constructor writes it through the
        /// virtual setter.
        /// </summary>
        [BrowsableAttribute(false)]
        [EditorBrowsableAttribute(EditorBrowsableState.Never)]
        protected virtual RemoteObject RemoteObject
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
        
        /// <summary>
        /// Integer indexer backed by __vstaCacheItem7. It finds Item(int) with return type
        /// ConstraintInfo on the class type and reads it with the proxy as target.
        /// </summary>
        public ConstraintInfo this[int index]
        {
            get
            {
                object[] parameters = new object[] {
                        index};
                if ((this.__vstaCacheItem7 == null))
                {
                    this.__vstaCacheItem7 = this.remoteType.GetProperty("Item", (System.Reflection.BindingFlags.Public 
                                    | (System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.GetProperty)), null, typeof(ConstraintInfo), new System.Type[] {
                                typeof(int)}, null);
                }
                return ((ConstraintInfo)(((System.Reflection.PropertyInfo)(this.__vstaCacheItem7)).GetValue(this, parameters)));
            }
        }
        
        /// <summary>
        /// String indexer backed by __vstaCacheItem8. The lookup differs from the integer indexer
        /// only in the parameter type.
        /// </summary>
        public ConstraintInfo this[string index]
        {
            get
            {
                object[] parameters = new object[] {
                        index};
                if ((this.__vstaCacheItem8 == null))
                {
                    this.__vstaCacheItem8 = this.remoteType.GetProperty("Item", (System.Reflection.BindingFlags.Public 
                                    | (System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.GetProperty)), null, typeof(ConstraintInfo), new System.Type[] {
                                typeof(string)}, null);
                }
                return ((ConstraintInfo)(((System.Reflection.PropertyInfo)(this.__vstaCacheItem8)).GetValue(this, parameters)));
            }
        }

        /// <summary>
        /// Explicit non-generic enumerator, used by foreach only through an IEnumerable reference.
        /// It takes an empty argument array.
        /// </summary>
        IEnumerator IEnumerable.GetEnumerator()
        {
            object[] parameters = new object[] {
                    };
            if ((this.__vstaCacheGetEnumerator0 == null))
            {
                // Searching the IEnumerable interface rather than the class finds the
                // parameterless non-generic GetEnumerator. A plain GetMethod on the class would
                // match the public generic method below instead.
                this.__vstaCacheGetEnumerator0 = this.remoteType.GetInterface("System.Collections.IEnumerable").GetMethod("GetEnumerator", (System.Reflection.BindingFlags.Public 
                                | (System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.InvokeMethod)), null, new System.Type[] {
                            }, null);
            }
            // The returned object is cast to the non-generic IEnumerator.
            return ((IEnumerator)(((System.Reflection.MethodInfo)(this.__vstaCacheGetEnumerator0)).Invoke(this, parameters)));
        }
        
        /// <summary>
        /// Generic enumerator, which foreach uses on a ConstraintInfoList variable. It is found
        /// directly on the class type by name with no parameters.
        /// </summary>
        public IEnumerator<ConstraintInfo> GetEnumerator()
        {
            object[] parameters = new object[] {
                    };
            if ((this.__vstaCacheGetEnumerator5 == null))
            {
                this.__vstaCacheGetEnumerator5 = this.remoteType.GetMethod("GetEnumerator", (System.Reflection.BindingFlags.Public 
                                | (System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.InvokeMethod)), null, new System.Type[] {
                            }, null);
            }
            // The cast assumes the remote method's result implements IEnumerator<ConstraintInfo>;
            // otherwise InvalidCastException is thrown here.
            return ((IEnumerator<ConstraintInfo>)(((System.Reflection.MethodInfo)(this.__vstaCacheGetEnumerator5)).Invoke(this, parameters)));
        }

        /// <summary>
        /// Name-based existence check, forwarded with the name as its only argument and cached in
        /// __vstaCacheExists6.
        /// </summary>
        public bool Exists(string ConstraintName)
        {
            object[] parameters = new object[] {
                    ConstraintName};
            if ((this.__vstaCacheExists6 == null))
            {
                this.__vstaCacheExists6 = this.remoteType.GetMethod("Exists", (System.Reflection.BindingFlags.Public 
                                | (System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.InvokeMethod)), null, new System.Type[] {
                            typeof(string)}, null);
            }
            return ((bool)(((System.Reflection.MethodInfo)(this.__vstaCacheExists6)).Invoke(this, parameters)));
        }
    }
    
    /// <summary>
    /// Interface-shaped proxy for a single constraint, exposing Fields, MethodName, Name, Type and
    /// Priority as forwarded read-only properties.
    /// </summary>
    [EditorBrowsableAttribute(EditorBrowsableState.Never)]
    [BrowsableAttribute(false)]
    public class IConstraintInfoClass : IProxy, IConstraintInfo
    {
        
        private RemoteObject remoteObject = null;
        
        private Type remoteType = null;
        
        /// <summary>
        /// One cache field per forwarded property. Each stays null until that property is first
        /// read.
        /// </summary>
        private System.Reflection.MemberInfo __vstaCacheFields0;
        
        private System.Reflection.MemberInfo __vstaCacheMethodName1;
        
        private System.Reflection.MemberInfo __vstaCacheName2;
        
        private System.Reflection.MemberInfo __vstaCacheType3;
        
        private System.Reflection.MemberInfo __vstaCachePriority4;
        
        /// <summary>
        /// Write-once type holder, narrowed to the IConstraintInfo interface on first assignment.
        /// </summary>
        internal Type RemoteType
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
                    // An exact ordinal name match keeps the runtime type. Otherwise the interface
                    // is looked up by full name, and GetInterface gives null if it is absent.
                    if ((string.CompareOrdinal(this.remoteType.FullName, "Zendelor.AddIn.AddInManager.IConstraintInfo") != 0))
                    {
                        this.remoteType = this.remoteType.GetInterface("Zendelor.AddIn.AddInManager.IConstraintInfo");
                    }
                }
            }
        }
        
        /// <summary>
        /// Exposes the wrapped RemoteObject's contract to IProxy callers.
        /// </summary>
        System.AddIn.Contract.IContract IProxy.Contract
        {
            get
            {
                return ((IProxy)(this.RemoteObject)).Contract;
            }
        }
        
        /// <summary>
        /// Validates both arguments, then wraps the contract's IRemoteObjectContract and records
        /// the type, in that order.
        /// </summary>
        [EditorBrowsableAttribute(EditorBrowsableState.Never)]
        [BrowsableAttribute(false)]
        public IConstraintInfoClass(System.AddIn.Contract.IContract contract, TypeInfrastructureManager typeInfrastructureManager)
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
            System.AddIn.Contract.Automation.IRemoteObjectContract reference = ((System.AddIn.Contract.Automation.IRemoteObjectContract)(contract.QueryContract(typeof(System.AddIn.Contract.Automation.IRemoteObjectContract).AssemblyQualifiedName)));
            // Reset so the write-once setter will accept the type read on the next two lines.
            this.remoteType = null;
            this.RemoteObject = new RemoteObject(reference, typeInfrastructureManager);
            this.RemoteType = this.RemoteObject.GetType();
        }
        
        /// <summary>
        /// Virtual accessor used by the constructor and by IProxy.Contract.
        /// </summary>
        [EditorBrowsableAttribute(EditorBrowsableState.Never)]
        [BrowsableAttribute(false)]
        protected virtual RemoteObject RemoteObject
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
        
        /// <summary>
        /// Returns the constraint's field list. The remote property must be named Fields, take no
        /// index, and be typed FieldInfoList.
        /// </summary>
        public FieldInfoList Fields
        {
            get
            {
                object[] parameters = new object[] {
                        };
                if ((this.__vstaCacheFields0 == null))
                {
                    this.__vstaCacheFields0 = this.remoteType.GetProperty("Fields", (System.Reflection.BindingFlags.Public 
                                    | (System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.GetProperty)), null, typeof(FieldInfoList), new System.Type[] {
                                }, null);
                }
                // An empty parameter array is passed because the property has no index.
                return ((FieldInfoList)(((System.Reflection.PropertyInfo)(this.__vstaCacheFields0)).GetValue(this, parameters)));
            }
        }
        
        /// <summary>
        /// String properties MethodName and Name follow the same lazy lookup. Their return-type
        /// filter is string.
        /// </summary>
        public string MethodName
        {
            get
            {
                object[] parameters = new object[] {
                        };
                if ((this.__vstaCacheMethodName1 == null))
                {
                    this.__vstaCacheMethodName1 = this.remoteType.GetProperty("MethodName", (System.Reflection.BindingFlags.Public 
                                    | (System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.GetProperty)), null, typeof(string), new System.Type[] {
                                }, null);
                }
                return ((string)(((System.Reflection.PropertyInfo)(this.__vstaCacheMethodName1)).GetValue(this, parameters)));
            }
        }
        
        public string Name
        {
            get
            {
                object[] parameters = new object[] {
                        };
                if ((this.__vstaCacheName2 == null))
                {
                    this.__vstaCacheName2 = this.remoteType.GetProperty("Name", (System.Reflection.BindingFlags.Public 
                                    | (System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.GetProperty)), null, typeof(string), new System.Type[] {
                                }, null);
                }
                return ((string)(((System.Reflection.PropertyInfo)(this.__vstaCacheName2)).GetValue(this, parameters)));
            }
        }
        
        /// <summary>
        /// Enum-typed property. The lookup requires the remote property to be declared as
        /// EConstraintType.
        /// </summary>
        public EConstraintType Type
        {
            get
            {
                object[] parameters = new object[] {
                        };
                if ((this.__vstaCacheType3 == null))
                {
                    this.__vstaCacheType3 = this.remoteType.GetProperty("Type", (System.Reflection.BindingFlags.Public 
                                    | (System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.GetProperty)), null, typeof(EConstraintType), new System.Type[] {
                                }, null);
                }
                // The boxed enum value is unboxed to EConstraintType.
                return ((EConstraintType)(((System.Reflection.PropertyInfo)(this.__vstaCacheType3)).GetValue(this, parameters)));
            }
        }
        
        /// <summary>
        /// The integer priority is read remotely. The cast to int unboxes it.
        /// </summary>
        public int Priority
        {
            get
            {
                object[] parameters = new object[] {
                        };
                if ((this.__vstaCachePriority4 == null))
                {
                    this.__vstaCachePriority4 = this.remoteType.GetProperty("Priority", (System.Reflection.BindingFlags.Public 
                                    | (System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.GetProperty)), null, typeof(int), new System.Type[] {
                                }, null);
                }
                return ((int)(((System.Reflection.PropertyInfo)(this.__vstaCachePriority4)).GetValue(this, parameters)));
            }
        }
    }
    
    /// <summary>
    /// Class-shaped counterpart of IConstraintInfoClass. It offers the same five properties,
    /// resolved against the ConstraintInfo class type found by the base-type walk.
    /// </summary>
    public class ConstraintInfo : IProxy, IConstraintInfo
    {
        
        private RemoteObject remoteObject = null;
        
        private Type remoteType = null;
        
        /// <summary>
        /// Cache fields numbered 6 to 10 for Type, Name, Priority, MethodName and Fields. Each is
        /// filled on its property's first read.
        /// </summary>
        private System.Reflection.MemberInfo __vstaCacheType6;
        
        private System.Reflection.MemberInfo __vstaCacheName7;
        
        private System.Reflection.MemberInfo __vstaCachePriority8;
        
        private System.Reflection.MemberInfo __vstaCacheMethodName9;
        
        private System.Reflection.MemberInfo __vstaCacheFields10;
        
        /// <summary>
        /// Write-once setter that climbs from the runtime type to the class whose full name is
        /// exactly ConstraintInfo.
        /// </summary>
        internal Type RemoteType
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
                    // Each pass moves one level up the inheritance chain. The loop ends only on an
                    // exact ordinal match of the full name.
                    while ((string.CompareOrdinal(this.remoteType.FullName, "Zendelor.AddIn.AddInManager.ConstraintInfo") != 0))
                    {
                        this.remoteType = this.remoteType.BaseType;
                    }
                }
            }
        }
        
        /// <summary>
        /// Forwards to the wrapped RemoteObject's contract, not the constructor argument.
        /// </summary>
        System.AddIn.Contract.IContract IProxy.Contract
        {
            get
            {
                return ((IProxy)(this.RemoteObject)).Contract;
            }
        }
        
        /// <summary>
        /// Construction runs in a fixed order: null checks, contract query and cast, wrapper
        /// creation, then type resolution through RemoteType.
        /// </summary>
        [BrowsableAttribute(false)]
        [EditorBrowsableAttribute(EditorBrowsableState.Never)]
        public ConstraintInfo(System.AddIn.Contract.IContract contract, TypeInfrastructureManager typeInfrastructureManager)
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
            System.AddIn.Contract.Automation.IRemoteObjectContract reference = ((System.AddIn.Contract.Automation.IRemoteObjectContract)(contract.QueryContract(typeof(System.AddIn.Contract.Automation.IRemoteObjectContract).AssemblyQualifiedName)));
            // Clearing first lets the guarded setter take the new value.
            this.remoteType = null;
            this.RemoteObject = new RemoteObject(reference, typeInfrastructureManager);
            this.RemoteType = this.RemoteObject.GetType();
        }
        
        /// <summary>
        /// Overridable wrapper accessor. An override also changes what IProxy.Contract returns.
        /// </summary>
        [EditorBrowsableAttribute(EditorBrowsableState.Never)]
        [BrowsableAttribute(false)]
        protected virtual RemoteObject RemoteObject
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
        
        /// <summary>
        /// Constraint type read through the cached __vstaCacheType6 lookup and unboxed to
        /// EConstraintType.
        /// </summary>
        public EConstraintType Type
        {
            get
            {
                object[] parameters = new object[] {
                        };
                if ((this.__vstaCacheType6 == null))
                {
                    this.__vstaCacheType6 = this.remoteType.GetProperty("Type", (System.Reflection.BindingFlags.Public 
                                    | (System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.GetProperty)), null, typeof(EConstraintType), new System.Type[] {
                                }, null);
                }
                return ((EConstraintType)(((System.Reflection.PropertyInfo)(this.__vstaCacheType6)).GetValue(this, parameters)));
            }
        }
        
        /// <summary>
        /// Name and MethodName are string properties found by name, with string as the required
        /// return type.
        /// </summary>
        public string Name
        {
            get
            {
                object[] parameters = new object[] {
                        };
                if ((this.__vstaCacheName7 == null))
                {
                    this.__vstaCacheName7 = this.remoteType.GetProperty("Name", (System.Reflection.BindingFlags.Public 
                                    | (System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.GetProperty)), null, typeof(string), new System.Type[] {
                                }, null);
                }
                return ((string)(((System.Reflection.PropertyInfo)(this.__vstaCacheName7)).GetValue(this, parameters)));
            }
        }
        
        /// <summary>
        /// Priority lookup requires an int-typed property. The boxed value is unboxed on return.
        /// </summary>
        public int Priority
        {
            get
            {
                object[] parameters = new object[] {
                        };
                if ((this.__vstaCachePriority8 == null))
                {
                    this.__vstaCachePriority8 = this.remoteType.GetProperty("Priority", (System.Reflection.BindingFlags.Public 
                                    | (System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.GetProperty)), null, typeof(int), new System.Type[] {
                                }, null);
                }
                return ((int)(((System.Reflection.PropertyInfo)(this.__vstaCachePriority8)).GetValue(this, parameters)));
            }
        }
        
        public string MethodName
        {
            get
            {
                object[] parameters = new object[] {
                        };
                if ((this.__vstaCacheMethodName9 == null))
                {
                    this.__vstaCacheMethodName9 = this.remoteType.GetProperty("MethodName", (System.Reflection.BindingFlags.Public 
                                    | (System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.GetProperty)), null, typeof(string), new System.Type[] {
                                }, null);
                }
                return ((string)(((System.Reflection.PropertyInfo)(this.__vstaCacheMethodName9)).GetValue(this, parameters)));
            }
        }
        
        /// <summary>
        /// Field list of this constraint, typed FieldInfoList, so callers can index or enumerate
        /// fields through another proxy.
        /// </summary>
        public FieldInfoList Fields
        {
            get
            {
                object[] parameters = new object[] {
                        };
                if ((this.__vstaCacheFields10 == null))
                {
                    this.__vstaCacheFields10 = this.remoteType.GetProperty("Fields", (System.Reflection.BindingFlags.Public 
                                    | (System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.GetProperty)), null, typeof(FieldInfoList), new System.Type[] {
                                }, null);
                }
                return ((FieldInfoList)(((System.Reflection.PropertyInfo)(this.__vstaCacheFields10)).GetValue(this, parameters)));
            }
        }
    }
    
    /// <summary>
    /// Interface-shaped proxy for IFieldInfoList. It mirrors IConstraintInfoListClass, but its
    /// indexers return FieldInfo.
    /// </summary>
    [EditorBrowsableAttribute(EditorBrowsableState.Never)]
    [BrowsableAttribute(false)]
    public class IFieldInfoListClass : IProxy, IFieldInfoList
    {
        
        /// <summary>
        /// Wrapper set once by the constructor and read by IProxy.Contract.
        /// </summary>
        private RemoteObject remoteObject = null;
        
        private Type remoteType = null;
        
        /// <summary>
        /// Caches for Exists and the two Item overloads, each filled on first use.
        /// </summary>
        private System.Reflection.MemberInfo __vstaCacheExists0;
        
        private System.Reflection.MemberInfo __vstaCacheItem1;
        
        private System.Reflection.MemberInfo __vstaCacheItem2;
        
        /// <summary>
        /// Write-once type holder that narrows to IFieldInfoList on first assignment.
        /// </summary>
        internal Type RemoteType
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
                    // An exact ordinal match keeps the runtime type. Otherwise the interface is
                    // fetched by name and may come back null.
                    if ((string.CompareOrdinal(this.remoteType.FullName, "Zendelor.AddIn.AddInManager.IFieldInfoList") != 0))
                    {
                        this.remoteType = this.remoteType.GetInterface("Zendelor.AddIn.AddInManager.IFieldInfoList");
                    }
                }
            }
        }
        
        /// <summary>
        /// Returns the RemoteObject's own contract through IProxy.
        /// </summary>
        System.AddIn.Contract.IContract IProxy.Contract
        {
            get
            {
                return ((IProxy)(this.RemoteObject)).Contract;
            }
        }
        
        /// <summary>
        /// Rejects a null contract or manager, then wraps the queried IRemoteObjectContract and
        /// records its type.
        /// </summary>
        [BrowsableAttribute(false)]
        [EditorBrowsableAttribute(EditorBrowsableState.Never)]
        public IFieldInfoListClass(System.AddIn.Contract.IContract contract, TypeInfrastructureManager typeInfrastructureManager)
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
            System.AddIn.Contract.Automation.IRemoteObjectContract reference = ((System.AddIn.Contract.Automation.IRemoteObjectContract)(contract.QueryContract(typeof(System.AddIn.Contract.Automation.IRemoteObjectContract).AssemblyQualifiedName)));
            // Must be null so the guarded RemoteType setter accepts the next assignment.
            this.remoteType = null;
            this.RemoteObject = new RemoteObject(reference, typeInfrastructureManager);
            this.RemoteType = this.RemoteObject.GetType();
        }
        
        /// <summary>
        /// Virtual wrapper accessor that the constructor writes through.
        /// </summary>
        [EditorBrowsableAttribute(EditorBrowsableState.Never)]
        [BrowsableAttribute(false)]
        protected virtual RemoteObject RemoteObject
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
        
        /// <summary>
        /// Integer indexer. For example, this[0] passes {0} to Item(int), which must be typed
        /// FieldInfo on the remote type.
        /// </summary>
        public FieldInfo this[int index]
        {
            get
            {
                object[] parameters = new object[] {
                        index};
                if ((this.__vstaCacheItem1 == null))
                {
                    this.__vstaCacheItem1 = this.remoteType.GetProperty("Item", (System.Reflection.BindingFlags.Public 
                                    | (System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.GetProperty)), null, typeof(FieldInfo), new System.Type[] {
                                typeof(int)}, null);
                }
                return ((FieldInfo)(((System.Reflection.PropertyInfo)(this.__vstaCacheItem1)).GetValue(this, parameters)));
            }
        }
        
        /// <summary>
        /// String indexer, cached separately because Item(string) is a different PropertyInfo from
        /// Item(int).
        /// </summary>
        public FieldInfo this[string index]
        {
            get
            {
                object[] parameters = new object[] {
                        index};
                if ((this.__vstaCacheItem2 == null))
                {
                    this.__vstaCacheItem2 = this.remoteType.GetProperty("Item", (System.Reflection.BindingFlags.Public 
                                    | (System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.GetProperty)), null, typeof(FieldInfo), new System.Type[] {
                                typeof(string)}, null);
                }
                return ((FieldInfo)(((System.Reflection.PropertyInfo)(this.__vstaCacheItem2)).GetValue(this, parameters)));
            }
        }
        
        /// <summary>
        /// Forwards the field name to the remote Exists(string).
        /// </summary>
        public bool Exists(string FieldName)
        {
            object[] parameters = new object[] {
                    FieldName};
            if ((this.__vstaCacheExists0 == null))
            {
                this.__vstaCacheExists0 = this.remoteType.GetMethod("Exists", (System.Reflection.BindingFlags.Public 
                                | (System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.InvokeMethod)), null, new System.Type[] {
                            typeof(string)}, null);
            }
            // Invoke's boxed result is unboxed to bool.
            return ((bool)(((System.Reflection.MethodInfo)(this.__vstaCacheExists0)).Invoke(this, parameters)));
        }
    }
}
