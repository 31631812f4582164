#pragma warning disable 1591

namespace TalneNo.X4D.SearchFieldConfig.Settings {
    /// <summary>
    /// Pairs a column name with a field name. Both are stored as string child elements in the
    /// settings namespace, in the order ColumnName then FieldName.
    /// </summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public class OutputField : Xml.Schema.Linq.XTypedElement, Xml.Schema.Linq.IXMetaData {
        
        [System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)]
        private static System.Collections.Generic.Dictionary<System.Xml.Linq.XName, System.Type> localElementDictionary;
        
        [System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)]
        private static Xml.Schema.Linq.ContentModelEntity contentModel;
        
        /// <summary>
        /// Empty because no child element here is given a default value, so the call from the
        /// constructor changes nothing.
        /// </summary>
        private void SetDefaultValues() {
        }
        
        /// <summary>
        /// Wraps an existing XElement as an OutputField through the shared type manager, so that
        /// (OutputField)xe gives typed access to that element's ColumnName and FieldName children.
        /// </summary>
        public static explicit operator OutputField(System.Xml.Linq.XElement xe) {
            return Xml.Schema.Linq.XTypedServices.ToXTypedElement<OutputField>(xe, LinqToXsdTypeManager.Instance);
        }
        
        /// <summary>
        /// Runs once, before the type is first used. The dictionary must be assigned before
        /// BuildElementDictionary runs, because that method calls Add on it. If the two lines were
        /// swapped, Add would hit a null reference, and every later use of OutputField would fail
        /// with a TypeInitializationException.
        /// </summary>
        static OutputField() {
            localElementDictionary = new System.Collections.Generic.Dictionary<System.Xml.Linq.XName, System.Type>();
            OutputField.BuildElementDictionary();
            // Lists ColumnName before FieldName, the same names in the same order as
            // BuildElementDictionary. A new child element has to be added here, to that method and
            // as a property, all keyed on the same qualified name.
            contentModel = new Xml.Schema.Linq.SequenceContentModelEntity(new Xml.Schema.Linq.ContentModelEntity[] {
                        new Xml.Schema.Linq.NamedContentModelEntity(System.Xml.Linq.XName.Get("ColumnName", "http://TalneNo/X4D/SearchFieldConfig/Settings")),
                        new Xml.Schema.Linq.NamedContentModelEntity(System.Xml.Linq.XName.Get("FieldName", "http://TalneNo/X4D/SearchFieldConfig/Settings"))});
        }
        
        public OutputField() {
            this.SetDefaultValues();
        }
        
        public string ColumnName {
            get {
                // Finds the ColumnName child by its namespace-qualified name and converts its text
                // with the built-in XSD string datatype. The setter passes the same datatype, so
                // reading and writing use one lexical form.
                System.Xml.Linq.XElement contextElement = this.GetElement(System.Xml.Linq.XName.Get("ColumnName", "http://TalneNo/X4D/SearchFieldConfig/Settings"));
                return Xml.Schema.Linq.XTypedServices.ParseValue<string>(contextElement, System.Xml.Schema.XmlSchemaType.GetBuiltInSimpleType(System.Xml.Schema.XmlTypeCode.String).Datatype);
            }
            set {
                this.SetElement(System.Xml.Linq.XName.Get("ColumnName", "http://TalneNo/X4D/SearchFieldConfig/Settings"), value, System.Xml.Schema.XmlSchemaType.GetBuiltInSimpleType(System.Xml.Schema.XmlTypeCode.String).Datatype);
            }
        }
        
        public string FieldName {
            get {
                // Follows the same pattern as ColumnName, keyed on FieldName. The name string here
                // must match the entries in BuildElementDictionary and the content model exactly,
                // since all three refer to the same child.
                System.Xml.Linq.XElement contextElement = this.GetElement(System.Xml.Linq.XName.Get("FieldName", "http://TalneNo/X4D/SearchFieldConfig/Settings"));
                return Xml.Schema.Linq.XTypedServices.ParseValue<string>(contextElement, System.Xml.Schema.XmlSchemaType.GetBuiltInSimpleType(System.Xml.Schema.XmlTypeCode.String).Datatype);
            }
            set {
                this.SetElement(System.Xml.Linq.XName.Get("FieldName", "http://TalneNo/X4D/SearchFieldConfig/Settings"), value, System.Xml.Schema.XmlSchemaType.GetBuiltInSimpleType(System.Xml.Schema.XmlTypeCode.String).Datatype);
            }
        }
        
        [System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)]
        System.Collections.Generic.Dictionary<System.Xml.Linq.XName, System.Type> Xml.Schema.Linq.IXMetaData.LocalElementsDictionary {
            get {
                return localElementDictionary;
            }
        }
        
        [System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)]
        System.Xml.Linq.XName Xml.Schema.Linq.IXMetaData.SchemaName {
            get {
                // Gives the qualified schema type name for this class, in the same namespace as
                // its child elements.
                return System.Xml.Linq.XName.Get("OutputField", "http://TalneNo/X4D/SearchFieldConfig/Settings");
            }
        }
        
        [System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)]
        Xml.Schema.Linq.SchemaOrigin Xml.Schema.Linq.IXMetaData.TypeOrigin {
            get {
                return Xml.Schema.Linq.SchemaOrigin.Fragment;
            }
        }
        
        [System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)]
        Xml.Schema.Linq.ILinqToXsdTypeManager Xml.Schema.Linq.IXMetaData.TypeManager {
            get {
                // Every typed conversion in this class uses LinqToXsdTypeManager.Instance: the
                // explicit cast, the metadata and Clone's runtime call all go through one manager.
                return LinqToXsdTypeManager.Instance;
            }
        }
        
        public  override Xml.Schema.Linq.XTypedElement Clone() {
            // Delegates to the runtime's CloneXTypedElement. The declared return type is the base
            // XTypedElement, so callers cast the result back to OutputField.
            return Xml.Schema.Linq.XTypedServices.CloneXTypedElement(this);
        }
        
        /// <summary>
        /// Dictionary.Add throws ArgumentException on a repeated key. Listing a name twice here
        /// would therefore make the static constructor fail, and with it every use of the type.
        /// </summary>
        private  static void BuildElementDictionary() {
            localElementDictionary.Add(System.Xml.Linq.XName.Get("ColumnName", "http://TalneNo/X4D/SearchFieldConfig/Settings"), typeof(string));
            localElementDictionary.Add(System.Xml.Linq.XName.Get("FieldName", "http://TalneNo/X4D/SearchFieldConfig/Settings"), typeof(string));
        }
        
        /// <summary>
        /// Returns the same static sequence object to every caller and every instance.
        /// </summary>
        Xml.Schema.Linq.ContentModelEntity Xml.Schema.Linq.IXMetaData.GetContentModel() {
            return contentModel;
        }
    }
    
    /// <summary>
    /// Holds the top-level verification settings: three boolean switches and a display name. It
    /// also holds any number of Fields entries, each typed as VerifyFieldConfig, and one nested
    /// DbDialogSettings element typed as DbDialogConfig.
    /// </summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public class VerifyConfig : Xml.Schema.Linq.XTypedElement, Xml.Schema.Linq.IXMetaData {
        
        [System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)]
        private Xml.Schema.Linq.XTypedList<VerifyFieldConfig> FieldsField;
        
        [System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)]
        private static System.Collections.Generic.Dictionary<System.Xml.Linq.XName, System.Type> localElementDictionary;
        
        [System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)]
        private static Xml.Schema.Linq.ContentModelEntity contentModel;
        
        private void SetDefaultValues() {
        }
        
        public static explicit operator VerifyConfig(System.Xml.Linq.XElement xe) {
            return Xml.Schema.Linq.XTypedServices.ToXTypedElement<VerifyConfig>(xe, LinqToXsdTypeManager.Instance);
        }
        
        /// <summary>
        /// Has the same ordering constraint as OutputField: the dictionary is created before
        /// BuildElementDictionary fills it, and the content model is built last.
        /// </summary>
        static VerifyConfig() {
            localElementDictionary = new System.Collections.Generic.Dictionary<System.Xml.Linq.XName, System.Type>();
            VerifyConfig.BuildElementDictionary();
            // Lists six child names in schema order, from Visible to DbDialogSettings. The same
            // six names appear, in the same order, in BuildElementDictionary.
            contentModel = new Xml.Schema.Linq.SequenceContentModelEntity(new Xml.Schema.Linq.ContentModelEntity[] {
                        new Xml.Schema.Linq.NamedContentModelEntity(System.Xml.Linq.XName.Get("Visible", "http://TalneNo/X4D/SearchFieldConfig/Settings")),
                        new Xml.Schema.Linq.NamedContentModelEntity(System.Xml.Linq.XName.Get("DisplayName", "http://TalneNo/X4D/SearchFieldConfig/Settings")),
                        new Xml.Schema.Linq.NamedContentModelEntity(System.Xml.Linq.XName.Get("ShowAlternatives", "http://TalneNo/X4D/SearchFieldConfig/Settings")),
                        new Xml.Schema.Linq.NamedContentModelEntity(System.Xml.Linq.XName.Get("ShowDbDialog", "http://TalneNo/X4D/SearchFieldConfig/Settings")),
                        new Xml.Schema.Linq.NamedContentModelEntity(System.Xml.Linq.XName.Get("Fields", "http://TalneNo/X4D/SearchFieldConfig/Settings")),
                        new Xml.Schema.Linq.NamedContentModelEntity(System.Xml.Linq.XName.Get("DbDialogSettings", "http://TalneNo/X4D/SearchFieldConfig/Settings"))});
        }
        
        public VerifyConfig() {
            this.SetDefaultValues();
        }
        
        public bool Visible {
            get {
                System.Xml.Linq.XElement contextElement = this.GetElement(System.Xml.Linq.XName.Get("Visible", "http://TalneNo/X4D/SearchFieldConfig/Settings"));
                // Parsed with the XSD boolean datatype, whose lexical forms are true, false, 1 and
                // 0. For example, a Visible element holding 1 reads back as true.
                return Xml.Schema.Linq.XTypedServices.ParseValue<bool>(contextElement, System.Xml.Schema.XmlSchemaType.GetBuiltInSimpleType(System.Xml.Schema.XmlTypeCode.Boolean).Datatype);
            }
            set {
                this.SetElement(System.Xml.Linq.XName.Get("Visible", "http://TalneNo/X4D/SearchFieldConfig/Settings"), value, System.Xml.Schema.XmlSchemaType.GetBuiltInSimpleType(System.Xml.Schema.XmlTypeCode.Boolean).Datatype);
            }
        }
        
        public string DisplayName {
            get {
                System.Xml.Linq.XElement contextElement = this.GetElement(System.Xml.Linq.XName.Get("DisplayName", "http://TalneNo/X4D/SearchFieldConfig/Settings"));
                // DisplayName is the only string among this class's scalar children; it uses the
                // XSD string datatype in both the getter and the setter.
                return Xml.Schema.Linq.XTypedServices.ParseValue<string>(contextElement, System.Xml.Schema.XmlSchemaType.GetBuiltInSimpleType(System.Xml.Schema.XmlTypeCode.String).Datatype);
            }
            set {
                this.SetElement(System.Xml.Linq.XName.Get("DisplayName", "http://TalneNo/X4D/SearchFieldConfig/Settings"), value, System.Xml.Schema.XmlSchemaType.GetBuiltInSimpleType(System.Xml.Schema.XmlTypeCode.String).Datatype);
            }
        }
        
        public bool ShowAlternatives {
            get {
                System.Xml.Linq.XElement contextElement = this.GetElement(System.Xml.Linq.XName.Get("ShowAlternatives", "http://TalneNo/X4D/SearchFieldConfig/Settings"));
                // Uses the same boolean parsing as Visible; a ShowAlternatives element holding 0
                // reads back as false.
                return Xml.Schema.Linq.XTypedServices.ParseValue<bool>(contextElement, System.Xml.Schema.XmlSchemaType.GetBuiltInSimpleType(System.Xml.Schema.XmlTypeCode.Boolean).Datatype);
            }
            set {
                this.SetElement(System.Xml.Linq.XName.Get("ShowAlternatives", "http://TalneNo/X4D/SearchFieldConfig/Settings"), value, System.Xml.Schema.XmlSchemaType.GetBuiltInSimpleType(System.Xml.Schema.XmlTypeCode.Boolean).Datatype);
            }
        }
        
        public bool ShowDbDialog {
            get {
                System.Xml.Linq.XElement contextElement = this.GetElement(System.Xml.Linq.XName.Get("ShowDbDialog", "http://TalneNo/X4D/SearchFieldConfig/Settings"));
                // Sits beside DbDialogSettings in the sequence. The flag and the nested settings
                // are separate elements, and nothing in this class ties one to the other.
                return Xml.Schema.Linq.XTypedServices.ParseValue<bool>(contextElement, System.Xml.Schema.XmlSchemaType.GetBuiltInSimpleType(System.Xml.Schema.XmlTypeCode.Boolean).Datatype);
            }
            set {
                this.SetElement(System.Xml.Linq.XName.Get("ShowDbDialog", "http://TalneNo/X4D/SearchFieldConfig/Settings"), value, System.Xml.Schema.XmlSchemaType.GetBuiltInSimpleType(System.Xml.Schema.XmlTypeCode.Boolean).Datatype);
            }
        }
        
        /// <summary>
        /// Each item is its own element named Fields, of type VerifyFieldConfig. The XML repeats
        /// the Fields name once per entry instead of wrapping the entries in a container element.
        /// </summary>
        public System.Collections.Generic.IList<VerifyFieldConfig> Fields {
            get {
                // Created on first read and bound to this element and the Fields name. Later reads
                // return the same wrapper instance.
                if ((this.FieldsField == null)) {
                    this.FieldsField = new Xml.Schema.Linq.XTypedList<VerifyFieldConfig>(this, LinqToXsdTypeManager.Instance, System.Xml.Linq.XName.Get("Fields", "http://TalneNo/X4D/SearchFieldConfig/Settings"));
                }
                return this.FieldsField;
            }
            set {
                // Assigning null only clears the cached wrapper. The next read then builds a fresh
                // wrapper over this same element and the Fields name.
                if ((value == null)) {
                    this.FieldsField = null;
                }
                else if ((this.FieldsField == null)) {
                    // With no wrapper yet, Initialize builds one from the given items. With a
                    // wrapper already present, that existing wrapper is kept and passed to SetList
                    // together with the new items.
                    this.FieldsField = Xml.Schema.Linq.XTypedList<VerifyFieldConfig>.Initialize(this, LinqToXsdTypeManager.Instance, value, System.Xml.Linq.XName.Get("Fields", "http://TalneNo/X4D/SearchFieldConfig/Settings"));
                }
                else {
                    Xml.Schema.Linq.XTypedServices.SetList(this.FieldsField, value);
                }
            }
        }
        
        public DbDialogConfig DbDialogSettings {
            get {
                // Looks up the DbDialogSettings child and passes it through DbDialogConfig's
                // explicit operator, which resolves the type through the same manager as this
                // class.
                System.Xml.Linq.XElement contextElement = this.GetElement(System.Xml.Linq.XName.Get("DbDialogSettings", "http://TalneNo/X4D/SearchFieldConfig/Settings"));
                return ((DbDialogConfig)(contextElement));
            }
            set {
                // Unlike the scalar setters, no datatype is passed here, because the value is a
                // typed element rather than a simple value.
                this.SetElement(System.Xml.Linq.XName.Get("DbDialogSettings", "http://TalneNo/X4D/SearchFieldConfig/Settings"), value);
            }
        }
        
        [System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)]
        System.Collections.Generic.Dictionary<System.Xml.Linq.XName, System.Type> Xml.Schema.Linq.IXMetaData.LocalElementsDictionary {
            get {
                return localElementDictionary;
            }
        }
        
        [System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)]
        System.Xml.Linq.XName Xml.Schema.Linq.IXMetaData.SchemaName {
            get {
                // Gives the qualified schema type name of this class. It differs from the names of
                // its child elements, which are listed separately in the content model.
                return System.Xml.Linq.XName.Get("VerifyConfig", "http://TalneNo/X4D/SearchFieldConfig/Settings");
            }
        }
        
        [System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)]
        Xml.Schema.Linq.SchemaOrigin Xml.Schema.Linq.IXMetaData.TypeOrigin {
            get {
                return Xml.Schema.Linq.SchemaOrigin.Fragment;
            }
        }
        
        [System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)]
        Xml.Schema.Linq.ILinqToXsdTypeManager Xml.Schema.Linq.IXMetaData.TypeManager {
            get {
                return LinqToXsdTypeManager.Instance;
            }
        }
        
        public  override Xml.Schema.Linq.XTypedElement Clone() {
            return Xml.Schema.Linq.XTypedServices.CloneXTypedElement(this);
        }
        
        /// <summary>
        /// Visible, ShowAlternatives and ShowDbDialog map to bool, DisplayName to string, and the
        /// remaining two children to typed element classes.
        /// </summary>
        private  static void BuildElementDictionary() {
            localElementDictionary.Add(System.Xml.Linq.XName.Get("Visible", "http://TalneNo/X4D/SearchFieldConfig/Settings"), typeof(bool));
            localElementDictionary.Add(System.Xml.Linq.XName.Get("DisplayName", "http://TalneNo/X4D/SearchFieldConfig/Settings"), typeof(string));
            localElementDictionary.Add(System.Xml.Linq.XName.Get("ShowAlternatives", "http://TalneNo/X4D/SearchFieldConfig/Settings"), typeof(bool));
            localElementDictionary.Add(System.Xml.Linq.XName.Get("ShowDbDialog", "http://TalneNo/X4D/SearchFieldConfig/Settings"), typeof(bool));
            // Maps Fields to VerifyFieldConfig, not to a list type. The dictionary records the
            // type of a single element, and the repetition is handled by the XTypedList behind the
            // Fields property.
            localElementDictionary.Add(System.Xml.Linq.XName.Get("Fields", "http://TalneNo/X4D/SearchFieldConfig/Settings"), typeof(VerifyFieldConfig));
            // Maps DbDialogSettings to DbDialogConfig, the same type the DbDialogSettings getter
            // casts to.
            localElementDictionary.Add(System.Xml.Linq.XName.Get("DbDialogSettings", "http://TalneNo/X4D/SearchFieldConfig/Settings"), typeof(DbDialogConfig));
        }
        
        Xml.Schema.Linq.ContentModelEntity Xml.Schema.Linq.IXMetaData.GetContentModel() {
            return contentModel;
        }
    }
    
    /// <summary>
    /// Per-field settings stored in VerifyConfig.Fields: a name and four boolean switches. They are
    /// held as child elements in the order Name, Visible, ReadOnly, ShowCompletions, ShowDbDialog.
    /// </summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public class VerifyFieldConfig : Xml.Schema.Linq.XTypedElement, Xml.Schema.Linq.IXMetaData {
        
        [System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)]
        private static System.Collections.Generic.Dictionary<System.Xml.Linq.XName, System.Type> localElementDictionary;
        
        [System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)]
        private static Xml.Schema.Linq.ContentModelEntity contentModel;
        
        private void SetDefaultValues() {
        }
        
        public static explicit operator VerifyFieldConfig(System.Xml.Linq.XElement xe) {
            return Xml.Schema.Linq.XTypedServices.ToXTypedElement<VerifyFieldConfig>(xe, LinqToXsdTypeManager.Instance);
        }
        
        /// <summary>
        /// Has the same ordering constraint as the other classes: the empty dictionary is assigned
        /// first, then filled, then the content model is built.
        /// </summary>
        static VerifyFieldConfig() {
            localElementDictionary = new System.Collections.Generic.Dictionary<System.Xml.Linq.XName, System.Type>();
            VerifyFieldConfig.BuildElementDictionary();
            contentModel = new Xml.Schema.Linq.SequenceContentModelEntity(new Xml.Schema.Linq.ContentModelEntity[] {
                        new Xml.Schema.Linq.NamedContentModelEntity(System.Xml.Linq.XName.Get("Name", "http://TalneNo/X4D/SearchFieldConfig/Settings")),
                        new Xml.Schema.Linq.NamedContentModelEntity(System.Xml.Linq.XName.Get("Visible", "http://TalneNo/X4D/SearchFieldConfig/Settings")),
                        new Xml.Schema.Linq.NamedContentModelEntity(System.Xml.Linq.XName.Get("ReadOnly", "http://TalneNo/X4D/SearchFieldConfig/Settings")),
                        new Xml.Schema.Linq.NamedContentModelEntity(System.Xml.Linq.XName.Get("ShowCompletions", "http://TalneNo/X4D/SearchFieldConfig/Settings")),
                        new Xml.Schema.Linq.NamedContentModelEntity(System.Xml.Linq.XName.Get("ShowDbDialog", "http://TalneNo/X4D/SearchFieldConfig/Settings"))});
        }
        
        public VerifyFieldConfig() {
            this.SetDefaultValues();
        }
        
        public string Name {
            get {
                System.Xml.Linq.XElement contextElement = this.GetElement(System.Xml.Linq.XName.Get("Name", "http://TalneNo/X4D/SearchFieldConfig/Settings"));
                // Name is this entry's only string child, read with the XSD string datatype.
                return Xml.Schema.Linq.XTypedServices.ParseValue<string>(contextElement, System.Xml.Schema.XmlSchemaType.GetBuiltInSimpleType(System.Xml.Schema.XmlTypeCode.String).Datatype);
            }
            set {
                this.SetElement(System.Xml.Linq.XName.Get("Name", "http://TalneNo/X4D/SearchFieldConfig/Settings"), value, System.Xml.Schema.XmlSchemaType.GetBuiltInSimpleType(System.Xml.Schema.XmlTypeCode.String).Datatype);
            }
        }
        
        public bool Visible {
            get {
                System.Xml.Linq.XElement contextElement = this.GetElement(System.Xml.Linq.XName.Get("Visible", "http://TalneNo/X4D/SearchFieldConfig/Settings"));
                // Uses the same element name as VerifyConfig.Visible in the same namespace. Which
                // value is read depends only on the element this wrapper sits on, here one field
                // entry.
                return Xml.Schema.Linq.XTypedServices.ParseValue<bool>(contextElement, System.Xml.Schema.XmlSchemaType.GetBuiltInSimpleType(System.Xml.Schema.XmlTypeCode.Boolean).Datatype);
            }
            set {
                this.SetElement(System.Xml.Linq.XName.Get("Visible", "http://TalneNo/X4D/SearchFieldConfig/Settings"), value, System.Xml.Schema.XmlSchemaType.GetBuiltInSimpleType(System.Xml.Schema.XmlTypeCode.Boolean).Datatype);
            }
        }
        
        public bool ReadOnly {
            get {
                System.Xml.Linq.XElement contextElement = this.GetElement(System.Xml.Linq.XName.Get("ReadOnly", "http://TalneNo/X4D/SearchFieldConfig/Settings"));
                // XSD boolean again: a stored value of 0 reads as false, and a stored value of
                // true reads as true.
                return Xml.Schema.Linq.XTypedServices.ParseValue<bool>(contextElement, System.Xml.Schema.XmlSchemaType.GetBuiltInSimpleType(System.Xml.Schema.XmlTypeCode.Boolean).Datatype);
            }
            set {
                this.SetElement(System.Xml.Linq.XName.Get("ReadOnly", "http://TalneNo/X4D/SearchFieldConfig/Settings"), value, System.Xml.Schema.XmlSchemaType.GetBuiltInSimpleType(System.Xml.Schema.XmlTypeCode.Boolean).Datatype);
            }
        }
        
        public bool ShowCompletions {
            get {
                System.Xml.Linq.XElement contextElement = this.GetElement(System.Xml.Linq.XName.Get("ShowCompletions", "http://TalneNo/X4D/SearchFieldConfig/Settings"));
                // Read and written with the boolean datatype, like the other switches in this
                // entry.
                return Xml.Schema.Linq.XTypedServices.ParseValue<bool>(contextElement, System.Xml.Schema.XmlSchemaType.GetBuiltInSimpleType(System.Xml.Schema.XmlTypeCode.Boolean).Datatype);
            }
            set {
                this.SetElement(System.Xml.Linq.XName.Get("ShowCompletions", "http://TalneNo/X4D/SearchFieldConfig/Settings"), value, System.Xml.Schema.XmlSchemaType.GetBuiltInSimpleType(System.Xml.Schema.XmlTypeCode.Boolean).Datatype);
            }
        }
        
        public bool ShowDbDialog {
            get {
                System.Xml.Linq.XElement contextElement = this.GetElement(System.Xml.Linq.XName.Get("ShowDbDialog", "http://TalneNo/X4D/SearchFieldConfig/Settings"));
                // Per-field counterpart of VerifyConfig.ShowDbDialog. This class has no
                // DbDialogSettings child of its own.
                return Xml.Schema.Linq.XTypedServices.ParseValue<bool>(contextElement, System.Xml.Schema.XmlSchemaType.GetBuiltInSimpleType(System.Xml.Schema.XmlTypeCode.Boolean).Datatype);
            }
            set {
                this.SetElement(System.Xml.Linq.XName.Get("ShowDbDialog", "http://TalneNo/X4D/SearchFieldConfig/Settings"), value, System.Xml.Schema.XmlSchemaType.GetBuiltInSimpleType(System.Xml.Schema.XmlTypeCode.Boolean).Datatype);
            }
        }
        
        [System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)]
        System.Collections.Generic.Dictionary<System.Xml.Linq.XName, System.Type> Xml.Schema.Linq.IXMetaData.LocalElementsDictionary {
            get {
                return localElementDictionary;
            }
        }
        
        [System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)]
        System.Xml.Linq.XName Xml.Schema.Linq.IXMetaData.SchemaName {
            get {
                return System.Xml.Linq.XName.Get("VerifyFieldConfig", "http://TalneNo/X4D/SearchFieldConfig/Settings");
            }
        }
        
        [System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)]
        Xml.Schema.Linq.SchemaOrigin Xml.Schema.Linq.IXMetaData.TypeOrigin {
            get {
                return Xml.Schema.Linq.SchemaOrigin.Fragment;
            }
        }
        
        [System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)]
        Xml.Schema.Linq.ILinqToXsdTypeManager Xml.Schema.Linq.IXMetaData.TypeManager {
            get {
                return LinqToXsdTypeManager.Instance;
            }
        }
        
        /// <summary>
        /// Delegates to CloneXTypedElement and returns the base type, so callers cast the result
        /// back to VerifyFieldConfig.
        /// </summary>
        public  override Xml.Schema.Linq.XTypedElement Clone() {
            return Xml.Schema.Linq.XTypedServices.CloneXTypedElement(this);
        }
        
        /// <summary>
        /// Adds five entries, one per property. They match the five names in the content model, one
        /// string and four booleans.
        /// </summary>
        private  static void BuildElementDictionary() {
            localElementDictionary.Add(System.Xml.Linq.XName.Get("Name", "http://TalneNo/X4D/SearchFieldConfig/Settings"), typeof(string));
            localElementDictionary.Add(System.Xml.Linq.XName.Get("Visible", "http://TalneNo/X4D/SearchFieldConfig/Settings"), typeof(bool));
            localElementDictionary.Add(System.Xml.Linq.XName.Get("ReadOnly", "http://TalneNo/X4D/SearchFieldConfig/Settings"), typeof(bool));
            localElementDictionary.Add(System.Xml.Linq.XName.Get("ShowCompletions", "http://TalneNo/X4D/SearchFieldConfig/Settings"), typeof(bool));
            localElementDictionary.Add(System.Xml.Linq.XName.Get("ShowDbDialog", "http://TalneNo/X4D/SearchFieldConfig/Settings"), typeof(bool));
        }
        
        Xml.Schema.Linq.ContentModelEntity Xml.Schema.Linq.IXMetaData.GetContentModel() {
            return contentModel;
        }
    }
    
    /// <summary>
    /// Holds only a repeated Columns element, with each item typed as DbColumnConfig. Instances are
    /// reached through VerifyConfig.DbDialogSettings.
    /// </summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public class DbDialogConfig : Xml.Schema.Linq.XTypedElement, Xml.Schema.Linq.IXMetaData {
        
        [System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)]
        private Xml.Schema.Linq.XTypedList<DbColumnConfig> ColumnsField;
        
        [System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)]
        private static System.Collections.Generic.Dictionary<System.Xml.Linq.XName, System.Type> localElementDictionary;
        
        [System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)]
        private static Xml.Schema.Linq.ContentModelEntity contentModel;
        
        private void SetDefaultValues() {
        }
        
        public static explicit operator DbDialogConfig(System.Xml.Linq.XElement xe) {
            return Xml.Schema.Linq.XTypedServices.ToXTypedElement<DbDialogConfig>(xe, LinqToXsdTypeManager.Instance);
        }
        
        static DbDialogConfig() {
            localElementDictionary = new System.Collections.Generic.Dictionary<System.Xml.Linq.XName, System.Type>();
            DbDialogConfig.BuildElementDictionary();
            // A one-entry sequence: Columns is the only child name this content model admits.
            contentModel = new Xml.Schema.Linq.SequenceContentModelEntity(new Xml.Schema.Linq.ContentModelEntity[] {
                        new Xml.Schema.Linq.NamedContentModelEntity(System.Xml.Linq.XName.Get("Columns", "http://TalneNo/X4D/SearchFieldConfig/Settings"))});
        }
        
        public DbDialogConfig() {
            this.SetDefaultValues();
        }
        
        /// <summary>
        /// Works like VerifyConfig.Fields: the wrapper is created lazily, assigning null clears the
        /// cache, the first non-null assignment goes through Initialize and later ones go through
        /// SetList.
        /// </summary>
        public System.Collections.Generic.IList<DbColumnConfig> Columns {
            get {
                // Builds the wrapper on first read, bound to this element and the Columns name.
                // Every later read returns that same wrapper.
                if ((this.ColumnsField == null)) {
                    this.ColumnsField = new Xml.Schema.Linq.XTypedList<DbColumnConfig>(this, LinqToXsdTypeManager.Instance, System.Xml.Linq.XName.Get("Columns", "http://TalneNo/X4D/SearchFieldConfig/Settings"));
                }
                return this.ColumnsField;
            }
            set {
                if ((value == null)) {
                    // Drops only the cached wrapper. The next read of Columns creates a new
                    // wrapper over the same element and name.
                    this.ColumnsField = null;
                }
                else if ((this.ColumnsField == null)) {
                    this.ColumnsField = Xml.Schema.Linq.XTypedList<DbColumnConfig>.Initialize(this, LinqToXsdTypeManager.Instance, value, System.Xml.Linq.XName.Get("Columns", "http://TalneNo/X4D/SearchFieldConfig/Settings"));
                }
                else {
                    // The existing wrapper is kept, so a list obtained from an earlier read of
                    // Columns is still the same object after this assignment.
                    Xml.Schema.Linq.XTypedServices.SetList(this.ColumnsField, value);
                }
            }
        }
        
        [System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)]
        System.Collections.Generic.Dictionary<System.Xml.Linq.XName, System.Type> Xml.Schema.Linq.IXMetaData.LocalElementsDictionary {
            get {
                return localElementDictionary;
            }
        }
        
        [System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)]
        System.Xml.Linq.XName Xml.Schema.Linq.IXMetaData.SchemaName {
            get {
                return System.Xml.Linq.XName.Get("DbDialogConfig", "http://TalneNo/X4D/SearchFieldConfig/Settings");
            }
        }
        
        [System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)]
        Xml.Schema.Linq.SchemaOrigin Xml.Schema.Linq.IXMetaData.TypeOrigin {
            get {
                return Xml.Schema.Linq.SchemaOrigin.Fragment;
            }
        }
        
        [System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)]
        Xml.Schema.Linq.ILinqToXsdTypeManager Xml.Schema.Linq.IXMetaData.TypeManager {
            get {
                return LinqToXsdTypeManager.Instance;
            }
        }
        
        public  override Xml.Schema.Linq.XTypedElement Clone() {
            return Xml.Schema.Linq.XTypedServices.CloneXTypedElement(this);
        }
        
        private  static void BuildElementDictionary() {
            // Maps Columns to DbColumnConfig, the type each item of the Columns list converts to.
            // It is the only entry, matching the one-name content model.
            localElementDictionary.Add(System.Xml.Linq.XName.Get("Columns", "http://TalneNo/X4D/SearchFieldConfig/Settings"), typeof(DbColumnConfig));
        }
        
        /// <summary>
        /// Returns the static one-entry sequence built in the static constructor.
        /// </summary>
        Xml.Schema.Linq.ContentModelEntity Xml.Schema.Linq.IXMetaData.GetContentModel() {
            return contentModel;
        }
    }
}

#pragma warning restore 1591
