/*
 * Exposes constraint and field lists, and single constraint records, held behind an add-in
 * contract as local objects typed by the Zendelor.AddIn.AddInManager interfaces. Each constructor
 * turns an IContract into an IRemoteObjectContract, wraps it in a RemoteObject, and then fixes a
 * reflection Type that every member uses for its lookups. Each public member resolves its
 * MethodInfo or PropertyInfo once, stores it in a per-instance cache field, then invokes it with
 * the proxy itself as target and casts the result to the member's declared type. The constructor
 * must run these steps in order: RemoteObject first, then RemoteType, because the type is read
 * from the RemoteObject.
 */
using System;
using System.Collections.Generic;
using Microsoft.VisualStudio.Tools.Applications.Contract;
using Microsoft.VisualStudio.Tools.Applications;
using System.AddIn.Contract;
using System.AddIn.Contract.Automation;

namespace Zendelor.AddIn
{
    /// <summary>
    /// Proxy for a remote constraint list that can be enumerated, indexed by position or by name,
    /// and asked whether a name exists. Its remoteType is pinned to the exact class
    /// Zendelor.AddIn.AddInManager.ConstraintInfoList by walking base types, not to an interface.
    /// </summary>
    public class ConstraintInfoList : IProxy, System.Collections.Generic.IEnumerable<Zendelor.AddIn.AddInManager.ConstraintInfo>, System.Collections.IEnumerable, Zendelor.AddIn.AddInManager.IConstraintInfoList
    {
        
        /// <summary>
        /// Set once by the constructor; IProxy.Contract reads through it, and RemoteType is derived
        /// from its GetType result.
        /// </summary>
        private RemoteObject remoteObject;
        
        /// <summary>
        /// Type that all member lookups in this class run against; the RemoteType setter accepts
        /// only the first assignment made while this is null.
        /// </summary>
        private System.Type remoteType;
        
        /// <summary>
        /// Holds the non-generic GetEnumerator found through the IEnumerable interface; null until
        /// the first non-generic enumeration, then reused for the life of this instance.
        /// </summary>
        private System.Reflection.MemberInfo __vstaCacheGetEnumerator0;
        
        /// <summary>
        /// Holds the public parameterless GetEnumerator of the class type, used by foreach over the
        /// typed elements.
        /// </summary>
        private System.Reflection.MemberInfo __vstaCacheGetEnumerator5;
        
        /// <summary>
        /// Cached Exists(string) method; filled on the first Exists call.
        /// </summary>
        private System.Reflection.MemberInfo __vstaCacheExists6;
        
        /// <summary>
        /// Cached Item property taking an int index; kept apart from the string overload because
        /// GetProperty selects by parameter types, so each overload needs its own lookup.
        /// </summary>
        private System.Reflection.MemberInfo __vstaCacheItem7;
        
        /// <summary>
        /// Cached Item property taking a string index.
        /// </summary>
        private System.Reflection.MemberInfo __vstaCacheItem8;
        
        internal System.Type RemoteType
        {
            get
            {
                return this.remoteType;
            }
            set
            {
                // Only the first assignment takes effect; a later set, even with a different Type,
                // is silently ignored, which is why the constructor clears the field before it
                // assigns.
                if (this.remoteType == null)
                {
                    this.remoteType = value;
                    // Walks up BaseType until the full name matches exactly by ordinal comparison,
                    // so case matters. For example, a reported type one level below
                    // ConstraintInfoList stops after one step. If no ancestor has that name,
                    // BaseType eventually yields null and reading FullName throws
                    // NullReferenceException.
                    while ((string.CompareOrdinal(this.remoteType.FullName, "Zendelor.AddIn.AddInManager.ConstraintInfoList") != 0))
                    {
                        this.remoteType = this.remoteType.BaseType;
                    }
                }
            }
        }
        
        IContract IProxy.Contract
        {
            get
            {
                // Explicit interface member, reachable only through an IProxy reference; it casts
                // the RemoteObject to IProxy and returns that object's contract.
                return ((IProxy)(this.RemoteObject)).Contract;
            }
        }
        
