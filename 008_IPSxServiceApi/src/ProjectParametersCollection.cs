// The missing part of IPSxServiceApi: the project's parameters (named switches and values that tune the program for the
// project), as the project definition stores them: <Parameters><Parameter name=".." value=".." default="True"><Choice>..</Choice></Parameter></Parameters>.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using IPSxCore;
using IPSxCore.Extensions;

namespace IPSxServiceApi
{
    public partial class ProjectParametersCollection
    {
        /// <summary>The parameter of that name (case-insensitive), null if there is none.</summary>
        public ProjectParameter GetParameter(string name)
        {
            return this.FirstOrDefault(p => string.Equals(p.DisplayName, name, StringComparison.InvariantCultureIgnoreCase));
        }

        public bool FindParameter(string name) { return GetParameter(name) != null; }

        /// <summary>True when the parameter is there and holds that value (case-insensitive, e.g. "Yes").</summary>
        public bool FindParameter(string name, string value)
        {
            var p = GetParameter(name);
            return p != null && string.Equals(p.Value as string, value, StringComparison.InvariantCultureIgnoreCase);
        }

        public bool ContainsParameter(string name) { return FindParameter(name); }

        /// <summary>Adds a parameter with its value and, where it has a fixed set, the values it may take.</summary>
        public ProjectParameter AddParameter(string name, string value, string[] choices, bool isDefault)
        {
            return new ProjectParameter(name, value, choices == null ? null : choices.ToList(), isDefault, this);
        }

        public void RemoveParameter(string name)
        {
            var p = GetParameter(name);
            if (p != null) Remove(p);
        }

        /// <summary>Sets the value of a parameter, adding it where it is missing.</summary>
        public void SetParameter(string name, string value)
        {
            var p = GetParameter(name);
            if (p == null) AddParameter(name, value, null, false);
            else p.Value = value;
        }

        /// <summary>Reads the Parameters element the reader is on and moves past it.</summary>
        public void Read(XmlReader xml)
        {
            Clear();
            XmlReading.ForEachChild(xml, p =>
            {
                if (!p.Is("Parameter")) return;
                string name = p.GetAttribute("name"), value = p.GetAttribute("value");
                bool isDefault = p.GetBool("default");
                var choices = new List<string>();
                XmlReading.ForEachChild(p, c => { if (c.Is("Choice")) choices.Add(c.ReadElementContentAsString()); });
                if (!string.IsNullOrEmpty(name)) AddParameter(name, value, choices.Count > 0 ? choices.ToArray() : null, isDefault);
            });
            xml.Read();
        }

        public void Write(XmlWriter xml)
        {
            xml.WriteStartElement("Parameters");
            foreach (var p in this)
            {
                xml.WriteStartElement("Parameter");
                xml.WriteAttributeString("name", p.DisplayName);
                if (p.Value != null) xml.WriteAttributeString("value", (string)p.Value);
                if (p.IsDefault) xml.WriteAttributeString("default", bool.TrueString);
                if (p.ParameterList != null) foreach (var c in p.ParameterList) xml.WriteElementString("Choice", c);
                xml.WriteEndElement();
            }
            xml.WriteEndElement();
        }
    }

    public partial class ScriptTypeCollection
    {
        /// <summary>Reads the ScriptTypes element the reader is on (ScriptType children with the path of their script) and moves past it.</summary>
        public void Read(XmlReader xml)
        {
            Clear();
            XmlReading.ForEachChild(xml, s =>
            {
                if (!s.Is("ScriptType")) return;
                var script = new ScriptType { Path = s.GetAttribute("path") };
                script.DisplayName = System.IO.Path.GetFileName((string)script.Path);
                Add(script);
            });
            xml.Read();
        }

        public void Write(XmlWriter xml)
        {
            xml.WriteStartElement("ScriptTypes");
            foreach (var s in this)
            {
                xml.WriteStartElement("ScriptType");
                xml.WriteAttributeString("path", (string)s.Path);
                xml.WriteEndElement();
            }
            xml.WriteEndElement();
        }
    }

    public partial class DataSourceTypeCollection
    {
        /// <summary>Reads the DataSourceTypes element the reader is on (each names its data-source plug-in, whose factory makes
        /// its settings) and moves past it.</summary>
        public void Read(XmlReader xml)
        {
            Clear();
            XmlReading.ForEachChild(xml, d =>
            {
                if (!d.Is("DataSourceType")) return;
                var type = new DataSourceType { DisplayName = d.GetAttribute("name") };
                var factory = PluginManager.GetFactory(d.GetAttribute("plugin"));
                if (factory != null) { type.Settings = factory.CreateSettings(); if (type.Settings != null) type.Settings.Factory = factory; }
                Add(type);
            });
            xml.Read();
        }

        public void Write(XmlWriter xml)
        {
            xml.WriteStartElement("DataSourceTypes");
            foreach (var d in this)
            {
                xml.WriteStartElement("DataSourceType");
                xml.WriteAttributeString("name", d.DisplayName);
                if (d.Settings != null && d.Settings.Factory != null) xml.WriteAttributeString("plugin", d.Settings.Factory.Name);
                xml.WriteEndElement();
            }
            xml.WriteEndElement();
        }
    }
}
