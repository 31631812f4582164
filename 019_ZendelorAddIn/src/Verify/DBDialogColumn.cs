/*
 * Presents a column description (database column, display name, start value, search mode, asterisk
 * flags, width and visibility) as a typed proxy over a remote object reached through an add-in
 * contract. The constructor asks the contract for a remote-object contract, wraps it in a
 * RemoteObject, and resolves the remote type by walking up its base types to the one named
 * Zendelor.AddIn.Verify.DBDialogColumn. Each public property finds its PropertyInfo on that
 * resolved type the first time it is used, keeps it in a field of its own, and then reads or
 * writes the value through reflection. Every lookup goes through remoteType, so it must be set, by
 * the constructor or through RemoteType, before any property is touched.
 */
using Microsoft.VisualStudio.Tools.Applications;
using System;
using System.AddIn.Contract;
using System.AddIn.Contract.Automation;
using System.ComponentModel;
using System.Reflection;

namespace Zendelor.AddIn.Verify
{
    /// <summary>
    /// Implements IProxy so that callers can get at the underlying contract through the wrapped
    /// RemoteObject.
    /// </summary>
    public class DBDialogColumn : IProxy
    {
        /// <summary>
        /// Wrapper around the remote-object contract; it is assigned in the constructor and read
        /// through the virtual RemoteObject property.
        /// </summary>
        private RemoteObject remoteObject;
        /// <summary>
        /// Resolved type that all property lookups search. It stays null until the RemoteType
        /// setter runs, and that setter only assigns while it is still null.
        /// </summary>
        private Type remoteType;
        /// <summary>
        /// Cached reflection handles, one for each public property. Each is filled on the first get
        /// or set of its property and reused by both accessors afterwards.
        /// </summary>
        private MemberInfo __vstaCacheDBColumn0;
        private MemberInfo __vstaCacheDisplayName1;
        private MemberInfo __vstaCacheStartValue2;
        private MemberInfo __vstaCacheDBSearchMode3;
        private MemberInfo __vstaCacheAsterixBeforeSearchText4;
        private MemberInfo __vstaCacheAsterixAfterSearchText5;
        private MemberInfo __vstaCacheColumnWidth6;
        private MemberInfo __vstaCacheColumnVisible7;

        /// <summary>
        /// Use this to set the remote type if the constructor used does not provide the type.
        /// </summary>
        internal Type RemoteType { set { if (remoteType == null) { remoteType = value; while(String.CompareOrdinal(remoteType.FullName, "Zendelor.AddIn.Verify.DBDialogColumn") != 0) { remoteType = remoteType.BaseType; } } } get { return remoteType; } }

        /// <summary>
        /// Forwards to the wrapped RemoteObject's own contract, casting it to IProxy, so this
        /// wrapper hands out no contract of its own.
        /// </summary>
        IContract IProxy.Contract { get { return ((IProxy)this.RemoteObject).Contract; } }

        /// <summary>
        /// The attributes hide this constructor from designers and IntelliSense. It still has to be
        /// public so that the infrastructure can build the proxy from a contract.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
        public DBDialogColumn(IContract contract, TypeInfrastructureManager typeInfrastructureManager)
        {
            // Null arguments are rejected with ArgumentNullException before any contract query is
            // made.
            remoteObject = null;
            if (contract == null) { throw new System.ArgumentNullException("contract"); }
            if (typeInfrastructureManager == null) { throw new System.ArgumentNullException("typeInfrastructureManager"); }
            // Asks the incoming contract for the remote-object contract by its assembly-qualified
            // name. The result is cast directly, with no check of its own.
            IRemoteObjectContract rc = ((IRemoteObjectContract)contract.QueryContract(typeof(IRemoteObjectContract).AssemblyQualifiedName));
            // Clearing remoteType first matters: the RemoteType setter below only assigns when the
            // field is null, so a leftover value would stop the lookup.
            this.remoteType = null;
            // Assigns through the virtual property, so a derived class that overrides RemoteObject
            // receives the new wrapper.
            RemoteObject = new RemoteObject(rc, typeInfrastructureManager);
            // The RemoteType setter walks BaseType from the wrapper's runtime type until FullName
            // matches the DBDialogColumn name by ordinal comparison. Every later GetProperty call
            // searches that type.
            RemoteType = RemoteObject.GetType();
        }

