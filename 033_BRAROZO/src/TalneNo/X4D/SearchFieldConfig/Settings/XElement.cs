/*
 * Maps the FieldSettings XML schema onto typed classes and loads or saves whole FieldSettings
 * documents. LinqToXsdTypeManager is a process-wide singleton whose tables pair schema type names,
 * and the one global element name FieldSettings, with .NET classes. Xml.Schema.Linq reads these
 * tables through the ILinqToXsdTypeManager interface when it turns XML into typed objects.
 * XRootNamespace and XRoot are identical wrappers that each pair an XDocument with the typed
 * object for its root. Each builds the pair either by parsing a file, reader or string, or from an
 * existing FieldSettings, and saves by writing the XDocument.
 */
namespace TalneNo.X4D.SearchFieldConfig.Settings {
    
    
    /// <summary>
    /// Only one instance is created, in the static constructor. The interface members are explicit,
    /// so callers reach them by casting Instance to ILinqToXsdTypeManager.
    /// </summary>
    public class LinqToXsdTypeManager : Xml.Schema.Linq.ILinqToXsdTypeManager {
        
        /// <summary>
        /// Maps each schema type name to its class. It is filled once in the static constructor and
        /// handed out by reference, so changes made through GlobalTypeDictionary affect every later
        /// lookup.
        /// </summary>
        private static System.Collections.Generic.Dictionary<System.Xml.Linq.XName, System.Type> typeDictionary;
        
        /// <summary>
        /// Maps each global element name to its class; it holds the single FieldSettings entry.
        /// </summary>
        private static System.Collections.Generic.Dictionary<System.Xml.Linq.XName, System.Type> elementDictionary;
        
        /// <summary>
        /// Null until the Schemas getter or setter assigns it; nothing in this class adds schemas
        /// to it.
        /// </summary>
        private static System.Xml.Schema.XmlSchemaSet schemaSet;
        
        [System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)]
        private static LinqToXsdTypeManager typeManagerSingleton;
        
        /// <summary>
        /// Runs once, before the class is first used. The dictionaries are created before they are
        /// filled. The singleton can be created before filling because it reads the static fields
        /// only when its members are called.
        /// </summary>
        static LinqToXsdTypeManager() {
            typeDictionary = new System.Collections.Generic.Dictionary<System.Xml.Linq.XName, System.Type>();
            elementDictionary = new System.Collections.Generic.Dictionary<System.Xml.Linq.XName, System.Type>();
            typeManagerSingleton = new LinqToXsdTypeManager();
            LinqToXsdTypeManager.BuildTypeDictionary();
            LinqToXsdTypeManager.BuildElementDictionary();
        }
        
        System.Xml.Schema.XmlSchemaSet Xml.Schema.Linq.ILinqToXsdTypeManager.Schemas { 
            get {
                // Lazy creation: if two threads see null at once, CompareExchange stores only the
                // first set, both return that same instance, and the spare set is discarded.
                if ((LinqToXsdTypeManager.schemaSet == null)) {
                    System.Xml.Schema.XmlSchemaSet tempSchemas = new System.Xml.Schema.XmlSchemaSet();
                    System.Threading.Interlocked.CompareExchange(ref LinqToXsdTypeManager.schemaSet, tempSchemas, null);
                }
                return LinqToXsdTypeManager.schemaSet;
            }
            // Replaces the shared set for every user of the type manager.
            set {
                LinqToXsdTypeManager.schemaSet = value;
            }
        }
        
        System.Collections.Generic.Dictionary<System.Xml.Linq.XName, System.Type> Xml.Schema.Linq.ILinqToXsdTypeManager.GlobalTypeDictionary {
            get {
                return LinqToXsdTypeManager.typeDictionary;
            }
        }
        
        System.Collections.Generic.Dictionary<System.Xml.Linq.XName, System.Type> Xml.Schema.Linq.ILinqToXsdTypeManager.GlobalElementDictionary {
            get {
                return LinqToXsdTypeManager.elementDictionary;
            }
        }
        
