/*
 * Holds the settings of one import channel as a set of Property objects, keyed by name with
 * leading tabs removed, along with an identity, timestamp, client and display name. The
 * constructor collects every public Property field of the runtime type, subclass fields included,
 * into the dictionary. SetPropertyValue, JustifyProperties and LoadFromDNode later add, replace or
 * prune entries. Edits stay pending on each property until Commit commits them all and, when a
 * ConfigurationHandling is attached, saves through it; RollBack restores the committed values.
 * SaveAsDNode and LoadFromDNode move the whole state to and from a DNode tree.
 */
namespace BRAROZO.X4D.Import.Configuration.Configurations {
    using System;
    using System.Collections.Generic;
    using System.Diagnostics;
    using System.Globalization;
    using System.IO;
    using System.Reflection;
    using System.Runtime.Serialization;
    using System.Runtime.Serialization.Formatters.Binary;
    using Zendelor.LibDGraph2.Interop;


    /// <summary>
    ///Grundlegende Konfigurationsklasse, die für jeden Eingangskanal zur Anwendung kommt.
    ///</summary>
    public abstract class BasicConfiguration {
        public const string NODEID_ATTRIBUTE = "NodeId";
        private Guid _id;
        private DateTime _timeStamp;
        private int _clientId;
        private string _displayName;
        /// <summary>
        /// Sequence number taken from the static counter at construction, so the first instance
        /// gets 1.
        /// </summary>
        private long InstanceID;
        protected object InitPar;
        private static long InstanceCounter = 0L;

        /// <summary>
        /// Only a change made to this instance through SetPropertyValue raises
        /// AllowedPropertiesChanged.
        /// </summary>
        public Property DeleteMode = new Property("Import_CommonProperties_DeleteMode", typeof(DeleteMode), true, null, null, BRAROZO.X4D.Import.Configuration.Configurations.DeleteMode.DeleteNever);
        public readonly Property MapId = new Property("Import_CommonProperties_MapId", typeof(MapIdClass), true, null, null, new MapIdClass(-1));
        /// <summary>
        /// The leading tab is stripped when keys are built, so this property is stored and looked
        /// up without it.
        /// </summary>
        public readonly Property DeletionSchedule = new Property("\tImport_CommonProperties_DeletionSchedule", typeof(int), true, null, null, 4);
        public readonly Property Priority = new Property("Import_CommonProperties_Priority", typeof(int), true, null, null, 0);
        /// <summary>
        /// Mandatory with an empty default, so isValid fails until a non-empty value is set; the
        /// non-null Alternatives list is what lets PrepareProcessInfo fill in choices.
        /// </summary>
        public readonly Property ProcesssInfo = new Property("Import_CommonProperties_ProcessInfo", typeof(string), true, null, new List<string>(), "");
        public readonly Property Enabled = new Property("Import_CommonProperties_ChannelIsEnabled", typeof(bool), true, null, null, false);
        public readonly Property AutoRun = new Property("Import_CommonProperties_AutomaticImport", typeof(bool), true, null, null, true);
        public readonly Property BatchProperties = new Property("Import_CommonProperties_BatchProperties", typeof(Dictionary<string, string>), true, null, null, new Dictionary<string, string>());
        public readonly Property IgnoreDocText = new Property("Import_IgnoreDocText", typeof(bool), true, null, null, false);
        public readonly Property UseVariablePDFFormat = new Property("Import_UseVariablePDFFormat", typeof(bool), true, null, null, false);

        private string _NodeId = null;
        internal ConfigurationHandling Handler = null;
        /// <summary>
        /// Keyed by property name with leading tab characters removed; every lookup must use that
        /// stripped form.
        /// </summary>
        protected Dictionary<string, Property> _properties = new Dictionary<string, Property>();
        /// <summary>
        /// Keys of the properties declared as fields, which JustifyProperties never removes.
        /// </summary>
        private List<string> DeclaredProperties = new List<string>();