        /// <summary>
        /// Virtual so that a subclass can supply or intercept the wrapped object. The attributes
        /// keep it out of designers and IntelliSense.
        /// </summary>
        [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
         protected virtual RemoteObject RemoteObject { get { return this.remoteObject; } set { this.remoteObject = value; } }

        /// <summary>
        /// Each property below follows the same pattern: find the property once on remoteType,
        /// matching name, return type and an empty index list, then call GetValue or SetValue with
        /// an empty index array.
        /// </summary>
        public string DBColumn
        {
            get
            {
                object[] obj_array = new object[0];
                // The first access, get or set, fills the shared cache field. A second access
                // skips GetProperty even if it uses the other accessor.
                if (this.__vstaCacheDBColumn0 == null) { this.__vstaCacheDBColumn0 = this.remoteType.GetProperty("DBColumn", BindingFlags.GetProperty | BindingFlags.Instance | BindingFlags.Public, null, typeof(string), new Type[0], null); }
                // The boxed result is cast straight to string, so a null reference passes through
                // unchanged.
                return (string)((PropertyInfo)this.__vstaCacheDBColumn0).GetValue(this, obj_array);
            }
            set
            {
                object[] obj_array = new object[0];
                // Uses SetProperty binding flags, but if the getter ran first the cached
                // PropertyInfo from that lookup is reused and this line does nothing.
                if (this.__vstaCacheDBColumn0 == null) { this.__vstaCacheDBColumn0 = this.remoteType.GetProperty("DBColumn", BindingFlags.SetProperty | BindingFlags.Instance | BindingFlags.Public, null, typeof(string), new Type[0], null); }
                ((PropertyInfo)this.__vstaCacheDBColumn0).SetValue(this, value, obj_array);
            }
        }

        public string DisplayName
        {
            get
            {
                object[] obj_array = new object[0];
                if (this.__vstaCacheDisplayName1 == null) { this.__vstaCacheDisplayName1 = this.remoteType.GetProperty("DisplayName", BindingFlags.GetProperty | BindingFlags.Instance | BindingFlags.Public, null, typeof(string), new Type[0], null); }
                return (string)((PropertyInfo)this.__vstaCacheDisplayName1).GetValue(this, obj_array);
            }
            set
            {
                object[] obj_array = new object[0];
                if (this.__vstaCacheDisplayName1 == null) { this.__vstaCacheDisplayName1 = this.remoteType.GetProperty("DisplayName", BindingFlags.SetProperty | BindingFlags.Instance | BindingFlags.Public, null, typeof(string), new Type[0], null); }
                ((PropertyInfo)this.__vstaCacheDisplayName1).SetValue(this, value, obj_array);
            }
        }

        public string StartValue
        {
            get
            {
                object[] obj_array = new object[0];
                if (this.__vstaCacheStartValue2 == null) { this.__vstaCacheStartValue2 = this.remoteType.GetProperty("StartValue", BindingFlags.GetProperty | BindingFlags.Instance | BindingFlags.Public, null, typeof(string), new Type[0], null); }
                return (string)((PropertyInfo)this.__vstaCacheStartValue2).GetValue(this, obj_array);
            }
            set
            {
                object[] obj_array = new object[0];
                if (this.__vstaCacheStartValue2 == null) { this.__vstaCacheStartValue2 = this.remoteType.GetProperty("StartValue", BindingFlags.SetProperty | BindingFlags.Instance | BindingFlags.Public, null, typeof(string), new Type[0], null); }
                ((PropertyInfo)this.__vstaCacheStartValue2).SetValue(this, value, obj_array);
            }
        }

        /// <summary>
        /// The search mode is typed as the EDBSearchMode enum, so the lookup matches on that exact
        /// enum type as the property type.
        /// </summary>
        public Zendelor.AddIn.DCAT.EDBSearchMode DBSearchMode
        {
            get
            {
                object[] obj_array = new object[0];
                if (this.__vstaCacheDBSearchMode3 == null) { this.__vstaCacheDBSearchMode3 = this.remoteType.GetProperty("DBSearchMode", BindingFlags.GetProperty | BindingFlags.Instance | BindingFlags.Public, null, typeof(Zendelor.AddIn.DCAT.EDBSearchMode), new Type[0], null); }
                // Unboxes the result to the enum, which requires the reflected value to be a boxed
                // EDBSearchMode.
                return (Zendelor.AddIn.DCAT.EDBSearchMode)((PropertyInfo)this.__vstaCacheDBSearchMode3).GetValue(this, obj_array);
            }
            set
            {
                object[] obj_array = new object[0];
                if (this.__vstaCacheDBSearchMode3 == null) { this.__vstaCacheDBSearchMode3 = this.remoteType.GetProperty("DBSearchMode", BindingFlags.SetProperty | BindingFlags.Instance | BindingFlags.Public, null, typeof(Zendelor.AddIn.DCAT.EDBSearchMode), new Type[0], null); }
                ((PropertyInfo)this.__vstaCacheDBSearchMode3).SetValue(this, value, obj_array);
            }
        }

        /// <summary>
        /// Flag for an asterisk before the search text. It is looked up with typeof(bool) and
        /// unboxed as bool on read.
        /// </summary>
        public bool AsterixBeforeSearchText
        {
            get
            {
                object[] obj_array = new object[0];
                if (this.__vstaCacheAsterixBeforeSearchText4 == null) { this.__vstaCacheAsterixBeforeSearchText4 = this.remoteType.GetProperty("AsterixBeforeSearchText", BindingFlags.GetProperty | BindingFlags.Instance | BindingFlags.Public, null, typeof(bool), new Type[0], null); }
                return (bool)((PropertyInfo)this.__vstaCacheAsterixBeforeSearchText4).GetValue(this, obj_array);
            }
            set
            {
                object[] obj_array = new object[0];
                if (this.__vstaCacheAsterixBeforeSearchText4 == null) { this.__vstaCacheAsterixBeforeSearchText4 = this.remoteType.GetProperty("AsterixBeforeSearchText", BindingFlags.SetProperty | BindingFlags.Instance | BindingFlags.Public, null, typeof(bool), new Type[0], null); }
                ((PropertyInfo)this.__vstaCacheAsterixBeforeSearchText4).SetValue(this, value, obj_array);
            }
        }

        /// <summary>
        /// Flag for an asterisk after the search text. It follows the same lookup and caching as
        /// the flag above but has its own cache field.
        /// </summary>
        public bool AsterixAfterSearchText
        {
            get
            {
                object[] obj_array = new object[0];
                if (this.__vstaCacheAsterixAfterSearchText5 == null) { this.__vstaCacheAsterixAfterSearchText5 = this.remoteType.GetProperty("AsterixAfterSearchText", BindingFlags.GetProperty | BindingFlags.Instance | BindingFlags.Public, null, typeof(bool), new Type[0], null); }
                return (bool)((PropertyInfo)this.__vstaCacheAsterixAfterSearchText5).GetValue(this, obj_array);
            }
            set
            {
                object[] obj_array = new object[0];
                if (this.__vstaCacheAsterixAfterSearchText5 == null) { this.__vstaCacheAsterixAfterSearchText5 = this.remoteType.GetProperty("AsterixAfterSearchText", BindingFlags.SetProperty | BindingFlags.Instance | BindingFlags.Public, null, typeof(bool), new Type[0], null); }
                ((PropertyInfo)this.__vstaCacheAsterixAfterSearchText5).SetValue(this, value, obj_array);
            }
        }

        /// <summary>
        /// Column width as an int. The getter unboxes to int, so the reflected value must be a
        /// boxed Int32.
        /// </summary>
        public int ColumnWidth
        {
            get
            {
                object[] obj_array = new object[0];
                if (this.__vstaCacheColumnWidth6 == null) { this.__vstaCacheColumnWidth6 = this.remoteType.GetProperty("ColumnWidth", BindingFlags.GetProperty | BindingFlags.Instance | BindingFlags.Public, null, typeof(int), new Type[0], null); }
                return (int)((PropertyInfo)this.__vstaCacheColumnWidth6).GetValue(this, obj_array);
            }
            set
            {
                object[] obj_array = new object[0];
                if (this.__vstaCacheColumnWidth6 == null) { this.__vstaCacheColumnWidth6 = this.remoteType.GetProperty("ColumnWidth", BindingFlags.SetProperty | BindingFlags.Instance | BindingFlags.Public, null, typeof(int), new Type[0], null); }
                ((PropertyInfo)this.__vstaCacheColumnWidth6).SetValue(this, value, obj_array);
            }
        }

        /// <summary>
        /// Visibility flag for the column. Like the other properties, it shares one cached
        /// PropertyInfo between its getter and setter.
        /// </summary>
        public bool ColumnVisible
        {
            get
            {
                object[] obj_array = new object[0];
                if (this.__vstaCacheColumnVisible7 == null) { this.__vstaCacheColumnVisible7 = this.remoteType.GetProperty("ColumnVisible", BindingFlags.GetProperty | BindingFlags.Instance | BindingFlags.Public, null, typeof(bool), new Type[0], null); }
                return (bool)((PropertyInfo)this.__vstaCacheColumnVisible7).GetValue(this, obj_array);
            }
            set
            {
                object[] obj_array = new object[0];
                // Fills the cache only if the getter has not run yet. After that, the value is
                // written through reflection with an empty index array.
                if (this.__vstaCacheColumnVisible7 == null) { this.__vstaCacheColumnVisible7 = this.remoteType.GetProperty("ColumnVisible", BindingFlags.SetProperty | BindingFlags.Instance | BindingFlags.Public, null, typeof(bool), new Type[0], null); }
                ((PropertyInfo)this.__vstaCacheColumnVisible7).SetValue(this, value, obj_array);
            }
        }
    }
}
