// Stands in for the product's missing core IPSxCore: the field definitions of a batch, document or page type as the project
// definition (project.ipsx) stores them: <Fields><Field name=".." type=".." label=".." .../></Fields> (a table's columns as its Field children).
using System;
using System.Xml;
using IPSxCore.Extensions;

namespace IPSxCore
{
    public partial class FieldDescriptorCollection
    {
        public FieldDescriptorCollection() { }
        public FieldDescriptorCollection(IHierarchicalData parent) { Parent = parent; }

        /// <summary>Reads the Fields element the reader is on (its Field children) and moves past it.</summary>
        public void Read(XmlReader xml)
        {
            Clear();
            XmlReading.ForEachChild(xml, f => { if (f.Is("Field")) Add(FieldDescriptor.Read(f, this)); });
            xml.Read();
        }

        public void Write(XmlWriter xml)
        {
            xml.WriteStartElement("Fields");
            foreach (var field in this) field.Write(xml);
            xml.WriteEndElement();
        }
    }

    public partial class FieldDescriptor
    {
        /// <summary>A field from the Field element the reader is on: name, value type, the switches the field-entry panel uses and
        /// the columns of a table (Field children).</summary>
        public static FieldDescriptor Read(XmlReader xml, object parent)
        {
            BaseType type;
            if (!Enum.TryParse(xml.GetAttribute("type"), true, out type)) type = BaseType.TypeString;
            var field = new FieldDescriptor(xml.GetAttribute("name"), new FieldType(type), parent);
            field.Label = xml.GetAttribute("label");
            field.Description = xml.GetAttribute("description");
            field.IsHidden = xml.GetBool("hidden");
            field.IsReadOnly = xml.GetBool("readOnly");
            field.IsMultiValues = xml.GetBool("multiValues");
            field.IsMultiLines = xml.GetBool("multiLines");
            XmlReading.ForEachChild(xml, c => { if (c.Is("Field")) field.Add(Read(c, field)); });
            return field;
        }

        public void Write(XmlWriter xml)
        {
            xml.WriteStartElement("Field");
            xml.WriteAttributeString("name", Name);
            xml.WriteAttributeString("type", (Type == null ? BaseType.TypeString : Type.BaseType).ToString());
            if (Label != null) xml.WriteAttributeString("label", (string)Label);
            if (Description != null) xml.WriteAttributeString("description", (string)Description);
            if (Equals(IsHidden, true)) xml.WriteAttributeString("hidden", "True");
            if (Equals(IsReadOnly, true)) xml.WriteAttributeString("readOnly", "True");
            if (Equals(IsMultiValues, true)) xml.WriteAttributeString("multiValues", "True");
            if (Equals(IsMultiLines, true)) xml.WriteAttributeString("multiLines", "True");
            foreach (var column in Children) column.Write(xml);
            xml.WriteEndElement();
        }
    }
}
