/*
 * Integration tests for the FSController workflow service on a temporary root. Each test creates
 * queue folders, a Config.xml with four document levels and registry profiles, and stores a
 * workflow graph in the CID's WFCFG custom node. It then starts the service and polls queues,
 * files or the registry for the outcome. Routing and split-tag scanning are also called directly
 * as private methods through reflection. Dispose removes the registry keys and the root
 * afterwards.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using System.Text;
using System.Threading;
using Microsoft.Win32;
using Xunit;
using Zendelor.DCID.Interop;
using Zendelor.DCore.Interop;
using Zendelor.LibDGraph2.Interop;

namespace BRAROZO.X4D.FSController.Tests
{
    public class FSControllerTests : IDisposable
    {
        /// <summary>
        /// Base key of the runtime's profiles; each profile path below it gets a ConnectorProfile
        /// subkey.
        /// </summary>
        const string Profiles = @"Software\Zendelor\Jalnevo\DCore\Profiles\";
        readonly string root = Path.Combine(Path.GetTempPath(), "fsc-" + Guid.NewGuid().ToString("N"));
        string Queues { get { return Path.Combine(root, "Queues"); } }

        static FSControllerTests()
        {
            // Set in the static constructor, before any Registry access in this class, so that
            // under Mono the registry lives in a fresh temporary folder.
            Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(Path.GetTempPath(), "fsc-reg-" + Guid.NewGuid().ToString("N")));
        }

        public FSControllerTests()
        {
            // QConsole must exist from the start because several tests count or look for files in
            // it.
            Directory.CreateDirectory(Path.Combine(Queues, "QConsole"));
            Directory.CreateDirectory(Path.Combine(root, "Config"));
            // Level 3 is the batch with BatchId. Levels 2 and 1 carry the SourceId, SplitTag and
            // SplitOut properties the split tests set, and level 0 holds the page image
            // FScanImage.
            File.WriteAllText(Path.Combine(root, "Config", "Config.xml"),
                "<Config><DocLevels Count='4'><Level Index='3' Name='Batch'><Property Name='VerifyComment' MaxSize='255' /><Property Name='BatchId' MaxSize='40' /></Level>" +
                "<Level Index='2'><Property Name='SourceId' /><Property Name='SplitTag' /><Property Name='SplitOut' VarType='11' /><Property Name='TargetId' VarType='3' /></Level>" +
                "<Level Index='1'><Property Name='SourceId' /><Property Name='SplitTag' /><Property Name='SplitOut' VarType='11' /></Level>" +
                "<Level Index='0'><Property Name='FScanImage' VarType='8209' /></Level></DocLevels></Config>");
            // The service's own profile reads QWFC, Import has no queue and only sends, and
            // Analyze reads QAnalyze.
            Profile(@"FSController\FSController", "QWFC");
            Profile(@"Import\Test", "");
            Profile(@"Analyze\Test", "QAnalyze");
            // Only the service profile gets CIDFile and DBPath, both under the temporary root.
            using (RegistryKey cp = Registry.LocalMachine.CreateSubKey(Profiles + @"FSController\FSController\ConnectorProfile"))
            {
                cp.SetValue("CIDFile", Path.Combine(root, "Config", "Jalnevo.xml"));
                cp.SetValue("DBPath", Path.Combine(root, "Db", "db.xml"));
            }
        }

        public void Dispose()
        {
            // The false argument lets the deletion pass when a test never created the key.
            Registry.LocalMachine.DeleteSubKeyTree(@"Software\Zendelor", false);
            Registry.LocalMachine.DeleteSubKeyTree(@"Software\I.R.I.S.", false);
            // An IOException during cleanup is ignored, so a leftover file doesn't fail the test.
            try { Directory.Delete(root, true); } catch (IOException) { }
        }

        void Profile(string path, string queue)
        {
            using (RegistryKey k = Registry.LocalMachine.CreateSubKey(Profiles + path + @"\ConnectorProfile"))
            {
                k.SetValue("Root", root);
                k.SetValue("QueueDirectory", Queues);
                k.SetValue("Queue", queue);
            }
        }

        Controller Connected(string profile)
        {
            Controller c = new ControllerClass();
            c.Attach(profile, null, null);
            c.Connect(-1);
            return c;
        }

        /// <summary>Stores the CID whose BaseConfiguration WFCFG holds the workflow graph that build makes.</summary>
        void Workflow(Action<DNode> build)
        {
            // The workflow is stored as text: wf is serialised, decoded as UTF-8 and put in the
            // Value child of a holder graph, which becomes WFCFG.
            DGraph wf = new DGraphClass();
            build(wf.Root);
            DGraph holder = new DGraphClass();
            holder.Root.CreateChild("Value").SetValueString(Encoding.UTF8.GetString(wf.SaveToXMLBuffer()));
            // The CID is read through the Import profile, changed and assigned back to Config.CID,
            // which stores it; Detach then ends that connection.
            Controller c = Connected(@"Import\Test");
            CID cid = c.Config.CID;
            cid.BaseConfiguration.CustomNode["WFCFG"] = holder;
            c.Config.CID = cid;
            c.Detach("");
        }

        static DNode Add(DNode parent, string type, params string[] attributes)
        {
            DNode n = parent.CreateChild(type);
            // attributes alternate name and value, so Add(n, "RULE", "DocState", "*") creates a
            // RULE child with DocState set to "*".
            for (int i = 0; i < attributes.Length; i += 2) n[attributes[i]] = attributes[i + 1];
            return n;
        }

        static FSController Start()
        {
            FSController service = new FSController();
            service.StartService(new string[0]);
            return service;
        }

        static bool WaitFor(Func<bool> condition)
        {
            // Polls up to 200 times at 100 ms, about 20 s, and returns false on timeout so that
            // Assert.True reports it.
            for (int i = 0; i < 200; i++)
            {
                if (condition()) return true;
                Thread.Sleep(100);
            }
            return false;
        }

        [Fact]
        public void JobSentToQWFC_IsRoutedByTheWfcfgRuleForItsResult()
        {
            Workflow(r =>
            {
                DNode table = r.CreateChild("WFTABLE");
                // The first rule applies only to jobs from QCutter. This job comes through QWFC,
                // so the catch-all second rule should send it to QAnalyze with command 7.
                Add(Add(table, "RULE", "DocState", "*", "Queue", "QCutter", "Result", "100"), "ACTION", "Type", "sendjob", "Queue", "QExport", "Command", "1");
                Add(Add(table, "RULE", "DocState", "*", "Queue", "*", "Result", "100"), "ACTION", "Type", "sendjob", "Queue", "QAnalyze", "Command", "7");
            });
            Controller import = Connected(@"Import\Test");
            import.SendJob("QWFC", import.CreateSuperDoc(), 100);
            Controller analyze = Connected(@"Analyze\Test");
            FSController service = Start();
            try
            {
                Assert.True(WaitFor(() => analyze.GetJob()));
            }
            finally
            {
                // StopService sits in finally so that a timed-out wait doesn't leave the service
                // running into the next test.
                service.StopService();
            }
            Assert.Equal(7, analyze.CurrentJob.Command);
        }

        EPROCESSJOB Route(DNode table, int result, out string target)
        {
            // Arguments as processJob takes them: rule table, new job, doc state "*", a slot at
            // index 3 that is read back as the target queue, the result code, and an empty string.
            object[] args = { table, Connected(@"Import\Test").CreateSuperDoc(), "*", "", result, "" };
            MethodInfo processJob = typeof(FSController).GetMethod("processJob", BindingFlags.NonPublic | BindingFlags.Instance);
            // processJob is private, so it is invoked by reflection on a fresh service that was
            // never started.
            EPROCESSJOB status = (EPROCESSJOB)processJob.Invoke(new FSController(), args);
            target = (string)args[3];
            return status;
        }

        [Fact]
        public void RuleWhoseOnlyActionIsContinue_FallsThroughToTheRuleForTheBatchState()
        {
            DNode table = new DGraphClass().Root.CreateChild("WFTABLE");
            // The first rule matches result 100 but only continues, so routing must go on to the
            // rule for DocState None, which sends to QVerify with command 3.
            Add(Add(table, "RULE", "DocState", "*", "Queue", "*", "Result", "100"), "ACTION", "Type", "continue");
            Add(Add(table, "RULE", "DocState", "None", "Queue", "*"), "ACTION", "Type", "sendjob", "Queue", "QVerify", "Command", "3");
            string target;
            Assert.Equal(EPROCESSJOB.eSendJob, Route(table, 100, out target));
            Assert.Equal("QVerify", target);
        }

        [Fact]
        public void JobThatNoRuleMatches_GoesToTheDefaultSupervisor()
        {
            DNode table = new DGraphClass().Root.CreateChild("WFTABLE");
            // The only rule requires DocState Approved; with no rule applying, the job is expected
            // to go to the default supervisor.
            Add(Add(table, "RULE", "DocState", "Approved", "Queue", "*"), "ACTION", "Type", "sendjob", "Queue", "QExport", "Command", "0");
            string target;
            Assert.Equal(EPROCESSJOB.eSendToDefaultSupervisor, Route(table, 100, out target));
        }

        [Fact]
        public void SplitTagsOfABatch_AreCutInTurnWithUntaggedPartsLast()
        {
            // Tags: B on the first child, " A " on a grandchild below an untagged child, and B
            // again on the third child.
            SuperDoc batch = Connected(@"Import\Test").CreateSuperDoc();
            batch.CreateChild()["SplitTag"] = "B";
            SuperDoc untagged = batch.CreateChild();
            untagged.CreateChild()["SplitTag"] = " A ";
            batch.CreateChild()["SplitTag"] = "B";
            MethodInfo scan = typeof(FSController).GetMethod("scanForSplitTags", BindingFlags.NonPublic | BindingFlags.Instance);
            List<string> tags = (List<string>)scan.Invoke(new FSController(), new object[] { batch });
            // B appears once although it is set twice, " A " comes back trimmed, and the empty tag
            // for untagged parts comes last.
            Assert.Equal(new[] { "B", "A", "" }, tags);
        }

        [Fact] // job: cutting batches by split tags, the FS connector's batch files rewritten as graphs (the first folder below the batch is cut as well)
        public void ProjectMarkedToSplitOut_IsCutIntoANewBatchWithItsPages()
        {
            Workflow(r =>
            {
                r.CreateChild("WFTABLE");
                // BATCH_ID_RULE derives the new batch's BatchId from the source batch, so
                // $(BatchId)_cut turns B7 into B7_cut.
                r.CreateChild("BATCH_SPLITTING").CreateChild("BATCH_ID_RULE").SetValueString("$(BatchId)_cut");
            });
            Controller import = Connected(@"Import\Test");
            SuperDoc batch = import.CreateSuperDoc();
            batch["BatchId"] = "B7";
            // cut is marked SplitOut with tag A and holds a page image two levels down; stay has
            // no mark and must remain in the source batch.
            SuperDoc cut = batch.CreateChild(), stay = batch.CreateChild();
            stay.CreateChild().CreateChild();
            cut["SplitOut"] = true;
            cut["SplitTag"] = "A";
            cut.CreateChild().CreateChild()["FScanImage"] = new byte[] { 1, 2, 3 };
            import.SendJob("QWFC", batch, 100);
            FSController service = Start();
            try
            {
                // Two job files in QConsole mark the split as finished; both batches are then read
                // back as level-3 documents.
                Assert.True(WaitFor(() => Directory.GetFiles(Path.Combine(Queues, "QConsole"), "*.xml").Length == 2));
            }
            finally
            {
                service.StopService();
            }
            Controller console = Connected(@"Analyze\Test");
            SuperDoc source = console.GetSuperDoc(3, batch.Id, false), made = null;
            // The level-3 document that isn't the source batch is the one the split made.
            foreach (string id in (object[])console.GetSuperDocList(3))
                if (id != batch.Id) made = console.GetSuperDoc(3, id, false);
            Assert.Equal(1, source.Children.Count);
            Assert.Equal(stay.Id, source.Children[0].Id);
            Assert.Equal("B7_cut", made["BatchId"]);
            // The image sits three levels below the new batch, so the cut part moved with its
            // pages, and SplitOut is cleared on it.
            Assert.Equal(new byte[] { 1, 2, 3 }, made.Children[0].Children[0].Children[0]["FScanImage"]);
            Assert.False((bool)made.Children[0]["SplitOut"]);
        }

        [Fact] // a part marked SplitOut without a split tag is cut out in the last, untagged pass
        public void UntaggedPartMarkedToSplitOut_IsCutIntoANewBatch()
        {
            Workflow(r =>
            {
                r.CreateChild("WFTABLE");
                r.CreateChild("BATCH_SPLITTING").CreateChild("BATCH_ID_RULE").SetValueString("$(BatchId)_cut");
            });
            Controller import = Connected(@"Import\Test");
            SuperDoc batch = import.CreateSuperDoc();
            batch["BatchId"] = "B8";
            SuperDoc cut = batch.CreateChild();
            // The second child holds three levels and stays behind. cut has no SplitTag, so only
            // the final untagged pass can move it.
            batch.CreateChild().CreateChild().CreateChild();
            cut["SplitOut"] = true;
            cut.CreateChild().CreateChild();
            import.SendJob("QWFC", batch, 100);
            FSController service = Start();
            try
            {
                Assert.True(WaitFor(() => Directory.GetFiles(Path.Combine(Queues, "QConsole"), "*.xml").Length == 2));
            }
            finally
            {
                service.StopService();
            }
            // Only the untagged child that wasn't marked remains in the source batch.
            Assert.Equal(1, Connected(@"Analyze\Test").GetSuperDoc(3, batch.Id, false).Children.Count);
        }

        [Fact] // job: the workflow reloads when a CID is saved through the runtime (the file the profile's CIDFile names)
        public void CidSavedThroughTheRuntime_ReloadsTheWorkflow()
        {
            // The first workflow gives every job result 100 the command 1.
            Workflow(r => Add(Add(r.CreateChild("WFTABLE"), "RULE", "DocState", "*", "Queue", "*", "Result", "100"), "ACTION", "Type", "sendjob", "Queue", "QAnalyze", "Command", "1"));
            FSController service = Start();
            try
            {
                // The sleeps give the service time to load the first workflow and then to notice
                // the saved CID; the job sent afterwards must carry command 2 from the new rule.
                Thread.Sleep(2000);
                Workflow(r => Add(Add(r.CreateChild("WFTABLE"), "RULE", "DocState", "*", "Queue", "*", "Result", "100"), "ACTION", "Type", "sendjob", "Queue", "QAnalyze", "Command", "2"));
                Thread.Sleep(3000);
                Controller import = Connected(@"Import\Test");
                import.SendJob("QWFC", import.CreateSuperDoc(), 100);
                Controller analyze = Connected(@"Analyze\Test");
                Assert.True(WaitFor(() => analyze.GetJob()));
                Assert.Equal(2, analyze.CurrentJob.Command);
            }
            finally
            {
                service.StopService();
            }
        }

        [Fact]
        public void ComponentFromItsRegistryEntry_IsStartedOnceAndKeptRunning()
        {
            Workflow(r => r.CreateChild("WFTABLE"));
            string dir = Path.Combine(root, "bin");
            Directory.CreateDirectory(dir);
            string exe = Path.Combine(dir, "comp.exe"), started = Path.Combine(dir, "started.txt");
            // comp.exe is a shell script that appends its arguments to started.txt and sleeps 20
            // s, so it is still running during the check.
            File.WriteAllText(exe, "#!/bin/sh\necho \"$@\" >> \"" + started + "\"\nsleep 20\n");
            // chmod marks the script executable so that it can be started on a Unix host.
            Process.Start("chmod", "+x " + exe).WaitForExit();
            // The component is registered under DBManager 2.0 with a working directory and an EXE
            // path relative to it.
            using (RegistryKey k = Registry.LocalMachine.CreateSubKey(@"Software\Zendelor\WOM\Components\DBManager\2.0"))
            {
                k.SetValue("Workingdirectory", dir);
                k.SetValue("EXEPath", "comp.exe");
            }
            FSController service = Start();
            try
            {
                Assert.True(WaitFor(() => File.Exists(started)));
                // The 3 s wait leaves room for a second start to show up in started.txt; one line
                // proves a single start with the arguments /profile=comp_FS /NOGUI.
                Thread.Sleep(3000);
            }
            finally
            {
                service.StopService();
            }
            Assert.Equal(new[] { "/profile=comp_FS /NOGUI" }, File.ReadAllLines(started));
        }

        [Fact]
        public void JobOlderThanItsQueueTimeout_IsMovedToQConsole()
        {
            Workflow(r =>
            {
                r.CreateChild("WFTABLE");
                // QOld gets JobInQueueTimeOut 30. old's last access is set an hour back and is
                // expected to exceed it, while fresh was just written.
                Add(r.CreateChild("QUEUETABLE"), "QUEUE", "Name", "QOld", "JobInQueueTimeOut", "30");
            });
            Directory.CreateDirectory(Path.Combine(Queues, "QOld"));
            string old = Path.Combine(Queues, "QOld", "a.xml"), fresh = Path.Combine(Queues, "QOld", "b.xml");
            File.WriteAllText(old, "<Job />");
            File.WriteAllText(fresh, "<Job />");
            File.SetLastAccessTime(old, DateTime.Now.AddHours(-1));
            FSController service = Start();
            try
            {
                // The expired job is expected in QConsole as job00001.xml; afterwards old must be
                // gone from QOld and fresh must still be there.
                Assert.True(WaitFor(() => File.Exists(Path.Combine(Queues, "QConsole", "job00001.xml"))));
            }
            finally
            {
                service.StopService();
            }
            Assert.False(File.Exists(old));
            Assert.True(File.Exists(fresh));
        }

        [Fact]
        public void WebModeWithoutTheIpsKeyFile_WritesTheErrorFileAndSetsLicenceMode7()
        {
            // With no key file the error file holds the resource text LicNotExisting, and
            // LicenseMode 7 is expected in the DCore key.
            Assert.Equal(Properties.Resources.LicNotExisting, RunInWebMode(null));
            using (RegistryKey k = Registry.LocalMachine.OpenSubKey(@"Software\Zendelor\Jalnevo\DCore"))
            {
                Assert.Equal(7, k.GetValue("LicenseMode"));
            }
        }

        [Fact] // web mode with a key file: the licence file the runtime is given (LicenseMode 7) is refused at Connect, as every licence
        public void WebModeWithAnEmptyIpsKeyFile_IsRefusedAtConnect()
        {
            Assert.Contains("grants no licence", RunInWebMode(""));
        }

        /// <summary>Starts the controller in web mode (the IPS folder in the registry, with the key file's text unless null) and answers the error file it writes.</summary>
        private string RunInWebMode(string keyFile)
        {
            // cfg below the IPS folder holds the key file and receives ipsfs.error; the service
            // finds the folder through the X4D value of the registry key written below.
            string ips = Path.Combine(root, "IPS");
            Directory.CreateDirectory(Path.Combine(ips, "cfg"));
            if (keyFile != null) File.WriteAllText(Path.Combine(ips, "cfg", "ipsfs.key"), keyFile);
            using (RegistryKey k = Registry.LocalMachine.CreateSubKey(@"Software\I.R.I.S.\BRAROZOPowerscan 10"))
            {
                k.SetValue("X4D", ips);
            }
            string error = Path.Combine(ips, "cfg", "ipsfs.error");
            FSController service = Start();
            try
            {
                Assert.True(WaitFor(() => File.Exists(error)));
            }
            finally
            {
                service.StopService();
            }
            // The error file's text is the result; the wait above guarantees it exists.
            return File.ReadAllText(error);
        }
    }
}
