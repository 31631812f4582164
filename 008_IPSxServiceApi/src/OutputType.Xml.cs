// The missing part of IPSxServiceApi: the output types of the project definition (project.ipsx), written from their callers:
// <OutputTypes><OutputType name=".." format=".." filename=".." condition=".."><Destination .../></OutputType></OutputTypes>.
using System.Linq;
using System.Xml;
using IPSxCore;
using IPSxCore.Expression;
using IPSxCore.Extensions;

namespace IPSxServiceApi
{
    public partial class OutputType
    {
        /// <summary>The formats this output type writes (the one chosen is Format).</summary>
        public System.Collections.ObjectModel.ObservableCollection<OutputFormat> Formats { get; } = new System.Collections.ObjectModel.ObservableCollection<OutputFormat>();

        /// <summary>An output type read from the element the reader is on (the reader ends on its end tag), added to parent.</summary>
        public OutputType(XmlReader xml, IHierarchicalData parent)
        {
            DisplayName = xml.GetAttribute("name");
            Filename = new IPSxCore.Expression.StringExpression(xml.GetAttribute("filename"));
            string condition = xml.GetAttribute("condition");
            if (!string.IsNullOrEmpty(condition)) Condition = new BooleanExpression { Expression = condition };
            string format = xml.GetAttribute("format");
            if (!string.IsNullOrEmpty(format))
            {
                OutputFormat known = null;
                foreach (OutputFormat f in OutputFormat.AllFormats) if (f.Id == format) known = f;
                Format = known ?? new OutputFormat(format);
                Formats.Add(Format);
            }
            XmlReading.ForEachChild(xml, d => { if (d.Is("Destination")) Destinations.Add(new OutputDestination(d)); });
            Parent = parent;
        }

        public void Write(XmlWriter xml)
        {
            xml.WriteStartElement("OutputType");
            xml.WriteAttributeString("name", DisplayName);
            if (Format != null) xml.WriteAttributeString("format", (string)Format.Id);
            if (Filename?.Expression != null) xml.WriteAttributeString("filename", (string)Filename.Expression);
            string condition = Condition == null ? null : (string)Condition.Expression;
            if (!string.IsNullOrEmpty(condition)) xml.WriteAttributeString("condition", condition);
            foreach (var destination in Destinations) destination.Write(xml);
            xml.WriteEndElement();
        }
    }

    public partial class OutputTypeCollection
    {
        /// <summary>Reads the OutputTypes element the reader is on and moves past it.</summary>
        public void Read(XmlReader xml)
        {
            Clear();
            XmlReading.ForEachChild(xml, o => { if (o.Is("OutputType")) new OutputType(o, this); });
            xml.Read();
        }

        public void Write(XmlWriter xml)
        {
            xml.WriteStartElement("OutputTypes");
            foreach (var outputType in this) outputType.Write(xml);
            xml.WriteEndElement();
        }
    }
}
