/*
 * Adds the properties a file-based import channel needs: a root directory, a signal wait time and
 * four file extensions. The defaults are scanned, importing, imported and import_error. The base
 * constructor picks these fields up through reflection.
 */
namespace BRAROZO.X4D.Import.Configuration.Configurations {
    using System.IO;


    public abstract class FileBasedConfig : BasicConfiguration {
        /// <summary>
        /// Mandatory with a null default, so isValid fails until a directory is set; assigning a
        /// mapped-drive path stores a UNC path instead.
        /// </summary>
        public readonly Property ImportPath = new Property("Import_FileChannels_RootPath", typeof(DirectoryInfo), true, null, null, null);
        public readonly Property SignalCreationWaitTime = new Property("Import_FileChannels_SignalCreationWaitTime", typeof(int), true, null, null, 2);
        public readonly Property ExtensionScanned = new Property("Import_FileExtensionScanned", typeof(string), true, null, null, "scanned");
        public readonly Property ExtensionImporting = new Property("Import_FileExtensionImporting", typeof(string), true, null, null, "importing");
        public readonly Property ExtensionImported = new Property("Import_FileExtensionImported", typeof(string), true, null, null, "imported");
        public readonly Property ExtensionError = new Property("Import_FileExtensionError", typeof(string), true, null, null, "import_error");

        public FileBasedConfig(string NodeId, object InitializationParameter) : base(NodeId, InitializationParameter) {
        }
    }
}
