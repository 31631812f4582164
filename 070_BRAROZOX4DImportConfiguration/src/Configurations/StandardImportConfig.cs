/*
 * Configures an import channel that expects a fixed folder layout with separate data, job and
 * signal files, layering those names and extensions over the file-based base properties.
 * GetAllowedProperties builds the editor's visible list. SetPropertyValue raises a refresh
 * whenever a value that changes that list is written.
 */
using System.Collections.Generic;
using Zendelor.LibDGraph2.Interop;

namespace BRAROZO.X4D.Import.Configuration.Configurations
{
    [System.Runtime.InteropServices.Guid("fe6417f1-af04-5207-b5c3-56bc95a964ab")]
    public class StandardImportConfig : FileBasedConfig
    {
        public readonly Property SignalInBatchFolder = new Property("Import_Standard_SignalInBatchFolder", typeof(bool), true, null, null, false);

        public readonly Property DataFolder = new Property("Import_Standard_DataFolder", typeof(string), true, null, null, "Data");
        public readonly Property SignalFolder = new Property("Import_Standard_SignalFolder", typeof(string), true, null, null, "Signal");

        /// <summary>
        /// JobFileExtension and DataFileExtension share the default dat.
        /// </summary>
        public readonly Property JobFileName = new Property("Import_Standard_JobFileName", typeof(string), true, null, null, "para");
        public readonly Property JobFileExtension = new Property("Import_Standard_JobFileExtension", typeof(string), true, null, null, "dat");

        public readonly Property DataFileExtension = new Property("Import_Standard_DataFileExtension", typeof(string), true, null, null, "dat");

        public readonly Property ReformatImages = new Property("Import_Standard_ReformatImages", typeof(bool), true, null, null, false);

        public readonly Property ReportMissingSignals = new Property("Import_Standard_ReportMissingSignals", typeof(bool), true, null, null, false);

        public StandardImportConfig(string NodeId) : this(NodeId, null) { }
        public StandardImportConfig() : this(null, null) { }

        public StandardImportConfig(string NodeId, object InitializationParameter)
            : base(NodeId, InitializationParameter)
        {

        }

        /// <summary>
        /// A Flags value combining both scopes, so this channel may be set up either globally or
        /// per application.
        /// </summary>
        public static ChannelScope ChannelScope { get { return ChannelScope.Global | ChannelScope.PerApplication; } }

        public override ICollection<Property> GetAllowedProperties(bool DetailedView)
        {
            PrepareProcessInfo();

            List<Property> l = new List<Property>();
          
            l.Add(Enabled);
            l.Add(AutoRun);
            l.Add(MapId);
            l.Add(ImportPath);

          
            // The compact view ends here with the four basic properties; everything after this is
            // detailed-only.
            if (!DetailedView)
                return l;

            l.Add(DeleteMode);
            // DeletionSchedule is only relevant for the age-based DeleteMinAge mode.
            if ((DeleteMode)DeleteMode.Value == Configurations.DeleteMode.DeleteMinAge)
                l.Add(DeletionSchedule);
            l.Add(Priority);
            l.Add(ProcesssInfo);
            l.Add(SignalInBatchFolder);
            // SignalFolder is listed only when signals are not kept in the batch folder.
            if (!(bool)SignalInBatchFolder.Value)
                l.Add(SignalFolder);
            l.Add(DataFolder);
            l.Add(JobFileName);
            l.Add(JobFileExtension);
            l.Add(DataFileExtension);
            l.Add(ReportMissingSignals);
            l.Add(ReformatImages);
            l.Add(BatchProperties);

            return l;

        }

        /// <summary>
        /// Both SignalInBatchFolder and DeleteMode control whether another property is listed. A
        /// change to either fires FireAllowdPropertiesChanges after the base stores the value;
        /// other properties leave the list unchanged.
        /// </summary>
        public override void SetPropertyValue(Property p, object v)
        {
            base.SetPropertyValue(p, v);
            if (p == SignalInBatchFolder)
                FireAllowdPropertiesChanges();

            if (p == DeleteMode)
                FireAllowdPropertiesChanges();
        }

        public static string TypeDisplayName { get { return "Import_DefaultFolderStructureChannel"; } }

    }
}
