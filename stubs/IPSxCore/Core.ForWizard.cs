// Stands in for the product core IPSxCore: the designer-side members that the wizard of the project designer (026) calls, written from its calls (the designer runs only on Windows): culture formats, field and type definitions, zones, samples, the expression wizard's structure, the barcode kinds.
using System;

[assembly: System.Runtime.CompilerServices.InternalsVisibleTo("IPSxDesigner")]

namespace IPSxCore
{
    public partial class Core
    {
        public static dynamic Wizard { get; set; }
    }
    public partial class CsEventHandler
    {
        /// <summary>Opens the handler plug-in's own configuration: the plug-in (a folder Plugins\\mcxxe*) brings it, and none is installed here, so it refuses.</summary>
        public void Configure() { throw new UserException("The event handler " + Target + " can't be configured: its plug-in is not installed"); }
        /// <summary>Loading and starting the plug-in refuse alike (logged): the project opens without the handler.</summary>
        public bool Load() { Log.TraceError("The event handler " + Target + " can't be loaded: its plug-in is not installed"); return false; }
        public bool Initialize(string language) { Log.TraceError("The event handler " + Target + " can't be initialized: its plug-in is not installed"); return false; }
    }
    public partial class Culture
    {
        public Culture() { }
        // The formats of the culture's values; each is the culture's own until set.
        private int? _currencyNegativePattern, _currencyPositivePattern, _decimalDigits, _numberNegativePattern;
        private string _currencySymbol, _dateTimePattern;
        public int CurrencyNegativePattern { get { return _currencyNegativePattern ?? Info?.NumberFormat.CurrencyNegativePattern ?? 0; } set { _currencyNegativePattern = value; } }
        public int CurrencyPositivePattern { get { return _currencyPositivePattern ?? Info?.NumberFormat.CurrencyPositivePattern ?? 0; } set { _currencyPositivePattern = value; } }
        public string CurrencySymbol { get { return _currencySymbol ?? Info?.NumberFormat.CurrencySymbol; } set { _currencySymbol = value; } }
        public string DateTimePattern { get { return _dateTimePattern ?? Info?.DateTimeFormat.ShortDatePattern; } set { _dateTimePattern = value; } }
        public int DecimalDigits { get { return _decimalDigits ?? Info?.NumberFormat.NumberDecimalDigits ?? 2; } set { _decimalDigits = value; } }
        public int NumberNegativePattern { get { return _numberNegativePattern ?? Info?.NumberFormat.NumberNegativePattern ?? 1; } set { _numberNegativePattern = value; } }
    }
    public partial class Feature
    {
        /// <summary>A licence check: no licence is to be had here, so it grants nothing.</summary>
        public static bool HasFingerprint() { return false; }
    }
    public partial class FieldDescriptor
    {
        private FieldDescriptorCollection _children;
        /// <summary>The columns of a table field, the fields of a group.</summary>
        public new FieldDescriptorCollection Children { get { return _children ?? (_children = new FieldDescriptorCollection { Parent = this }); } set { _children = value; } }
        /// <summary>The condition a value must meet (the variable Field holds the value).</summary>
        public Expression.BooleanExpression Condition { get; set; }
        public Culture Culture { get; set; }
        public dynamic DataSource { get; set; }
        public FieldDescriptor(string name, Culture culture, object parent) : this(name, parent) { Culture = culture; }
        /// <summary>Whether the formula's value replaces a value already there.</summary>
        public bool Overwrite { get; set; }
        public string ValuesProviderParameter { get; set; }
    }
    public partial class FieldDescriptorCollection
    {
    }
    public static partial class Helper
    {
        public static T FindAncestor<T>(object current) where T : System.Windows.DependencyObject
        {
            var d = current as System.Windows.DependencyObject;
            while (d != null && !(d is T)) d = System.Windows.Media.VisualTreeHelper.GetParent(d);
            return d as T;
        }
        public static System.Windows.Visibility GetVisibility(bool visible) { return visible ? System.Windows.Visibility.Visible : System.Windows.Visibility.Collapsed; }
        public static System.Windows.Visibility GetVisibility(this bool visible, System.Windows.Visibility hidden) { return visible ? System.Windows.Visibility.Visible : hidden; }
    }
    public partial class Image
    {
        /// <summary>Whether the file is an image that can be read; error tells why not.</summary>
        public static bool CheckImage(string path, ref string error)
        {
            try
            {
                using (var image = System.Drawing.Image.FromFile(path)) return true;
            }
            catch (Exception e) when (e is OutOfMemoryException || e is System.IO.IOException || e is ArgumentException || e is UnauthorizedAccessException)
            {
                error = string.Format(WPFLocalizeExtension.Engine.Babl.GetString("InvalidImage"), path) + ": " + e.Message;
                return false;
            }
        }
    }
    public partial class ImageDefinition
    {
        private Image _image;
        /// <summary>The sample as an image of the stream (its file in the project's Samples folder), on a node of its own.</summary>
        public Image Image
        {
            get
            {
                if (_image != null || string.IsNullOrEmpty(ImageName)) return _image;
                _image = new Image { PathOnDisk = System.IO.Path.Combine((string)SystemVariables.GetProjectDirectory() ?? string.Empty, "Samples", ImageName) };
                new Node(ItemType.Child, ImageName, _image);
                return _image;
            }
            set { _image = value; }
        }
        /// <summary>The sample's file name.</summary>
        public string ImageName { get; set; }
    }
    public partial class ImageDefinitionCollection
    {
        /// <summary>The sample shown (and written as current).</summary>
        public ImageDefinition CurrentImage { get; set; }
    }
    public partial class IndexingDefinition
    {
        /// <summary>The condition an item must meet to be of the type.</summary>
        public Expression.BooleanExpression Condition { get; set; }
        /// <summary>The type's sample shown.</summary>
        public ImageDefinition CurrentImage { get; set; }
        /// <summary>The type's fields: those of its indexing type.</summary>
        public FieldDescriptorCollection Fields { get { return IndexingType?.Fields as FieldDescriptorCollection; } set { if (IndexingType != null) IndexingType.Fields = value; } }
        private SettingsCollection _operations;
        /// <summary>The operations run on the type's images.</summary>
        public SettingsCollection Operations { get { return _operations ?? (_operations = new SettingsCollection { Parent = this }); } set { _operations = value; } }
    }
    public partial class ItemType
    {
        public const int None = -1;
    }
    public partial class Settings
    {
        /// <summary>The name of the icon shown for the settings' item (e.g. a connector's).</summary>
        public string IconString { get; set; }
        /// <summary>Writes the settings into the element the writer is in: each public property of a plain type (text, number, flag, choice) as an attribute named in camel case (Target as target).</summary>
        public virtual void Write(System.Xml.XmlWriter xml)
        {
            foreach (var property in GetType().GetProperties(System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.Instance))
            {
                var type = Nullable.GetUnderlyingType(property.PropertyType) ?? property.PropertyType;
                if (!property.CanRead || property.GetIndexParameters().Length > 0 || !(type.IsPrimitive || type.IsEnum || type == typeof(string))) continue;
                var value = property.GetValue(this);
                if (value != null) xml.WriteAttributeString(char.ToLowerInvariant(property.Name[0]) + property.Name.Substring(1), Convert.ToString(value, System.Globalization.CultureInfo.InvariantCulture));
            }
        }
        /// <summary>A copy of the settings with an id of its own.</summary>
        public virtual object Clone()
        {
            var copy = (Settings)MemberwiseClone();
            copy.Guid = System.Guid.NewGuid();
            return copy;
        }
        /// <summary>The condition the operation runs under (none: always).</summary>
        public Expression.BooleanExpression Condition { get; set; }
        /// <summary>The plug-in's name and tip in the user's language.</summary>
        public string LocalizedName { get { return Factory == null ? null : WPFLocalizeExtension.Engine.Babl.GetString(Factory.Name); } }
        public string LocalizedTip { get { return Factory == null ? null : WPFLocalizeExtension.Engine.Babl.GetString(Factory.Name + "Tip"); } }
    }
    public partial class SettingsCollection
    {
        public bool IsEnabled { get; set; } = true;
    }
    public static partial class SystemVariables
    {
        // What the edition offers in the wizards (off unless an edition turns it on) and its window icon's resource key.
        public static bool ColorMatching { get; set; }
        public static bool CustomIdentification { get; set; }
        public static bool CustomNaming { get; set; }
        public static bool CustomSeparation { get; set; }
        public static string Icon { get; set; } = "WizardImage";
        public static bool ShowAnchors { get; set; }
        public static bool ShowCheckMarks { get; set; }
        public static bool ShowDestinationsInNavigation { get; set; }
        public static bool ShowFingerPrint { get; set; }
    }
    public partial class UserSettings
    {
        /// <summary>The input type the user chose last for a new project.</summary>
        public string PreferredInputSource { get; set; }
    }
    public partial class Zone
    {
        /// <summary>The condition the zone's value must meet.</summary>
        public Expression.BooleanExpression Condition { get; set; }
        /// <summary>A new check-mark or anchor zone takes what the last one of its kind tests (its condition) and where it searches.</summary>
        public void CopyAnchorSettings(Zone other) { Condition = other.Condition; IsAnywhere = other.IsAnywhere; }
        public void CopyCheckmarkSettings(Zone other) { Condition = other.Condition; }
        /// <summary>The engine's zone on the document (its blobs); none here.</summary>
        public dynamic DocZone { get; set; }
        public bool IsBarcodeOrPatch { get { return Type == (byte)ZoneType.Barcode || Type == (byte)ZoneType.PatchCode; } }
        public bool IsCheckMark { get { return Type == (byte)ZoneType.CheckMark; } }
        public bool IsText { get { return Type == (byte)ZoneType.Text || Type == (byte)ZoneType.Hand; } }
        /// <summary>The zone's kind (a ZoneType).</summary>
        public byte Type { get; set; } = (byte)ZoneType.Text;
    }
}
namespace IPSxCore.Barcodes
{
    public static partial class AdvancedBarcodeTypes
    {
        /// <summary>The barcode kinds offered, the default (2D) first.</summary>
        public static System.Collections.Generic.List<AdvancedBarcodeType> Types { get; } = new System.Collections.Generic.List<AdvancedBarcodeType>
        {
            new AdvancedBarcodeType(WPFLocalizeExtension.Engine.Babl.GetString("Barcode2D"), eBarcodeType.eBarcodeType2D),
            new AdvancedBarcodeType(WPFLocalizeExtension.Engine.Babl.GetString("Barcode1D"), eBarcodeType.eBarcodeType1D),
            new AdvancedBarcodeType(WPFLocalizeExtension.Engine.Babl.GetString("PatchCode"), eBarcodeType.IDRS_BC_PATCHCODE_2D),
        };
    }
}
namespace IPSxCore.Expression
{
    public partial class BooleanExpression
    {
        public BooleanExpression() { }
    }
    public partial class ExpressionBase
    {
        public dynamic Expression { get; set; }
        // The expression as the expression wizard builds it: a literal, a variable, or an operator over one or two terms.
        public Operators? Operator { get; set; }
        public ExpressionBase[] Terms { get; } = new ExpressionBase[2];
        public object Value { get; set; }
        public IPSxServiceApi.Variable Variable { get; set; }
        /// <summary>The expression's text: built from what the wizard chose (operator, terms, literal, variable), else the text given.</summary>
        public override string ToString()
        {
            if (Operator == null) return Expression as string ?? string.Empty;
            string a = Terms[0]?.ToString() ?? string.Empty, b = Terms[1]?.ToString() ?? string.Empty;
            switch (Operator.Value)
            {
                case Operators.Compare: return Value is string ? "\"" + Value + "\"" : System.Convert.ToString(Value, System.Globalization.CultureInfo.InvariantCulture);
                case Operators.Variable: return Variable?.FullName as string ?? string.Empty;
                case Operators.IsTrue: return a;
                case Operators.IsFalse: return "!(" + a + ")";
                case Operators.IsEmpty: return "IsNullOrEmpty(" + a + ")";
                case Operators.And: return "(" + a + " && " + b + ")";
                case Operators.Or: return "(" + a + " || " + b + ")";
                case Operators.EqualsTo: return a + " == " + b;
                case Operators.LessThan: return a + " < " + b;
                case Operators.GreaterThan: return a + " > " + b;
                case Operators.Add: case Operators.Concat: return a + " + " + b;
                case Operators.Substract: return a + " - " + b;
                case Operators.Multiply: return a + " * " + b;
                default: return a + " / " + b;
            }
        }
    }
    public partial class ExpressionItem
    {
        public ExpressionItem() { }
        public ExpressionItem(IPSxServiceApi.Variable variable) { Variable = variable; }
        public ExpressionItem(string code, string text) { Code = code; Text = text; }
        public string Code { get; set; }
        public string Text { get; set; }
        public IPSxServiceApi.Variable Variable { get; set; }
    }
}
namespace IPSxServiceApi
{
    public partial class BatchDefinition
    {
        /// <summary>The batch type's samples.</summary>
        public IPSxCore.ImageDefinitionCollection CurrentImages { get { return Images as IPSxCore.ImageDefinitionCollection; } }
    }
    public partial class OutputDestination
    {
        public dynamic Settings { get; set; }
    }
    public partial class Variable
    {
        /// <summary>The group the variable is listed in (e.g. "Fields").</summary>
        public string Category { get; set; }
        /// <summary>The expressions given for the parameters of a function variable.</summary>
        public System.Collections.Generic.List<IPSxCore.Expression.ExpressionBase> Expressions { get; } = new System.Collections.Generic.List<IPSxCore.Expression.ExpressionBase>();
        /// <summary>The name expressions use (e.g. "Document.Type").</summary>
        public string FullName { get; set; }
        /// <summary>The function the variable calls, with its parameters; null for a plain variable.</summary>
        public dynamic Function { get; set; }
        /// <summary>The resource key of its icon.</summary>
        public string Icon { get; set; }
    }
}