        System.Collections.Generic.Dictionary<System.Type, System.Type> Xml.Schema.Linq.ILinqToXsdTypeManager.RootContentTypeMapping {
            get {
                // No root content type mappings are defined, so the library's shared empty
                // dictionary is returned.
                return Xml.Schema.Linq.XTypedServices.EmptyTypeMappingDictionary;
            }
        }
        
        public static LinqToXsdTypeManager Instance {
            get {
                return LinqToXsdTypeManager.typeManagerSingleton;
            }
        }
        
        /// <summary>
        /// Each entry keys a schema complex type by its local name and the settings namespace. Add
        /// throws on a duplicate name, which would fail the static constructor and leave the class
        /// unusable.
        /// </summary>
        private static void BuildTypeDictionary() {
            LinqToXsdTypeManager.typeDictionary.Add(System.Xml.Linq.XName.Get("DesignConfig", "http://TalneNo/X4D/SearchFieldConfig/Settings"), typeof(DesignConfig));
            LinqToXsdTypeManager.typeDictionary.Add(System.Xml.Linq.XName.Get("PostProcessingConfig", "http://TalneNo/X4D/SearchFieldConfig/Settings"), typeof(PostProcessingConfig));
            LinqToXsdTypeManager.typeDictionary.Add(System.Xml.Linq.XName.Get("OutputField", "http://TalneNo/X4D/SearchFieldConfig/Settings"), typeof(OutputField));
            LinqToXsdTypeManager.typeDictionary.Add(System.Xml.Linq.XName.Get("VerifyConfig", "http://TalneNo/X4D/SearchFieldConfig/Settings"), typeof(VerifyConfig));
            LinqToXsdTypeManager.typeDictionary.Add(System.Xml.Linq.XName.Get("VerifyFieldConfig", "http://TalneNo/X4D/SearchFieldConfig/Settings"), typeof(VerifyFieldConfig));
            LinqToXsdTypeManager.typeDictionary.Add(System.Xml.Linq.XName.Get("DbDialogConfig", "http://TalneNo/X4D/SearchFieldConfig/Settings"), typeof(DbDialogConfig));
            LinqToXsdTypeManager.typeDictionary.Add(System.Xml.Linq.XName.Get("DbColumnConfig", "http://TalneNo/X4D/SearchFieldConfig/Settings"), typeof(DbColumnConfig));
            LinqToXsdTypeManager.typeDictionary.Add(System.Xml.Linq.XName.Get("TableExtConfig", "http://TalneNo/X4D/SearchFieldConfig/Settings"), typeof(TableExtConfig));
            LinqToXsdTypeManager.typeDictionary.Add(System.Xml.Linq.XName.Get("ColumnInputValue", "http://TalneNo/X4D/SearchFieldConfig/Settings"), typeof(ColumnInputValue));
        }
        
        private static void BuildElementDictionary() {
            // FieldSettings is the only global element, so it is the only root element this
            // manager can map.
            LinqToXsdTypeManager.elementDictionary.Add(System.Xml.Linq.XName.Get("FieldSettings", "http://TalneNo/X4D/SearchFieldConfig/Settings"), typeof(FieldSettings));
        }
        
        /// <summary>
        /// Reads schemaSet directly, not through the lazy getter, so the field is null unless
        /// Schemas was read or set first.
        /// </summary>
        protected internal static void AddSchemas(System.Xml.Schema.XmlSchemaSet schemas) {
            schemas.Add(LinqToXsdTypeManager.schemaSet);
        }
        
