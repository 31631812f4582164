// Stands in for the product core IPSxCore: the designer-side members that the project designer (026) calls, written from its calls (the designer runs only on Windows): the field-entry model (user values kept as the field's type, validation against type and condition, overruling, table rows), node validation, look-ups, navigation and renaming, the list's items (layout, thumbnails, drops), images' thumbnails and sizes, plug-in settings' options.
using System;
using System.Linq;
using IPSxCore;

namespace IPSxCore
{
    public partial class ChangeCollection
    {
    }
    public partial class Core
    {
        /// <summary>
        /// The project's validation event on a node (SystemVariables.EventHandling): the node's fields are validated; true when the
        /// handler changed field values and the panel must be built again. No script handler is loaded here, so none changes them.
        /// </summary>
        public static bool Validate(Node node)
        {
            if (node == null) return false;
            var before = node.FieldsShown().ConvertAll(f => f.Value);
            node.Validate(false);
            var after = node.FieldsShown().ConvertAll(f => f.Value);
            return !before.SequenceEqual(after);
        }
    }
    public partial class Culture
    {
        public System.Globalization.CultureInfo Info { get; set; }
    }
    public partial class Document
    {
    }
    public partial class FeatureType
    {
        /// <summary>The licensed feature of editing batch and document names and types.</summary>
        public static readonly FeatureType EditLogical = new FeatureType();
    }
    public partial class Field
    {
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        private void Changed(params string[] names) { foreach (var n in names) PropertyChanged?.Invoke(this, new System.ComponentModel.PropertyChangedEventArgs(n)); }

        /// <summary>Off while the field-entry panel reads all its controls back, so that no field is validated half way.</summary>
        public static bool IsIgnoringValidation { get; set; }
        public bool IsEditable { get; set; } = true;
        private bool _isValid = true, _isSelected, _isOverruled;
        /// <summary>Whether the value passed its validation (or the validation was overruled).</summary>
        public bool IsValid { get { return _isValid; } internal set { if (_isValid != value) { _isValid = value; Changed("IsValid"); } } }
        /// <summary>The user accepted the value though it failed its validation.</summary>
        internal bool IsOverruled { get { return _isOverruled; } }
        public bool IsSelected { get { return _isSelected; } set { if (_isSelected != value) { _isSelected = value; Changed("IsSelected"); } } }
        public bool IsDeleted { get; set; }
        /// <summary>The message an event handler left for the user; null when it left none.</summary>
        public string ErrorMessage { get; set; }
        public bool HasValue { get { return !string.IsNullOrEmpty(ValueAsString); } }
        public bool ValueAsBool { get { bool b; return Value is bool ? (bool)Value : bool.TryParse(ValueAsString, out b) ? b : ValueAsString == "1"; } }
        public bool IsNegative { get { double d; return HasValue && double.TryParse(ValueAsString, System.Globalization.NumberStyles.Any, CultureInfo, out d) && d < 0; } }
        /// <summary>Where on its image the value was read (hundredths of an inch); Empty when it was typed.</summary>
        public System.Windows.Int32Rect Location { get; private set; } = System.Windows.Int32Rect.Empty;
        /// <summary>The image node the value was read on, if not the node's first image.</summary>
        public Node Image { get; set; }
        /// <summary>The table field whose row holds this field.</summary>
        public Field ParentField { get; internal set; }
        private System.Globalization.CultureInfo CultureInfo { get { return (Descriptor?.Culture as Culture)?.Info ?? Culture.Current?.Info ?? System.Globalization.CultureInfo.CurrentCulture; } }

        // A table field (type Void): its value is the list of rows, each a list of the fields of the descriptor's columns.
        private int _fieldIndex;
        private System.Collections.Generic.List<System.Collections.Generic.List<Field>> Rows { get { return Value as System.Collections.Generic.List<System.Collections.Generic.List<Field>>; } }
        /// <summary>The number of rows of a table field.</summary>
        public int FieldCount { get { return Rows?.Count ?? 0; } }
        /// <summary>The current row of a table field.</summary>
        public int FieldIndex { get { return _fieldIndex; } set { if (_fieldIndex != value) { _fieldIndex = value; Changed("FieldIndex"); } } }
        /// <summary>The fields of the current row of a table field; null for any other field.</summary>
        public FieldCollection CurrentFields { get { var rows = Rows; if (rows == null || _fieldIndex < 0 || _fieldIndex >= rows.Count) return null; var row = new FieldCollection(); row.AddRange(rows[_fieldIndex]); return row; } }
        public FieldCollection Fields { get { return CurrentFields ?? new FieldCollection(); } }

        /// <summary>Adds a row of empty fields (one a column of the table) at the end and makes it the current row.</summary>
        public void AddFields()
        {
            var rows = Rows ?? new System.Collections.Generic.List<System.Collections.Generic.List<Field>>();
            var row = new System.Collections.Generic.List<Field>();
            if (Descriptor?.Children != null)
                foreach (FieldDescriptor column in Descriptor.Children) row.Add(new Field(column, null) { ParentField = this });
            rows.Add(row);
            Value = rows;
            _fieldIndex = rows.Count - 1;
            Changed("Value", "FieldCount", "FieldIndex");
        }

        /// <summary>Deletes the current row; the row before it (or the first) becomes current.</summary>
        public void DeleteFields()
        {
            var rows = Rows;
            if (rows == null || _fieldIndex < 0 || _fieldIndex >= rows.Count) return;
            rows.RemoveAt(_fieldIndex);
            _fieldIndex = Math.Max(0, Math.Min(_fieldIndex, rows.Count - 1));
            Validate();
            Changed("Value", "FieldCount", "FieldIndex");
        }

        public void Clear()
        {
            Value = null;
            _isOverruled = false;
            Changed("Value", "ValueAsString");
        }

        /// <summary>
        /// The value the user gave (text, a key of the list, a date): kept as the descriptor's type where it reads as one in the field's
        /// culture, else as the text (which then fails validation); validated unless asked not to.
        /// </summary>
        public void SetUserValue(Node node, object value, bool withoutValidation = false, string oldValue = null)
        {
            Value = Parse(value);
            _isOverruled = false;
            if (!withoutValidation) Validate();
            Changed("Value", "ValueAsString");
        }

