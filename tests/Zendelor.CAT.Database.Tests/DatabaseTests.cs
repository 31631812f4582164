/*
 * Runs the CAT database layer against a small vendor dump that MasterData builds per test in a
 * temp share. It covers opening the data set, looking up tables, rows and columns, and row and
 * value queries with fuzzy and umlaut-aware matching. It also builds and mirrors a dump from CSV.
 * Two tests talk to a Client over loopback TCP: one with nothing listening, and one with a
 * one-shot fake server that replies with a code byte and a binary-serialized object.
 */
using System;
using System.IO;
using System.Linq;
using Xunit;
using MasterData = CAT.Tests.MasterData;
using Zendelor.CAT;
using Zendelor.CAT.Database;

namespace Zendelor.CAT.Database.Tests
{
    public class DatabaseTests : IDisposable
    {
        private readonly string _share, _db;
        /// <summary>
        /// xUnit runs the constructor and Dispose around each test, so every test gets a fresh dump
        /// and the share is deleted afterwards.
        /// </summary>
        public DatabaseTests() { _db = MasterData.Make(out _share); }
        public void Dispose() { Directory.Delete(_share, true); }

        [Fact]
        public void OpensTheDumpWithItsTablesAndVersion()
        {
            using (var ds = new DataSet(_db))
            {
                ds.CacheAllColumns("64MB");
                Assert.Equal(1, ds.DataVersion);
                // Table lookup ignores case ("vendors" here, "Vendors" elsewhere), but an unknown
                // table name throws CatException instead of returning null.
                DataTable t = ds.Tables["vendors"];
                Assert.Equal(3, t.Rows.Count);
                Assert.Equal("Meier AG", t.Rows[1]["NAME"].ToString());
                Assert.Throws<CatException>(() => ds.Tables["Customers"]);
            }
        }

        [Fact]
        public void RowQueryFindsRowsByStringRegexpAndFuzzyValue()
        {
            using (var ds = new DataSet(_db))
            {
                var q = new RowQuery(ds.Tables["Vendors"]);
                // The lower-case "berlin" filter and the regular expression on ID are both set on
                // one query; the expected result is rows 0 and 2 by row id.
                q.AddFilterColumnByString("CITY", "berlin");
                q.AddFilterColumnByRegexp("ID", "[13]");
                Assert.Equal(new[] { 0, 2 }, q.ResultList().Select(r => r.Id).ToArray());

                var f = new RowQuery(ds.Tables["Vendors"]);
                // "Schmitd KG" differs from "Schmidt KG" in two letters. It matches only with
                // TwoErrors allowed, and the exact query below finds nothing.
                f.AddFilterColumnByString("NAME", "Schmitd KG", EMatchQuality.TwoErrors);
                Assert.Equal(new[] { 2 }, f.ResultList().Select(r => r.Id).ToArray());

                var exact = new RowQuery(ds.Tables["Vendors"]);
                exact.AddFilterColumnByString("NAME", "Schmitd KG");
                Assert.Empty(exact.ResultList());
            }
        }

        [Fact]
        public void CompletesValuesAndFindsValuesInAText()
        {
            using (var ds = new DataSet(_db))
            {
                DataColumn name = ds.Tables["Vendors"].Columns["NAME"];
                // Completing behind the typed "me", regardless of case, returns "Meier AG" alone.
                var c = new StringValueQuery(name, "me", ECompletionMode.Behind);
                Assert.Equal(new[] { "Meier AG" }, c.ResultList().Select(v => v.ToString()).ToArray());

                string text = "Invoice from Mueller GmbH, Berlin";
                // ExpandUmlauts lets "Mueller" in the text match the stored "Müller GmbH".
                // RespectBoth demands word bounds on both sides of the hit.
                var t = new ValueQueryInText(name, text, EMatchQuality.Exact, ECharMode.IgnoreCase | ECharMode.ExpandUmlauts, EWordBounds.RespectBoth);
                DataValue hit = t.ResultList().Single();
                Assert.Equal("Müller GmbH", hit.ToString());
                // MatchDetail returns the span as it appears in the text, not the stored value.
                Assert.Equal("Mueller GmbH", hit.MatchDetail(text)[0].Value);
            }
        }

        [Fact]
        public void TablesColumnsRowsAndValuesConvertToArrays()
        {
            using (var ds = new DataSet(_db))
            {
                DataTable t = ds.Tables["Vendors"];
                Assert.Equal(new[] { "Vendors" }, ds.Tables.ToArray().Select(x => x.Name).ToArray());
                Assert.Equal(new[] { "ID", "NAME", "CITY" }, t.Columns.ToList().Select(c => c.Name).ToArray());
                DataRow[] rows = t.Rows.ToArray();
                Assert.Equal("Schmidt KG", rows[2]["NAME"].ToString());
                Assert.True(t.Rows.Contains(rows[2]));
                Assert.Equal(2, t.Rows.IndexOf(rows[2]));
                // Converting the completion result with ToArray must give the same single value as
                // the list itself.
                Assert.Equal(new[] { "Meier AG" }, new StringValueQuery(t.Columns["NAME"], "me", ECompletionMode.Behind).ResultList().ToArray().Select(v => v.ToString()).ToArray());
            }
        }

