/*
 * Tests the import channel configuration. ConfigurationHandling keeps channels in a binary DGraph
 * file and supports a lock held by one user at a time. A save throws OutDatedException when
 * another instance has saved the file since this one loaded it, even after this one has called
 * Lock or UnLock. Other tests check the channel config classes, where the set of allowed
 * properties depends on other values, edits can be committed or rolled back, and names are
 * resolved per language. The last ones cover how Property values and parameter types are
 * serialised and rebuilt.
 */
using System;
using System.IO;
using System.Linq;
using BRAROZO.X4D.Import.Configuration.Configurations;
using Xunit;
using Zendelor.LibDGraph2.Interop;

namespace BRAROZO.X4D.Import.Configuration.Tests
{
    public class ConfigurationTests
    {
        static string NewConfigFile()
        {
            // Each test gets its own file, holding just an empty /ImportChannels node, as a clean
            // starting point.
            string file = Path.Combine(Path.GetTempPath(), "importcfg" + Guid.NewGuid().ToString("N") + ".bin");
            DGraph g = new DGraphClass();
            g.CreateDescendant("/ImportChannels");
            g.SaveToBinaryFile(file);
            return file;
        }

        [Fact]
        public void ChannelsAreSavedAndLoadedWithTheirProperties()
        {
            string file = NewConfigFile();
            ConfigurationHandling handling = new ConfigurationHandling(file);
            PlainFolderConfig plain = new PlainFolderConfig("node1");
            plain.DisplayName = "Scans";
            plain.SetPropertyValue(plain.ImportPath, new DirectoryInfo(Path.GetTempPath()));
            plain.SetPropertyValue(plain.MaxFilesPerBatch, 5);
            // The values are committed before the channel is added. The channel is then read
            // through a new ConfigurationHandling, so the checks see what was stored in the file.
            plain.Commit();
            handling.AddImportConfiguration(plain);

            BasicConfiguration loaded = new ConfigurationHandling(file).ImportConfigurations.Single();
            Assert.IsType<PlainFolderConfig>(loaded);
            Assert.Equal("node1", loaded.NodeId);
            Assert.Equal("Scans", loaded.DisplayName);
            // The indexer takes the property's key string and returns the stored value.
            Assert.Equal(5, loaded["Import_PlainFolder_MaxFilesPerBatch"]);
        }

        [Fact]
        public void LockedConfigurationCannotBeLockedTwice()
        {
            ConfigurationHandling handling = new ConfigurationHandling(NewConfigFile());
            Assert.True(handling.Lock("user", "test"));
            Assert.True(handling.isLocked());
            // A second Lock while the first is still held must throw rather than return false.
            Assert.ThrowsAny<Exception>(() => handling.Lock("other", "test"));
            handling.UnLock();
            Assert.False(handling.isLocked());
        }

        [Fact]
        public void SaveOverANewerStoredVersionIsRefused()
        {
            string file = NewConfigFile();
            ConfigurationHandling first = new ConfigurationHandling(file);
            ConfigurationHandling second = new ConfigurationHandling(file);
            // Both instances loaded the same version, and this save through the second one makes
            // the first stale.
            second.AddImportConfiguration(new StandardImportConfig("a"));
            first.RemoveAllImportConfigurations();
            Assert.Throws<OutDatedException>(() => first.saveToX4D());
        }

        [Fact]
        public void LockOnAnOutdatedInstanceKeepsItOutdated()
        {
            string file = NewConfigFile();
            ConfigurationHandling first = new ConfigurationHandling(file);
            new ConfigurationHandling(file).AddImportConfiguration(new StandardImportConfig("a"));
            // Locking a stale instance must not bring its version up to date.
            first.Lock("user", "test");
            first.RemoveAllImportConfigurations();
            Assert.Throws<OutDatedException>(() => first.saveToX4D());
        }

