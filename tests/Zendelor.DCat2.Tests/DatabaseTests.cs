/*
 * Tests the DCat Database class against master data that CAT.Tests.MasterData.Make writes into a
 * share folder. It covers Init with a directory and with a refused client/server source, and Apply
 * commands that set mirror and log folders or fill Result. It also covers lookups that return
 * boxed 1-based row ids, and ErrorCode after a failed lookup. Every test gets a new Database;
 * Dispose releases it and then deletes the share.
 */
using System;
using System.IO;
using System.Linq;
using Xunit;
using MasterData = CAT.Tests.MasterData;
using Zendelor.DCat.Interop;

namespace Zendelor.DCat2.Tests
{
    public class DatabaseTests : IDisposable
    {
        /// <summary>
        /// Set by MasterData.Make through its out parameter; the master data lies under its
        /// "Default" subfolder.
        /// </summary>
        private readonly string _share;
        private readonly IDatabase _db = new Database();
        public DatabaseTests() { MasterData.Make(out _share); }
        public void Dispose() { _db.ReleaseInstance(); Directory.Delete(_share, true); }

        /// <summary>
        /// Lookups return object[] holding boxed ints; Cast&lt;int&gt; unboxes them so they compare
        /// against int[] literals.
        /// </summary>
        private static int[] Ids(object o) { return ((object[])o).Cast<int>().ToArray(); }

        [Fact]
        public void InitLoadsTheX4dDbDumpThroughAMirrorWithALog()
        {
            string dir = Path.Combine(_share, "Default");
            // Apply returns 0 on success, and the mirror and log folders are set before Init.
            Assert.Equal(0, _db.Apply("SetMirrorDir", Path.Combine(_share, "mirror")));
            Assert.Equal(0, _db.Apply("SetLogDir", _share));
            Assert.Equal(0, _db.Init(dir));
            Assert.Equal(0, _db.Apply("GetBaseDirectory", null));
            // The base directory is the mirror folder followed by a '/'-joined client/instance
            // path ending in x4d_db.
            Assert.Equal(Path.Combine(_share, "mirror") + "/client_0000/inst_0000/x4d_db", _db.Result);
            // The mirrored dump holds Vendors.xml.
            Assert.True(File.Exists(Path.Combine(_db.Result, "Vendors.xml")));
            Assert.Equal(0, _db.Apply("GetInternalPointer", null));
            // Result is a string here, and it must not be "0" once Init has succeeded.
            Assert.NotEqual("0", _db.Result);
        }

        [Fact]
        public void ClientServerSourceIsRefused()
        {
            // A ":0" source makes Init return 1, with a message in Result naming client/server.
            Assert.Equal(1, _db.Init(":0"));
            Assert.Contains("client/server", _db.Result);
        }

        [Fact]
        public void LookupsAnswerWithOneBasedRowIds()
        {
            Assert.Equal(0, _db.Init(Path.Combine(_share, "Default")));
            Assert.Equal(new[] { 1, 3 }, Ids(_db.FullMatch("Vendors", new object[] { "CITY" }, new object[] { "berlin" }, new object[] { 0x1 }, 0)));
            Assert.Equal(new[] { 2 }, Ids(_db.FullMatch("Vendors", new object[] { "NAME" }, new object[] { "Meir AG" }, new object[] { 0x200 }, 0)));
            Assert.Equal(new[] { 3 }, Ids(_db.FullMatch("Vendors", new object[] { "NAME" }, new object[] { "Sch*" }, new object[] { 0x8 }, 0)));
            Assert.Equal(new[] { 1 }, Ids(_db.MatchEntry("Vendors", "NAME", "gmbh")));
            Assert.Equal(new object[] { "Meier AG" }, (object[])_db.Completions("Vendors", "NAME", "Mei", 10));
            // Row ids start at 1: row 2's CITY is "Hamburg".
            Assert.Equal("Hamburg", _db.Select("Vendors", "CITY", 2));
            // The "*" match elsewhere finds rows 1 to 3 only, so row 4 is past the data: Select
            // gives "" and sets ErrorCode to 1.
            Assert.Equal("", _db.Select("Vendors", "CITY", 4));
            Assert.Equal(1, _db.ErrorCode);
        }

        [Fact]
        public void FuzzyLookupWithTheAsteriskOptionTakesItAsWildcard()
        {
            Assert.Equal(0, _db.Init(Path.Combine(_share, "Default")));
            // With option 0 and 300 as the last argument, '*' acts as a wildcard: "m*" finds rows
            // 1 and 2, and "*" finds all three rows.
            Assert.Equal(new[] { 1, 2 }, Ids(_db.FullMatch("Vendors", new object[] { "NAME" }, new object[] { "m*" }, new object[] { 0 }, 300)));
            Assert.Equal(new[] { 1, 2, 3 }, Ids(_db.FullMatch("Vendors", new object[] { "NAME" }, new object[] { "*" }, new object[] { 0 }, 300)));
            // Adding 0x1 to the options makes the same "m*" lookup find nothing.
            Assert.Empty(Ids(_db.FullMatch("Vendors", new object[] { "NAME" }, new object[] { "m*" }, new object[] { 0x1 }, 300)));
        }

        [Fact]
        public void LookupsBeforeInitReportAnError()
        {
            // Before Init, MatchEntry gives an empty array rather than null, and ErrorCode becomes
            // 1.
            Assert.Empty((object[])_db.MatchEntry("Vendors", "NAME", "x"));
            Assert.Equal(1, _db.ErrorCode);
        }
    }
}