        /// <summary>
        /// Hidden from property browsers and IntelliSense by these attributes. Both arguments are
        /// checked before the contract is queried, so null input throws ArgumentNullException
        /// without building a RemoteObject.
        /// </summary>
        [System.ComponentModel.Browsable(false)]
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)]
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
            // Requests the remote-object facet of the contract by the assembly-qualified name of
            // IRemoteObjectContract; the direct cast throws InvalidCastException if a different
            // kind of object comes back.
            System.AddIn.Contract.Automation.IRemoteObjectContract remoteObjectContract = ((System.AddIn.Contract.Automation.IRemoteObjectContract)(contract.QueryContract(typeof(System.AddIn.Contract.Automation.IRemoteObjectContract).AssemblyQualifiedName)));
            // Clearing remoteType lets the RemoteType setter's null guard accept the value
            // assigned two lines later.
            this.remoteType = null;
            // Must precede the RemoteType assignment, which reads RemoteObject.GetType().
            this.RemoteObject = new RemoteObject(remoteObjectContract, typeInfrastructureManager);
            // The setter narrows the reported type to the ConstraintInfoList class before any
            // member lookup can use it.
            this.RemoteType = this.RemoteObject.GetType();
        }
        
        /// <summary>
        /// Protected and virtual, and the constructor calls both setter and getter, so an override
        /// in a derived class runs during construction, before that derived constructor's own body.
        /// </summary>
        [System.ComponentModel.BrowsableAttribute(false)]
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)]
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
        /// Boxes the position into a one-element argument array; for example list[2] passes {2} as
        /// the index argument of Item(int).
        /// </summary>
        public Zendelor.AddIn.AddInManager.ConstraintInfo this[int index]
        {
            get
            {
                System.Object[] objs = new System.Object[1];
                objs[0] = index;
                object[] paramArray = objs;
                // The lookup asks for an Item property of type ConstraintInfo with exactly one int
                // parameter, so the string overload is never picked here. If no such property
                // exists, GetProperty returns null and the cast call below throws
                // NullReferenceException.
                if ((this.__vstaCacheItem7 == null))
                {
                    System.Type[] types = new System.Type[1];
                    types[0] = typeof(int);
                    this.__vstaCacheItem7 = this.remoteType.GetProperty("Item", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.GetProperty, null, typeof(Zendelor.AddIn.AddInManager.ConstraintInfo), types, null);
                }
                // Reads the property with this proxy as target and the boxed index as index
                // argument, then casts to ConstraintInfo; a value of another type throws
                // InvalidCastException.
                return ((Zendelor.AddIn.AddInManager.ConstraintInfo)(((System.Reflection.PropertyInfo)(this.__vstaCacheItem7)).GetValue(this, paramArray)));
            }
        }
        
        /// <summary>
        /// Name-based lookup; the string is passed unchanged, null included, as the single index
        /// argument.
        /// </summary>
        public Zendelor.AddIn.AddInManager.ConstraintInfo this[string index]
        {
            get
            {
                System.Object[] objs = new System.Object[1];
                objs[0] = index;
                object[] paramArray = objs;
                // Separate cache from the int overload, resolved with a one-element {string}
                // parameter list.
                if ((this.__vstaCacheItem8 == null))
                {
                    System.Type[] types = new System.Type[1];
                    types[0] = typeof(string);
                    this.__vstaCacheItem8 = this.remoteType.GetProperty("Item", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.GetProperty, null, typeof(Zendelor.AddIn.AddInManager.ConstraintInfo), types, null);
                }
                return ((Zendelor.AddIn.AddInManager.ConstraintInfo)(((System.Reflection.PropertyInfo)(this.__vstaCacheItem8)).GetValue(this, paramArray)));
            }
        }
        
        /// <summary>
        /// Explicit implementation used by non-generic consumers; it returns whatever enumerator
        /// the resolved IEnumerable.GetEnumerator produces.
        /// </summary>
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            object[] invokeAttr0 = new System.Object[0];
            if ((this.__vstaCacheGetEnumerator0 == null))
            {
                // Searching on the IEnumerable interface type targets that interface's
                // GetEnumerator specifically. GetInterface returns null when the type does not
                // implement it, and the chained GetMethod call then throws NullReferenceException.
                this.__vstaCacheGetEnumerator0 = this.remoteType.GetInterface("System.Collections.IEnumerable").GetMethod("GetEnumerator", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.InvokeMethod, null, new System.Type[0], null);
            }
            return ((System.Collections.IEnumerator)(((System.Reflection.MethodInfo)(this.__vstaCacheGetEnumerator0)).Invoke(this, invokeAttr0)));
        }
        
        /// <summary>
        /// Used by foreach; each call invokes the remote method again and returns a fresh
        /// enumerator.
        /// </summary>
        public System.Collections.Generic.IEnumerator<Zendelor.AddIn.AddInManager.ConstraintInfo> GetEnumerator()
        {
            object[] invokeAttr0 = new System.Object[0];
            if ((this.__vstaCacheGetEnumerator5 == null))
            {
                // Resolved on the class type with an empty parameter list, so only a public
                // parameterless GetEnumerator matches.
                this.__vstaCacheGetEnumerator5 = this.remoteType.GetMethod("GetEnumerator", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.InvokeMethod, null, new System.Type[0], null);
            }
            return ((System.Collections.Generic.IEnumerator<Zendelor.AddIn.AddInManager.ConstraintInfo>)(((System.Reflection.MethodInfo)(this.__vstaCacheGetEnumerator5)).Invoke(this, invokeAttr0)));
        }
        
        /// <summary>
        /// Asks whether a constraint with the given name is in the list.
        /// </summary>
        public bool Exists(string ConstraintName)
        {
            System.Object[] objs = new System.Object[1];
            objs[0] = ConstraintName;
            object[] paramArray = objs;
            if ((this.__vstaCacheExists6 == null))
            {
                System.Type[] types = new System.Type[1];
                types[0] = typeof(string);
                this.__vstaCacheExists6 = this.remoteType.GetMethod("Exists", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.InvokeMethod, null, types, null);
            }
            // Unboxes the invoked result to bool; a null result throws NullReferenceException and
            // a non-bool throws InvalidCastException.
            return ((bool)(((System.Reflection.MethodInfo)(this.__vstaCacheExists6)).Invoke(this, paramArray)));
        }
    }
    
    /// <summary>
    /// Proxy for a single constraint record pinned to the interface type IConstraintInfo rather
    /// than to a class, so its properties are resolved from the interface declaration. The
    /// attributes hide it from property browsers and IntelliSense.
    /// </summary>
    [System.ComponentModel.BrowsableAttribute(false)]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)]
    public class IConstraintInfoClass : IProxy, Zendelor.AddIn.AddInManager.IConstraintInfo
    {
        
        /// <summary>
        /// Same role as in the other proxies: created once in the constructor and read by
        /// IProxy.Contract.
        /// </summary>
        private RemoteObject remoteObject;
        
        /// <summary>
        /// Interface type used for all lookups; null if the reported type does not implement
        /// IConstraintInfo.
        /// </summary>
        private System.Type remoteType;
        
        /// <summary>
        /// Per-property caches, each filled on the first read of its property and reused
        /// afterwards; they are not synchronized, so concurrent first reads may each resolve and
        /// store the same member.
        /// </summary>
        private System.Reflection.MemberInfo __vstaCacheFields0;
        
        private System.Reflection.MemberInfo __vstaCacheMethodName1;
        
        private System.Reflection.MemberInfo __vstaCacheName2;
        
        private System.Reflection.MemberInfo __vstaCacheType3;
        
        private System.Reflection.MemberInfo __vstaCachePriority4;
        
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
                    // Unlike the class proxies this does not walk base types: when the name
                    // differs it asks for the implemented interface by its full name. If the
                    // interface is missing, GetInterface yields null, remoteType stays null, and
                    // the first property read throws NullReferenceException.
                    if ((string.CompareOrdinal(this.remoteType.FullName, "Zendelor.AddIn.AddInManager.IConstraintInfo") != 0))
                    {
                        this.remoteType = this.remoteType.GetInterface("Zendelor.AddIn.AddInManager.IConstraintInfo");
                    }
                }
            }
        }
        
        IContract IProxy.Contract
        {
            get
            {
                // Forwards to the wrapped RemoteObject through an IProxy cast.
                return ((IProxy)(this.RemoteObject)).Contract;
            }
        }
        
        /// <summary>
        /// Null checks come before any contract work; the steps then match the other proxies in
        /// this namespace.
        /// </summary>
        [System.ComponentModel.BrowsableAttribute(false)]
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)]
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
            // Cast throws InvalidCastException if the queried facet is not an
            // IRemoteObjectContract.
            System.AddIn.Contract.Automation.IRemoteObjectContract remoteObjectContract = ((System.AddIn.Contract.Automation.IRemoteObjectContract)(contract.QueryContract(typeof(System.AddIn.Contract.Automation.IRemoteObjectContract).AssemblyQualifiedName)));
            this.remoteType = null;
            this.RemoteObject = new RemoteObject(remoteObjectContract, typeInfrastructureManager);
            // Narrowed to the interface by the setter; remoteType was cleared just before so the
            // guard accepts it.
            this.RemoteType = this.RemoteObject.GetType();
        }
        
        /// <summary>
        /// Virtual and used by the constructor, so overrides run during construction.
        /// </summary>
        [System.ComponentModel.BrowsableAttribute(false)]
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)]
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
        /// Returns this constraint's fields as a FieldInfoList; the empty parameter-type array
        /// selects the non-indexed Fields property.
        /// </summary>
        public Zendelor.AddIn.AddInManager.FieldInfoList Fields
        {
            get
            {
                object[] invokeAttr0 = new System.Object[0];
                if ((this.__vstaCacheFields0 == null))
                {
                    this.__vstaCacheFields0 = this.remoteType.GetProperty("Fields", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.GetProperty, null, typeof(Zendelor.AddIn.AddInManager.FieldInfoList), new System.Type[0], null);
                }
                // Reads with an empty index array because Fields takes no index; the cast throws
                // InvalidCastException if the value is of another type.
                return ((Zendelor.AddIn.AddInManager.FieldInfoList)(((System.Reflection.PropertyInfo)(this.__vstaCacheFields0)).GetValue(this, invokeAttr0)));
            }
        }
        
        /// <summary>
        /// Reads the string property named MethodName; a null value passes the cast and is returned
        /// as null.
        /// </summary>
        public string MethodName
        {
            get
            {
                object[] invokeAttr0 = new System.Object[0];
                if ((this.__vstaCacheMethodName1 == null))
                {
                    this.__vstaCacheMethodName1 = this.remoteType.GetProperty("MethodName", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.GetProperty, null, typeof(string), new System.Type[0], null);
                }
                return ((string)(((System.Reflection.PropertyInfo)(this.__vstaCacheMethodName1)).GetValue(this, invokeAttr0)));
            }
        }
        
        /// <summary>
        /// Reads the Name property; like MethodName, null is returned unchanged.
        /// </summary>
        public string Name
        {
            get
            {
                object[] invokeAttr0 = new System.Object[0];
                if ((this.__vstaCacheName2 == null))
                {
                    this.__vstaCacheName2 = this.remoteType.GetProperty("Name", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.GetProperty, null, typeof(string), new System.Type[0], null);
                }
                return ((string)(((System.Reflection.PropertyInfo)(this.__vstaCacheName2)).GetValue(this, invokeAttr0)));
            }
        }
        
        /// <summary>
        /// Reads the enum property named Type; the value is unboxed, so a null result throws
        /// NullReferenceException.
        /// </summary>
        public EConstraintType Type
        {
            get
            {
                object[] invokeAttr0 = new System.Object[0];
                if ((this.__vstaCacheType3 == null))
                {
                    this.__vstaCacheType3 = this.remoteType.GetProperty("Type", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.GetProperty, null, typeof(EConstraintType), new System.Type[0], null);
                }
                return ((EConstraintType)(((System.Reflection.PropertyInfo)(this.__vstaCacheType3)).GetValue(this, invokeAttr0)));
            }
        }
        
        /// <summary>
        /// Unboxes the Priority value to int; a null result throws rather than returning zero.
        /// </summary>
        public int Priority
        {
            get
            {
                object[] invokeAttr0 = new System.Object[0];
                if ((this.__vstaCachePriority4 == null))
                {
                    this.__vstaCachePriority4 = this.remoteType.GetProperty("Priority", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.GetProperty, null, typeof(int), new System.Type[0], null);
                }
                return ((int)(((System.Reflection.PropertyInfo)(this.__vstaCachePriority4)).GetValue(this, invokeAttr0)));
            }
        }
    }
    
    /// <summary>
    /// Proxy for a single constraint record exposing the same five read-only properties as
    /// IConstraintInfoClass, but pinned to the class Zendelor.AddIn.AddInManager.ConstraintInfo by
    /// a base-type walk, so the lookups target that class's own declared properties.
    /// </summary>
    public class ConstraintInfo : IProxy, Zendelor.AddIn.AddInManager.IConstraintInfo
    {
        
        private RemoteObject remoteObject;
        
        private System.Type remoteType;
        
        /// <summary>
        /// Lazy caches, one per property, filled on the first read and kept for the life of the
        /// instance.
        /// </summary>
        private System.Reflection.MemberInfo __vstaCacheType6;
        
        private System.Reflection.MemberInfo __vstaCacheName7;
        
        private System.Reflection.MemberInfo __vstaCachePriority8;
        
        private System.Reflection.MemberInfo __vstaCacheMethodName9;
        
        private System.Reflection.MemberInfo __vstaCacheFields10;
        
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
                    // Ordinal, case-sensitive match on the full class name. For example, a
                    // reported type two levels below ConstraintInfo stops after two BaseType
                    // steps; if the walk never matches, it reaches a null base and FullName throws
                    // NullReferenceException.
                    while ((string.CompareOrdinal(this.remoteType.FullName, "Zendelor.AddIn.AddInManager.ConstraintInfo") != 0))
                    {
                        this.remoteType = this.remoteType.BaseType;
                    }
                }
            }
        }
        
        IContract IProxy.Contract
        {
            get
            {
                // Explicit IProxy member; returns the contract held by the wrapped RemoteObject.
                return ((IProxy)(this.RemoteObject)).Contract;
            }
        }
        
        /// <summary>
        /// Validates both arguments first, then queries the contract, builds the RemoteObject, and
        /// only then derives RemoteType, which depends on it.
        /// </summary>
        [System.ComponentModel.Browsable(false)]
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)]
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
            System.AddIn.Contract.Automation.IRemoteObjectContract remoteObjectContract = ((System.AddIn.Contract.Automation.IRemoteObjectContract)(contract.QueryContract(typeof(System.AddIn.Contract.Automation.IRemoteObjectContract).AssemblyQualifiedName)));
            this.remoteType = null;
            this.RemoteObject = new RemoteObject(remoteObjectContract, typeInfrastructureManager);
            // The setter walks up from the type reported by RemoteObject.GetType().
            this.RemoteType = this.RemoteObject.GetType();
        }
        
        /// <summary>
        /// Overridable accessor used during construction.
        /// </summary>
        [System.ComponentModel.BrowsableAttribute(false)]
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)]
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
        /// The Type property value is unboxed to the enum, so a null value throws.
        /// </summary>
        public EConstraintType Type
        {
            get
            {
                object[] invokeAttr0 = new System.Object[0];
                if ((this.__vstaCacheType6 == null))
                {
                    this.__vstaCacheType6 = this.remoteType.GetProperty("Type", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.GetProperty, null, typeof(EConstraintType), new System.Type[0], null);
                }
                return ((EConstraintType)(((System.Reflection.PropertyInfo)(this.__vstaCacheType6)).GetValue(this, invokeAttr0)));
            }
        }
        
        /// <summary>
        /// Name value is returned as is, null included.
        /// </summary>
        public string Name
        {
            get
            {
                object[] invokeAttr0 = new System.Object[0];
                if ((this.__vstaCacheName7 == null))
                {
                    this.__vstaCacheName7 = this.remoteType.GetProperty("Name", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.GetProperty, null, typeof(string), new System.Type[0], null);
                }
                return ((string)(((System.Reflection.PropertyInfo)(this.__vstaCacheName7)).GetValue(this, invokeAttr0)));
            }
        }
        
        /// <summary>
        /// Priority value is unboxed to int.
        /// </summary>
        public int Priority
        {
            get
            {
                object[] invokeAttr0 = new System.Object[0];
                if ((this.__vstaCachePriority8 == null))
                {
                    this.__vstaCachePriority8 = this.remoteType.GetProperty("Priority", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.GetProperty, null, typeof(int), new System.Type[0], null);
                }
                return ((int)(((System.Reflection.PropertyInfo)(this.__vstaCachePriority8)).GetValue(this, invokeAttr0)));
            }
        }
        
        /// <summary>
        /// MethodName value is returned as is, null included.
        /// </summary>
        public string MethodName
        {
            get
            {
                object[] invokeAttr0 = new System.Object[0];
                if ((this.__vstaCacheMethodName9 == null))
                {
                    this.__vstaCacheMethodName9 = this.remoteType.GetProperty("MethodName", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.GetProperty, null, typeof(string), new System.Type[0], null);
                }
                return ((string)(((System.Reflection.PropertyInfo)(this.__vstaCacheMethodName9)).GetValue(this, invokeAttr0)));
            }
        }
        
        /// <summary>
        /// Returns the constraint's field list; the PropertyInfo is found on the first read by
        /// name, return type FieldInfoList, and no index parameters.
        /// </summary>
        public Zendelor.AddIn.AddInManager.FieldInfoList Fields
        {
            get
            {
                object[] invokeAttr0 = new System.Object[0];
                if ((this.__vstaCacheFields10 == null))
                {
                    this.__vstaCacheFields10 = this.remoteType.GetProperty("Fields", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.GetProperty, null, typeof(Zendelor.AddIn.AddInManager.FieldInfoList), new System.Type[0], null);
                }
                return ((Zendelor.AddIn.AddInManager.FieldInfoList)(((System.Reflection.PropertyInfo)(this.__vstaCacheFields10)).GetValue(this, invokeAttr0)));
            }
        }
    }
    
    /// <summary>
    /// Interface-pinned proxy for a field list offering the two indexers and Exists; it does not
    /// implement IEnumerable, so it offers no enumeration of its own. Hidden from browsers by the
    /// attributes.
    /// </summary>
    [System.ComponentModel.BrowsableAttribute(false)]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)]
    public class IFieldInfoListClass : IProxy, Zendelor.AddIn.AddInManager.IFieldInfoList
    {
        
        private RemoteObject remoteObject;
        
        private System.Type remoteType;
        
        /// <summary>
        /// Caches for Exists and the int and string Item overloads, filled lazily and independently
        /// of each other.
        /// </summary>
        private System.Reflection.MemberInfo __vstaCacheExists0;
        
        private System.Reflection.MemberInfo __vstaCacheItem1;
        
        private System.Reflection.MemberInfo __vstaCacheItem2;
        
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
                    // Keeps the reported type if it already is IFieldInfoList; otherwise fetches
                    // that interface by full name, which yields null if it is not implemented,
                    // making later lookups throw NullReferenceException.
                    if ((string.CompareOrdinal(this.remoteType.FullName, "Zendelor.AddIn.AddInManager.IFieldInfoList") != 0))
                    {
                        this.remoteType = this.remoteType.GetInterface("Zendelor.AddIn.AddInManager.IFieldInfoList");
                    }
                }
            }
        }
        
        IContract IProxy.Contract
        {
            get
            {
                // Returns the RemoteObject's contract through an IProxy cast.
                return ((IProxy)(this.RemoteObject)).Contract;
            }
        }
        
        /// <summary>
        /// Checks arguments before querying, then sets RemoteObject before RemoteType, as the other
        /// constructors do.
        /// </summary>
        [System.ComponentModel.BrowsableAttribute(false)]
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)]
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
            // Throws InvalidCastException if the returned facet is not an IRemoteObjectContract.
            System.AddIn.Contract.Automation.IRemoteObjectContract remoteObjectContract = ((System.AddIn.Contract.Automation.IRemoteObjectContract)(contract.QueryContract(typeof(System.AddIn.Contract.Automation.IRemoteObjectContract).AssemblyQualifiedName)));
            this.remoteType = null;
            this.RemoteObject = new RemoteObject(remoteObjectContract, typeInfrastructureManager);
            this.RemoteType = this.RemoteObject.GetType();
        }
        
        /// <summary>
        /// Virtual accessor also used by the constructor.
        /// </summary>
        [System.ComponentModel.BrowsableAttribute(false)]
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)]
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
        /// Position-based access; for example fields[0] passes {0} to Item(int).
        /// </summary>
        public Zendelor.AddIn.AddInManager.FieldInfo this[int index]
        {
            get
            {
                System.Object[] objs = new System.Object[1];
                objs[0] = index;
                object[] paramArray = objs;
                if ((this.__vstaCacheItem1 == null))
                {
                    System.Type[] types = new System.Type[1];
                    types[0] = typeof(int);
                    // Matched on one int parameter and a FieldInfo return type; a missing match
                    // leaves null and the GetValue call below throws NullReferenceException.
                    this.__vstaCacheItem1 = this.remoteType.GetProperty("Item", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.GetProperty, null, typeof(Zendelor.AddIn.AddInManager.FieldInfo), types, null);
                }
                return ((Zendelor.AddIn.AddInManager.FieldInfo)(((System.Reflection.PropertyInfo)(this.__vstaCacheItem1)).GetValue(this, paramArray)));
            }
        }
        
        /// <summary>
        /// Name-based access; the name goes through unchanged as the single index argument.
        /// </summary>
        public Zendelor.AddIn.AddInManager.FieldInfo this[string index]
        {
            get
            {
                System.Object[] objs = new System.Object[1];
                objs[0] = index;
                object[] paramArray = objs;
                if ((this.__vstaCacheItem2 == null))
                {
                    System.Type[] types = new System.Type[1];
                    types[0] = typeof(string);
                    this.__vstaCacheItem2 = this.remoteType.GetProperty("Item", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.GetProperty, null, typeof(Zendelor.AddIn.AddInManager.FieldInfo), types, null);
                }
                return ((Zendelor.AddIn.AddInManager.FieldInfo)(((System.Reflection.PropertyInfo)(this.__vstaCacheItem2)).GetValue(this, paramArray)));
            }
        }
        
        /// <summary>
        /// Reports whether a field with the given name exists; the bool is unboxed, so a null
        /// result throws.
        /// </summary>
        public bool Exists(string FieldName)
        {
            System.Object[] objs = new System.Object[1];
            objs[0] = FieldName;
            object[] paramArray = objs;
            if ((this.__vstaCacheExists0 == null))
            {
                System.Type[] types = new System.Type[1];
                types[0] = typeof(string);
                this.__vstaCacheExists0 = this.remoteType.GetMethod("Exists", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.InvokeMethod, null, types, null);
            }
            return ((bool)(((System.Reflection.MethodInfo)(this.__vstaCacheExists0)).Invoke(this, paramArray)));
        }
    }
    
    /// <summary>
    /// Enumerable proxy for a remote field list, pinned to the class
    /// Zendelor.AddIn.AddInManager.FieldInfoList by a base-type walk. Lookups work as in
    /// ConstraintInfoList, with FieldInfo as the element type; ConstraintInfo.Fields and
    /// IConstraintInfoClass.Fields return values of this list's AddInManager counterpart.
    /// </summary>
    public class FieldInfoList : IProxy, System.Collections.Generic.IEnumerable<Zendelor.AddIn.AddInManager.FieldInfo>, System.Collections.IEnumerable, Zendelor.AddIn.AddInManager.IFieldInfoList
    {
        
        private RemoteObject remoteObject;
        
        private System.Type remoteType;
        
        /// <summary>
        /// Non-generic enumerator cache, resolved through the IEnumerable interface.
        /// </summary>
        private System.Reflection.MemberInfo __vstaCacheGetEnumerator0;
        
        /// <summary>
        /// Generic enumerator cache, resolved on the class type.
        /// </summary>
        private System.Reflection.MemberInfo __vstaCacheGetEnumerator5;
        
        private System.Reflection.MemberInfo __vstaCacheExists6;
        
        private System.Reflection.MemberInfo __vstaCacheItem7;
        
        private System.Reflection.MemberInfo __vstaCacheItem8;
        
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
                    // Ordinal match on the class's full name; if the base chain never reaches it,
                    // FullName on a null base throws NullReferenceException.
                    while ((string.CompareOrdinal(this.remoteType.FullName, "Zendelor.AddIn.AddInManager.FieldInfoList") != 0))
                    {
                        this.remoteType = this.remoteType.BaseType;
                    }
                }
            }
        }
        
        IContract IProxy.Contract
        {
            get
            {
                return ((IProxy)(this.RemoteObject)).Contract;
            }
        }
        
        /// <summary>
        /// Validates both arguments before any contract query, then builds the RemoteObject and
        /// derives RemoteType from it, in that order.
        /// </summary>
        [System.ComponentModel.Browsable(false)]
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)]
        public FieldInfoList(System.AddIn.Contract.IContract contract, TypeInfrastructureManager typeInfrastructureManager)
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
            // Direct cast, so a facet of another type throws InvalidCastException.
            System.AddIn.Contract.Automation.IRemoteObjectContract remoteObjectContract = ((System.AddIn.Contract.Automation.IRemoteObjectContract)(contract.QueryContract(typeof(System.AddIn.Contract.Automation.IRemoteObjectContract).AssemblyQualifiedName)));
            this.remoteType = null;
            this.RemoteObject = new RemoteObject(remoteObjectContract, typeInfrastructureManager);
            this.RemoteType = this.RemoteObject.GetType();
        }
        
        /// <summary>
        /// Virtual; the constructor's calls reach any override.
        /// </summary>
        [System.ComponentModel.BrowsableAttribute(false)]
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)]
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
        
        public Zendelor.AddIn.AddInManager.FieldInfo this[int index]
        {
            get
            {
                System.Object[] objs = new System.Object[1];
                objs[0] = index;
                object[] paramArray = objs;
                if ((this.__vstaCacheItem7 == null))
                {
                    System.Type[] types = new System.Type[1];
                    types[0] = typeof(int);
                    // Resolved with parameter types {int}, so the string overload cannot be
                    // returned here.
                    this.__vstaCacheItem7 = this.remoteType.GetProperty("Item", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.GetProperty, null, typeof(Zendelor.AddIn.AddInManager.FieldInfo), types, null);
                }
                return ((Zendelor.AddIn.AddInManager.FieldInfo)(((System.Reflection.PropertyInfo)(this.__vstaCacheItem7)).GetValue(this, paramArray)));
            }
        }
        
        public Zendelor.AddIn.AddInManager.FieldInfo this[string index]
        {
            get
            {
                System.Object[] objs = new System.Object[1];
                objs[0] = index;
                object[] paramArray = objs;
                if ((this.__vstaCacheItem8 == null))
                {
                    System.Type[] types = new System.Type[1];
                    types[0] = typeof(string);
                    // Separate lookup with parameter types {string}, stored in its own cache.
                    this.__vstaCacheItem8 = this.remoteType.GetProperty("Item", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.GetProperty, null, typeof(Zendelor.AddIn.AddInManager.FieldInfo), types, null);
                }
                return ((Zendelor.AddIn.AddInManager.FieldInfo)(((System.Reflection.PropertyInfo)(this.__vstaCacheItem8)).GetValue(this, paramArray)));
            }
        }
        
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            object[] invokeAttr0 = new System.Object[0];
            if ((this.__vstaCacheGetEnumerator0 == null))
            {
                // Looked up on the interface type; if the type lacks IEnumerable, GetInterface
                // returns null and GetMethod throws NullReferenceException.
                this.__vstaCacheGetEnumerator0 = this.remoteType.GetInterface("System.Collections.IEnumerable").GetMethod("GetEnumerator", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.InvokeMethod, null, new System.Type[0], null);
            }
            return ((System.Collections.IEnumerator)(((System.Reflection.MethodInfo)(this.__vstaCacheGetEnumerator0)).Invoke(this, invokeAttr0)));
        }
        
        /// <summary>
        /// foreach entry point; every call invokes the remote method again and returns a new
        /// enumerator.
        /// </summary>
        public System.Collections.Generic.IEnumerator<Zendelor.AddIn.AddInManager.FieldInfo> GetEnumerator()
        {
            object[] invokeAttr0 = new System.Object[0];
            if ((this.__vstaCacheGetEnumerator5 == null))
            {
                this.__vstaCacheGetEnumerator5 = this.remoteType.GetMethod("GetEnumerator", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.InvokeMethod, null, new System.Type[0], null);
            }
            return ((System.Collections.Generic.IEnumerator<Zendelor.AddIn.AddInManager.FieldInfo>)(((System.Reflection.MethodInfo)(this.__vstaCacheGetEnumerator5)).Invoke(this, invokeAttr0)));
        }
        
        /// <summary>
        /// Unboxes the result to bool; a null result throws NullReferenceException.
        /// </summary>
        public bool Exists(string FieldName)
        {
            System.Object[] objs = new System.Object[1];
            objs[0] = FieldName;
            object[] paramArray = objs;
            if ((this.__vstaCacheExists6 == null))
            {
                System.Type[] types = new System.Type[1];
                types[0] = typeof(string);
                this.__vstaCacheExists6 = this.remoteType.GetMethod("Exists", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.InvokeMethod, null, types, null);
            }
            return ((bool)(((System.Reflection.MethodInfo)(this.__vstaCacheExists6)).Invoke(this, paramArray)));
        }
    }
    
}
