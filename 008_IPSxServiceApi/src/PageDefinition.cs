// The missing part of IPSxServiceApi: the page types of the project definition (project.ipsx), written from their callers:
// <PageDefinitions><PageDefinition name=".." fingerprint="True"><Fields/><Images/><PageDefinitions/></PageDefinition></PageDefinitions>
// (a page type may hold page types of its own).
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using IPSxCore;
using IPSxCore.Extensions;

namespace IPSxServiceApi
{
    public partial class PageDefinition
    {
        /// <summary>A page type read from the element the reader is on (the reader ends on its end tag; none: an empty type), added to parent.</summary>
        public PageDefinition(XmlReader xml, IHierarchicalData parent)
        {
            IndexingType = new IndexingType();
            EnableFingerPrint = false;
            if (xml != null)
            {
                EnableFingerPrint = xml.GetBool("fingerprint");
                DefinitionXml.Read(this, xml, c =>
                {
                    if (!c.Is("PageDefinitions", "PageTypes", "Pages")) return;
                    var pages = new PageDefinitionCollection();
                    pages.Read(c);
                    if (pages.Count > 0) { Pages = pages; Children.Add(pages); }
                });
            }
            Parent = parent;
        }

        public void Write(XmlWriter xml, bool isLimited = false)
        {
            DefinitionXml.WriteStart(this, xml, "PageDefinition");
            if (Equals(EnableFingerPrint, true)) xml.WriteAttributeString("fingerprint", bool.TrueString);
            DefinitionXml.WriteContent(this, xml, isLimited);
            if (Pages != null) ((PageDefinitionCollection)Pages).Write(xml, isLimited);
            xml.WriteEndElement();
        }

        /// <summary>Adds the sample images of this page type and of the page types below it.</summary>
        public void GetImages(List<ImageDefinition> images)
        {
            if (Images != null) images.AddRange((IEnumerable<ImageDefinition>)Images);
            if (Pages != null) foreach (PageDefinition page in Pages) page.GetImages(images);
        }

        /// <summary>True when this page type or one below it is identified by its fingerprint.</summary>
        public bool IsFingerprintEnabled()
        {
            return Equals(EnableFingerPrint, true) || (Pages != null && ((PageDefinitionCollection)Pages).Any(p => p.IsFingerprintEnabled()));
        }

        /// <summary>Samples are kept relative to the project folder: nothing to change when it moves.</summary>
        public void OnProjectPathChanged(string oldPath, string newPath) { }
    }

    public partial class PageDefinitionCollection
    {
        /// <summary>Reads the page types element the reader is on (PageDefinition, PageType or Page children; one only when pages
        /// are not shown) and moves past it.</summary>
        public void Read(XmlReader xml)
        {
            Clear();
            XmlReading.ForEachChild(xml, p =>
            {
                if (p.Is("PageDefinition", "PageType", "Page") && (SystemVariables.ShowPages || Count < 1))
                    new PageDefinition(p, this);
            });
            xml.Read();
        }

        public void Write(XmlWriter xml, bool isLimited = false)
        {
            xml.WriteStartElement("PageDefinitions");
            foreach (var page in this) page.Write(xml, isLimited);
            xml.WriteEndElement();
        }
    }
}
