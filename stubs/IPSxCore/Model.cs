// Stands in for the product's missing core IPSxCore: the captured-document tree (nodes with fields), field types and images.
using System;
using System.Collections.Generic;
using System.Globalization;
using IDRSNET;

namespace IPSxCore
{
    public enum BaseType { TypeString, TypeBoolean, TypeInt, TypeDecimal, TypeDate, TypeFloat, TypeDouble, DateTime = TypeDate, Number = TypeDouble, Currency = TypeDecimal, Percentage = TypeFloat, Boolean = TypeBoolean, Date = 7, Void = -1, PushButton = 8 }

    public enum Priority { Low = 1, Normal = 5, High = 9 }

    public enum ImageType { Bitonal, Gray, Color }

    public enum ImageSide { None = -1, Front, Rear }

    /// <summary>The type of a field's values.</summary>
    public partial class FieldType
    {
        public FieldType(BaseType baseType) { BaseType = baseType; Name = baseType == BaseType.Void ? "TableField" : baseType.ToString(); }
        public BaseType BaseType { get; private set; }
        /// <summary>The type's name, e.g. "TableField" for a table.</summary>
        public string Name { get; set; }
    }

    public partial class FieldDescriptor
    {
        public FieldDescriptor(string name, object parent) { Name = name; Type = new FieldType(BaseType.TypeString); Parent = parent as IHierarchicalData; }
        public FieldDescriptor(string name) : this(name, (object)null) { }
        public FieldDescriptor(string name, FieldType type, object parent) { Name = name; Type = type ?? new FieldType(BaseType.TypeString); }
        public string Name { get; set; }
        public FieldType Type { get; set; }
    }

    /// <summary>A field of a node: its descriptor and value.</summary>
    public partial class Field
    {
        public Field(FieldDescriptor descriptor, object value) { Descriptor = descriptor; Value = value; }
        public FieldDescriptor Descriptor { get; private set; }
        public string Name { get { return Descriptor.Name; } }
        public object Value { get; set; }
        public string ValueAsString
        {
            get
            {
                if (Value == null) return string.Empty;
                if (Value is DateTime) return ((DateTime)Value).ToString("d", CultureInfo);
                return Convert.ToString(Value, CultureInfo);
            }
        }
    }

    public partial class FieldCollection : List<Field> { }

    /// <summary>A node of the captured tree (batch, document, page) with its fields.</summary>
    public partial class Node
    {
        public Node() { }
        public Node(string name) { Name = name; }
        public string Name { get; set; }
        public FieldCollection Fields { get; } = new FieldCollection();
        public FieldCollection GetFields() { return Fields; }
    }

    /// <summary>An image of the stream: the engine image and its pixel depth.</summary>
    public partial class Image
    {
        public Image() { }
        public Image(CImage idrsImage) { IdrsImage = idrsImage; }
        public CImage IdrsImage { get { return _idrsImage ?? (_idrsImage = LoadFromFile()); } set { _idrsImage = value; } }
        public bool HasIdrsImage { get { return IdrsImage != null; } }
        public int BitsPerPixel { get { return IdrsImage == null ? 0 : IdrsImage.BitsPerPixel; } }

        public static ImageType GetFromBpp(int bitsPerPixel)
        {
            if (bitsPerPixel <= 1) return ImageType.Bitonal;
            if (bitsPerPixel <= 8) return ImageType.Gray;
            return ImageType.Color;
        }
    }

    /// <summary>The engine instance images are made with.</summary>
    public static partial class Idrs
    {
        public static CIDRS Instance { get; } = new CIDRS();
    }
}