        private object Parse(object value)
        {
            string text = value as string;
            if (text == null || Descriptor?.Type == null) return value;
            if (text.Length == 0) return null;
            var culture = CultureInfo;
            switch (Descriptor.Type.BaseType)
            {
                case BaseType.TypeInt: { int i; return int.TryParse(text, System.Globalization.NumberStyles.Integer, culture, out i) ? (object)i : text; }
                case BaseType.TypeDecimal: { decimal d; return decimal.TryParse(text, System.Globalization.NumberStyles.Number | System.Globalization.NumberStyles.AllowCurrencySymbol, culture, out d) ? (object)d : text; }
                case BaseType.TypeFloat:
                case BaseType.TypeDouble: { double d; return double.TryParse(text.Replace(culture.NumberFormat.PercentSymbol, ""), System.Globalization.NumberStyles.Float | System.Globalization.NumberStyles.AllowThousands, culture, out d) ? (object)d : text; }
                case BaseType.TypeDate:
                case BaseType.Date: { DateTime t; return DateTime.TryParse(text, culture, System.Globalization.DateTimeStyles.None, out t) ? (object)t : text; }
                case BaseType.TypeBoolean: { bool b; return bool.TryParse(text, out b) ? (object)b : text; }
                default: return text;
            }
        }

        /// <summary>
        /// Checks the value: it must read as the descriptor's type, and the descriptor's condition (with the variable Field holding
        /// the value) must hold; a table holds when every field of its rows does. A read-only, deleted or overruled field holds.
        /// </summary>
        public bool Validate()
        {
            if (IsIgnoringValidation) return IsValid;
            bool valid = true;
            if (Descriptor != null && !IsDeleted && !_isOverruled && !Equals(Descriptor.IsReadOnly, true))
            {
                if (Rows != null)
                    valid = Rows.SelectMany(row => row).Select(f => f.Validate()).ToList().All(v => v);   // every field validated
                else
                {
                    // a text that does not read as the type (kept as text by SetUserValue) fails
                    valid = !(Value is string) || !(Parse(Value) is string) || Descriptor.Type == null || Descriptor.Type.BaseType == BaseType.TypeString || Descriptor.Type.BaseType == BaseType.Void || Descriptor.Type.BaseType == BaseType.PushButton;
                    var condition = Descriptor.Condition as Expression.ExpressionBase;
                    if (valid && condition != null && !string.IsNullOrEmpty(condition.Expression as string))
                    {
                        var variables = new VariableCollection();
                        if (GlobalContext.Instance != null) foreach (var pair in GlobalContext.Instance.Variables) variables[pair.Key] = pair.Value;
                        variables["Field"] = Value;
                        try { valid = Expression.ExpressionBase.Truth(condition.Evaluate(variables, false)); }
                        catch (UserException) { valid = false; }   // a condition that does not parse holds for no value
                    }
                }
            }
            IsValid = valid;
            return valid;
        }

        /// <summary>Accepts the value as it is, though it failed its validation, until the value changes.</summary>
        public void OverruleValidation()
        {
            _isOverruled = true;
            IsValid = true;
        }

        /// <summary>Keeps where the value was read (the zone's rectangle).</summary>
        public void SetLocation(IDRSNET.CIDRSRect rectangle)
        {
            Location = rectangle == null ? System.Windows.Int32Rect.Empty : new System.Windows.Int32Rect(rectangle.Left, rectangle.Top, Math.Max(0, rectangle.Right - rectangle.Left), Math.Max(0, rectangle.Bottom - rectangle.Top));
            Changed("Location");
        }

        /// <summary>Computes again the fields whose formula reads this field's variable; true when any value changed.</summary>
        public bool SetDependencies(System.Collections.Generic.IDictionary<string, object> variables, FieldCollection fields, bool validate)
        {
            bool changed = false;
            string variable = Descriptor?.Variable;
            if (fields == null || string.IsNullOrEmpty(variable)) return false;
            foreach (Field field in fields)
            {
                var formula = field.Descriptor?.Formula as Expression.ExpressionBase;
                string text = formula?.Expression as string;
                if (field == this || text == null || text.IndexOf(variable, StringComparison.OrdinalIgnoreCase) < 0) continue;
                object value = formula.Evaluate(variables, false);
                if (Equals(value, field.Value)) continue;
                field.Value = value;
                variables[field.Descriptor.Variable] = value;
                if (validate) field.Validate();
                field.Changed("Value", "ValueAsString");
                changed = true;
            }
            return changed;
        }