        public static System.Type GetRootType() {
            // Always finds the entry added in BuildElementDictionary, so it returns
            // typeof(FieldSettings).
            return LinqToXsdTypeManager.elementDictionary[System.Xml.Linq.XName.Get("FieldSettings", "http://TalneNo/X4D/SearchFieldConfig/Settings")];
        }
    }
    
    
    /// <summary>
    /// Holds a settings document together with the typed object for its root element. Only the
    /// factory methods and the FieldSettings constructor create instances, and each sets both doc
    /// and rootObject or throws.
    /// </summary>
    public class XRootNamespace {
        
        [System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)]
        private System.Xml.Linq.XDocument doc;
        
        [System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)]
        private Xml.Schema.Linq.XTypedElement rootObject;
        
        /// <summary>
        /// Returns null when the typed root is not a FieldSettings.
        /// </summary>
        public FieldSettings FieldSettings {
            get {
                return (object)this.rootObject as FieldSettings;
            }
        }
        
        /// <summary>
        /// Used only by Load and Parse, which set doc and rootObject before returning.
        /// </summary>
        private XRootNamespace() {
        }
        
        /// <summary>
        /// The new XDocument's content is root.Untyped, the untyped XElement behind the typed
        /// object; a null root throws NullReferenceException.
        /// </summary>
        public XRootNamespace(FieldSettings root) {
            this.doc = new System.Xml.Linq.XDocument(new object[] {
                        root.Untyped});
            this.rootObject = root;
        }
        
        public System.Xml.Linq.XDocument XDocument {
            get {
                return this.doc;
            }
        }
        
        /// <summary>
        /// Reads the file into an XDocument, then asks the library to map its root element through
        /// the type manager above. A root it cannot map comes back as null and is reported as
        /// LinqToXsdException. The other Load and Parse overloads repeat these steps with a
        /// different source or LoadOptions.
        /// </summary>
        public static XRootNamespace Load(string xmlFile) {
            XRootNamespace result = new XRootNamespace();
            result.doc = System.Xml.Linq.XDocument.Load(xmlFile);
            Xml.Schema.Linq.XTypedElement root = Xml.Schema.Linq.XTypedServices.ToXTypedElement(result.doc.Root, LinqToXsdTypeManager.Instance);
            if ((root == null)) {
                throw new Xml.Schema.Linq.LinqToXsdException("Invalid root element in xml document.");
            }
            result.rootObject = root;
            return result;
        }
        
        /// <summary>
        /// LoadOptions, for example PreserveWhitespace or SetLineInfo, are passed straight to
        /// XDocument.Load.
        /// </summary>
        public static XRootNamespace Load(string xmlFile, System.Xml.Linq.LoadOptions options) {
            XRootNamespace result = new XRootNamespace();
            result.doc = System.Xml.Linq.XDocument.Load(xmlFile, options);
            Xml.Schema.Linq.XTypedElement root = Xml.Schema.Linq.XTypedServices.ToXTypedElement(result.doc.Root, LinqToXsdTypeManager.Instance);
            if ((root == null)) {
                throw new Xml.Schema.Linq.LinqToXsdException("Invalid root element in xml document.");
            }
            result.rootObject = root;
            return result;
        }
        
        public static XRootNamespace Load(System.IO.TextReader textReader) {
            XRootNamespace result = new XRootNamespace();
            result.doc = System.Xml.Linq.XDocument.Load(textReader);
            Xml.Schema.Linq.XTypedElement root = Xml.Schema.Linq.XTypedServices.ToXTypedElement(result.doc.Root, LinqToXsdTypeManager.Instance);
            if ((root == null)) {
                throw new Xml.Schema.Linq.LinqToXsdException("Invalid root element in xml document.");
            }
            result.rootObject = root;
            return result;
        }
        
        public static XRootNamespace Load(System.IO.TextReader textReader, System.Xml.Linq.LoadOptions options) {
            XRootNamespace result = new XRootNamespace();
            result.doc = System.Xml.Linq.XDocument.Load(textReader, options);
            Xml.Schema.Linq.XTypedElement root = Xml.Schema.Linq.XTypedServices.ToXTypedElement(result.doc.Root, LinqToXsdTypeManager.Instance);
            if ((root == null)) {
                throw new Xml.Schema.Linq.LinqToXsdException("Invalid root element in xml document.");
            }
            result.rootObject = root;
            return result;
        }
        
        public static XRootNamespace Load(System.Xml.XmlReader xmlReader) {
            XRootNamespace result = new XRootNamespace();
            result.doc = System.Xml.Linq.XDocument.Load(xmlReader);
            Xml.Schema.Linq.XTypedElement root = Xml.Schema.Linq.XTypedServices.ToXTypedElement(result.doc.Root, LinqToXsdTypeManager.Instance);
            if ((root == null)) {
                throw new Xml.Schema.Linq.LinqToXsdException("Invalid root element in xml document.");
            }
            result.rootObject = root;
            return result;
        }
        
        /// <summary>
        /// Parses XML held in a string rather than a file; malformed text throws from
        /// XDocument.Parse before any type mapping.
        /// </summary>
        public static XRootNamespace Parse(string text) {
            XRootNamespace result = new XRootNamespace();
            result.doc = System.Xml.Linq.XDocument.Parse(text);
            Xml.Schema.Linq.XTypedElement root = Xml.Schema.Linq.XTypedServices.ToXTypedElement(result.doc.Root, LinqToXsdTypeManager.Instance);
            if ((root == null)) {
                throw new Xml.Schema.Linq.LinqToXsdException("Invalid root element in xml document.");
            }
            result.rootObject = root;
            return result;
        }
        
        public static XRootNamespace Parse(string text, System.Xml.Linq.LoadOptions options) {
            XRootNamespace result = new XRootNamespace();
            result.doc = System.Xml.Linq.XDocument.Parse(text, options);
            Xml.Schema.Linq.XTypedElement root = Xml.Schema.Linq.XTypedServices.ToXTypedElement(result.doc.Root, LinqToXsdTypeManager.Instance);
            if ((root == null)) {
                throw new Xml.Schema.Linq.LinqToXsdException("Invalid root element in xml document.");
            }
            result.rootObject = root;
            return result;
        }
        
        /// <summary>
        /// Writes the XDocument held in doc; the typed root object is not consulted.
        /// </summary>
        public virtual void Save(string fileName) {
            this.doc.Save(fileName);
        }
        
        public virtual void Save(System.IO.TextWriter textWriter) {
            this.doc.Save(textWriter);
        }
        
        public virtual void Save(System.Xml.XmlWriter writer) {
            this.doc.Save(writer);
        }
        
        /// <summary>
        /// SaveOptions, such as DisableFormatting, control the layout of the written text.
        /// </summary>
        public virtual void Save(System.IO.TextWriter textWriter, System.Xml.Linq.SaveOptions options) {
            this.doc.Save(textWriter, options);
        }
        
        public virtual void Save(string fileName, System.Xml.Linq.SaveOptions options) {
            this.doc.Save(fileName, options);
        }
    }

    /// <summary>
    /// Same members and behaviour as XRootNamespace under a second name; a change to one class is
    /// not carried into the other.
    /// </summary>
    public class XRoot {
        
        [System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)]
        private System.Xml.Linq.XDocument doc;
        
        [System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)]
        private Xml.Schema.Linq.XTypedElement rootObject;
        
        /// <summary>
        /// Returns null when the mapped root is not a FieldSettings.
        /// </summary>
        public FieldSettings FieldSettings {
            get {
                return (object)this.rootObject as FieldSettings;
            }
        }
        
        /// <summary>
        /// Reached only through the Load and Parse factories below.
        /// </summary>
        private XRoot() {
        }
        
        public XRoot(FieldSettings root) {
            this.doc = new System.Xml.Linq.XDocument(new object[] {
                        root.Untyped});
            this.rootObject = root;
        }
        
        public System.Xml.Linq.XDocument XDocument {
            get {
                return this.doc;
            }
        }
        
        /// <summary>
        /// Same steps as XRootNamespace.Load: read, map the root through
        /// LinqToXsdTypeManager.Instance, and throw LinqToXsdException when the root cannot be
        /// mapped.
        /// </summary>
        public static XRoot Load(string xmlFile) {
            XRoot result = new XRoot();
            result.doc = System.Xml.Linq.XDocument.Load(xmlFile);
            Xml.Schema.Linq.XTypedElement root = Xml.Schema.Linq.XTypedServices.ToXTypedElement(result.doc.Root, LinqToXsdTypeManager.Instance);
            if ((root == null)) {
                throw new Xml.Schema.Linq.LinqToXsdException("Invalid root element in xml document.");
            }
            result.rootObject = root;
            return result;
        }
        
        public static XRoot Load(string xmlFile, System.Xml.Linq.LoadOptions options) {
            XRoot result = new XRoot();
            result.doc = System.Xml.Linq.XDocument.Load(xmlFile, options);
            Xml.Schema.Linq.XTypedElement root = Xml.Schema.Linq.XTypedServices.ToXTypedElement(result.doc.Root, LinqToXsdTypeManager.Instance);
            if ((root == null)) {
                throw new Xml.Schema.Linq.LinqToXsdException("Invalid root element in xml document.");
            }
            result.rootObject = root;
            return result;
        }
        
        public static XRoot Load(System.IO.TextReader textReader) {
            XRoot result = new XRoot();
            result.doc = System.Xml.Linq.XDocument.Load(textReader);
            Xml.Schema.Linq.XTypedElement root = Xml.Schema.Linq.XTypedServices.ToXTypedElement(result.doc.Root, LinqToXsdTypeManager.Instance);
            if ((root == null)) {
                throw new Xml.Schema.Linq.LinqToXsdException("Invalid root element in xml document.");
            }
            result.rootObject = root;
            return result;
        }
        
        public static XRoot Load(System.IO.TextReader textReader, System.Xml.Linq.LoadOptions options) {
            XRoot result = new XRoot();
            result.doc = System.Xml.Linq.XDocument.Load(textReader, options);
            Xml.Schema.Linq.XTypedElement root = Xml.Schema.Linq.XTypedServices.ToXTypedElement(result.doc.Root, LinqToXsdTypeManager.Instance);
            if ((root == null)) {
                throw new Xml.Schema.Linq.LinqToXsdException("Invalid root element in xml document.");
            }
            result.rootObject = root;
            return result;
        }
        
        public static XRoot Load(System.Xml.XmlReader xmlReader) {
            XRoot result = new XRoot();
            result.doc = System.Xml.Linq.XDocument.Load(xmlReader);
            Xml.Schema.Linq.XTypedElement root = Xml.Schema.Linq.XTypedServices.ToXTypedElement(result.doc.Root, LinqToXsdTypeManager.Instance);
            if ((root == null)) {
                throw new Xml.Schema.Linq.LinqToXsdException("Invalid root element in xml document.");
            }
            result.rootObject = root;
            return result;
        }
        
        /// <summary>
        /// Parses string content; XML syntax errors surface from XDocument.Parse before the mapping
        /// step.
        /// </summary>
        public static XRoot Parse(string text) {
            XRoot result = new XRoot();
            result.doc = System.Xml.Linq.XDocument.Parse(text);
            Xml.Schema.Linq.XTypedElement root = Xml.Schema.Linq.XTypedServices.ToXTypedElement(result.doc.Root, LinqToXsdTypeManager.Instance);
            if ((root == null)) {
                throw new Xml.Schema.Linq.LinqToXsdException("Invalid root element in xml document.");
            }
            result.rootObject = root;
            return result;
        }
        
        public static XRoot Parse(string text, System.Xml.Linq.LoadOptions options) {
            XRoot result = new XRoot();
            result.doc = System.Xml.Linq.XDocument.Parse(text, options);
            Xml.Schema.Linq.XTypedElement root = Xml.Schema.Linq.XTypedServices.ToXTypedElement(result.doc.Root, LinqToXsdTypeManager.Instance);
            if ((root == null)) {
                throw new Xml.Schema.Linq.LinqToXsdException("Invalid root element in xml document.");
            }
            result.rootObject = root;
            return result;
        }
        
        /// <summary>
        /// Writes only doc; the typed root object is not used.
        /// </summary>
        public virtual void Save(string fileName) {
            this.doc.Save(fileName);
        }
        
        public virtual void Save(System.IO.TextWriter textWriter) {
            this.doc.Save(textWriter);
        }
        
        public virtual void Save(System.Xml.XmlWriter writer) {
            this.doc.Save(writer);
        }
        
        public virtual void Save(System.IO.TextWriter textWriter, System.Xml.Linq.SaveOptions options) {
            this.doc.Save(textWriter, options);
        }
        
        public virtual void Save(string fileName, System.Xml.Linq.SaveOptions options) {
            this.doc.Save(fileName, options);
        }
    }
}
