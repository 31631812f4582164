// Stands in for the product's missing core IPSxCore: the batch types of a project definition (project.ipsx) and the part of
// a type's definition that batch, document and page types share: name, condition, naming and fields (its indexing type) and samples.
using System.Linq;
using System.Xml;
using IPSxCore;
using IPSxCore.Expression;
using IPSxCore.Extensions;

namespace IPSxCore
{
    /// <summary>&lt;X name=".." condition=".."&gt;&lt;Fields/&gt;&lt;Images/&gt;...&lt;/X&gt;, the common part of a batch, document or page type.</summary>
    public static class DefinitionXml
    {
        /// <summary>Reads the type the reader is on into definition (IndexingType with its naming, Images, Condition, DisplayName); children other
        /// than Fields and Images go to other. The reader ends on the type's end tag.</summary>
        public static void Read(dynamic definition, XmlReader xml, System.Action<XmlReader> other = null)
        {
            string name = xml.GetAttribute("name");
            definition.DisplayName = name;
            definition.IndexingType.Name = name;
            definition.IndexingType.DisplayName = name;
            string condition = xml.GetAttribute("condition");
            if (!string.IsNullOrEmpty(condition)) definition.Condition = new BooleanExpression { Expression = condition };
            string naming = xml.GetAttribute("naming");
            if (!string.IsNullOrEmpty(naming)) definition.IndexingType.Naming = new StringExpression(naming);
            XmlReading.ForEachChild(xml, c =>
            {
                if (c.Is("Fields")) ((FieldDescriptorCollection)definition.IndexingType.Fields).Read(c);
                else if (c.Is("Images")) ((ImageDefinitionCollection)definition.Images).Read(c);
                else if (other != null) other(c);
            });
        }

        /// <summary>Writes the start tag with name, condition and the naming of its items; the caller adds its attributes, then WriteContent.</summary>
        public static void WriteStart(dynamic definition, XmlWriter xml, string element)
        {
            xml.WriteStartElement(element);
            xml.WriteAttributeString("name", (string)definition.DisplayName);
            string condition = definition.Condition == null ? null : (string)definition.Condition.Expression;
            if (!string.IsNullOrEmpty(condition)) xml.WriteAttributeString("condition", condition);
            string naming = definition.IndexingType == null || definition.IndexingType.Naming == null ? null : definition.IndexingType.Naming.ToString();
            if (!string.IsNullOrEmpty(naming)) xml.WriteAttributeString("naming", naming);
        }

        /// <summary>The fields and, unless isLimited (the form whose footprint leaves samples out), the sample images.</summary>
        public static void WriteContent(dynamic definition, XmlWriter xml, bool isLimited)
        {
            ((FieldDescriptorCollection)definition.IndexingType.Fields).Write(xml);
            if (!isLimited) ((ImageDefinitionCollection)definition.Images).Write(xml);
        }
    }
}

namespace IPSxServiceApi
{
    public partial class BatchDefinition
    {
        public BatchDefinition() : this(null, null) { }
        public BatchDefinition(XmlReader xml, IHierarchicalData parent)
        {
            IndexingType = new IndexingType();
            Images = new ImageDefinitionCollection(this);
            IsDefault = false;
            if (xml != null) Read(xml);
            Parent = parent;
        }

        /// <summary>The fields of the type: those of its indexing type.</summary>
        public dynamic Fields { get { return IndexingType == null ? null : IndexingType.Fields; } set { IndexingType.Fields = value; } }

        public void Read(XmlReader xml)
        {
            IsDefault = xml.GetBool("default");
            DefinitionXml.Read(this, xml);
        }

        public void Write(XmlWriter xml, bool isLimited = false)
        {
            DefinitionXml.WriteStart(this, xml, "BatchDefinition");
            if (IsDefault == true) xml.WriteAttributeString("default", bool.TrueString);
            DefinitionXml.WriteContent(this, xml, isLimited);
            xml.WriteEndElement();
        }

        public void Upgrade(string sampleDir) { ((ImageDefinitionCollection)Images).Upgrade(sampleDir); }

        /// <summary>Samples are kept relative to the project folder: nothing to change when it moves.</summary>
        public void OnProjectPathChanged(string oldPath, string newPath) { }
    }

    public partial class BatchDefinitionCollection
    {
        /// <summary>Reads the BatchDefinitions element the reader is on (BatchDefinition, BatchType or Batch children; one only
        /// when batches are not shown) and moves past it; the first type is the default where none is.</summary>
        public void Read(XmlReader xml)
        {
            Clear();
            XmlReading.ForEachChild(xml, b =>
            {
                if (b.Is("BatchDefinition", "BatchType", "Batch") && (SystemVariables.ShowBatches || Count < 1))
                    new BatchDefinition(b, this);
            });
            xml.Read();
            if (Count > 0 && !this.Any(b => b.IsDefault == true)) this[0].IsDefault = true;
        }

        public void Write(XmlWriter xml, bool isLimited = false)
        {
            xml.WriteStartElement("BatchDefinitions");
            foreach (var batch in this) batch.Write(xml, isLimited);
            xml.WriteEndElement();
        }
    }
}
