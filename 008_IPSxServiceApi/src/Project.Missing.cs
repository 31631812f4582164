// The missing part of the partial class Project (state and the members its other parts and callers use), written from its callers.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.IO;
using System.Text;
using System.Xml;
using IPSxCore;

namespace IPSxServiceApi
{
    public partial class Project
    {
        private static Project _currentProject;
        public static Project Current { get { return _currentProject; } set { _currentProject = value; } }

        public Project() { }

        /// <summary>Reads the project definition from a file, or takes a ready project's definition.</summary>
        public Project(object source, bool isReadingReferences)
        {
            var path = source as string;
            if (path != null)
            {
                filePath = path;
                FilePath = path;
                Load(isReadingReferences);
            }
        }

        public Guid Guid { get; set; }
        public int Version { get; set; } = 7;
        public Culture Culture { get; set; }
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
        public ObservableCollection<InputType> InputTypes { get; set; } = new ObservableCollection<InputType>();
        public BatchDefinitionCollection Batches { get; set; }
        public DocumentDefinitionCollection Documents { get; set; }
        public PageDefinitionCollection Pages { get; set; }
        public string CreationUser { get; set; }
        public string ModificationUser { get; set; }
        public DateTime CreationDateTime { get; set; }
        public DateTime ModificationDateTime { get; set; }
        public string Description { get; set; }
        public bool Invoice { get; set; }
        public bool WizardBased { get; set; }
        public int JalnevoApplicationID { get; set; }
        public string IconString { get { return _icon; } set { _icon = value; } }

        private string filePath;
        private string _path;
        private Guid _guid;
        private string _icon;
        private Culture _culture;
        private string _footprint;
        private string _limitedFootprint;
        private bool _deleteBatchOnExport;
        private InputType _inputType;
        private static Project _current;

        /// <summary>Writes the definition to project.ipsx: to path, else to the repository's project folder of projectId, else
        /// to the file it was read from.</summary>
        public void Save(string path = null, string projectId = null, bool isReadingReferences = true)
        {
            if (path == null && projectId != null) path = System.IO.Path.Combine(ProjectManager.LocalRepositoryPath, "Projects", projectId, "project.ipsx");
            if (path == null) path = FilePath;
            FileIO.PrepareWrite(path);
            using (var xml = XmlWriter.Create(path, IPSxCore.Extensions.Xml.Settings)) Write(xml);
            FilePath = path;
        }

        /// <summary>The definition as XML text; isLimited as in Write(XmlWriter, …, isLimited).</summary>
        public string Write(bool isLimited)
        {
            var sb = new StringBuilder();
            using (var xml = XmlWriter.Create(sb, new XmlWriterSettings { Indent = true, OmitXmlDeclaration = true }))
                Write(xml, null, null, isLimited);
            return sb.ToString();
        }
    }
}
