// Stands in for the product's missing core IPSxCore: the batch storage (a node tree - batch, documents, pages with their fields
// and images - saved as <path>.idx, the index, and <path>.dat, the data, beside the folder <path>/ that holds the image files),
// the tree's items the check-in and check-out walk (ExternalFile and its link), the batch's statistics and the progress value.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using System.Xml.Linq;
using IDRSNET;

namespace IPSxCore
{
    public partial class Storage
    {
        private const string IndexHeader = "IPSx batch index 1";

        /// <summary>Saves the tree below node: images held only in memory are written into their batch's folder first (JPEG,
        /// bitonal ones TIFF), then each node's record (name, fixed when the user gave it, type, item, the fields it shows - a
        /// Folder's own with its kind -, file) into &lt;path&gt;.dat and its place in the tree (depth;type;offset;length of its record) into &lt;path&gt;.idx.</summary>
        public static void Save(Node node, string path)
        {
            string idx = Path.ChangeExtension(path, ".idx"), dat = Path.ChangeExtension(path, ".dat");
            Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(idx)));
            var index = new StringBuilder(IndexHeader + "\n");
            using (var data = new FileStream(dat, FileMode.Create, FileAccess.Write))
                Write(node, 0, data, index);
            File.WriteAllText(idx, index.ToString(), new UTF8Encoding(false));
        }

        private static void Write(Node node, int depth, Stream data, StringBuilder index)
        {
            var image = node.Item as Image;
            if (image != null && !File.Exists(image.PathOnDisk ?? string.Empty) && image.HasIdrsImage)
            {
                bool bitonal = image.BitsPerPixel == 1;
                image.FileName = image.Guid + (bitonal ? ".tif" : ".jpg");
                Directory.CreateDirectory(Path.GetDirectoryName(image.PathOnDisk));
                image.IdrsImage.Save(image.PathOnDisk, bitonal ? FileFormat.TIFFG4 : image.BitsPerPixel <= 8 ? FileFormat.JPEGGray : FileFormat.JPEGColor);
            }
            byte[] record = Encoding.UTF8.GetBytes(Record(node).ToString(SaveOptions.DisableFormatting));
            index.AppendFormat(CultureInfo.InvariantCulture, "{0};{1};{2};{3}\n", depth, (int?)node.Type ?? 0, data.Position, record.Length);
            data.Write(record, 0, record.Length);
            foreach (Node child in node.Children) Write(child, depth + 1, data, index);
        }

        private static XElement Record(Node node)
        {
            Item item = node.Item as Item;
            var x = new XElement("Node", new XAttribute("name", node.Name ?? string.Empty), new XAttribute("deleted", node.IsDeleted), node.HasFixedName() ? new XAttribute("fixed", true) : null);
            if (node.Side != ImageSide.None) x.Add(new XAttribute("side", node.Side));
            if (item != null) x.Add(new XAttribute("item", item.GetType().Name), new XAttribute("guid", item.Guid));
            var folder = item as ItemWithFields;
            if (folder != null && folder.Fields is FieldCollection) x.Add(new XAttribute("kind", (string)folder.Kind ?? string.Empty));
            foreach (Field field in node.FieldsShown()) x.Add(FieldRecord(field));
            var file = item as ExternalFile;
            if (file != null && (file.FileName != null || file.CustomLink != null))
                x.Add(new XElement("File", new XAttribute("name", file.FileName ?? string.Empty), file.CustomLink == null ? null : new XAttribute("link", file.CustomLink)));
            return x;
        }

        /// <summary>A field as a Field element: name, type and value (text kept in a field of another type marked text), its
        /// validation's state (overruled, or not valid); a table's columns (Columns) and its value, a list of rows each a list of
        /// cells (fields of its columns), as Row elements of cells.</summary>
        private static XElement FieldRecord(Field field)
        {
            BaseType type = field.Descriptor.Type == null ? BaseType.TypeString : field.Descriptor.Type.BaseType;
            var rows = field.Value as List<List<Field>>;
            return new XElement("Field", new XAttribute("name", field.Name), new XAttribute("type", type), new XAttribute("null", field.Value == null),
                field.Value is string && type != BaseType.TypeString ? new XAttribute("text", true) : null,
                field.IsOverruled ? new XAttribute("overruled", true) : field.IsValid ? null : new XAttribute("valid", false),
                field.Descriptor.Count == 0 ? null : new XElement("Columns", field.Descriptor.Children.Select(c => FieldRecord(new Field(c, null)))),
                rows != null ? (object)rows.Select(r => new XElement("Row", r.Select(FieldRecord))) :
                field.Value is DateTime ? ((DateTime)field.Value).ToString("o") : Convert.ToString(field.Value, CultureInfo.InvariantCulture));
        }

        /// <summary>Reads the tree Save wrote at path (&lt;path&gt;.idx and &lt;path&gt;.dat); its root node is returned.</summary>
        public static Node Load(string path)
        {
            string[] lines = File.ReadAllLines(Path.ChangeExtension(path, ".idx"), Encoding.UTF8);
            if (lines.Length < 2 || lines[0] != IndexHeader)
                throw new InvalidDataException("Not a batch index: " + Path.ChangeExtension(path, ".idx"));
            byte[] data = File.ReadAllBytes(Path.ChangeExtension(path, ".dat"));
            var parents = new List<Node>();
            Node root = null;
            foreach (string line in lines.Skip(1).Where(l => l.Length > 0))
            {
                int[] entry = line.Split(';').Select(s => int.Parse(s, CultureInfo.InvariantCulture)).ToArray();
                Node node = Read(XElement.Parse(Encoding.UTF8.GetString(data, entry[2], entry[3])), entry[1]);
                int depth = entry[0];
                if (depth == 0) root = node;
                else
                {
                    node.Parent = parents[depth - 1];
                    parents[depth - 1].Children.Add(node);
                }
                if (parents.Count > depth) parents.RemoveRange(depth, parents.Count - depth);
                parents.Add(node);
            }
            return root;
        }

        private static Node Read(XElement x, int type)
        {
            Item item = null;
            switch ((string)x.Attribute("item"))
            {
                case null: break;
                case "Folder": item = new Folder(); break;
                case "Page": item = new Page(); break;
                case "Image": item = new Image(); break;
                case "ExternalFile": item = new ExternalFile(); break;
                default: item = new Item(); break;
            }
            var node = new Node(type, (string)x.Attribute("name"), item) { IsDeleted = (bool)x.Attribute("deleted") };
            if (x.Attribute("fixed") != null) node.Rename(node.Name, false, false);   // a name the user gave
            if (x.Attribute("side") != null) node.Side = (ImageSide)Enum.Parse(typeof(ImageSide), (string)x.Attribute("side"));
            if (item != null) item.Guid = Guid.Parse((string)x.Attribute("guid"));
            var folder = item as ItemWithFields;
            if (folder != null && x.Attribute("kind") != null) { folder.SetKind((string)x.Attribute("kind")); folder.Fields = new FieldCollection(); }
            var descriptors = folder?.IndexingType?.Fields as FieldDescriptorCollection;   // a typed folder's fields get their type's definitions
            foreach (XElement f in x.Elements("Field")) node.FieldsShown().Add(ReadField(f, descriptors?.Find((string)f.Attribute("name"))));
            XElement file = x.Element("File");
            var external = item as ExternalFile;
            if (file != null && external != null)
            {
                external.FileName = (string)file.Attribute("name");
                external.CustomLink = (string)file.Attribute("link");
            }
            return node;
        }

        /// <summary>A field from its Field element (see FieldRecord), with the descriptor given (its type's), else its own, and its
        /// validation's state; a table's cells get the table's columns as descriptors.</summary>
        private static Field ReadField(XElement f, FieldDescriptor column)
        {
            var type = (BaseType)Enum.Parse(typeof(BaseType), (string)f.Attribute("type"));
            var descriptor = column ?? new FieldDescriptor((string)f.Attribute("name"), new FieldType(type), null);
            if (column == null) foreach (XElement c in f.Elements("Columns").Elements("Field")) descriptor.Add(ReadField(c, null).Descriptor);
            Field field;
            if ((bool)f.Attribute("null") || type != BaseType.Void) field = new Field(descriptor, (bool)f.Attribute("null") ? null : f.Attribute("text") != null ? f.Value : Value(type, f.Value));
            else
            {
                field = new Field(descriptor, f.Elements("Row").Select(r => r.Elements("Field").Select(c => ReadField(c, descriptor.Children.Find((string)c.Attribute("name")))).ToList()).ToList());
                ((List<List<Field>>)field.Value).ForEach(r => r.ForEach(c => c.ParentField = field));
            }
            if (f.Attribute("overruled") != null) field.OverruleValidation();
            else if (f.Attribute("valid") != null) field.IsValid = false;
            return field;
        }

        /// <summary>The value as its type reads it; a text that does not read so (kept by the field-entry panel) stays text.</summary>
        private static object Value(BaseType type, string text)
        {
            try { return TypedValue(type, text); }
            catch (Exception e) when (e is FormatException || e is OverflowException) { return text; }
        }

        private static object TypedValue(BaseType type, string text)
        {
            switch (type)
            {
                case BaseType.TypeBoolean: return bool.Parse(text);
                case BaseType.TypeInt: return int.Parse(text, CultureInfo.InvariantCulture);
                case BaseType.TypeDecimal: return decimal.Parse(text, CultureInfo.InvariantCulture);
                case BaseType.TypeFloat: return float.Parse(text, CultureInfo.InvariantCulture);
                case BaseType.TypeDouble: return double.Parse(text, CultureInfo.InvariantCulture);
                case BaseType.TypeDate:
                case BaseType.Date: return DateTime.Parse(text, CultureInfo.InvariantCulture, DateTimeStyles.RoundtripKind);
                default: return text;
            }
        }
    }

    public partial class Node
    {
        /// <summary>A node of the given type (ItemType) holding item, which gets the node and the type.</summary>
        public Node(int type, string name, Item item)
        {
            Name = name;
            Type = type;
            Item = item;
            if (item != null) { item.Node = this; item.Type = type; }
        }

        /// <summary>The batch is checked out for work (its lock is held).</summary>
        public bool IsLocked { get; set; }
        /// <summary>The batch's content lies in the repository.</summary>
        public bool IsCheckedIn { get; set; }

        public bool HasChildren() { return Children.Count > 0; }

        /// <summary>Whether a page that is not deleted lies below the node.</summary>
        public bool HasPages() { return Children.Any(c => !c.IsDeleted && ((int?)c.Type == ItemType.Page || c.HasPages())); }
    }

    public partial class Item
    {
        public Guid Guid { get; set; } = Guid.NewGuid();
        /// <summary>Of a batch being scanned: the scanning's folder, where its images lie.</summary>
        public ScanningContext ScanningContext { get; set; }

        /// <summary>The folder of the batch the item belongs to: its scanning folder, else &lt;cache&gt;/&lt;batch guid&gt;; null outside a batch.</summary>
        internal string BatchDirectory()
        {
            Node node = Node;
            while (node != null && (int?)node.Type != ItemType.Batch) node = node.Parent as Node;
            Item batch = node == null ? null : node.Item as Item;
            if (batch == null) return null;
            if (batch.ScanningContext != null && batch.ScanningContext.DirectoryName != null) return (string)batch.ScanningContext.DirectoryName;
            return SystemVariables.CacheDirectory == null ? null : Path.Combine((string)SystemVariables.CacheDirectory, batch.Guid.ToString());
        }
    }

    public partial class Page : Item { }

    /// <summary>An item kept in a file: by its name in its batch's folder, or at a custom link elsewhere.</summary>
    public partial class ExternalFile : Item
    {
        public string FileName { get; set; }
        public string CustomLink { get; set; }

        /// <summary>The file's path: its custom link, else its name in its batch's folder. A path set in that folder is kept as
        /// the name, any other as a custom link.</summary>
        public string PathOnDisk
        {
            get
            {
                if (CustomLink != null || FileName == null) return CustomLink;
                string dir = BatchDirectory();
                return dir == null ? FileName : Path.Combine(dir, FileName);
            }
            set
            {
                string dir = BatchDirectory();
                bool inside = value != null && dir != null && string.Equals(Path.GetFullPath(Path.GetDirectoryName(value)), Path.GetFullPath(dir), StringComparison.OrdinalIgnoreCase);
                FileName = value == null ? null : Path.GetFileName(value);
                CustomLink = inside ? null : value;
            }
        }

        /// <summary>The file is taken to lie in its batch's folder, under the name of its link.</summary>
        public void RemoveCustomLink()
        {
            if (CustomLink == null) return;
            FileName = Path.GetFileName(CustomLink);
            CustomLink = null;
        }
    }

    public partial class Image : ExternalFile { }

    /// <summary>What a batch holds: its documents, pages and images (deleted ones only with withDeleted).</summary>
    public partial class Statistics
    {
        public Statistics(Node node, bool withDeleted)
        {
            foreach (Node child in node.Children.Where(c => withDeleted || !c.IsDeleted))
            {
                int type = (int?)child.Type ?? 0;
                if (type == ItemType.Document) Documents++;
                else if (type == ItemType.Page) Pages++;
                else if (child.Item is Image) Images++;
                var below = new Statistics(child, withDeleted);
                Documents += below.Documents; Pages += below.Pages; Images += below.Images;
            }
        }

        public int Documents { get; private set; }
        public int Pages { get; private set; }
        public int Images { get; private set; }
    }

    public partial class Progress
    {
        /// <summary>How far the current operation is (0 at its start), as the progress display shows it.</summary>
        public static double Completion { get; private set; }

        public static void SetCompletion(double value) { Completion = value; }
    }
}
