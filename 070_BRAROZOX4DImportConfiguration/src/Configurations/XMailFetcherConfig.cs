/*
 * Configures an import channel for mail input. It reuses the standard channel's folder and
 * job-file property names with its own defaults and adds a switch for importing the mail body.
 * Only a short list is exposed to editors, and changing DeleteMode refreshes that list.
 */
using System.Collections.Generic;
using Zendelor.LibDGraph2.Interop;

namespace BRAROZO.X4D.Import.Configuration.Configurations
{
    [System.Runtime.InteropServices.Guid("0d4c2c31-2d36-52c2-8d3c-f333f194eca8")]
    public class XMailFetcherConfig : FileBasedConfig
    {
        /// <summary>
        /// These reuse the Import_Standard_ property names but are never added to
        /// GetAllowedProperties here, so editors cannot see them; JobFileName defaults to Mail and
        /// its extension to ind.
        /// </summary>
        public readonly Property DataFolder = new Property("Import_Standard_DataFolder", typeof(string), true, null, null, "Data");
        public readonly Property SignalFolder = new Property("Import_Standard_SignalFolder", typeof(string), true, null, null, "Signal");

        public readonly Property JobFileName = new Property("Import_Standard_JobFileName", typeof(string), true, null, null, "Mail");
        public readonly Property JobFileExtension = new Property("Import_Standard_JobFileExtension", typeof(string), true, null, null, "ind");

        public readonly Property ImportMailBody = new Property("Import_XMail_ImportMailBody", typeof(bool), true, null, null, false);

        public XMailFetcherConfig(string NodeId) : this(NodeId, null) { }
        public XMailFetcherConfig() : this(null, null) { }

        public XMailFetcherConfig(string NodeId, object InitializationParameter)
            : base(NodeId, InitializationParameter)
        {

            // Overrides the inherited status extensions and commits each one, so these values are
            // the committed state right after construction.
            ExtensionScanned.Value = "converted";
            ExtensionImporting.Value = "importing";
            ExtensionImported.Value = "imported";
            ExtensionError.Value = "import_error";
            ExtensionScanned.Commit();
            ExtensionImporting.Commit();
            ExtensionImported.Commit();
            ExtensionError.Commit();
        }

        public static ChannelScope ChannelScope { get { return ChannelScope.PerApplication; } }

        public override ICollection<Property> GetAllowedProperties(bool DetailedView)
        {
            PrepareProcessInfo();

            List<Property> l = new List<Property>();

            l.Add(Enabled);
            l.Add(AutoRun);
            l.Add(MapId);
            l.Add(ImportPath);

            
            if (!DetailedView)
                return l;


            // ImportMailBody is the only mail-specific entry in the detailed view.
            l.Add(ImportMailBody);

            l.Add(IgnoreDocText);

            l.Add(DeleteMode);
            if ((DeleteMode)DeleteMode.Value == Configurations.DeleteMode.DeleteMinAge)
                l.Add(DeletionSchedule);
            l.Add(Priority);
            l.Add(ProcesssInfo);
            l.Add(BatchProperties);
            return l;

        }

        public override void SetPropertyValue(Property p, object v)
        {
            base.SetPropertyValue(p, v);
            // Needed because DeletionSchedule is listed only for DeleteMinAge.
            if (p == DeleteMode)
                FireAllowdPropertiesChanges();
        }

        public static string TypeDisplayName { get { return "Import_XMailFetcherChannel"; } }

    }
}
