// The missing part of IPSxServiceApi: a document type of the project definition (project.ipsx), written from its callers:
// <DocumentDefinition name=".." default="True" condition=".."><Fields/><Images/></DocumentDefinition>.
using System.Xml;
using IPSxCore;
using IPSxCore.Extensions;

namespace IPSxServiceApi
{
    public partial class DocumentDefinition
    {
        public DocumentDefinition() : this(null, null) { }
        public DocumentDefinition(IHierarchicalData parent) : this(null, parent) { }

        /// <summary>A document type read from the element the reader is on (the reader ends on its end tag), added to parent.</summary>
        public DocumentDefinition(XmlReader xml, IHierarchicalData parent)
        {
            IndexingType = new IndexingType();
            Images = new ImageDefinitionCollection(this);
            IsDefault = false;
            if (xml != null)
            {
                IsDefault = xml.GetBool("default");
                DeleteFirstPage = xml.GetBool("deleteFirstPage");
                DefinitionXml.Read(this, xml);
            }
            Parent = parent;
        }

        /// <summary>The fields of the type: those of its indexing type.</summary>
        public FieldDescriptorCollection Fields { get { return IndexingType == null ? null : IndexingType.Fields; } set { IndexingType.Fields = value; } }

        public void Write(XmlWriter xml, bool isLimited = false)
        {
            DefinitionXml.WriteStart(this, xml, "DocumentDefinition");
            if (IsDefault == true) xml.WriteAttributeString("default", bool.TrueString);
            if (Equals(DeleteFirstPage, true)) xml.WriteAttributeString("deleteFirstPage", bool.TrueString);
            DefinitionXml.WriteContent(this, xml, isLimited);
            xml.WriteEndElement();
        }

        public void Upgrade(string sampleDir) { ((ImageDefinitionCollection)Images).Upgrade(sampleDir); }

        /// <summary>Samples are kept relative to the project folder: nothing to change when it moves.</summary>
        public void OnProjectPathChanged(string oldPath, string newPath) { }
    }
}
