/*
 * Tests remote control of an import instance over a WOM connection. TestInstance is the server
 * side: it lists a single batch, "7|B1", and records each import it is asked to run. The tests
 * open one WOM connection and DCore profile for the whole class. Each test has Controller.Listen
 * serve an instance under a random name, then registers and attaches a ClientInstanceController to
 * it. The checks cover listing, import progress, errors with their stack trace, detach notices,
 * and the refusal of a second console.
 */
using System;
using System.Collections.Generic;
using System.Threading;
using System.Threading.Tasks;
using BRAROZO.X4D.Import.Common;
using BRAROZO.X4D.Import.Common.Tests;
using Xunit;
using Zendelor.WOM.Interop;

namespace BRAROZO.X4D.Import.Control.Tests
{
    /// <summary>An import instance that lists one batch and records the batches it is asked to import.</summary>
    class TestInstance : ImportInstanceController
    {
        /// <summary>
        /// ImportBatch adds to this list under a lock on the list itself.
        /// </summary>
        public List<string> Imported = new List<string>();
        public override event EventHandler<ImportProgressEventArgs> Progress;
        public override event EventHandler<ImportLogMessageEventArgs> LogMessage;
        public override event EventHandler<ImportReverseControlEventArgs> Disconnect;
        public override void ImportBatch(string batchId)
        {
            // Any other id throws before Progress is raised, so the client receives an error
            // instead of a progress event.
            if (batchId != "7|B1") throw new ArgumentException("no batch " + batchId);
            lock (Imported) Imported.Add(batchId);
            // Only this event is raised, and it reports Succeeded for the imported id.
            Progress(this, new ImportProgressEventArgs(batchId, Controller.BatchImportSuccessState.Succeeded));
        }
        public override BatchList GetListOfBatches()
        {
            BatchList list = new BatchList();
            list.AddNewItem("7|B1", "Batch one", ESTATE.eImpScanned);
            return list;
        }
        protected override void Attached() { }
        protected override void Detached() { }
    }

    public class ControlTests
    {
        /// <summary>
        /// Runs f on a task and fails with "timed out" if it does not finish within 60 seconds. An
        /// exception inside f surfaces through t.Result.
        /// </summary>
        static T Within<T>(Func<T> f) { Task<T> t = Task.Run(f); Assert.True(t.Wait(60000), "timed out"); return t.Result; }

        /// <summary>
        /// A static readonly field is initialised once for the class, so every test shares this
        /// connection id, the profile and ZENDELOR_DCORE_ROOT.
        /// </summary>
        static readonly int WomConnId = Open();

        static int Open()
        {
            string root;
            Globals.mController = DCoreProfile.Connect(out root);
            Environment.SetEnvironmentVariable("ZENDELOR_DCORE_ROOT", root);
            TCONNECTIONINFO info = new TCONNECTIONINFO();
            // OpenConnection fills info by reference, and its lId is the id handed to every
            // Controller here.
            new Access().OpenConnection(Environment.MachineName, "ImportControlTest", "1", 0, 0, ref info);
            return info.lId;
        }

        /// <summary>A console attached to a listening TestInstance.</summary>
        static ClientInstanceController Attached(out TestInstance server)
        {
            server = new TestInstance();
            // A random instance name pairs each test only with its own listener.
            string inst = Guid.NewGuid().ToString("N");
            new Controller(WomConnId).Listen(server, inst);
            return Attach(inst);
        }

        static ClientInstanceController Attach(string inst)
        {
            ClientInstanceController client = new Controller(WomConnId).Register(inst);
            // Attach completes asynchronously, so the method waits up to 60 seconds for the
            // Attached event.
            ManualResetEvent attached = new ManualResetEvent(false);
            client.Attached += (s, e) => attached.Set();
            client.Attach();
            Assert.True(attached.WaitOne(60000));
            return client;
        }

        [Fact]
        public void ClientAttachesListsAndImportsBatchesOfARemoteInstance()
        {
            TestInstance server;
            ClientInstanceController client = Attached(out server);
            ImportProgressEventArgs done = null;
            // Only the finished progress event is kept.
            client.Progress += (s, e) => { if (e.IsFinished) done = e; };

            BatchList list = Within(() => client.GetListOfBatches());
            Assert.Equal(1, list.Count);
            Assert.Equal("7|B1", list[0].Id);
            Assert.Equal(ESTATE.eImpScanned, list[0].State);

            client.ImportBatch("7|B1");
            // Polls every 200 ms until the finished progress event has arrived.
            Assert.True(Within(() => { while (done == null) Thread.Sleep(200); return true; }));
            Assert.Equal("7|B1", server.Imported[0]);
            Assert.Equal("7|B1", done.BatchId);
            Assert.Equal(Controller.BatchImportSuccessState.Succeeded, done.SuccessState);

            List<string> detached = new List<string>();
            client.Detached += (s, e) => { lock (detached) detached.Add(e.Message); };
            client.Detach();
            Thread.Sleep(5000);   // past three keepalive ticks
            // Exactly one Detached message must arrive, with the remote-site text.
            Assert.Equal(new[] { "Detached by remote site" }, detached);
        }

        [Fact]
        public void ASecondConsoleIsRefusedAndTheInstanceStillListens()
        {
            string inst = Guid.NewGuid().ToString("N");
            new Controller(WomConnId).Listen(new TestInstance(), inst);
            ClientInstanceController first = Attach(inst);

            ClientInstanceController second = new Controller(WomConnId).Register(inst);
            string refused = null;
            // The refusal reaches the second console as a Detached event carrying the message
            // checked below.
            second.Detached += (s, e) => refused = e.Message;
            second.Attach();
            Assert.True(Within(() => { while (refused == null) Thread.Sleep(200); return true; }));
            Assert.Equal("multiple connections are not allowed!", refused);

            ManualResetEvent detached = new ManualResetEvent(false);
            first.Detached += (s, e) => detached.Set();
            first.Detach();
            Assert.True(detached.WaitOne(60000));
            // Waits three seconds after the first console detaches. A third console then attaches
            // and lists one batch, which shows the instance still listens.
            Thread.Sleep(3000);
            ClientInstanceController third = Attach(inst);
            Assert.Equal(1, Within(() => third.GetListOfBatches()).Count);
        }

        [Fact]
        public void ImportErrorReachesTheConsoleWithItsStacktrace()
        {
            TestInstance server;
            ClientInstanceController client = Attached(out server);
            ImportErrorEventArgs error = null;
            client.Error += (s, e) => error = e;

            // "7|B2" is unknown, so TestInstance throws ArgumentException. The console sees it as
            // "TypeName: message", with a stack trace naming the throwing method.
            client.ImportBatch("7|B2");
            Assert.True(Within(() => { while (error == null) Thread.Sleep(200); return true; }));
            Assert.Equal("ArgumentException: no batch 7|B2", error.ErrorMessage);
            Assert.Contains("TestInstance.ImportBatch", error.ErrorStackTrace);
        }
    }
}
