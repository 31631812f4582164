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
        public List<string> Imported = new List<string>();
        public override event EventHandler<ImportProgressEventArgs> Progress;
        public override event EventHandler<ImportLogMessageEventArgs> LogMessage;
        public override event EventHandler<ImportReverseControlEventArgs> Disconnect;
        public override void ImportBatch(string batchId) { lock (Imported) Imported.Add(batchId); }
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
        static T Within<T>(Func<T> f) { Task<T> t = Task.Run(f); Assert.True(t.Wait(60000), "timed out"); return t.Result; }

        [Fact]
        public void ClientAttachesListsAndImportsBatchesOfARemoteInstance()
        {
            string root;
            Globals.mController = DCoreProfile.Connect(out root);
            Environment.SetEnvironmentVariable("ZENDELOR_DCORE_ROOT", root);
            TCONNECTIONINFO info = new TCONNECTIONINFO();
            new Access().OpenConnection(Environment.MachineName, "ImportControlTest", "1", 0, 0, ref info);

            TestInstance server = new TestInstance();
            new Controller(info.lId).Listen(server, "inst1");
            ClientInstanceController client = new Controller(info.lId).Register("inst1");
            ManualResetEvent attached = new ManualResetEvent(false);
            client.Attached += (s, e) => attached.Set();
            client.Attach();
            Assert.True(attached.WaitOne(60000));

            BatchList list = Within(() => client.GetListOfBatches());
            Assert.Equal(1, list.Count);
            Assert.Equal("7|B1", list[0].Id);
            Assert.Equal(ESTATE.eImpScanned, list[0].State);

            client.ImportBatch("7|B1");
            Assert.True(Within(() => { while (server.Imported.Count == 0) Thread.Sleep(200); return true; }));
            Assert.Equal("7|B1", server.Imported[0]);
        }
    }
}
