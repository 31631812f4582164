// The missing part of the partial class Project (state and the members its other parts and callers use), written from its callers.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Text;
using System.Xml;
using IPSxCore;
using IPSxCore.Extensions;

namespace IPSxServiceApi
{
    public partial class Project
    {
        private static Project _current;

        /// <summary>The project loaded (Load sets it, UnloadCurrent clears it); its folder is the current project folder.</summary>
        public static Project Current
        {
            get { return _current; }
            set { _current = value; SystemVariables.ProjectDirectory = value == null ? "" : value.Path ?? ""; }
        }

        public Project() { Clear(); }

        /// <summary>A project read from the definition file source (project.ipsx); with no file, an empty project.</summary>
        public Project(object source, bool isReadingReferences) : this()
        {
            var path = source as string;
            if (path != null)
            {
                FilePath = path;
                Load(isReadingReferences);
            }
        }

        public Guid Guid { get; set; } = Guid.NewGuid();
        public int Version { get; set; } = 7;
        public Culture Culture { get { return _culture; } set { _culture = value; } }
        public short SpeedometerLocation { get; set; }
        public short SpeedometerSize { get; set; }
        public bool ShowSpeedometer { get; set; }
        public bool ShowDetails { get; set; }
        public bool AutoLearning { get; set; }
        public bool EnableStamp { get; set; }
        public bool IsResetDocumentCounterOnNewBatch { get; set; }
        public bool IsStartScanAtCreationEnabled { get; set; }
        public bool DeleteBatchOnExport { get { return _deleteBatchOnExport; } set { _deleteBatchOnExport = value; } }
        public OutputFormat OutputFormat { get; set; }
        public OutputDestination OutputDestination { get; set; }
        public ImageDefinitionCollection Images { get; set; }
        public ImageOperations ImageOperations { get; set; }
        public List<CsEventHandler> EventHandlers { get; set; }
        public Dictionary<string, string> Options { get; set; }
        public Dictionary<string, int> batchCounters { get; set; }
        public Dictionary<string, int> documentCounters { get; set; }
        public ObservableCollection<OutputFormat> OutputFormats { get; set; }
        public ObservableCollection<OutputDestination> OutputDestinations { get; set; }
        public HierarchicalDataCollection<InputType> InputTypes { get; set; } = new HierarchicalDataCollection<InputType>();
        public InputType InputType { get { return _inputType; } set { _inputType = value; } }
        public BatchDefinitionCollection Batches { get; set; }
        public DocumentDefinitionCollection Documents { get; set; }
        public PageDefinitionCollection Pages { get; set; }
        public SettingsCollection Operations { get; set; }
        public ProjectParametersCollection Parameters { get; set; }
        public OutputTypeCollection OutputTypes { get; set; }
        public dynamic ScriptTypes { get; set; }
        public dynamic DataSourceTypes { get; set; }
        public ActivityCollection Activities { get; set; }
        public ProjectProperties Properties { get { return new ProjectProperties(this); } }
        public string CreationUser { get; set; }
        public string ModificationUser { get; set; }
        public DateTime CreationDateTime { get; set; }
        public DateTime ModificationDateTime { get; set; }
        public string Description { get; set; }
        public bool Invoice { get; set; }
        public bool WizardBased { get; set; }
        public int JalnevoApplicationID { get; set; }
        public string IconString { get { return _icon; } set { _icon = value; } }
        public int StatsBatchsCounter { get; set; }
        public int StatsDocumentsCounter { get; set; }
        /// <summary>Set by Read when the file was of an older version or lost images, so that Load writes it back.</summary>
        public bool Upgrade { get; set; }
        /// <summary>The file of the project's cache (its folder is renamed with the project).</summary>
        public string Cache { get; set; }
        public dynamic Context { get; set; }
        /// <summary>The project's custom variables (Variable elements): name and value.</summary>
        public Dictionary<string, string> CustomVariables { get; } = new Dictionary<string, string>();
        /// <summary>The collections of items in flow that unloading the project empties.</summary>
        private readonly List<System.Collections.IList> flows = new List<System.Collections.IList>();

        private string filePath;
        private string _path;
        private Guid _guid;
        private string _icon;
        private Culture _culture;
        private string _footprint;
        private string _limitedFootprint;
        private bool _deleteBatchOnExport;
        private InputType _inputType;