        public BasicConfiguration(string NodeId, object InitializationParameter) {
            _NodeId = NodeId;
            InitPar = InitializationParameter;
            InstanceCounter++;
            InstanceID = InstanceCounter;
            // Version is still null here, so the Id and TimeStamp setters leave it null.
            Id = Guid.NewGuid();
            TimeStamp = DateTime.Now;
            // GetType() yields the runtime type, so Property fields declared by subclasses are
            // picked up too; their field initializers have already run before this base
            // constructor body. Two fields whose names match after tab stripping make Add throw.
            foreach (FieldInfo field in GetType().GetFields(BindingFlags.Instance | BindingFlags.Public)) {
                if (field.FieldType != typeof(Property)) continue;
                Property property = (Property)field.GetValue(this);
                string key = property.Name;
                while (key.StartsWith("\t")) key = key.Remove(0, 1);
                _properties.Add(key, property);
                DeclaredProperties.Add(key);
            }
        }

        public string NodeId {
            get { return _NodeId; }
            internal set { _NodeId = value; }
        }

        /// <summary>
        /// Replaces the ProcessInfo alternatives with an empty entry followed by the client's
        /// process names, e.g. names A and B give "", "A", "B". It does nothing without
        /// alternatives, without a handler or when ClientId is zero or negative.
        /// </summary>
        protected virtual void PrepareProcessInfo() {
            if (ProcesssInfo.Alternatives == null) return;
            if (Handler == null) return;
            if (ClientId <= 0) return;
            string[] processNames = Handler.GetProjectProcessnames(ClientId);
            ProcesssInfo.Alternatives = new List<string>();
            ProcesssInfo.Alternatives.Add("");
            foreach (string processName in processNames) {
                ProcesssInfo.Alternatives.Add(processName);
            }
        }

        public virtual ICollection<Property> GetAllowedProperties() {
            return GetAllowedProperties(true);
        }

        /// <summary>
        /// Enabled and MapId always come first, then the rest in dictionary order. The == test
        /// compares references, because Property overrides Equals but not the operator.
        /// </summary>
        public virtual ICollection<Property> GetAllowedProperties(bool DetailedView) {
            PrepareProcessInfo();
            List<Property> allowed = new List<Property>();
            allowed.Add(Enabled);
            allowed.Add(MapId);
            foreach (Property property in _properties.Values) {
                if (property == Enabled || property == MapId) continue;
                allowed.Add(property);
            }
            return allowed;
        }

        /// <summary>
        /// Null until assigned; each setter below adds one, and under nullable arithmetic null plus
        /// one stays null.
        /// </summary>
        public long? Version { get; internal set; }

        public Guid Id {
            get { return _id; }
            internal set {
                _id = value;
                Version = Version + 1;
            }
        }

        public DateTime TimeStamp {
            get { return _timeStamp; }
            internal set {
                _timeStamp = value;
                Version = Version + 1;
            }
        }

        public int ClientId {
            get { return _clientId; }
            set {
                _clientId = value;
                Version = Version + 1;
            }
        }

        public string DisplayName {
            get { return _displayName; }
            set {
                _displayName = value;
                // Sets the static changed flag shared through ConfigurationHandling, not just this
                // instance's version.
                ConfigurationHandling.mConfigurationChanged = true;
                Version = Version + 1;
            }
        }

        public bool IsEnabled {
            get { return (bool)Enabled.Value; }
            set {
                // An unchanged value returns early; otherwise Commit commits and saves every
                // pending property edit, not just Enabled.
                if ((bool)Enabled.Value == value) return;
                Enabled.Value = value;
                Commit();
            }
        }

        public virtual event EventHandler<EventArgs> AllowedPropertiesChanged;

        public bool IsActive {
            get { return (bool)AutoRun.Value; }
            set { AutoRun.Value = value; }
        }

        protected void FireAllowdPropertiesChanges() {
            EventHandler<EventArgs> handler = AllowedPropertiesChanged;
            if (handler != null) handler(this, new EventArgs());
        }