        /// <summary>Offers the value in the field's list next time (a field with history remembers the values given).</summary>
        public void UpdateValues()
        {
            if (Descriptor == null || !Descriptor.HasHistory || !HasValue) return;
            var values = Descriptor.GetValues();
            if (!values.Contains(ValueAsString)) values.Add(ValueAsString);
        }
    }
    public partial class FieldCollection
    {
        /// <summary>Publishes each field's value as a global variable (its descriptor's variable), as the expressions read them.</summary>
        public void CopyToGlobalVariables()
        {
            if (GlobalContext.Instance == null) return;
            foreach (Field field in this)
                if (field.Descriptor != null) GlobalContext.Instance.Variables[field.Descriptor.Variable] = field.Value;
        }
    }
    public partial class FieldDescriptor
    {
        public string Description { get; set; }
        public override string DisplayName { get { return string.IsNullOrEmpty(Label) ? Name : Label; } set { Label = value; } }
        /// <summary>The expression that computes the field's value.</summary>
        public Expression.ExpressionBase Formula { get; set; }
        public bool HasDataSource { get { return DataSource != null; } }
        public bool HasDescription { get { return !string.IsNullOrEmpty(Description); } }
        /// <summary>Whether the field's list offers the values given before.</summary>
        public bool HasHistory { get; set; }
        public bool IsEditExternalData { get; set; }
        /// <summary>Whether the value is shown in the descriptor's culture format (numbers, currency, dates).</summary>
        public bool IsFormatted { get { return Culture != null && Type != null && Type.BaseType != BaseType.TypeString; } }
        public bool IsHidden { get; set; }
        public bool IsNegativeInRed { get; set; }
        public bool IsReadOnly { get; set; }
        public bool IsReadOnlyValues { get; set; }
        public bool IsRightAligned { get { return Type != null && (Type.BaseType == BaseType.TypeInt || Type.BaseType == BaseType.TypeDecimal || Type.BaseType == BaseType.TypeDouble || Type.BaseType == BaseType.TypeFloat); } }
        public string Label { get; set; }
        /// <summary>The variable the field's value is published as: "&lt;Batch|Document|Page&gt;.&lt;name&gt;" by the type that holds the field.</summary>
        public string Variable
        {
            get
            {
                string kind = "Document";
                for (var p = Parent; p != null; p = p.Parent)
                {
                    string type = p.GetType().Name;
                    if (type.StartsWith("Batch")) { kind = "Batch"; break; }
                    if (type.StartsWith("Page")) { kind = "Page"; break; }
                    if (type.StartsWith("Document")) break;
                }
                return kind + "." + Name;
            }
        }
        public int VisibleLines { get; set; } = 1;
    }
    public partial class FieldDescriptorCollection
    {
    }
    public partial class FileIO
    {
        /// <summary>
        /// Makes ready to copy source to target: the source must exist and the target's folder is created (with Create); an
        /// existing target stops it under NoOverWrite/DontReplace. Tried up to retries times; false when the copy can't go.
        /// </summary>
        public static bool PrepareCopy(string source, string target, CopyFlags flags, object log, int retries)
        {
            for (int i = 0; ; i++)
            {
                try
                {
                    if (!System.IO.File.Exists(source)) return false;
                    if (System.IO.File.Exists(target) && (flags & (CopyFlags.NoOverWrite | CopyFlags.DontReplace)) != 0) return false;
                    string dir = System.IO.Path.GetDirectoryName(System.IO.Path.GetFullPath(target));
                    if ((flags & (CopyFlags.Create | CopyFlags.CreateDirectory)) != 0) System.IO.Directory.CreateDirectory(dir);
                    return System.IO.Directory.Exists(dir);
                }
                catch (Exception e) when (e is System.IO.IOException || e is UnauthorizedAccessException) { if (i >= retries) return false; }
                System.Threading.Thread.Sleep(100);
            }
        }
    }
    public partial class Folder
    {
    }
    public partial class GlobalContext
    {
        /// <summary>A stream of its own for a preview (the designer's operations tree), apart from any running one.</summary>
        public static StreamContext NewTemporaryStreamContext() { return new StreamContext(); }
    }
    public static partial class Helper
    {
    }
    public partial class Image
    {
        /// <summary>An image of its own node (a preview): the node tells its side; its type is that of the pixels the image takes (Adopt).</summary>
        public Image(ImageType type, ImageSide side) { new Node(ItemType.Child, type.ToString(), this) { Side = side }; }
        /// <summary>The operations (their settings' ids) applied to the image.</summary>
        public System.Collections.Generic.List<Guid> Operations { get; } = new System.Collections.Generic.List<Guid>();
        public void AddOperation(Guid operation) { if (!Operations.Contains(operation)) Operations.Add(operation); }
        /// <summary>Takes the engine image (owned or not) as the image's own.</summary>
        public void Adopt(IDRSNET.CImage image, bool owner) { IdrsImage = image; }
        private System.Drawing.Bitmap Bitmap { get { return HasIdrsImage ? IdrsImage.Bitmap : null; } }
        /// <summary>The image's colour kind, as the tool tip shows it.</summary>
        public string DisplayFormat { get { return Bitmap == null ? string.Empty : GetFromBpp(BitsPerPixel).ToString(); } }
        /// <summary>The size of its file (or, held in memory only, of its pixels) in KB.</summary>
        public string DisplaySize
        {
            get
            {
                string path = PathOnDisk as string;
                long bytes = !string.IsNullOrEmpty(path) && System.IO.File.Exists(path) ? new System.IO.FileInfo(path).Length : Bitmap == null ? 0 : (long)Bitmap.Width * Bitmap.Height * BitsPerPixel / 8;
                return Math.Ceiling(bytes / 1024.0).ToString(System.Globalization.CultureInfo.CurrentCulture) + " KB";
            }
        }
        public System.Drawing.Size PixelSize { get { return Bitmap == null ? System.Drawing.Size.Empty : Bitmap.Size; } }
        public int Resolution { get { return Bitmap == null ? 0 : (int)Math.Round(Bitmap.HorizontalResolution); } }
        public ImageInfo Info { get { return Bitmap == null ? null : new ImageInfo(PixelSize.Width, PixelSize.Height, BitsPerPixel, Resolution); } }
        /// <summary>The whole image as WPF shows it (frozen, so any thread may hand it on); null without pixels.</summary>
        public System.Windows.Media.Imaging.BitmapSource GetBitmapSource() { return ToBitmapSource(Bitmap); }
        /// <summary>The image scaled to the width (and, when not -1, fitted into the height), keeping its proportions.</summary>
        public System.Windows.Media.Imaging.BitmapSource GetThumbnail(int width, int height = -1)
        {
            var bitmap = Bitmap;
            if (bitmap == null || width <= 0) return null;
            double scale = Math.Min(1.0, (double)width / bitmap.Width);
            if (height > 0) scale = Math.Min(scale, (double)height / bitmap.Height);
            lock (bitmap)   // the thumbnail thread and the views share the image's bitmap
                using (var small = new System.Drawing.Bitmap(bitmap, Math.Max(1, (int)(bitmap.Width * scale)), Math.Max(1, (int)(bitmap.Height * scale))))
                    return ToBitmapSource(small);
        }
        internal static System.Windows.Media.Imaging.BitmapSource ToBitmapSource(System.Drawing.Bitmap bitmap)
        {
            if (bitmap == null) return null;
            var stream = new System.IO.MemoryStream();
            lock (bitmap) bitmap.Save(stream, System.Drawing.Imaging.ImageFormat.Png);
            stream.Position = 0;
            var source = new System.Windows.Media.Imaging.BitmapImage();
            source.BeginInit();
            source.CacheOption = System.Windows.Media.Imaging.BitmapCacheOption.OnLoad;
            source.StreamSource = stream;
            source.EndInit();
            source.Freeze();
            return source;
        }
    }
    public partial class ImageDefinition
    {
    }
    /// <summary>The pixel size, depth and resolution of the image zones were drawn on.</summary>
    public partial class ImageInfo
    {
        public ImageInfo(int width, int height, int bitsPerPixel, int resolution) { Width = width; Height = height; BitsPerPixel = bitsPerPixel; Resolution = resolution; }
        public int Width { get; private set; }
        public int Height { get; private set; }
        public int BitsPerPixel { get; private set; }
        public int Resolution { get; private set; }
        /// <summary>Converts the rectangle from pixels of the image to hundredths of an inch (in place).</summary>
        public void ConvertPixelToCentiInch(IDRSNET.CIDRSRect rectangle)
        {
            if (rectangle == null || Resolution <= 0) return;
            rectangle.Left = rectangle.Left * 100 / Resolution; rectangle.Top = rectangle.Top * 100 / Resolution;
            rectangle.Right = rectangle.Right * 100 / Resolution; rectangle.Bottom = rectangle.Bottom * 100 / Resolution;
        }
    }
    /// <summary>What an image node must be: on the side given and, where given, of the image type.</summary>
    public partial class ImageSearch
    {
        public ImageSearch(ImageType type, ImageSide side) { Type = type; Side = side; }
        public ImageSearch(ImageSide side) { Side = side; }
        public ImageType? Type { get; private set; }
        public ImageSide Side { get; private set; }
        internal bool Takes(Node node)
        {
            var image = node.Item as Image;
            return image != null && (Side == ImageSide.None || node.Side == Side || (node.Side == ImageSide.None && Side == ImageSide.Front))
                && (Type == null || Image.GetFromBpp(image.BitsPerPixel) == Type);
        }
    }
    public partial class IndexingType
    {
        public string DisplayName { get; set; }
        public string Name { get; set; }
        /// <summary>The expression that names an item of the type (none unless the project gives one).</summary>
        public dynamic Naming { get; set; }
    }
    public partial class IndexingTypeCollection
    {
        /// <summary>The types of a loaded project as one collection (in their order).</summary>
        public static implicit operator IndexingTypeCollection(System.Collections.Generic.List<IndexingType> types)
        {
            if (types == null) return null;
            var collection = new IndexingTypeCollection();
            foreach (var type in types) collection.Add(type);
            return collection;
        }
    }
    public partial class Item
    {
        private void Changed(string name) { OnPropertyChanged(name); }
        // The item's place in the list view (content coordinates) and in the tree (its row).
        public double Left { get; set; }
        public double Top { get; set; }
        public double Right { get; set; }
        public double Bottom { get; set; }
        public long NextIndex { get; set; }
        /// <summary>Where the item lies against the band from top to bottom: -1 above it, 1 below it, 0 in it.</summary>
        public int Compare(double top, double bottom) { return Bottom < top ? -1 : Top > bottom ? 1 : 0; }
        private bool _isExpanded;
        public bool IsExpanded { get { return _isExpanded; } set { if (_isExpanded != value) { _isExpanded = value; Changed("IsExpanded"); } } }
        public bool IsRenaming { get { return Node != null && Node.IsRenaming; } }
        private System.Windows.Media.ImageSource _thumbnail;
        /// <summary>The thumbnail the list shows (made by the thumbnail generator); null until made or once freed.</summary>
        public System.Windows.Media.ImageSource Thumbnail { get { return _thumbnail; } set { _thumbnail = value; Changed("Thumbnail"); } }
        public void FreeThumbnail() { _thumbnail = null; }
        // What the details pane and the tooltip show of a batch, document or page.
        public string Description { get { return Node?.Name; } }
        public string DetailChildren { get { return Node == null || Node.Children.Count == 0 ? null : Node.Children.Count + " " + WPFLocalizeExtension.Engine.Babl.GetString(Type == ItemType.Batch ? "Documents" : "Pages"); } }
        public string Status { get; set; }
        public string ActivityStatusLine { get; set; }
        public int Confidence { get; set; }
        public DateTime Creation { get; set; } = DateTime.Now;
        private int? _type;
        /// <summary>The item type of the item's node.</summary>
        public int Type { get { return _type ?? (Node != null && Node.Type is int ? (int)Node.Type : ItemType.None); } set { _type = value; } }
        /// <summary>The image that shows the item: an image itself, else the front image of its node (or of its first page).</summary>
        public Image GetBestImage()
        {
            if (this is Image) return (Image)this;
            if (Node == null) return null;
            var front = Node.FrontNode ?? Node.Find(new ImageSearch(ImageSide.None));
            return front?.Item as Image;
        }
        /// <summary>The picture dragged with the item: its thumbnail, else a small one of its image.</summary>
        public System.Windows.Media.Imaging.BitmapSource CreateAdorner() { return Thumbnail as System.Windows.Media.Imaging.BitmapSource ?? GetBestImage()?.GetThumbnail(64); }
        /// <summary>
        /// Whether the item may be dropped on the target: not on itself or below itself, and either beside an item of its own
        /// type or into one of the type that holds it now.
        /// </summary>
        public bool CanDrop(Item target)
        {
            if (target == null || target.Node == null || Node == null) return false;
            for (var n = target.Node; n != null; n = n.RealParent) if (ReferenceEquals(n, Node)) return false;
            return target.Type == Type || (Node.RealParent != null && Equals(Node.RealParent.Type, target.Type));
        }
    }
    public partial class ItemType
    {
        public const int BATCH = Batch;
        public const int Child = 6;
        public const int DocumentDefinition = 8;
        public const int Entity = 3;
        public const int FOLDER = 7;
        public const int Group = 2;
        public const int PAGE = 10;
        public const int Page = 10;
        public const int Root = 0;
        public const int Scan = 4;
        public const int Site = 1;
        public const int Video = 5;
    }
    public partial class ItemWithFields
    {
        /// <summary>Makes the item's fields again from its type's field definitions (values empty) and tells the panels.</summary>
        public void CreateFields()
        {
            var fields = new FieldCollection();
            var descriptors = IndexingType?.Fields as System.Collections.IEnumerable;
            if (descriptors != null)
                foreach (FieldDescriptor descriptor in descriptors) fields.Add(new Field(descriptor, null));
            Fields = fields;
            FieldsChangedEvent?.Invoke(this);
        }
        public event Action<object> FieldsChangedEvent;
        public event Action<object> FieldsDefinitionChangedEvent;
        public IndexingType IndexingType { get; set; }
        /// <summary>Gives the item the type (its name as kind) and the type's fields.</summary>
        public void SetKind(IndexingType type)
        {
            IndexingType = type;
            Kind = type?.Name;
            CreateFields();
            FieldsDefinitionChangedEvent?.Invoke(this);
        }
        /// <summary>Gives the item the batch or document type of that name (the loaded project's), or that kind alone where it has none.</summary>
        public void SetKind(string name)
        {
            var types = Type == ItemType.Batch ? TypesContext.BatchTypes : TypesContext.DocumentTypes;
            var type = types?.FirstOrDefault(t => t.HasName(name, StringComparison.InvariantCultureIgnoreCase));
            if (type != null) SetKind(type);
            else Kind = name;
        }
        /// <summary>The name of the item's type as shown.</summary>
        public string TypeName { get { return IndexingType?.DisplayName ?? IndexingType?.Name ?? Kind as string; } }
    }
    public partial class Log
    {
    }
    public partial class MoveHierarchicalChange
    {
        public MoveHierarchicalChange(params object[] args) { }
    }
    public partial class Node
    {
        private System.Collections.Generic.List<object> _editValues;
        /// <summary>Starts an edit of the node's fields: their values are kept, so EndEdit can tell whether they changed.</summary>
        public void BeginEdit() { _editValues = FieldsShown().ConvertAll(f => f.Value); }
        /// <summary>The fields the field-entry panel shows for the node: its item's (a Folder's own where it is one), else the node's.</summary>
        internal FieldCollection FieldsShown() { return (Item is ItemWithFields ? ((dynamic)Item).Fields as FieldCollection : null) ?? GetFields(); }
        /// <summary>Ends the edit; true when a field's value changed since BeginEdit.</summary>
        public bool EndEdit()
        {
            var before = _editValues;
            _editValues = null;
            return before != null && !before.SequenceEqual(FieldsShown().ConvertAll(f => f.Value));
        }
        /// <summary>The scanning context of the scan under way, if any.</summary>
        public static dynamic CurrentScanningContext { get; set; }
        public ExternalFieldset External { get; set; }

