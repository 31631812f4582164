// Stands in for the product's missing core IPSxCore: the sample images of a project or a type, kept as file names below
// the project's Samples folder and stored in the definition as <Images current=".."><Image name=".."/></Images>.
using System;
using System.IO;
using System.Linq;
using System.Xml;
using IPSxCore.Extensions;

namespace IPSxCore
{
    public partial class ImageDefinition
    {
        /// <summary>A sample image by its file (the name is what is kept), added to the collection given.</summary>
        public ImageDefinition(string file, ImageDefinitionCollection parent)
        {
            DisplayName = Path.GetFileName(file);
            ImageName = DisplayName;
            Parent = parent;
        }
    }

    public partial class ImageDefinitionCollection
    {
        public ImageDefinitionCollection() { }
        public ImageDefinitionCollection(IHierarchicalData parent) { Parent = parent; }

        /// <summary>Reads the Images element the reader is on and moves past it.</summary>
        public void Read(XmlReader xml)
        {
            Clear();
            string current = xml.GetAttribute("current");
            XmlReading.ForEachChild(xml, i => { if (i.Is("Image")) new ImageDefinition(i.GetAttribute("name"), this); });
            CurrentImage = this.FirstOrDefault(i => i.DisplayName == current);
            xml.Read();
        }

        public void Write(XmlWriter xml)
        {
            xml.WriteStartElement("Images");
            if (CurrentImage != null) xml.WriteAttributeString("current", (string)CurrentImage.DisplayName);
            foreach (var image in this)
            {
                xml.WriteStartElement("Image");
                xml.WriteAttributeString("name", image.DisplayName);
                xml.WriteEndElement();
            }
            xml.WriteEndElement();
        }

        /// <summary>Older projects kept their samples beside project.ipsx: they move into the Samples folder.</summary>
        public void Upgrade(string sampleDir)
        {
            string projectDir = Path.GetDirectoryName(sampleDir.TrimEnd('/', '\\'));
            foreach (var image in this)
            {
                string old = Path.Combine(projectDir, image.DisplayName ?? "");
                string target = Path.Combine(sampleDir, image.DisplayName ?? "");
                if (File.Exists(old) && !File.Exists(target)) FileIO.TryMove(old, target);
            }
        }

        /// <summary>Drops the images whose file is not in the Samples folder; true when one was dropped.</summary>
        public bool Cleanup(string sampleDir)
        {
            var missing = this.Where(i => string.IsNullOrEmpty(i.DisplayName) || !File.Exists(Path.Combine(sampleDir, i.DisplayName))).ToList();
            foreach (var image in missing) Remove(image);
            if (CurrentImage != null && !Contains(CurrentImage)) CurrentImage = null;
            return missing.Count > 0;
        }
    }

    public partial class SettingsCollection
    {
        /// <summary>Reads the Operations element the reader is on: each Operation names its plug-in (settings as the plug-in's
        /// factory makes them) and whether it is on. An operation whose plug-in is not installed is left out.</summary>
        public void Read(XmlReader xml)
        {
            Clear();
            IsEnabled = !bool.FalseString.Equals(xml.GetAttribute("enabled"), StringComparison.OrdinalIgnoreCase);
            XmlReading.ForEachChild(xml, o =>
            {
                if (!o.Is("Operation")) return;
                var factory = PluginManager.GetFactory(o.GetAttribute("plugin"));
                var settings = factory == null ? null : factory.CreateSettings();
                if (settings == null) return;
                settings.Factory = factory;
                settings.IsEnabled = !bool.FalseString.Equals(o.GetAttribute("enabled"), StringComparison.OrdinalIgnoreCase);
                Add(settings);
            });
            xml.Read();
        }

        /// <summary>Writes the Operations element (isLimited: the same, operations have no samples).</summary>
        public void Write(XmlWriter xml, bool isLimited = false)
        {
            xml.WriteStartElement("Operations");
            if (Equals(IsEnabled, false)) xml.WriteAttributeString("enabled", bool.FalseString);
            foreach (var settings in this)
            {
                if (settings.Factory == null) continue;
                xml.WriteStartElement("Operation");
                xml.WriteAttributeString("plugin", settings.Factory.Name);
                xml.WriteAttributeString("enabled", (!Equals(settings.IsEnabled, false)).ToString());
                xml.WriteEndElement();
            }
            xml.WriteEndElement();
        }

        /// <summary>The operations' settings hold no paths of the project folder here: nothing moves with it.</summary>
        public void OnProjectPathChanged(string oldPath, string newPath) { }
    }
}