        /// <summary>
        /// The value is set on p before registration. p is added under its stripped name when
        /// absent and replaces an entry with a different ID, so a loaded or foreign instance can
        /// take the place of a field's instance in the dictionary.
        /// </summary>
        public virtual void SetPropertyValue(Property p, object v) {
            string key = p.Name;
            while (key.StartsWith("\t")) key = key.Remove(0, 1);
            p.Value = v;
            if (!_properties.ContainsKey(key)) {
                _properties.Add(key, p);
            } else if (_properties[key].ID != p.ID) {
                _properties[key] = p;
            }
            // Reference comparison: only the DeleteMode field instance itself fires the event.
            if (p == this.DeleteMode) FireAllowdPropertiesChanges();
        }

        public object this[string PropertyName] {
            get {
                // Unknown names and properties holding null both yield null, so callers cannot
                // tell them apart.
                if (!_properties.ContainsKey(PropertyName)) return null;
                Property property = _properties[PropertyName];
                return property.Value;
            }
        }

        /// <summary>
        /// Builds a new instance through the runtime type's parameterless constructor and copies
        /// the fields. The new dictionary holds the same Property objects, so property values are
        /// shared with the original.
        /// </summary>
        private BasicConfiguration Clone() {
            BasicConfiguration clone = GetType().GetConstructor(new Type[0]).Invoke(new object[0]) as BasicConfiguration;
            clone._displayName = _displayName;
            clone._id = _id;
            clone._timeStamp = _timeStamp;
            clone._clientId = _clientId;
            clone.AssignProperties(_properties);
            return clone;
        }

        public virtual void Commit() {
            lock (ConfigurationHandling.mConfigurationLock) {
                StackTrace stackTrace = new StackTrace();
                // Frame 1 is the direct caller of Commit; its type name goes to the debug output.
                string caller = stackTrace.GetFrame(1).GetMethod().ReflectedType.FullName;
                Debug.WriteLine(caller + " committed import configuration from process " + Process.GetCurrentProcess().ProcessName);
                foreach (Property property in _properties.Values) {
                    property.Commit();
                }
                // Without a handler the property values are committed in memory but nothing is
                // saved.
                if (Handler == null) return;
                Handler.ConfigurationChanged = true;
                Handler.saveToX4D();
            }
        }

        public virtual void RollBack() {
            foreach (Property property in _properties.Values) {
                property.RollBack();
            }
        }

        private void AssignProperties(Dictionary<string, Property> Source) {
            _properties = new Dictionary<string, Property>(Source);
        }

        /// <summary>
        /// Deep copy through a BinaryFormatter round trip. Serializability is checked on the static
        /// type T, and null returns default(T) without serializing.
        /// </summary>
        private T Clone<T>(T source) {
            if (!typeof(T).IsSerializable) throw new ArgumentException("The type must be serializable!", "InitializationParameter");
            if (ReferenceEquals(source, null)) return default(T);
            IFormatter formatter = new BinaryFormatter();
            using (Stream stream = new MemoryStream()) {
                formatter.Serialize(stream, source);
                stream.Seek(0L, SeekOrigin.Begin);
                return (T)formatter.Deserialize(stream);
            }
        }

        public object InitializationParameter {
            // Each read returns a fresh deep copy, so a caller changing it leaves InitPar
            // untouched.
            get { return this.Clone<object>(InitPar); }
            internal set { InitPar = value; }
        }

        public virtual bool isValid() {
            // A configuration whose Version was never assigned counts as invalid.
            if (!Version.HasValue) return false;
            if (string.IsNullOrEmpty(DisplayName)) return false;
            foreach (Property property in GetAllowedProperties()) {
                if (!property.IsMandatory) continue;
                object value = property.Value;
                // A mandatory value whose ToString is empty also fails, e.g. ProcessInfo left at
                // "".
                if (value == null || value.ToString().Length == 0) return false;
            }
            return true;
        }