        /// <summary>Empties the definition: every collection anew, as a project without content (Load and LoadFrom read into it).</summary>
        public void Clear()
        {
            Children.Clear();
            Options = new Dictionary<string, string>();
            batchCounters = new Dictionary<string, int>();
            documentCounters = new Dictionary<string, int>();
            OutputFormats = new ObservableCollection<OutputFormat>();
            OutputDestinations = new ObservableCollection<OutputDestination>();
            InputTypes = new HierarchicalDataCollection<InputType>();
            Images = new ImageDefinitionCollection(this);
            ImageOperations = new ImageOperations();
            Operations = new SettingsCollection { Parent = this };
            Parameters = new ProjectParametersCollection(this);
            Pages = new PageDefinitionCollection { Parent = this };
            Documents = new DocumentDefinitionCollection(this);
            Batches = new BatchDefinitionCollection { Parent = this };
            OutputTypes = new OutputTypeCollection { Parent = this };
            ScriptTypes = new ScriptTypeCollection { Parent = this };
            DataSourceTypes = new DataSourceTypeCollection { Parent = this };
            Activities = new ActivityCollection(this);
            foreach (var child in new object[] { Pages, Documents, Batches, Operations, OutputTypes, ScriptTypes, DataSourceTypes, Parameters })
                Children.Add(child);
            CustomVariables.Clear();
            EventHandlers = new List<CsEventHandler>();
        }

        /// <summary>Writes the definition to project.ipsx: to path, else to the repository's project folder of projectId, else
        /// to the file it was read from.</summary>
        public void Save(string path = null, string projectId = null, bool isReadingReferences = true)
        {
            if (path == null && projectId != null) path = System.IO.Path.Combine(ProjectManager.LocalRepositoryPath, "Projects", projectId, "project.ipsx");
            if (path == null) path = FilePath;
            ModificationDateTime = DateTime.UtcNow;   // "modifiedon": the date ExportToService gives the managed project, by which LoadProject knows the cached copy
            FileIO.PrepareWrite(path);
            using (var xml = XmlWriter.Create(path, IPSxCore.Extensions.Xml.Settings)) Write(xml);
            if (!string.Equals(path, FilePath)) FilePath = path;
        }

        /// <summary>The definition as XML text; isLimited as in Write(XmlWriter, …, isLimited).</summary>
        public string Write(bool isLimited)
        {
            var sb = new StringBuilder();
            using (var xml = XmlWriter.Create(sb, new XmlWriterSettings { Indent = true, OmitXmlDeclaration = true }))
                Write(xml, null, null, isLimited);
            return sb.ToString();
        }

        public string GetParameter(string name)
        {
            var p = Parameters == null ? null : Parameters.GetParameter(name);
            return p == null ? null : p.Value as string;
        }

        private Culture FindByCode(string code) { return Culture.FindByCode(code); }

        /// <summary>The culture of the project becomes the one field values are shown and parsed in.</summary>
        private void SetCultureAsGlobal() { if (_culture != null) Culture.Current = _culture; }

        /// <summary>Tells the views that every property of the project may have changed.</summary>
        private void Refresh() { OnPropertyChanged(string.Empty); }

        /// <summary>After the types or their fields changed: each type's indexing type takes its name, and the lists of batch
        /// and document types are made anew.</summary>
        public void Refactor()
        {
            foreach (var definition in Pages.Cast<IndexingDefinition>().Concat(Documents).Concat(Batches))
            {
                dynamic d = definition;
                if (d.IndexingType != null) { d.IndexingType.Name = definition.DisplayName; d.IndexingType.DisplayName = definition.DisplayName; }
            }
            SetIndexingTypes();
        }

        /// <summary>A type renamed from previousName to name: the conditions and naming expressions of the types and output types that name it (Counters[previousName]) name it anew.</summary>
        public void Refactor(string previousName, string name)
        {
            var expressions = Pages.Cast<IndexingDefinition>().Concat(Documents).Concat(Batches).SelectMany(d => new object[] { d.Condition, d.IndexingType?.Naming })
                .Concat(OutputTypes.Cast<OutputType>().SelectMany(o => new object[] { o.Condition, o.Filename }));
            foreach (var e in expressions.OfType<IPSxCore.Expression.ExpressionBase>())
                if (e.Expression is string text) e.Expression = text.Replace("[" + previousName + "]", "[" + name + "]");
            Refactor();
        }