        [Fact]
        public void UnLockOnAnOutdatedInstanceKeepsItOutdated()
        {
            string file = NewConfigFile();
            ConfigurationHandling first = new ConfigurationHandling(file);
            first.Lock("user", "test");
            // This save lands while the first instance holds the lock, and the UnLock that follows
            // must not refresh the first instance.
            new ConfigurationHandling(file).AddImportConfiguration(new StandardImportConfig("a"));
            first.UnLock();
            first.RemoveAllImportConfigurations();
            Assert.Throws<OutDatedException>(() => first.saveToX4D());
        }

        [Fact]
        public void DeletionScheduleIsOfferedOnlyForDeletionByAge()
        {
            StandardImportConfig config = new StandardImportConfig("n");
            int changes = 0;
            config.AllowedPropertiesChanged += (s, e) => changes++;
            Assert.DoesNotContain(config.DeletionSchedule, config.GetAllowedProperties(true));
            // Switching DeleteMode to DeleteMinAge adds DeletionSchedule and raises
            // AllowedPropertiesChanged at least once. The false form of the query then holds four
            // properties.
            config.SetPropertyValue(config.DeleteMode, DeleteMode.DeleteMinAge);
            Assert.Contains(config.DeletionSchedule, config.GetAllowedProperties(true));
            Assert.True(changes > 0);
            Assert.Equal(4, config.GetAllowedProperties(false).Count);
        }

        [Fact]
        public void StandardChannelOffersItsFolderAndFileSettings()
        {
            StandardImportConfig config = new StandardImportConfig("n");
            Assert.Contains(config.DataFolder, config.GetAllowedProperties(true));
            Assert.Contains(config.SignalFolder, config.GetAllowedProperties(true));
            // Turning on SignalInBatchFolder removes SignalFolder from the allowed properties.
            config.SetPropertyValue(config.SignalInBatchFolder, true);
            Assert.DoesNotContain(config.SignalFolder, config.GetAllowedProperties(true));
        }

        [Fact]
        public void RollBackRestoresTheCommittedValue()
        {
            PlainFolderConfig config = new PlainFolderConfig();
            config.SetPropertyValue(config.MinutesToWait, 9);
            // The uncommitted 9 is discarded, and the committed default of 3 comes back.
            config.RollBack();
            Assert.Equal(3, config.MinutesToWait.Value);
            // The display name for "en" comes back as the property's key string.
            Assert.Equal("Import_PlainFolder_MinutesToWait", config.MinutesToWait.getDisplayName("en"));
        }

        [Fact]
        public void StoredPropertyKeepsATypeOutsideTheCoreLibrary()
        {
            DNode node = new DGraphClass().CreateDescendant("/Property");
            // The Uri property is saved into a DNode and rebuilt with Property(DNode), and its
            // value type must still be Uri.
            new Property("Import_Test_Address", typeof(Uri), true, null, null, new Uri("http://localhost/")).SaveAsDNode(node);
            Assert.Equal(typeof(Uri), new Property(node).ValueType);
        }

        [Fact]
        public void UnknownEnumerationTypeIsRebuiltFromItsText()
        {
            // The text is pipe-separated, and the rebuilt type must map key 1 to "A4" and key 2 to
            // "Letter".
            var type = (ImportParameterType.ImportParameterSimpleEnumerationType)ImportParameterType.Deserialize("ImportParameterSimpleEnumerationType|papersize|1|2|A4|2|6|Letter|");
            Assert.Equal("A4", type.Values[1]);
            Assert.Equal("Letter", type.Values[2]);
        }

        [Fact]
        public void AvailableChannelTypesAreListed()
        {
            // The channel type list must include the plain-folder, standard and mail-fetcher
            // configurations.
            var types = new ConfigurationHandling(NewConfigFile()).GetAllAvailableChannelTypes().Values;
            Assert.Contains(typeof(PlainFolderConfig), types);
            Assert.Contains(typeof(StandardImportConfig), types);
            Assert.Contains(typeof(XMailFetcherConfig), types);
        }
    }
}
