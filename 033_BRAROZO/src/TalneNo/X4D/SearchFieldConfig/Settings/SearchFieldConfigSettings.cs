/*
 * Typed XML wrappers map three element types of the search field settings namespace to C# objects
 * whose properties read and write child elements of an underlying XElement. TableExtConfig holds a
 * repeated list of ColumnInputValues children, each wrapped as a ColumnInputValue with five scalar
 * child elements. DbColumnConfig is a separate record of six scalar children and, unlike the other
 * two, writes default values into its element when constructed. Every class builds two static
 * tables once per type: a name-to-type dictionary and a sequence content model, which the library
 * reads back through the explicitly implemented IXMetaData members. Scalar properties convert
 * between element text and CLR values using the XML Schema built-in string, int and boolean
 * datatypes.
 */
namespace TalneNo.X4D.SearchFieldConfig.Settings {
    
    
    /// <summary>
    /// Wrapper whose only content is a sequence of ColumnInputValues child elements, each exposed
    /// as a typed ColumnInputValue; ComVisible(false) keeps the type out of COM type libraries.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(false)]
    public class TableExtConfig : Xml.Schema.Linq.XTypedElement, Xml.Schema.Linq.IXMetaData {
        
        /// <summary>
        /// Backing list for ColumnInputValues, created on first read of the property; the
        /// DebuggerBrowsable attribute on this and the other members below hides them from debugger
        /// variable windows.
        /// </summary>
        [System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)]
        private Xml.Schema.Linq.XTypedList<ColumnInputValue> ColumnInputValuesField;
        