        internal void SaveAsDNode(DNode node) {
            node.set_Attribute(NODEID_ATTRIBUTE, _NodeId);
            node.set_Attribute("Id", Id.ToString());
            node.set_Attribute("type", GetType().Name);
            // Format marker written as 1.
            node.CreateDescendant("ConfigurationFormatVersion").SetValueInt(1);
            // Invariant culture so LoadFromDNode parses the same text regardless of machine
            // culture.
            node.CreateDescendant("TimeStamp").SetValueString(TimeStamp.ToString(CultureInfo.InvariantCulture));
            // A null Version is written as an empty string, which LoadFromDNode turns into -1.
            node.CreateDescendant("Version").SetValueString(Version.ToString());
            node.CreateDescendant("DisplayName").SetValueString(DisplayName);
            node.CreateDescendant("ClientId").SetValueInt(ClientId);
            foreach (string key in _properties.Keys) {
                // Missing.Value leaves the optional interop argument unspecified.
                DNode propertyNode = node.CreateChild("Property", Missing.Value);
                Property property = _properties[key];
                property.SaveAsDNode(propertyNode);
            }
        }

        private Property FindProperty(string Name) {
            if (!_properties.ContainsKey(Name)) return null;
            return _properties[Name];
        }

        /// <summary>
        /// Adds project properties whose key is absent, then drops every entry that is neither in
        /// ProjectProperties, declared as a field, nor the Import_VSTA_Addin key.
        /// </summary>
        protected void JustifyProperties(List<Property> ProjectProperties) {
            foreach (Property property in ProjectProperties) {
                string key = property.Name;
                while (key.StartsWith("\t")) key = key.Remove(0, 1);
                if (!_properties.ContainsKey(key)) _properties.Add(key, property);
            }
            // Keys are copied first because removing from the dictionary while enumerating its key
            // collection would throw.
            string[] keys = new string[_properties.Keys.Count];
            _properties.Keys.CopyTo(keys, 0);
            foreach (string key in keys) {
                if (key == "Import_VSTA_Addin") continue;
                // Contains uses Property.Equals, which matches on name, not instance.
                if (ProjectProperties.Contains(_properties[key])) continue;
                if (DeclaredProperties.Contains(key)) continue;
                _properties.Remove(key);
            }
        }

        internal virtual void LoadFromDNode(DNode node) {
            // These setters bump Version, but the value is overwritten just below.
            Id = new Guid(node.get_Attribute("Id"));
            TimeStamp = Convert.ToDateTime(node.GetDescendant("TimeStamp").GetValueString(), CultureInfo.InvariantCulture);
            long version = -1L;
            Version = -1L;
            // A missing or non-numeric stored version leaves Version at -1.
            if (long.TryParse(node.GetDescendant("Version").GetValueString(), out version)) Version = version;
            int clientId = -1;
            DNode clientIdNode = node.GetDescendant("ClientId");
            if (clientIdNode != null) clientId = node.GetDescendant("ClientId").GetValueInt();
            // Written to the field so the ClientId setter does not change Version.
            _clientId = clientId;
            DNode displayNameNode = node.GetDescendant("DisplayName");
            // Going through the setter raises the global changed flag and adds one to the version
            // just loaded, e.g. a stored 5 becomes 6.
            DisplayName = displayNameNode != null ? displayNameNode.GetValueString() : "";
            DNodeCollection propertyNodes = node.GetDescendants("Property");
            if (propertyNodes == null || propertyNodes.Count <= 0) return;
            for (int index = 0; index < propertyNodes.Count; index++) {
                DNode propertyNode = (DNode)propertyNodes[index];
                // Property nodes without attributes are skipped.
                if (propertyNode.AttributeCount <= 0) continue;
                Property loaded = new Property(propertyNode);
                string key = loaded.Name;
                while (key.StartsWith("\t")) key = key.Remove(0, 1);
                Property existing = FindProperty(key);
                // Existing entries are filled in place, so public fields such as Enabled keep
                // pointing at the object that now holds the loaded value.
                if (existing == null) _properties.Add(key, loaded); else existing.Assign(loaded);
            }
        }
    }
}
