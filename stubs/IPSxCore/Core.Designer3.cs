// Stands in for the product core IPSxCore: the designer-side members that the wizard of the project designer (026) calls, written from its calls (the designer runs only on Windows; members hold values, methods no job here runs throw).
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
        public dynamic Configure(params object[] args) { throw new NotImplementedException(); }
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
        public static bool CheckImage(string path, ref string error) { throw new NotImplementedException(); }
    }
    public partial class ImageDefinition
    {
        public dynamic Image { get; set; }
        public dynamic ImageName { get; set; }
    }
    public partial class ImageDefinitionCollection
    {
        public dynamic CurrentImage { get; set; }
    }
    public partial class IndexingDefinition
    {
        public dynamic Condition { get; set; }
        public dynamic CurrentImage { get; set; }
        public dynamic Fields { get; set; }
        public dynamic Operations { get; set; }
    }
    public partial class ItemType
    {
        public const int None = -1;
    }
    public partial class Settings
    {
        public dynamic Clone(params object[] args) { throw new NotImplementedException(); }
        public dynamic Condition { get; set; }
        public dynamic LocalizedName { get; set; }
        public dynamic LocalizedTip { get; set; }
    }
    public partial class SettingsCollection
    {
        public dynamic IsEnabled { get; set; }
    }
    public static partial class SystemVariables
    {
        public static dynamic ColorMatching { get; set; }
        public static dynamic CustomIdentification { get; set; }
        public static dynamic CustomNaming { get; set; }
        public static dynamic CustomSeparation { get; set; }
        public static dynamic Icon { get; set; }
        public static dynamic ShowAnchors { get; set; }
        public static dynamic ShowCheckMarks { get; set; }
        public static dynamic ShowDestinationsInNavigation { get; set; }
        public static dynamic ShowFingerPrint { get; set; }
    }
    public partial class UserSettings
    {
        public dynamic PreferredInputSource { get; set; }
    }
    public partial class Zone
    {
        public dynamic Condition { get; set; }
        public dynamic CopyAnchorSettings(params object[] args) { throw new NotImplementedException(); }
        public dynamic CopyCheckmarkSettings(params object[] args) { throw new NotImplementedException(); }
        public dynamic DocZone { get; set; }
        public dynamic IsBarcodeOrPatch { get; set; }
        public dynamic IsCheckMark { get; set; }
        public dynamic IsText { get; set; }
        public dynamic Type { get; set; }
    }
}
namespace IPSxCore.Barcodes
{
    public static partial class AdvancedBarcodeTypes
    {
        public static dynamic Types { get; set; }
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
        public dynamic Operator { get; set; }
        public dynamic Terms { get; set; }
        public dynamic Value { get; set; }
        public dynamic Variable { get; set; }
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
        public dynamic CurrentImages { get; set; }
        public dynamic Operations { get; set; }
    }
    public partial class OutputDestination
    {
        public dynamic Settings { get; set; }
    }
    public partial class Variable
    {
        public dynamic Category { get; set; }
        public dynamic Expressions { get; set; }
        public dynamic FullName { get; set; }
        public dynamic Function { get; set; }
        public dynamic Icon { get; set; }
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
        public dynamic IsEnabled { get; set; }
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
        public dynamic Value { get; set; }
    }
}