        /// <summary>True when a page type is identified by its fingerprint.</summary>
        private bool FingerprintIsEnabled(PageDefinitionCollection pages)
        {
            return pages != null && pages.Any(p => p.IsFingerprintEnabled());
        }

        private void readCustomVariable(XmlReader xml)
        {
            string name = xml.GetAttribute("name");
            string value = xml.GetAttribute("value");
            xml.Skip();
            if (!string.IsNullOrEmpty(name)) CustomVariables[name] = value;
        }

        private void writeCustomVariables(XmlWriter xml)
        {
            foreach (var v in CustomVariables)
            {
                xml.WriteStartElement("Variable");
                xml.WriteAttributeString("name", v.Key);
                if (v.Value != null) xml.WriteAttributeString("value", v.Value);
                xml.WriteEndElement();
            }
        }

        /// <summary>The counters file of the project folder (kept out of published and downloaded projects): the batch and
        /// document counters, and those of each batch and document type.</summary>
        private string CountersPath { get { return System.IO.Path.Combine(Path ?? "", "counters"); } }

        /// <summary>Reads the counters file; without one every counter is 0.</summary>
        private void ReadSettingsCounter()
        {
            BatchCounterValue = 0;
            DocumentCounterValue = 0;
            batchCounters = new Dictionary<string, int>();
            documentCounters = new Dictionary<string, int>();
            if (!File.Exists(CountersPath)) return;
            try
            {
                using (var xml = XmlReader.Create(CountersPath))
                {
                    xml.MoveToContent();
                    int value;
                    if (int.TryParse(xml.GetAttribute("batch"), out value)) BatchCounterValue = value;
                    if (int.TryParse(xml.GetAttribute("document"), out value)) DocumentCounterValue = value;
                    XmlReading.ForEachChild(xml, c =>
                    {
                        int v;
                        var counters = c.Is("Batch") ? batchCounters : c.Is("Document") ? documentCounters : null;
                        if (counters != null && c.GetAttribute("name") != null && int.TryParse(c.GetAttribute("value"), out v)) counters[c.GetAttribute("name")] = v;
                    });
                }
            }
            catch (XmlException ex) { Log.TraceException(ex, "counters " + CountersPath); }
        }

        /// <summary>Writes the counters file of the project folder.</summary>
        public void WriteCounters()
        {
            FileIO.PrepareWrite(CountersPath);
            using (var xml = XmlWriter.Create(CountersPath, IPSxCore.Extensions.Xml.Settings))
            {
                xml.WriteStartElement("Counters");
                xml.WriteAttributeString("batch", Convert.ToString(BatchCounterValue ?? 0));
                xml.WriteAttributeString("document", Convert.ToString(DocumentCounterValue ?? 0));
                foreach (var c in batchCounters) { xml.WriteStartElement("Batch"); xml.WriteAttributeString("name", c.Key); xml.WriteAttributeString("value", c.Value.ToString()); xml.WriteEndElement(); }
                foreach (var c in documentCounters) { xml.WriteStartElement("Document"); xml.WriteAttributeString("name", c.Key); xml.WriteAttributeString("value", c.Value.ToString()); xml.WriteEndElement(); }
                xml.WriteEndElement();
            }
        }

        /// <summary>Sets the counter of a batch type (ItemType.Batch) or document type.</summary>
        public void SetCounter(int itemType, string name, int value)
        {
            (itemType == ItemType.Batch ? batchCounters : documentCounters)[name] = value;
        }
    }

    /// <summary>The project's name, description and file as the designer's panels edit them.</summary>
    public class ProjectProperties
    {
        private readonly Project _project;
        public ProjectProperties(Project project) { _project = project; }
        public string Name { get { return _project.DisplayName; } set { _project.DisplayName = value; } }
        public string Description { get { return _project.Description; } set { _project.Description = value; } }
        public string Path { get { return _project.FilePath; } set { _project.FilePath = value; } }
    }
}
