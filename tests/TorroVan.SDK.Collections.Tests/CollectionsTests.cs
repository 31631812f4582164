/*
 * Tests the SDK collections against a local server started for each test on a temporary folder,
 * whose theme subfolder holds the images to download. Database languages and image downloads go
 * through a Context opened as admin on database DEMO. Saved connections go through
 * ConnectionInfoCollection. For those tests, XDG_CONFIG_HOME points at the temporary folder so the
 * configuration file lands there, and the variable is restored in finally because environment
 * variables are process-wide.
 */
using System;
using System.IO;
using System.Linq;
using TorroVan.SDK;
using TorroVan.SDK.Collections;
using TorroVan.SDK.Messages;
using TorroVanServer;
using Xunit;

namespace TorroVan.SDK.Collections.Tests
{
    public class CollectionsTests : IDisposable
    {
        private readonly string folder = Path.Combine(Path.GetTempPath(), "tvsdk" + Guid.NewGuid().ToString("N"));
        private readonly StandInServer server;

        public CollectionsTests()
        {
            // The theme folder is created before Demo receives its path; the image tests later
            // drop their files into it for download.
            Directory.CreateDirectory(Path.Combine(folder, "theme"));
            server = StandInServer.Demo(Path.Combine(folder, "theme"), 0);
        }

        public void Dispose()
        {
            server.Dispose();
        }

        private Context Open()
        {
            return Context.Open(new ConnectionInfo { ServerUrl = server.Url, DatabaseName = "DEMO" }, "admin", "secret", "EN", folder);
        }

        [Fact]
        public void DatabaseLanguages_ComeFromTheSessionDatabase()
        {
            DatabaseLanguagesCollection languages = new DatabaseLanguagesCollection(Open());

            // Languages are expected in the server's order, EN before FR.
            Assert.Equal(new[] { "EN", "FR" }, languages.Values.Select(l => l.Language).ToArray());
        }

        [Fact]
        public void ImagePath_DownloadsTheImageStampedWithTheServerDate()
        {
            string source = Path.Combine(folder, "theme", "logo16.gif");
            File.WriteAllBytes(source, new byte[] { 71, 73, 70 });
            DateTime stamp = new DateTime(2020, 5, 6, 7, 8, 9, DateTimeKind.Utc);
            // The source file's UTC write time is set so that the cached copy can be checked for
            // the same stamp.
            File.SetLastWriteTimeUtc(source, stamp);
            string cache = Path.Combine(folder, "cache");

            string path = new ImagesCollection(Open()).GetImagePath("logo16.gif", cache);

            Assert.Equal(new byte[] { 71, 73, 70 }, File.ReadAllBytes(path));
            // The downloaded copy keeps the server file's write time rather than the moment of
            // download.
            Assert.Equal(stamp, File.GetLastWriteTimeUtc(path));
        }

        [Fact]
        public void ImagePath_WithAnEmptyFolderDownloadsIntoTheCurrentFolder()
        {
            File.WriteAllBytes(Path.Combine(folder, "theme", "logo16.gif"), new byte[] { 71, 73, 70 });
            string previous = Environment.CurrentDirectory;
            Environment.CurrentDirectory = folder;
            try
            {
                // An empty cache folder means the current directory, which is process-wide, so the
                // test sets it and restores it in finally. The returned path is combined with the
                // folder because it may be relative.
                string path = new ImagesCollection(Open()).GetImagePath("logo16.gif", "");

                Assert.Equal(new byte[] { 71, 73, 70 }, File.ReadAllBytes(Path.Combine(folder, path)));
            }
            finally
            {
                Environment.CurrentDirectory = previous;
            }
        }

        [Fact]
        public void ImagePath_RejectsANameLeavingTheFolder()
        {
            ImagesCollection images = new ImagesCollection(Open());

            // A name with a parent-directory step is refused with ImageNotFoundException instead
            // of being written outside the cache folder.
            Assert.Throws<TorroVan.SDK.ExceptionHandling.ImageNotFoundException>(() => images.GetImagePath("../x.gif", Path.Combine(folder, "cache")));
        }

        [Fact]
        public void SavedConnections_AreKeptInTheLocalConfiguration()
        {
            string previous = Environment.GetEnvironmentVariable("XDG_CONFIG_HOME");
            Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", folder);
            try
            {
                ConnectionInfoCollection saved = ConnectionInfoCollection.Load("test");
                // The last argument marks this as the startup connection, which
                // GetStartupConnection returns after a reload from disk.
                saved.Add("http://dms.example/", "DEMO", ConnectionMode.Spnego, true);

                ConnectionInfoCollection reloaded = ConnectionInfoCollection.Load("test");

                Assert.True(File.Exists(Path.Combine(folder, "TorroVan", "configuration.xml")));
                ConnectionInfo startup = reloaded.GetStartupConnection();
                Assert.Equal("DEMO", startup.DatabaseName);
                Assert.Equal(ConnectionMode.Spnego, startup.Mode);
                // Lookup ignores a trailing slash on the server address.
                Assert.NotNull(ConnectionInfoCollection.FindConnectionInfoInLocalConfiguration("http://dms.example", "DEMO"));
                // A second entry that differs only in the letter case of host and database counts
                // as a duplicate.
                Assert.Throws<TorroVan.SDK.ExceptionHandling.ItemAlreadyExistsInCollectionException>(() => reloaded.Add("http://DMS.example", "demo", ConnectionMode.Normal, false));
            }
            finally
            {
                Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", previous);
            }
        }

        [Fact]
        public void SavedConnections_StartEmptyFromAnEmptyConfigurationFile()
        {
            string previous = Environment.GetEnvironmentVariable("XDG_CONFIG_HOME");
            Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", folder);
            try
            {
                Directory.CreateDirectory(Path.Combine(folder, "TorroVan"));
                // An empty configuration file is read as holding no connections, so Add and a
                // later Load still work.
                File.WriteAllText(Path.Combine(folder, "TorroVan", "configuration.xml"), "");

                ConnectionInfoCollection saved = ConnectionInfoCollection.Load("test");
                saved.Add("http://dms.example/", "DEMO", ConnectionMode.Normal, true);

                Assert.Equal("DEMO", ConnectionInfoCollection.Load("test").GetStartupConnection().DatabaseName);
            }
            finally
            {
                Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", previous);
            }
        }
    }
}