namespace IPSxCore
{
    public partial class FieldDescriptor : HierarchicalData { }
}
namespace IPSxCore.Expression
{
    public partial class IntegerExpression : ExpressionBase { }
    public partial class DoubleExpression : ExpressionBase { }
}
namespace IPSxCore
{
    public partial class SettingsCollection
    {
    }
}
namespace IPSxCore
{
    public partial class Settings
    {
        /// <summary>Whether the operation runs.</summary>
        public bool IsEnabled { get; set; } = true;
    }
    public partial class SettingsCollection
    {
    }
}
namespace IPSxCore
{
    /// <summary>A field type of the given base type (internal: the designer names it, the other parts mean System.Type by the name).</summary>
    internal partial class Type : FieldType
    {
        public Type(BaseType baseType) : base(baseType) { }
    }
    /// <summary>The field types the designer's output wizard gives its fields.</summary>
    public static partial class Types
    {
        public static FieldType Number { get; } = new FieldType(BaseType.Number);
        public static FieldType Integer { get; } = new FieldType(BaseType.TypeInt);
        public static FieldType Currency { get; } = new FieldType(BaseType.Currency);
        public static FieldType DateTime { get; } = new FieldType(BaseType.DateTime);
        public static FieldType Boolean { get; } = new FieldType(BaseType.Boolean);
    }
}
namespace IPSxCore.Expression
{
    public partial class StringExpression : ExpressionBase
    {
        public StringExpression() { }
        public StringExpression(string expression) { Expression = expression; }
    }
}
namespace IPSxCore
{
    /// <summary>The undo record of an item added to the tree.</summary>
    public partial class AddHierarchicalChange
    {
        public AddHierarchicalChange(IHierarchicalData item) { Item = item; }
        public IHierarchicalData Item { get; }
    }
}
namespace IdrsZone
{
    /// <summary>The options of a capture: the blobs it reports.</summary>
    public partial class CaptureOptions
    {
        public System.Collections.Generic.List<Blob> Blobs { get; } = new System.Collections.Generic.List<Blob>();
    }
    public partial class Blob { }
}
namespace IPSxCore
{
    public partial class FieldDescriptor
    {
        /// <summary>Adds a field below this one (a column of the table, a field of the group).</summary>
        public void Add(FieldDescriptor field) { Children.Add(field); }
    }
}
namespace IdrsZone
{
    public partial class Blob
    {
        /// <summary>The text read in the blob.</summary>
        public string Value { get; set; }
    }
}
