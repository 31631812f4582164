// Stands in for the product's missing core IPSxCore: the sample images of a project or a type, kept as file names below
// the project's Samples folder and stored in the definition as <Images current=".."><Image name=".."/></Images>; the image
// operations, stored as <Operations><Operation plugin=".." type=".." enabled=".."><Option/><Zones/>...</Operation></Operations>.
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

    public partial class Settings
    {
        /// <summary>Writes what the plug-in's settings hold beyond options and zones (e.g. a stack's operations) as children of
        /// their Operation element; ReadContent gets each such child back.</summary>
        public virtual void WriteContent(XmlWriter xml) { }
        public virtual void ReadContent(XmlReader xml) { }
        /// <summary>The Operation element of settings whose type is not to be had here, written back as it was read.</summary>
        internal System.Xml.Linq.XElement Unresolved { get; set; }
    }

    public partial class SettingsCollection
    {
        /// <summary>Reads the Operations element the reader is on: each Operation names its plug-in (settings as the plug-in's
        /// factory makes them, else of the settings' own type, which a plug-in without a factory here still has) and whether
        /// it is on. An operation of neither is left out.</summary>
        public void Read(XmlReader xml)
        {
            Clear();
            IsEnabled = !bool.FalseString.Equals(xml.GetAttribute("enabled"), StringComparison.OrdinalIgnoreCase);
            XmlReading.ForEachChild(xml, o =>
            {
                var settings = o.Is("Operation") ? ReadOperation(o) : null;
                if (settings != null) Add(settings);
            });
            xml.Read();
        }

        /// <summary>Writes the Operations element (isLimited: the same, operations have no samples).</summary>
        public void Write(XmlWriter xml, bool isLimited = false)
        {
            xml.WriteStartElement("Operations");
            if (Equals(IsEnabled, false)) xml.WriteAttributeString("enabled", bool.FalseString);
            foreach (var settings in this) WriteOperation(xml, settings);
            xml.WriteEndElement();
        }

        /// <summary>An operation from the Operation element the reader is on: its settings with their name, switch, condition,
        /// options (Option children), zones (a Zones child) and what the settings read themselves; one of a type not to be had here
        /// (its plug-in's assembly not loaded) as plain settings that keep its element; null for an unknown one.</summary>
        public static Settings ReadOperation(XmlReader o)
        {
            string plugin = o.GetAttribute("plugin");
            var factory = PluginManager.GetFactory(plugin);
            var settings = factory == null ? null : factory.CreateSettings();
            var type = settings != null || o.GetAttribute("type") == null ? null : System.Type.GetType(o.GetAttribute("type"), false);
            if (type != null && typeof(Settings).IsAssignableFrom(type)) settings = (Settings)Activator.CreateInstance(type);
            var unresolved = settings == null && o.GetAttribute("type") != null ? System.Xml.Linq.XElement.Load(o) : null;
            if (unresolved != null) { o = unresolved.CreateReader(); o.MoveToContent(); }
            if (settings == null && (plugin != null || unresolved != null)) settings = new Settings { Unresolved = unresolved };
            if (settings == null) return null;
            settings.Factory = factory;
            if (factory == null) settings.Name = plugin;
            settings.DisplayName = o.GetAttribute("displayName") ?? settings.DisplayName;
            settings.IsEnabled = !bool.FalseString.Equals(o.GetAttribute("enabled"), StringComparison.OrdinalIgnoreCase);
            if (o.GetAttribute("condition") != null) settings.Condition = new Expression.BooleanExpression { Expression = o.GetAttribute("condition") };
            XmlReading.ForEachChild(o, c =>
            {
                if (c.Is("Option")) settings.SetOption(c.GetAttribute("name"), c.GetAttribute("value"));
                else if (c.Is("Zones"))
                {
                    settings.Zones = new ZoneCollection();
                    XmlReading.ForEachChild(c, z =>
                    {
                        if (!z.Is("Zone")) return;
                        var rect = new IDRSNET.CIDRSRect(int.Parse(z.GetAttribute("left")), int.Parse(z.GetAttribute("top")), int.Parse(z.GetAttribute("right")), int.Parse(z.GetAttribute("bottom")));
                        var zone = new Zone(z.GetAttribute("name"), byte.Parse(z.GetAttribute("type")), rect, 0, settings.Zones) { IsAnywhere = z.GetBool("anywhere") };
                        if (z.GetAttribute("condition") != null) zone.Condition = new Expression.BooleanExpression { Expression = z.GetAttribute("condition") };
                    });
                }
                else settings.ReadContent(c);
            });
            return settings;
        }

        /// <summary>Writes the settings as an Operation element (see ReadOperation), kept ones unchanged; settings that name no
        /// plug-in and are of no type of their own are left out.</summary>
        public static void WriteOperation(XmlWriter xml, Settings settings)
        {
            if (settings.Unresolved != null) { settings.Unresolved.WriteTo(xml); return; }
            string plugin = settings.Factory != null ? settings.Factory.Name : settings.Name;
            if (plugin == null && settings.GetType() == typeof(Settings)) return;
            xml.WriteStartElement("Operation");
            if (plugin != null) xml.WriteAttributeString("plugin", plugin);
            if (settings.GetType() != typeof(Settings)) xml.WriteAttributeString("type", settings.GetType().FullName + ", " + settings.GetType().Assembly.GetName().Name);
            xml.WriteAttributeString("enabled", (!Equals(settings.IsEnabled, false)).ToString());
            if (settings.DisplayName != null) xml.WriteAttributeString("displayName", settings.DisplayName);
            if (settings.Condition != null && !string.IsNullOrEmpty(settings.Condition.ToString())) xml.WriteAttributeString("condition", settings.Condition.ToString());
            foreach (var option in settings.Options)
            {
                xml.WriteStartElement("Option");
                xml.WriteAttributeString("name", option.Key);
                xml.WriteAttributeString("value", Convert.ToString(option.Value, System.Globalization.CultureInfo.InvariantCulture));
                xml.WriteEndElement();
            }
            if (settings.Zones != null)
            {
                xml.WriteStartElement("Zones");
                foreach (var zone in settings.Zones)
                {
                    xml.WriteStartElement("Zone");
                    xml.WriteAttributeString("name", zone.DisplayName);
                    xml.WriteAttributeString("type", zone.Type.ToString());
                    var rect = zone.BoundingRect ?? new IDRSNET.CIDRSRect();
                    xml.WriteAttributeString("left", rect.Left.ToString());
                    xml.WriteAttributeString("top", rect.Top.ToString());
                    xml.WriteAttributeString("right", rect.Right.ToString());
                    xml.WriteAttributeString("bottom", rect.Bottom.ToString());
                    if (zone.IsAnywhere) xml.WriteAttributeString("anywhere", bool.TrueString);
                    if (zone.Condition != null && !string.IsNullOrEmpty(zone.Condition.ToString())) xml.WriteAttributeString("condition", zone.Condition.ToString());
                    xml.WriteEndElement();
                }
                xml.WriteEndElement();
            }
            settings.WriteContent(xml);
            xml.WriteEndElement();
        }

        /// <summary>The operations' settings hold no paths of the project folder here: nothing moves with it.</summary>
        public void OnProjectPathChanged(string oldPath, string newPath) { }
    }
}