        [Fact]
        public void AClientRetriesTheConnectionAfterAFailedOne()
        {
            var listener = new System.Net.Sockets.TcpListener(System.Net.IPAddress.Loopback, 0);
            listener.Start();
            // Binding port 0 picks a free port. Stopping the listener then leaves an address where
            // connections are refused.
            var endPoint = (System.Net.IPEndPoint)listener.LocalEndpoint;
            listener.Stop();   // no dictionary server runs there yet
            using (var client = new Client(endPoint, false))
            {
                Assert.Throws<System.Net.Sockets.SocketException>(() => client.GetServerState());
                // The second call must try again and fail the same way, rather than give back
                // anything kept from the first failure.
                Assert.Throws<System.Net.Sockets.SocketException>(() => client.GetServerState());
            }
        }

        // a dictionary server that answers the state query with error code iCode and the serialized oReply
        private static void ServerStateWithReply(byte iCode, object oReply)
        {
            var listener = new System.Net.Sockets.TcpListener(System.Net.IPAddress.Loopback, 0);
            listener.Start();
            var server = System.Threading.Tasks.Task.Run(() =>
            {
                using (var s = listener.AcceptTcpClient())
                {
                    var ns = s.GetStream();
                    new BinaryReader(ns).ReadBytes(8);   // ESigCommand, Magic, EState
                    // Writes the error code before the serialized reply, which is the order the
                    // client reads them.
                    ns.WriteByte(iCode);
                    new System.Runtime.Serialization.Formatters.Binary.BinaryFormatter().Serialize(ns, oReply);
                }
            });
            // The wait is bounded at five seconds so a client that never connects cannot hang the
            // test.
            try
            {
                using (var client = new Client((System.Net.IPEndPoint)listener.LocalEndpoint, false))
                    client.GetServerState();
            }
            finally { server.Wait(5000); listener.Stop(); }
        }

        [Fact]
        public void AServerExceptionReplyStillReadsAndAnotherTypeIsRefused()
        {
            var thrown = new CatException("no table", new InvalidOperationException("inner"));
            thrown.Data["table"] = "Customers";
            // Throwing and catching once gives the exception a stack trace before it is
            // serialized.
            try { throw thrown; } catch (CatException) { }
            // Code 2 returns the server's exception wrapped in a CatException, with its message,
            // Data entry and own inner exception preserved.
            var e = Assert.Throws<CatException>(() => ServerStateWithReply(2, thrown));
            Assert.Equal("no table", e.InnerException.Message);
            Assert.Equal("Customers", e.InnerException.Data["table"]);
            Assert.IsType<InvalidOperationException>(e.InnerException.InnerException);
            // Code 3 also wraps the reply, here an ArgumentException, as the inner exception.
            e = Assert.Throws<CatException>(() => ServerStateWithReply(3, new ArgumentException("bad")));
            Assert.IsType<ArgumentException>(e.InnerException);

            // A reply that is not an exception is refused during deserialization, for both codes.
            Assert.Throws<System.Runtime.Serialization.SerializationException>(() => ServerStateWithReply(2, new System.Collections.Generic.List<string> { "x" }));
            Assert.Throws<System.Runtime.Serialization.SerializationException>(() => ServerStateWithReply(3, new System.Collections.Generic.List<string> { "x" }));
        }

        [Fact]
        public void DataManagerBuildsAndMirrorsADumpFromCsv()
        {
            string csv = Path.Combine(_share, "Units.csv"), dump = Path.Combine(_share, "built"), mirror = Path.Combine(_share, "mirror");
            // The file is semicolon-separated and holds a non-ASCII value, to check that the text
            // survives building and mirroring.
            File.WriteAllText(csv, "KEY;VALUE\nkg;Kilogramm\nst;Stück\n");
            using (var m = new DataManager())
            {
                m.DumpDirectory = dump;
                m.AddDataSource(csv, "Units", ';');
                // Build runs before the manager is disposed, so the dump folder is complete by the
                // time Mirror reads it.
                m.Build();
            }
            // Mirror copies the built dump into a second folder, which is then opened like any
            // other dump.
            DataManager.Mirror(dump, mirror, 1, 0);
            using (var ds = new DataSet(mirror))
                Assert.Equal("Stück", ds.Tables["Units"].Rows[1]["VALUE"].ToString());
        }
    }
}
