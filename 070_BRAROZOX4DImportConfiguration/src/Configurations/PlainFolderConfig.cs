/*
 * Configures an import channel that reads images from a plain folder, adding image-type, quality,
 * binarization and batching settings to the shared file-based properties. GetAllowedProperties
 * decides which properties an editor shows. SetPropertyValue fires a change notice whenever a
 * value that alters that list is set, so the two must stay in step.
 */
using System.Collections.Generic;
using System.Linq;
using Zendelor.LibDGraph2.Interop;

namespace BRAROZO.X4D.Import.Configuration.Configurations
{
    [System.Runtime.InteropServices.Guid("e5eb9b03-2805-5777-8bbe-7e2d6949d4b5")]
    public class PlainFolderConfig : FileBasedConfig
    {
        /// <summary>
        /// Each of these enums gives some values a second name (ALL, Q_25, Q3 and so on), so either
        /// spelling yields the same stored value.
        /// </summary>
        public enum ImageTypes { All = 0, ALL = All, BMP = 1, GIF = 3, JPG = 4, PNG = 5, TIF = 6, PDF = 8 }
        public enum Qualities { Best = 0, High = 1, Medium = 2, Low = 3, Q_100 = Best, Q_75 = High, Q_50 = Medium, Q_25 = Low }
        public enum BinModes { Simple = 0, Extended = 1, VBinDirect = Simple, Q3 = Extended }
        public readonly Property ImageFormats = new Property("Import_PlainFolder_ImageTypes", typeof(ImageTypes), true, null, null, ImageTypes.All);

        public readonly Property ImportAsColorImage = new Property("Import_PlainFolder_ImportAsColorImage", typeof(bool), true, null, null, true);

        public readonly Property JPGQuality = new Property("Import_PlainFolder_JPGQuality", typeof(Qualities), true, null, null, Qualities.Low);

        public readonly Property Binarization = new Property("Import_PlainFolder_Binarization", typeof(BinModes), true, null, null, BinModes.Simple);

        public readonly Property MaxFilesPerBatch = new Property("Import_PlainFolder_MaxFilesPerBatch", typeof(int), true, null, null, 1);

        public readonly Property MinutesToWait = new Property("Import_PlainFolder_MinutesToWait", typeof(int), true, null, null, 3);

        public PlainFolderConfig(string NodeId) : this(NodeId, null) { }
        public PlainFolderConfig() : this(null, null) { }

        public PlainFolderConfig(string NodeId,object InitializationParameter)
            : base(NodeId, InitializationParameter)
        {



        }

        /// <summary>
        /// Unlike the standard channel, this one is offered only per application, never globally.
        /// </summary>
        public static ChannelScope ChannelScope { get { return ChannelScope.PerApplication; } }

        public override ICollection<Property> GetAllowedProperties(bool DetailedView)
        {
            PrepareProcessInfo();

            List<Property> l = new List<Property>();

            l.Add(Enabled);
            l.Add(AutoRun);
            l.Add(MapId);
            l.Add(ImportPath);

           
            // The short view stops after the four basic properties; the detailed view appends the
            // rest in this fixed order.
            if (!DetailedView)
                return l;


            l.Add(SignalCreationWaitTime);
            l.Add(MaxFilesPerBatch);
            l.Add(MinutesToWait);
            l.Add(ImageFormats);
            l.Add(ImportAsColorImage);
            l.Add(Binarization);
            l.Add(JPGQuality);

            l.Add(IgnoreDocText);
            l.Add(UseVariablePDFFormat);

            l.Add(DeleteMode);
            // DeletionSchedule is listed only for DeleteMinAge, which the worker also spells
            // BeforeImport.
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
            // Because DeletionSchedule's visibility depends on DeleteMode, changing it must
            // trigger a refresh of the allowed list.
            if (p == DeleteMode)
                FireAllowdPropertiesChanges();
        }

        public static string TypeDisplayName { get { return "Import_PlainFolderChannel"; } }
    }
}