        /// <summary>
        /// Maps each allowed child element name to the CLR type used for it; shared by all
        /// instances and filled exactly once in the static constructor.
        /// </summary>
        [System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)]
        private static System.Collections.Generic.Dictionary<System.Xml.Linq.XName, System.Type> localElementDictionary;

        /// <summary>
        /// Ordered description of the allowed children, returned to the library from
        /// GetContentModel.
        /// </summary>
        [System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)]
        private static Xml.Schema.Linq.ContentModelEntity contentModel;
        
        /// <summary>
        /// Nothing to initialise here, since the list property needs no default.
        /// </summary>
        private void SetDefaultValues() {
        }
        
        /// <summary>
        /// Wraps an existing XElement as a TableExtConfig through XTypedServices with this
        /// assembly's type manager, so changes made through the wrapper edit that element.
        /// </summary>
        public static explicit operator TableExtConfig(System.Xml.Linq.XElement xe) {
            return Xml.Schema.Linq.XTypedServices.ToXTypedElement<TableExtConfig>(xe, LinqToXsdTypeManager.Instance);
        }

        /// <summary>
        /// Runs once before the first use of the type, so the two static tables are ready before
        /// any instance reads its metadata.
        /// </summary>
        static TableExtConfig() {
            // The dictionary must exist before BuildElementDictionary runs, because that method
            // calls Add on it and would fail on a null field.
            localElementDictionary = new System.Collections.Generic.Dictionary<System.Xml.Linq.XName, System.Type>();
            BuildElementDictionary();
            // The sequence lists one named entry, ColumnInputValues, in the same namespace as the
            // dictionary key, so both tables describe the same child.
            contentModel = new Xml.Schema.Linq.SequenceContentModelEntity(new Xml.Schema.Linq.ContentModelEntity[] {
                        new Xml.Schema.Linq.NamedContentModelEntity(System.Xml.Linq.XName.Get("ColumnInputValues", "http://TalneNo/X4D/SearchFieldConfig/Settings"))});
        }
        
        /// <summary>
        /// The parameterless constructor applies SetDefaultValues, which for this type writes
        /// nothing.
        /// </summary>
        public TableExtConfig() {
            this.SetDefaultValues();
        }
        
        /// <summary>
        /// The suppression covers the nested generic IList&lt;ColumnInputValue&gt; in the public
        /// signature.
        /// </summary>
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1006:DoNotNestGenericTypesInMemberSignatures")]
        public  System.Collections.Generic.IList<ColumnInputValue> ColumnInputValues {
            // Reads never return null: the first call builds an XTypedList bound to this element
            // and the ColumnInputValues name, and later calls reuse it.
            get {
                if ((this.ColumnInputValuesField == null)) {
                    this.ColumnInputValuesField = new Xml.Schema.Linq.XTypedList<ColumnInputValue>(this, LinqToXsdTypeManager.Instance, System.Xml.Linq.XName.Get("ColumnInputValues", "http://TalneNo/X4D/SearchFieldConfig/Settings"));
                }
                return this.ColumnInputValuesField;
            }
            set {
                // Assigning null only drops the cached list; the next read builds a new list over
                // the same element name.
                if ((value == null)) {
                    this.ColumnInputValuesField = null;
                } else {
                    // With no cached list yet, Initialize creates one bound to this element and
                    // fills it from the given values.
                    if ((this.ColumnInputValuesField == null)) {
                        this.ColumnInputValuesField = Xml.Schema.Linq.XTypedList<ColumnInputValue>.Initialize(this, LinqToXsdTypeManager.Instance, value, System.Xml.Linq.XName.Get("ColumnInputValues", "http://TalneNo/X4D/SearchFieldConfig/Settings"));
                    } else {
                        // When a list already exists, SetList puts the given values into that same
                        // list object.
                        Xml.Schema.Linq.XTypedServices.SetList(this.ColumnInputValuesField, value);
                    }
                }
            }
        }

        /// <summary>
        /// Hands the shared static dictionary to the library; it is the same object for every
        /// instance.
        /// </summary>
        [System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)]
        System.Collections.Generic.Dictionary<System.Xml.Linq.XName, System.Type> Xml.Schema.Linq.IXMetaData.LocalElementsDictionary {
            get {
                return localElementDictionary;
            }
        }
        
        /// <summary>
        /// Qualified schema name of this type, TableExtConfig, in the settings namespace.
        /// </summary>
        [System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)]
        System.Xml.Linq.XName Xml.Schema.Linq.IXMetaData.SchemaName {
            get {
                return System.Xml.Linq.XName.Get("TableExtConfig", "http://TalneNo/X4D/SearchFieldConfig/Settings");
            }
        }
        
        /// <summary>
        /// Reports the type as locally declared in its schema.
        /// </summary>
        [System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)]
        Xml.Schema.Linq.SchemaOrigin Xml.Schema.Linq.IXMetaData.TypeOrigin {
            get {
                return Xml.Schema.Linq.SchemaOrigin.Local;
            }
        }
        
        /// <summary>
        /// Returns the same type manager used by the explicit cast and the list property.
        /// </summary>
        [System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)]
        Xml.Schema.Linq.ILinqToXsdTypeManager Xml.Schema.Linq.IXMetaData.TypeManager {
            get {
                return LinqToXsdTypeManager.Instance;
            }
        }

        /// <summary>
        /// Cloning goes through CloneXTypedElement and returns the base XTypedElement type, so
        /// callers cast back to TableExtConfig.
        /// </summary>
        public override Xml.Schema.Linq.XTypedElement Clone() {
            return Xml.Schema.Linq.XTypedServices.CloneXTypedElement(this);
        }
        
        /// <summary>
        /// Registers ColumnInputValues as mapping to ColumnInputValue; Dictionary.Add throws on a
        /// repeated key, so each name may appear only once.
        /// </summary>
        private static void BuildElementDictionary() {
            localElementDictionary.Add(System.Xml.Linq.XName.Get("ColumnInputValues", "http://TalneNo/X4D/SearchFieldConfig/Settings"), typeof(ColumnInputValue));
        }

        /// <summary>
        /// Returns the static sequence built in the static constructor, shared across instances.
        /// </summary>
        Xml.Schema.Linq.ContentModelEntity Xml.Schema.Linq.IXMetaData.GetContentModel() {
            return contentModel;
        }
    }
    
    /// <summary>
    /// One entry of a TableExtConfig list: five scalar children naming a column, an integer mode
    /// and three string values, with no defaults written on construction.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(false)]
    public class ColumnInputValue : Xml.Schema.Linq.XTypedElement, Xml.Schema.Linq.IXMetaData {
        
        /// <summary>
        /// Per-type table of the five child names and their CLR types, filled once by
        /// BuildElementDictionary.
        /// </summary>
        [System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)]
        private static System.Collections.Generic.Dictionary<System.Xml.Linq.XName, System.Type> localElementDictionary;
        
        [System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)]
        private static Xml.Schema.Linq.ContentModelEntity contentModel;
        
        /// <summary>
        /// Left empty, so a new ColumnInputValue has no child elements until a property is set.
        /// </summary>
        private void SetDefaultValues() {
        }
        
        /// <summary>
        /// Wraps an existing XElement, such as one child of a ColumnInputValues list, without
        /// copying it through a constructor call here.
        /// </summary>
        public static explicit operator ColumnInputValue(System.Xml.Linq.XElement xe) {
            return Xml.Schema.Linq.XTypedServices.ToXTypedElement<ColumnInputValue>(xe, LinqToXsdTypeManager.Instance);
        }

        /// <summary>
        /// Same ordering rule as the other static constructors: create the dictionary, fill it,
        /// then build the content model.
        /// </summary>
        static ColumnInputValue() {
            localElementDictionary = new System.Collections.Generic.Dictionary<System.Xml.Linq.XName, System.Type>();
            BuildElementDictionary();
            // The sequence fixes the child order ColumnName, InputMode, StaticValue, RefField,
            // TestValue, matching the order of keys added in BuildElementDictionary.
            contentModel = new Xml.Schema.Linq.SequenceContentModelEntity(new Xml.Schema.Linq.ContentModelEntity[] {
                        new Xml.Schema.Linq.NamedContentModelEntity(System.Xml.Linq.XName.Get("ColumnName", "http://TalneNo/X4D/SearchFieldConfig/Settings")), 
                        new Xml.Schema.Linq.NamedContentModelEntity(System.Xml.Linq.XName.Get("InputMode", "http://TalneNo/X4D/SearchFieldConfig/Settings")), 
                        new Xml.Schema.Linq.NamedContentModelEntity(System.Xml.Linq.XName.Get("StaticValue", "http://TalneNo/X4D/SearchFieldConfig/Settings")), 
                        new Xml.Schema.Linq.NamedContentModelEntity(System.Xml.Linq.XName.Get("RefField", "http://TalneNo/X4D/SearchFieldConfig/Settings")), 
                        new Xml.Schema.Linq.NamedContentModelEntity(System.Xml.Linq.XName.Get("TestValue", "http://TalneNo/X4D/SearchFieldConfig/Settings"))});
        }
        
        /// <summary>
        /// Calls the empty SetDefaultValues, so construction adds nothing to the element.
        /// </summary>
        public ColumnInputValue() {
            this.SetDefaultValues();
        }
        
        /// <summary>
        /// Reads the ColumnName child and parses its text with the XML Schema string datatype; the
        /// setter writes the value back under the same name.
        /// </summary>
        public  string ColumnName {
            get {
                System.Xml.Linq.XElement c = GetElement(System.Xml.Linq.XName.Get("ColumnName", "http://TalneNo/X4D/SearchFieldConfig/Settings"));
                return Xml.Schema.Linq.XTypedServices.ParseValue<System.String>(c, global::System.Xml.Schema.XmlSchemaType.GetBuiltInSimpleType(global::System.Xml.Schema.XmlTypeCode.String).Datatype);
            }
            set {
                SetElement(System.Xml.Linq.XName.Get("ColumnName", "http://TalneNo/X4D/SearchFieldConfig/Settings"), value, global::System.Xml.Schema.XmlSchemaType.GetBuiltInSimpleType(global::System.Xml.Schema.XmlTypeCode.String).Datatype);
            }
        }
        
        /// <summary>
        /// Parses the InputMode child with the XML Schema int datatype, so text such as 3 reads as
        /// the integer 3; the setter writes an int through the same datatype.
        /// </summary>
        public  int InputMode {
            get {
                System.Xml.Linq.XElement c = GetElement(System.Xml.Linq.XName.Get("InputMode", "http://TalneNo/X4D/SearchFieldConfig/Settings"));
                return Xml.Schema.Linq.XTypedServices.ParseValue<System.Int32>(c, global::System.Xml.Schema.XmlSchemaType.GetBuiltInSimpleType(global::System.Xml.Schema.XmlTypeCode.Int).Datatype);
            }
            set {
                SetElement(System.Xml.Linq.XName.Get("InputMode", "http://TalneNo/X4D/SearchFieldConfig/Settings"), value, global::System.Xml.Schema.XmlSchemaType.GetBuiltInSimpleType(global::System.Xml.Schema.XmlTypeCode.Int).Datatype);
            }
        }
        
        /// <summary>
        /// StaticValue is stored and read as plain schema string text, like ColumnName.
        /// </summary>
        public  string StaticValue {
            get {
                System.Xml.Linq.XElement c = GetElement(System.Xml.Linq.XName.Get("StaticValue", "http://TalneNo/X4D/SearchFieldConfig/Settings"));
                return Xml.Schema.Linq.XTypedServices.ParseValue<System.String>(c, global::System.Xml.Schema.XmlSchemaType.GetBuiltInSimpleType(global::System.Xml.Schema.XmlTypeCode.String).Datatype);
            }
            set {
                SetElement(System.Xml.Linq.XName.Get("StaticValue", "http://TalneNo/X4D/SearchFieldConfig/Settings"), value, global::System.Xml.Schema.XmlSchemaType.GetBuiltInSimpleType(global::System.Xml.Schema.XmlTypeCode.String).Datatype);
            }
        }
        
        /// <summary>
        /// RefField follows the same string get and set pattern under its own element name.
        /// </summary>
        public  string RefField {
            get {
                System.Xml.Linq.XElement c = GetElement(System.Xml.Linq.XName.Get("RefField", "http://TalneNo/X4D/SearchFieldConfig/Settings"));
                return Xml.Schema.Linq.XTypedServices.ParseValue<System.String>(c, global::System.Xml.Schema.XmlSchemaType.GetBuiltInSimpleType(global::System.Xml.Schema.XmlTypeCode.String).Datatype);
            }
            set {
                SetElement(System.Xml.Linq.XName.Get("RefField", "http://TalneNo/X4D/SearchFieldConfig/Settings"), value, global::System.Xml.Schema.XmlSchemaType.GetBuiltInSimpleType(global::System.Xml.Schema.XmlTypeCode.String).Datatype);
            }
        }
        
        /// <summary>
        /// TestValue uses the same string datatype conversion as the other text children.
        /// </summary>
        public  string TestValue {
            get {
                System.Xml.Linq.XElement c = GetElement(System.Xml.Linq.XName.Get("TestValue", "http://TalneNo/X4D/SearchFieldConfig/Settings"));
                return Xml.Schema.Linq.XTypedServices.ParseValue<System.String>(c, global::System.Xml.Schema.XmlSchemaType.GetBuiltInSimpleType(global::System.Xml.Schema.XmlTypeCode.String).Datatype);
            }
            set {
                SetElement(System.Xml.Linq.XName.Get("TestValue", "http://TalneNo/X4D/SearchFieldConfig/Settings"), value, global::System.Xml.Schema.XmlSchemaType.GetBuiltInSimpleType(global::System.Xml.Schema.XmlTypeCode.String).Datatype);
            }
        }
        
        /// <summary>
        /// Exposes the five-entry static dictionary to the library.
        /// </summary>
        [System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)]
        System.Collections.Generic.Dictionary<System.Xml.Linq.XName, System.Type> Xml.Schema.Linq.IXMetaData.LocalElementsDictionary {
            get {
                return localElementDictionary;
            }
        }
        
        /// <summary>
        /// Schema name ColumnInputValue, which differs from the ColumnInputValues element name that
        /// TableExtConfig uses for its list items.
        /// </summary>
        [System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)]
        System.Xml.Linq.XName Xml.Schema.Linq.IXMetaData.SchemaName {
            get {
                return System.Xml.Linq.XName.Get("ColumnInputValue", "http://TalneNo/X4D/SearchFieldConfig/Settings");
            }
        }
        
        [System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)]
        Xml.Schema.Linq.SchemaOrigin Xml.Schema.Linq.IXMetaData.TypeOrigin {
            get {
                return Xml.Schema.Linq.SchemaOrigin.Local;
            }
        }
        
        [System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)]
        Xml.Schema.Linq.ILinqToXsdTypeManager Xml.Schema.Linq.IXMetaData.TypeManager {
            get {
                return LinqToXsdTypeManager.Instance;
            }
        }

        public override Xml.Schema.Linq.XTypedElement Clone() {
            return Xml.Schema.Linq.XTypedServices.CloneXTypedElement(this);
        }
        
        /// <summary>
        /// Adds the five child names with their CLR types: four strings and InputMode as Int32,
        /// matching the datatypes used by the properties.
        /// </summary>
        private static void BuildElementDictionary() {
            localElementDictionary.Add(System.Xml.Linq.XName.Get("ColumnName", "http://TalneNo/X4D/SearchFieldConfig/Settings"), typeof(System.String));
            localElementDictionary.Add(System.Xml.Linq.XName.Get("InputMode", "http://TalneNo/X4D/SearchFieldConfig/Settings"), typeof(System.Int32));
            localElementDictionary.Add(System.Xml.Linq.XName.Get("StaticValue", "http://TalneNo/X4D/SearchFieldConfig/Settings"), typeof(System.String));
            localElementDictionary.Add(System.Xml.Linq.XName.Get("RefField", "http://TalneNo/X4D/SearchFieldConfig/Settings"), typeof(System.String));
            localElementDictionary.Add(System.Xml.Linq.XName.Get("TestValue", "http://TalneNo/X4D/SearchFieldConfig/Settings"), typeof(System.String));
        }

        Xml.Schema.Linq.ContentModelEntity Xml.Schema.Linq.IXMetaData.GetContentModel() {
            return contentModel;
        }
    }
    
    /// <summary>
    /// Column settings record with six scalar children; its constructor fills four of them with
    /// defaults so a new instance is usable without further setup.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(false)]
    public class DbColumnConfig : Xml.Schema.Linq.XTypedElement, Xml.Schema.Linq.IXMetaData {
                        
        [System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)]
        private static System.Collections.Generic.Dictionary<System.Xml.Linq.XName, System.Type> localElementDictionary;

        [System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)]
        private static Xml.Schema.Linq.ContentModelEntity contentModel;
        
        /// <summary>
        /// Goes through the public setters, so each default becomes a real child element in the XML
        /// rather than a value held only in memory.
        /// </summary>
        private void SetDefaultValues() {
            // Defaults are written in the same order as the content model sequence: Visible, then
            // ColumnWidth, FillInitValue and AsterixAfter, so a new element's children follow that
            // order.
            this.Visible = true;
            // A freshly constructed instance therefore reads ColumnWidth as 100, Visible as true,
            // FillInitValue as false and AsterixAfter as true, while Name and DisplayName have no
            // element yet.
            this.ColumnWidth = 100;
            this.FillInitValue = false;
            this.AsterixAfter = true;
        }
        
        /// <summary>
        /// Wraps an existing DbColumnConfig element through XTypedServices with the shared type
        /// manager.
        /// </summary>
        public static explicit operator DbColumnConfig(System.Xml.Linq.XElement xe) {
            return Xml.Schema.Linq.XTypedServices.ToXTypedElement<DbColumnConfig>(xe, LinqToXsdTypeManager.Instance);
        }

        /// <summary>
        /// Builds the six-entry dictionary first and the content model second, in the same
        /// dependency order as the other two types.
        /// </summary>
        static DbColumnConfig() {
            localElementDictionary = new System.Collections.Generic.Dictionary<System.Xml.Linq.XName, System.Type>();
            BuildElementDictionary();
            // Schema order of the children is Name, Visible, DisplayName, ColumnWidth,
            // FillInitValue, AsterixAfter; Name and DisplayName sit between defaulted fields in
            // this sequence.
            contentModel = new Xml.Schema.Linq.SequenceContentModelEntity(new Xml.Schema.Linq.ContentModelEntity[] {
                        new Xml.Schema.Linq.NamedContentModelEntity(System.Xml.Linq.XName.Get("Name", "http://TalneNo/X4D/SearchFieldConfig/Settings")), 
                        new Xml.Schema.Linq.NamedContentModelEntity(System.Xml.Linq.XName.Get("Visible", "http://TalneNo/X4D/SearchFieldConfig/Settings")), 
                        new Xml.Schema.Linq.NamedContentModelEntity(System.Xml.Linq.XName.Get("DisplayName", "http://TalneNo/X4D/SearchFieldConfig/Settings")), 
                        new Xml.Schema.Linq.NamedContentModelEntity(System.Xml.Linq.XName.Get("ColumnWidth", "http://TalneNo/X4D/SearchFieldConfig/Settings")), 
                        new Xml.Schema.Linq.NamedContentModelEntity(System.Xml.Linq.XName.Get("FillInitValue", "http://TalneNo/X4D/SearchFieldConfig/Settings")), 
                        new Xml.Schema.Linq.NamedContentModelEntity(System.Xml.Linq.XName.Get("AsterixAfter", "http://TalneNo/X4D/SearchFieldConfig/Settings"))});
        }
        
        /// <summary>
        /// Unlike the other two constructors, this one writes four child elements into the new
        /// element through SetDefaultValues.
        /// </summary>
        public DbColumnConfig() {
            this.SetDefaultValues();
        }
        
        /// <summary>
        /// Name and DisplayName are read and written as schema string text and get no default.
        /// </summary>
        public  string Name {
            get {
                System.Xml.Linq.XElement c = GetElement(System.Xml.Linq.XName.Get("Name", "http://TalneNo/X4D/SearchFieldConfig/Settings"));
                return Xml.Schema.Linq.XTypedServices.ParseValue<System.String>(c, global::System.Xml.Schema.XmlSchemaType.GetBuiltInSimpleType(global::System.Xml.Schema.XmlTypeCode.String).Datatype);
            }
            set {
                SetElement(System.Xml.Linq.XName.Get("Name", "http://TalneNo/X4D/SearchFieldConfig/Settings"), value, global::System.Xml.Schema.XmlSchemaType.GetBuiltInSimpleType(global::System.Xml.Schema.XmlTypeCode.String).Datatype);
            }
        }
        
        /// <summary>
        /// Visible is converted with the XML Schema boolean datatype in both directions.
        /// </summary>
        public  bool Visible {
            get {
                System.Xml.Linq.XElement c = GetElement(System.Xml.Linq.XName.Get("Visible", "http://TalneNo/X4D/SearchFieldConfig/Settings"));
                return Xml.Schema.Linq.XTypedServices.ParseValue<System.Boolean>(c, global::System.Xml.Schema.XmlSchemaType.GetBuiltInSimpleType(global::System.Xml.Schema.XmlTypeCode.Boolean).Datatype);
            }
            set {
                SetElement(System.Xml.Linq.XName.Get("Visible", "http://TalneNo/X4D/SearchFieldConfig/Settings"), value, global::System.Xml.Schema.XmlSchemaType.GetBuiltInSimpleType(global::System.Xml.Schema.XmlTypeCode.Boolean).Datatype);
            }
        }

        public  string DisplayName {
            get {
                System.Xml.Linq.XElement c = GetElement(System.Xml.Linq.XName.Get("DisplayName", "http://TalneNo/X4D/SearchFieldConfig/Settings"));
                return Xml.Schema.Linq.XTypedServices.ParseValue<System.String>(c, global::System.Xml.Schema.XmlSchemaType.GetBuiltInSimpleType(global::System.Xml.Schema.XmlTypeCode.String).Datatype);
            }
            set {
                SetElement(System.Xml.Linq.XName.Get("DisplayName", "http://TalneNo/X4D/SearchFieldConfig/Settings"), value, global::System.Xml.Schema.XmlSchemaType.GetBuiltInSimpleType(global::System.Xml.Schema.XmlTypeCode.String).Datatype);
            }
        }
        
        /// <summary>
        /// Parses ColumnWidth as an XML Schema int; SetDefaultValues writes 100 into it on
        /// construction.
        /// </summary>
        public  int ColumnWidth {
            get {
                System.Xml.Linq.XElement c = GetElement(System.Xml.Linq.XName.Get("ColumnWidth", "http://TalneNo/X4D/SearchFieldConfig/Settings"));
                return Xml.Schema.Linq.XTypedServices.ParseValue<System.Int32>(c, global::System.Xml.Schema.XmlSchemaType.GetBuiltInSimpleType(global::System.Xml.Schema.XmlTypeCode.Int).Datatype);
            }
            set {
                SetElement(System.Xml.Linq.XName.Get("ColumnWidth", "http://TalneNo/X4D/SearchFieldConfig/Settings"), value, global::System.Xml.Schema.XmlSchemaType.GetBuiltInSimpleType(global::System.Xml.Schema.XmlTypeCode.Int).Datatype);
            }
        }

        /// <summary>
        /// FillInitValue uses the boolean datatype and starts as false on new instances.
        /// </summary>
        public  bool FillInitValue {
            get {
                System.Xml.Linq.XElement c = GetElement(System.Xml.Linq.XName.Get("FillInitValue", "http://TalneNo/X4D/SearchFieldConfig/Settings"));
                return Xml.Schema.Linq.XTypedServices.ParseValue<System.Boolean>(c, global::System.Xml.Schema.XmlSchemaType.GetBuiltInSimpleType(global::System.Xml.Schema.XmlTypeCode.Boolean).Datatype);
            }
            set {
                SetElement(System.Xml.Linq.XName.Get("FillInitValue", "http://TalneNo/X4D/SearchFieldConfig/Settings"), value, global::System.Xml.Schema.XmlSchemaType.GetBuiltInSimpleType(global::System.Xml.Schema.XmlTypeCode.Boolean).Datatype);
            }
        }
        
        /// <summary>
        /// AsterixAfter also uses the boolean datatype and starts as true on new instances.
        /// </summary>
        public  bool AsterixAfter {
            get {
                System.Xml.Linq.XElement c = GetElement(System.Xml.Linq.XName.Get("AsterixAfter", "http://TalneNo/X4D/SearchFieldConfig/Settings"));
                return Xml.Schema.Linq.XTypedServices.ParseValue<System.Boolean>(c, global::System.Xml.Schema.XmlSchemaType.GetBuiltInSimpleType(global::System.Xml.Schema.XmlTypeCode.Boolean).Datatype);
            }
            set {
                SetElement(System.Xml.Linq.XName.Get("AsterixAfter", "http://TalneNo/X4D/SearchFieldConfig/Settings"), value, global::System.Xml.Schema.XmlSchemaType.GetBuiltInSimpleType(global::System.Xml.Schema.XmlTypeCode.Boolean).Datatype);
            }
        }

        /// <summary>
        /// Returns the six-entry static dictionary built in BuildElementDictionary.
        /// </summary>
        [System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)]
        System.Collections.Generic.Dictionary<System.Xml.Linq.XName, System.Type> Xml.Schema.Linq.IXMetaData.LocalElementsDictionary {
            get {
                return localElementDictionary;
            }
        }
        
        /// <summary>
        /// Schema name DbColumnConfig in the settings namespace.
        /// </summary>
        [System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)]
        System.Xml.Linq.XName Xml.Schema.Linq.IXMetaData.SchemaName {
            get {
                return System.Xml.Linq.XName.Get("DbColumnConfig", "http://TalneNo/X4D/SearchFieldConfig/Settings");
            }
        }
        
        [System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)]
        Xml.Schema.Linq.SchemaOrigin Xml.Schema.Linq.IXMetaData.TypeOrigin {
            get {
                return Xml.Schema.Linq.SchemaOrigin.Local;
            }
        }
        
        [System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)]
        Xml.Schema.Linq.ILinqToXsdTypeManager Xml.Schema.Linq.IXMetaData.TypeManager {
            get {
                return LinqToXsdTypeManager.Instance;
            }
        }

        /// <summary>
        /// Returns a copy through CloneXTypedElement, typed as the base XTypedElement.
        /// </summary>
        public override Xml.Schema.Linq.XTypedElement Clone() {
            return Xml.Schema.Linq.XTypedServices.CloneXTypedElement(this);
        }
        
        /// <summary>
        /// Registers the six children with their CLR types (three Boolean, one Int32, two String);
        /// each Add throws on a repeated key.
        /// </summary>
        private static void BuildElementDictionary() {
            localElementDictionary.Add(System.Xml.Linq.XName.Get("Name", "http://TalneNo/X4D/SearchFieldConfig/Settings"), typeof(System.String));
            localElementDictionary.Add(System.Xml.Linq.XName.Get("Visible", "http://TalneNo/X4D/SearchFieldConfig/Settings"), typeof(System.Boolean));
            localElementDictionary.Add(System.Xml.Linq.XName.Get("DisplayName", "http://TalneNo/X4D/SearchFieldConfig/Settings"), typeof(System.String));
            localElementDictionary.Add(System.Xml.Linq.XName.Get("ColumnWidth", "http://TalneNo/X4D/SearchFieldConfig/Settings"), typeof(System.Int32));
            localElementDictionary.Add(System.Xml.Linq.XName.Get("FillInitValue", "http://TalneNo/X4D/SearchFieldConfig/Settings"), typeof(System.Boolean));
            localElementDictionary.Add(System.Xml.Linq.XName.Get("AsterixAfter", "http://TalneNo/X4D/SearchFieldConfig/Settings"), typeof(System.Boolean));
        }

        /// <summary>
        /// Returns the shared static sequence built in the static constructor.
        /// </summary>
        Xml.Schema.Linq.ContentModelEntity Xml.Schema.Linq.IXMetaData.GetContentModel() {
            return contentModel;
        }
    }
}