        /// <summary>The first node below this one (depth first) of that item type, or, given an ImageSearch, the first image node it takes.</summary>
        public Node Find(object what)
        {
            foreach (Node child in Children)
            {
                var search = what as ImageSearch;
                if (search != null ? search.Takes(child) : Equals(child.Type, what)) return child;
                var found = child.Find(what);
                if (found != null) return found;
            }
            return null;
        }
        /// <summary>The type of the node's image (by its pixel depth).</summary>
        public ImageType ImageType { get { return Image.GetFromBpp((Item as Image)?.BitsPerPixel ?? 0); } }
        public bool IsTrueColor { get { return Item is Image && ImageType == ImageType.Color; } }
        public bool IsBitonal { get { return Item is Image && ImageType == ImageType.Bitonal; } }
        public bool IsGrayscale { get { return Item is Image && ImageType == ImageType.Gray; } }
        /// <summary>The front image of a page (the first image node on the front side).</summary>
        public Node FrontNode { get { return Children.FirstOrDefault(c => c.Item is Image && !Equals(c.Side, ImageSide.Rear)); } }
        /// <summary>A name no other child of the parent bears: the name itself, else "name N".</summary>
        public string GetIdentifier(string name)
        {
            var parent = RealParent;
            if (parent == null || parent.TryGetChild(name) == null || ReferenceEquals(parent.TryGetChild(name), this)) return name;
            int i = 2;
            while (parent.TryGetChild(name + " " + i) != null) i++;
            return name + " " + i;
        }
        /// <summary>The number of images of a page (its image nodes).</summary>
        public int GetImageCount() { return Children.Count(c => c.Item is Image); }
        /// <summary>The item whose fields the node shows: its own, else the nearest ancestor's.</summary>
        public ItemWithFields GetItemWithFields() { return Item as ItemWithFields ?? RealParent?.GetItemWithFields(); }
        /// <summary>The node shown after this one in a tree where expanded nodes show their children.</summary>
        public Node GetNextVisible()
        {
            if (IsExpanded && Children.Count > 0) return Children[0];
            for (Node n = this; n.RealParent != null; n = n.RealParent)
            {
                var siblings = n.RealParent.Children;
                int i = siblings.IndexOf(n);
                if (i + 1 < siblings.Count) return siblings[i + 1];
            }
            return null;
        }
        /// <summary>The node shown before this one: the last shown node below the previous sibling, else the parent (none above the root's children).</summary>
        public Node GetPrevVisible()
        {
            var parent = RealParent;
            if (parent == null) return null;
            int i = parent.Children.IndexOf(this);
            if (i <= 0) return parent.RealParent == null ? null : parent;
            Node n = parent.Children[i - 1];
            while (n.IsExpanded && n.Children.Count > 0) n = n.Children[n.Children.Count - 1];
            return n;
        }
        /// <summary>Whether a side of the page was deleted.</summary>
        public bool HasDeletedSide { get { return Children.Any(c => c.Item is Image && c.IsDeleted); } }
        /// <summary>Whether an outside program changed the node and it is read again.</summary>
        public bool IsDirtyExternal { get; set; }
        public bool IsExpanded { get { var item = Item as Item; return item != null && item.IsExpanded; } }
        public bool IsExported { get; set; }
        public bool IsFront { get { return !Equals(Side, ImageSide.Rear); } }
        /// <summary>Whether a field of the node failed its validation (set by Validate).</summary>
        public bool IsInvalid { get; private set; }
        private bool _isRenaming;
        /// <summary>Whether the tree edits the node's name (the host starts it; the tree ends it with StopRenaming).</summary>
        public bool IsRenaming
        {
            get { return _isRenaming; }
            set
            {
                _isRenaming = value;
                if (value) Renaming = this;
                else if (ReferenceEquals(Renaming, this)) Renaming = null;
                PropertyChanged?.Invoke(this, new System.ComponentModel.PropertyChangedEventArgs("IsRenaming"));
            }
        }
        /// <summary>The node's path from the root (names joined by \).</summary>
        public string LongName { get { return RealParent == null || RealParent.RealParent == null ? Name : RealParent.LongName + "\\" + Name; } }
        public int OrientationInDegrees { get; set; }
        /// <summary>Raised for a node event (e.g. the details panel's edit); the host's views listen.</summary>
        public static event EventHandler<NodeEventArgs> NodeEventRaised;
        public static void RaiseNodeEvent(object sender, NodeEventArgs e) { NodeEventRaised?.Invoke(sender, e); }
        public Node RealParent { get { return Parent as Node; } }
        /// <summary>Gives the node a new name (fixed where not generated, i.e. the user's) and tells the views.</summary>
        public void Rename(string name, bool isGenerated, bool notify)
        {
            Name = name;
            _hasFixedName = !isGenerated;
            if (notify) PropertyChanged?.Invoke(this, new System.ComponentModel.PropertyChangedEventArgs("Name"));
        }
        /// <summary>The node whose name is being edited in the tree.</summary>
        public static Node Renaming { get; set; }
        public Node RootNode { get { Node n = this; while (n.RealParent != null) n = n.RealParent; return n; } }
        /// <summary>Ends the edit of the name (started by the tree).</summary>
        public void StopRenaming(bool unchanged)
        {
            IsRenaming = false;
            if (!unchanged) PropertyChanged?.Invoke(this, new System.ComponentModel.PropertyChangedEventArgs("Name"));
        }
        /// <summary>The name of the node's type (its item's type, else Batch, Document or Page).</summary>
        public string TypeName { get { return (Item as ItemWithFields)?.TypeName ?? (Equals(Type, ItemType.Batch) ? "Batch" : Equals(Type, ItemType.Page) ? "Page" : "Document"); } }
        /// <summary>Validates the fields of the node and of the nodes below it; IsInvalid tells whether any failed.</summary>
        public bool Validate(bool withEvents)
        {
            bool invalid = false;
            foreach (Field field in FieldsShown()) invalid |= !field.Validate();
            foreach (Node child in Children) invalid |= !child.Validate(withEvents);
            if (IsInvalid != invalid) { IsInvalid = invalid; PropertyChanged?.Invoke(this, new System.ComponentModel.PropertyChangedEventArgs("IsInvalid")); }
            return !invalid;
        }
    }
    public partial class NodeEvent
    {
        public static readonly NodeEvent Edit = new NodeEvent();
    }
    public partial class NodeEventArgs : EventArgs
    {
        public NodeEventArgs(Node node, NodeEvent nodeEvent) { Node = node; Event = nodeEvent; }
        public Node Node { get; private set; }
        public NodeEvent Event { get; private set; }
    }
    public partial class NodePropertyChange
    {
    }
    public static partial class NodeSelection
    {
        /// <summary>The node a click on a selected item may select alone once the mouse is released.</summary>
        public static Node Preview { get; set; }
    }
    public partial class Page
    {
        /// <summary>The image type a page shows first (its colour image).</summary>
        public static ImageType DefaultDisplayImageType { get; set; } = ImageType.Color;
    }
    /// <summary>Reads the values of an image's zones; reading a zone is recognition, which the engine does (not here): it refuses in the log and leaves the values unread.</summary>
    public partial class PageReader
    {
        public static PageReader Instance { get; set; } = new PageReader();
        public void UpdateAsync(ZoneCollection zones, System.Windows.Threading.Dispatcher dispatcher)
        {
            if (zones != null && zones.Count > 0) Log.TraceError("The recognition engine is not installed: the zones' values can't be read");
        }
    }
    /// <summary>A name as the file system takes it: the characters a file name can't hold become '_'.</summary>
    public partial class PhysicalPath
    {
        public PhysicalPath(string name)
        {
            var chars = (name ?? string.Empty).ToCharArray();
            var invalid = System.IO.Path.GetInvalidFileNameChars().Concat(new[] { '\\', '/', ':', '*', '?', '"', '<', '>', '|' }).ToArray();
            for (int i = 0; i < chars.Length; i++) if (invalid.Contains(chars[i])) chars[i] = '_';
            Name = new string(chars).TrimEnd('.', ' ');
        }
        public string Name { get; private set; }
    }
    public partial class ScriptType
    {
        public ScriptType(params object[] args) { }
        /// <summary>What the last compilation of the script reported, and the functions it offers.</summary>
        public System.Collections.Generic.List<string> Errors { get; } = new System.Collections.Generic.List<string>();
        public System.Collections.Generic.List<string> Warnings { get; } = new System.Collections.Generic.List<string>();
        public System.Collections.Generic.List<HierarchicalData> Functions { get; } = new System.Collections.Generic.List<HierarchicalData>();
        /// <summary>The script's file: its path, taken from the project folder where it is relative.</summary>
        public string FullPath
        {
            get
            {
                string path = Path as string;
                if (string.IsNullOrEmpty(path)) return path;
                string dir = SystemVariables.GetProjectDirectory() as string;
                return System.IO.Path.IsPathRooted(path) || string.IsNullOrEmpty(dir) ? path : System.IO.Path.GetFullPath(System.IO.Path.Combine(dir, path));
            }
        }
        /// <summary>Keeps the path relative to the project folder (dir, else the current project's) where the file lies below it.</summary>
        public void SetRelativePath(string path, string dir = null)
        {
            dir = dir ?? SystemVariables.GetProjectDirectory() as string;
            if (!string.IsNullOrEmpty(dir) && !string.IsNullOrEmpty(path))
            {
                dir = System.IO.Path.GetFullPath(dir).TrimEnd(System.IO.Path.DirectorySeparatorChar) + System.IO.Path.DirectorySeparatorChar;
                string full = System.IO.Path.GetFullPath(path);
                if (full.StartsWith(dir, StringComparison.OrdinalIgnoreCase)) path = full.Substring(dir.Length);
            }
            Path = path;
            OnPropertyChanged("Path");
        }
    }
    public partial class Settings
    {
        /// <summary>The operations a preview applies for these settings: the enabled ones of its list up to it (itself alone outside a list).</summary>
        public System.Collections.Generic.IEnumerable<Settings> GetAllOperations()
        {
            var list = Parent as SettingsCollection;
            if (list == null) return new[] { this };
            int i = list.IndexOf(this);
            return list.Take(i + 1).Where(o => ReferenceEquals(o, this) || !Equals(o.IsEnabled, false)).ToList();
        }
        /// <summary>The plug-in's control that edits the settings (parameter: where it is shown).</summary>
        public System.Windows.FrameworkElement GetUserInterface(object parameter) { return Factory?.CreateUserInterface(this, parameter); }
        /// <summary>The settings' id, by which images name the operations applied to them.</summary>
        public System.Guid Guid { get; set; } = System.Guid.NewGuid();
        /// <summary>
        /// Sets the option of that name (a property of the settings, case ignored) from its text; an option the settings have no
        /// property for is kept in Options.
        /// </summary>
        public void SetOption(string name, object value)
        {
            var property = GetType().GetProperty(name, System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.IgnoreCase);
            if (property == null || !property.CanWrite) { Options[name] = value; return; }
            var type = Nullable.GetUnderlyingType(property.PropertyType) ?? property.PropertyType;
            object converted = value == null || type.IsInstanceOfType(value) || type == typeof(object) ? value
                : type.IsEnum ? Enum.Parse(type, value.ToString(), true)
                : typeof(Expression.ExpressionBase).IsAssignableFrom(type) ? Activator.CreateInstance(type, value.ToString())
                : Convert.ChangeType(value, type, System.Globalization.CultureInfo.InvariantCulture);
            property.SetValue(this, converted);
        }
        /// <summary>The options set that the settings have no property for.</summary>
        public System.Collections.Generic.Dictionary<string, object> Options { get; } = new System.Collections.Generic.Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
        public ZoneCollection Zones { get; set; }
    }
    public partial class StreamContext
    {
        /// <summary>The engine image the stream works on (a preview's).</summary>
        public IDRSNET.CImage IdrsImage { get; set; }
        public bool HasIdrsImage { get { return IdrsImage != null; } }
        public bool IsImporting { get; set; }
    }
    public partial class SystemVariables
    {
        /// <summary>Whether the project's event handlers run (field-entry validation and selection events); off until a project turns them on.</summary>
        public static bool EventHandling { get; set; }
        /// <summary>The name of the licence product the program runs under; none here.</summary>
        public static string Safenet { get; set; } = string.Empty;
        /// <summary>The vertical scale of the screen (dpi / 96).</summary>
        public static double ScaleFactorY { get; set; } = 1.0;
    }
    public partial class TypesContext
    {
        public static IndexingTypeCollection BatchTypes { get; set; } = new IndexingTypeCollection();
        public static IndexingTypeCollection DocumentTypes { get; set; } = new IndexingTypeCollection();
        public static IndexingTypeCollection PageTypes { get; set; } = new IndexingTypeCollection();
    }
    public static partial class UndoManager
    {
        /// <summary>The last change recorded (the one an undo takes back).</summary>
        public static object CurrentChange { get; set; }
    }
    public partial class UserSettings
    {
        /// <summary>Whether the operations tree shows the sample image with the operations applied.</summary>
        public bool EnablePreviewInNavigator { get; set; }
    }
    public partial class Zone
    {
        /// <summary>The kinds of recognition area, as zone types (the auto-learning pages make barcode zones).</summary>
        public static readonly ZoneAreaTypes AreaType = new ZoneAreaTypes();
        /// <summary>What a barcode zone searches: its barcode kind and, for patch codes, the patch.</summary>
        public BarcodeSettings BcrSettings { get; } = new BarcodeSettings();
        /// <summary>The rectangle drawn, and the one where the value was found (pixels of the image).</summary>
        public IDRSNET.CIDRSRect BoundingRect { get; set; } = new IDRSNET.CIDRSRect();
        public IDRSNET.CIDRSRect DetectedRect { get; set; }
        /// <summary>The zone's value: the text read in it, else (none read) empty; the variables are those of the stream it is read in.</summary>
        public string GetValue(VariableCollection variables) { return Value ?? string.Empty; }
        public bool HasValue { get { return !string.IsNullOrEmpty(Value); } }
        public ImageInfo ImageInfo { get; set; }
        /// <summary>The value is searched on the whole page, not at the rectangle.</summary>
        public bool IsAnywhere { get; set; }
        /// <summary>Whether the zone stands at a place of its own on the page (set by the page that draws or learns it).</summary>
        public bool IsDefined { get; set; }
        /// <summary>The text read in the zone (the recognition engine's; none here).</summary>
        public string Value { get; set; }
    }
    public partial class ZoneCollection
    {
        /// <summary>The image the zones were drawn on.</summary>
        public ImageInfo ImageInfo { get; set; }
    }
    public partial class ZoneAreaTypes { public byte Bcr { get { return (byte)ZoneType.Barcode; } } }
    public partial class BarcodeSettings
    {
        public Barcodes.AdvancedBarcodeType Primary { get; set; }
        public IdrsPatch.Patch Patch { get; set; } = IdrsPatch.Patch.PatchCode_Any;
    }
    public enum ZoneType { Barcode, Text, Hand, PatchCode, CheckMark, Anchor, AnchorText, BarCode = Barcode }
}
namespace IPSxCore.Barcodes
{
    /// <summary>A kind of barcode the separation and extraction pages offer: its name and the engine's type.</summary>
    public partial class AdvancedBarcodeType
    {
        public AdvancedBarcodeType(string name, eBarcodeType type) { Name = name; Type = type; }
        public string Name { get; private set; }
        public eBarcodeType Type { get; private set; }
        public override string ToString() { return Name; }
    }
    public static partial class AdvancedBarcodeTypes
    {
        /// <summary>The barcode type of that kind (the engine's type), null if none is offered.</summary>
        public static AdvancedBarcodeType Find(eBarcodeType type) { return Types.FirstOrDefault(t => t.Type == type); }
    }
}
namespace IPSxCore.Expression
{
    public partial class ExpressionBase
    {
    }
}
namespace IPSxCore.Extensions
{
    public static partial class DateExtension
    {
    }
}
namespace IPSxServiceApi
{
    public partial class BatchDefinition
    {
        /// <summary>The separating page that starts a batch is deleted.</summary>
        public bool DeleteFirstPage { get; set; }
    }
}
namespace IdrsPatch
{
    public enum Patch { PatchCode_1_2mm, PatchCode_2_4mm, PatchCode_3_6mm, PatchCode_3x3, PatchCode_4x4, PatchCode_5_10mm, PatchCode_Any }
}
namespace IPSxCore
{
    public partial interface IHierarchicalData : System.ComponentModel.INotifyPropertyChanged
    {
        dynamic Children { get; }
        bool IsSelected { get; set; }
        T FindAncestorOfType<T>() where T : class;
    }
    public partial class HierarchicalData
    {
        public virtual bool IsSelected { get; set; }
    }
    public partial class ZoneCollection : HierarchicalDataCollection<Zone> { }
    public partial class IndexingTypeCollection : HierarchicalDataCollection<IndexingType> { }
    public partial class Zone : HierarchicalData { }
    public partial class Settings : HierarchicalData { }
    public partial class ScriptType : HierarchicalData { }
    public partial class Node : System.ComponentModel.INotifyPropertyChanged
    {
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
    }
}
namespace IPSxCore.Expression
{
    public partial class ExpressionBase { }
    public partial class BooleanExpression : ExpressionBase { }
}
namespace IdrsRect
{
    public static class Extensions
    {
        /// <summary>The rectangle scaled by numerator/denominator (e.g. hundredths of an inch to pixels at the image's dpi).</summary>
        public static System.Windows.Int32Rect GetScaled(this System.Windows.Int32Rect rect, int numerator, int denominator)
        {
            if (rect.IsEmpty || denominator == 0) return rect;
            return new System.Windows.Int32Rect(rect.X * numerator / denominator, rect.Y * numerator / denominator, rect.Width * numerator / denominator, rect.Height * numerator / denominator);
        }
    }
}
namespace IPSxCore
{
    public static partial class Helper
    {
        /// <summary>The first element of type T below the given one in the visual tree.</summary>
        public static T FindChild<T>(System.Windows.DependencyObject parent) where T : System.Windows.DependencyObject
        {
            if (parent == null) return null;
            for (int i = 0; i < System.Windows.Media.VisualTreeHelper.GetChildrenCount(parent); i++)
            {
                var child = System.Windows.Media.VisualTreeHelper.GetChild(parent, i);
                var found = child as T ?? FindChild<T>(child);
                if (found != null) return found;
            }
            return null;
        }
        /// <summary>The nearest element of type T above the given one in the visual tree.</summary>
        public static T GetParent<T>(this object child) where T : System.Windows.DependencyObject
        {
            for (var d = (child as System.Windows.DependencyObject) == null ? null : System.Windows.Media.VisualTreeHelper.GetParent((System.Windows.DependencyObject)child); d != null; d = System.Windows.Media.VisualTreeHelper.GetParent(d))
                if (d is T) return (T)d;
            return null;
        }
        /// <summary>The nearest element of type T above the given one in the logical tree.</summary>
        public static T FindLogicalAncestor<T>(System.Windows.DependencyObject child) where T : System.Windows.DependencyObject
        {
            for (var d = child == null ? null : System.Windows.LogicalTreeHelper.GetParent(child); d != null; d = System.Windows.LogicalTreeHelper.GetParent(d))
                if (d is T) return (T)d;
            return null;
        }
    }
    public partial class PluginFactory
    {
        public virtual Plugin CreateInstance() { return CreateInstance(null); }
    }
}
namespace IPSxCore
{
    public partial interface IHierarchicalData
    {
        dynamic Item { get; }
    }
    public partial class HierarchicalData
    {
        dynamic IHierarchicalData.Item { get { return this; } }
        dynamic IHierarchicalData.Children { get { return Children; } }
    }
    public partial class FieldCollection
    {
        /// <summary>The field of that name, if there is one.</summary>
        public bool TryFind(string name, ref Field field, StringComparison comparison)
        {
            foreach (Field f in this)
                if (string.Equals(f.Name, name, comparison)) { field = f; return true; }
            return false;
        }
    }
    public partial class Node
    {
        public FieldCollection GetFields(Node node) { return node.GetFields(); }
        /// <summary>The pages below this node that the filter takes.</summary>
        public int GetPageCount(Func<Node, bool> filter)
        {
            int count = 0;
            foreach (Node child in Children)
                count += (child.Type == ItemType.Page && filter(child) ? 1 : 0) + child.GetPageCount(filter);
            return count;
        }
    }
    /// <summary>The fields of an outside field set shown beside a node.</summary>
    public partial class ExternalFieldset
    {
        public System.Collections.Generic.List<dynamic> Fields { get; } = new System.Collections.Generic.List<dynamic>();
    }
    public partial class Item
    {
        public void Attach(System.ComponentModel.PropertyChangedEventHandler handler) { PropertyChanged += handler; }
        public void Detach(System.ComponentModel.PropertyChangedEventHandler handler) { PropertyChanged -= handler; }
    }
    public partial class ChangeCollection : System.Collections.ObjectModel.Collection<object> { }
    public static partial class NodeSelection
    {
    }
    public partial class Core
    {
        /// <summary>The project's selection event on a node (SystemVariables.EventHandling): the node's fields become the global variables the handlers read.</summary>
        public static void Select(Node node) { node?.FieldsShown().CopyToGlobalVariables(); }
    }
}
namespace IPSxCore.Extensions
{
    public static class StringExtensions
    {
        /// <summary>The text up to its first line break.</summary>
        public static string FirstLine(this string text)
        {
            if (text == null) return null;
            int i = text.IndexOfAny(new[] { '\r', '\n' });
            return i < 0 ? text : text.Substring(0, i);
        }
    }
    public static partial class DateExtension
    {
        /// <summary>A date as text, with or without its time, in the given culture (the current one when null).</summary>
        public static string ToString(object date, bool withTime, IFormatProvider culture)
        {
            if (!(date is DateTime)) return date?.ToString();
            return ((DateTime)date).ToString(withTime ? "g" : "d", culture ?? System.Globalization.CultureInfo.CurrentCulture);
        }
    }
}

