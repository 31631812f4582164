// Stands in for the product's missing core IPSxCore: the output formats and destinations a project definition names
// (<Format id=".."/>, <Destination id=".." name=".." displayName=".."/>), matched against those the program offers.
using System.Collections.ObjectModel;
using System.Xml;
using IPSxCore.Extensions;

namespace IPSxCore
{
    public partial class OutputFormat
    {
        public OutputFormat(string id) { Id = id; }
        /// <summary>Reads the Format element the reader is on and moves past it.</summary>
        public OutputFormat(XmlReader xml) { Id = xml.GetAttribute("id"); xml.Skip(); }
        /// <summary>The formats the program offers (the output plug-ins register theirs).</summary>
        public static dynamic AllFormats { get; set; } = new ObservableCollection<OutputFormat>();
        public dynamic Settings { get; set; }

        public void Write(XmlWriter xml)
        {
            xml.WriteStartElement("Format");
            xml.WriteAttributeString("id", (string)Id);
            xml.WriteEndElement();
        }

        /// <summary>Takes the settings of the program's format of the same id.</summary>
        public void Update(OutputFormat format) { Settings = format.Settings; }
    }
}

namespace IPSxServiceApi
{
    public partial class OutputDestination
    {
        /// <summary>A destination: the plug-in that delivers (name) and its target (display name), e.g. a connector and "FTP".</summary>
        public OutputDestination(string name, string displayName)
        {
            Name = name; DisplayName = displayName;
            var factory = IPSxCore.PluginManager.GetFactory(name);   // the settings of its plug-in, which the connector choice marks with its icon
            IPSxCore.Settings settings = factory == null ? null : factory.CreateSettings();
            if (settings != null) settings.Factory = factory;
            Settings = settings;
        }
        /// <summary>Reads the Destination element the reader is on and moves past it.</summary>
        public OutputDestination(XmlReader xml)
        {
            Id = xml.GetAttribute("id");
            Name = xml.GetAttribute("name");
            DisplayName = xml.GetAttribute("displayName");
            xml.Skip();
        }

        public void Write(XmlWriter xml)
        {
            xml.WriteStartElement("Destination");
            if (!string.IsNullOrEmpty((string)Id)) xml.WriteAttributeString("id", (string)Id);
            if (Name != null) xml.WriteAttributeString("name", (string)Name);
            if (DisplayName != null) xml.WriteAttributeString("displayName", (string)DisplayName);
            xml.WriteEndElement();
        }
    }
}
