// The plug-in settings members that the wizard of the project designer (026) calls, written from its calls (members hold values).
using System;
using IPSxCore;

namespace IPSxPlugin
{
    public partial class InputFileSettings
    {
        /// <summary>Whether the input asks the user for its files (a browse), which a capture run as a service cannot.</summary>
        public bool IsInteractive { get; set; }
        /// <summary>How the input splits a PDF into page images (its resolution).</summary>
        public PDFConverter PDFConverter { get; set; } = new PDFConverter();
    }
    public partial class OperationStackSettings
    {
        /// <summary>Adds a line removal of the vertical lines, the horizontal ones or both.</summary>
        public StackElement AddLineRemoval(bool vertical, bool horizontal)
        {
            var element = Stack.Add("LineRemoval", true);
            element.Settings.SetOption("Vertical", vertical.ToString());
            element.Settings.SetOption("Horizontal", horizontal.ToString());
            return element;
        }
        /// <summary>Adds a rotation by angle degrees (clockwise: 90, 180, 270).</summary>
        public StackElement AddRotation(int angle)
        {
            var element = Stack.Add("Rotate");
            element.Settings.SetOption("Angle", angle.ToString());
            return element;
        }
        /// <summary>The stack's operations are kept in the project as Operation children of its own.</summary>
        public override void WriteContent(System.Xml.XmlWriter xml) { foreach (var element in Stack.Elements) SettingsCollection.WriteOperation(xml, element.Settings); }
        public override void ReadContent(System.Xml.XmlReader xml)
        {
            var settings = xml.Name == "Operation" ? SettingsCollection.ReadOperation(xml) : null;
            if (settings != null) Stack.Elements.Add(new StackElement { Settings = settings });
        }
    }
}
namespace IPSxPlugin
{
    /// <summary>The elements of an operation stack, in their order.</summary>
    public partial class OperationStack
    {
        public System.Collections.Generic.List<StackElement> Elements { get; } = new System.Collections.Generic.List<StackElement>();
        /// <summary>Appends the operation of that name: the settings of its plug-in where one is loaded, else settings that name it.</summary>
        public StackElement Add(string name, bool isEnabled = true)
        {
            var factory = PluginManager.GetFactory(name);
            var settings = factory?.CreateSettings() ?? new Settings();
            settings.Factory = factory ?? settings.Factory;
            settings.Name = name;
            settings.IsEnabled = isEnabled;
            var element = new StackElement { Settings = settings };
            Elements.Add(element);
            return element;
        }
    }
}
namespace IPSxPlugin
{
    public partial class ExtractDataFactory
    {
        /// <summary>New settings of the extraction (ExtractData) with no zones yet.</summary>
        public static ExtractSettings MyCreateSettings()
        {
            return new ExtractSettings { Name = "ExtractData", Zones = new ZoneCollection(), Factory = PluginManager.GetFactory("ExtractData") };
        }
    }
}
