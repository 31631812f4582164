// The missing part of IPSxServiceApi: the input types of a project (where its images come from: watched folders, files,
// a scanner), as the project definition stores them: <InputType name=".." default="True" plugin=".."/>.
using System.Collections.Generic;
using System.Xml;
using IPSxCore;
using IPSxCore.Extensions;

namespace IPSxServiceApi
{
    public partial class InputType
    {
        public InputType(string name, bool isDefault = false) { Name = name; DisplayName = name; IsDefault = isDefault; }

        /// <summary>An input type read from the element the reader is on (the reader moves past it), added to inputTypes.</summary>
        public InputType(XmlReader xml, ICollection<InputType> inputTypes)
        {
            Name = xml.GetAttribute("name");
            DisplayName = xml.GetAttribute("displayName") ?? Name;
            IsDefault = xml.GetBool("default");
            Plugin = xml.GetAttribute("plugin");
            xml.Skip();
            if (inputTypes != null) inputTypes.Add(this);
        }

        /// <summary>The input types a project gets when its definition names none: watched folders (the default), files, scanner.</summary>
        public static List<InputType> GetDefaultInputTypes()
        {
            return new List<InputType> { new InputType("Folders", true), new InputType("InputFile"), new InputType("InputScan") };
        }

        public void Write(XmlWriter xml)
        {
            xml.WriteStartElement("InputType");
            xml.WriteAttributeString("name", Name);
            if (DisplayName != null && DisplayName != Name) xml.WriteAttributeString("displayName", DisplayName);
            if (IsDefault == true) xml.WriteAttributeString("default", bool.TrueString);
            if (NamesPlugin) xml.WriteAttributeString("plugin", (string)Plugin);
            xml.WriteEndElement();
        }
    }
}
