/*
 * Runs one VSTA import channel inside the test process and checks the whole round trip. It
 * connects under a fresh role and attaches the add-in manager to the shared controller. It then
 * registers script handlers under the channel's event prefix and drives the Scheduler through
 * init, first batch, import and a second lookup, and finally hands back an import error. The
 * closures share the imported and errors lists, which both steer the script's answers and carry
 * the assertions.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.IO;
using BRAROZO.X4D.Import.Channels;
using BRAROZO.X4D.Import.Common;
using BRAROZO.X4D.Import.Configuration;
using BRAROZO.X4D.Import.Configuration.Configurations;
using Microsoft.Win32;
using Xunit;
using Zendelor.DCore.Interop;
using Zendelor.Import.Interop;

namespace BRAROZO.X4D.Import.Tests
{
    /// <summary>The VSTA channel in the worker's own process: the script's handlers sit in the runtime's script manager.</summary>
    public class ScriptChannelTests
    {
        [Fact]
        public void ScriptChannel_ImportsTheScriptsBatchAndHandsImportErrorsToTheScript()
        {
            string root = Path.Combine(Path.GetTempPath(), "vsta" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(Path.Combine(root, "Config"));
            // Four document levels with BatchId declared only on level 3, the batch level the
            // script's CreateBatch writes to.
            File.WriteAllText(Path.Combine(root, "Config", "Config.xml"), "<Config><DocLevels Count=\"4\"><Level Index=\"3\"><Property Name=\"BatchId\"/></Level></DocLevels></Config>");
            // A fresh role per run gives the profile key its own registry path, so the store
            // settings of another run are never picked up.
            Connection.mRole = "ImportScript" + Guid.NewGuid().ToString("N");
            // The profile name comes from the command line: without /profile= it is Profile_WOM.
            using (RegistryKey k = Registry.LocalMachine.CreateSubKey(@"Software\Zendelor\Jalnevo\DCore\Profiles\" + Connection.mRole + @"\Profile_WOM"))
            {
                k.SetValue("Connector", "ConnectorFS.Connector");
                using (RegistryKey cp = k.CreateSubKey("ConnectorProfile")) cp.SetValue("Root", root);
            }
            Assert.True(Connection.Connect());
            // the add-in manager (054), which the script manager hands the project add-ins' events to, takes the worker's controller
            object addIns = Microsoft.VisualBasic.Interaction.CreateObject("Zendelor.AddIn.AddInManager");
            addIns.GetType().GetMethod("Connect", new[] { typeof(object) }).Invoke(addIns, new object[] { Globals.mController });

            VSTAAddInConfig conf = new VSTAAddInConfig("vsta", "ImportScript");
            conf.SetPropertyValue(conf.Enabled, true);
            conf.SetPropertyValue(conf.MapId, new MapIdClass(Connection.MapId));
            conf.Commit();
            // Handler names join the role, the channel id and the event name with %%; a handler
            // registered under any other name is not reached by this channel.
            string prefix = "ImportScript%%" + conf.Id + "%%";
            List<string> imported = new List<string>(), errors = new List<string>();
            ScriptManager script = Globals.mController.ScriptManager;
            script.SetCompEventHandler(prefix + "OnInit", a => EIMPORTSCRIPTRESULT.eSuccess);
            // Answers S1 until OnImportBatch has recorded a batch and null afterwards, which is
            // what makes the second OnGetFirstBatch below return null.
            script.SetCompEventHandler(prefix + "OnGetFirstBatch", a => imported.Count == 0 ? new object[] { "S1" } : null);
            script.SetCompEventHandler(prefix + "OnImportBatch", a =>
            {
                Connection.ScriptImportTools.CreateBatch().set_UserProperty("BatchId", (string)a[0]);
                Connection.ScriptImportTools.CommitBatch();
                imported.Add((string)a[0]);
                return EIMPORTSCRIPTRESULT.eSuccess;
            });
            script.SetCompEventHandler(prefix + "OnImportError", a => { errors.Add(a[0] + " " + a[1]); return EIMPORTSCRIPTRESULT.eSuccess; });

            Scheduler scheduler = new Scheduler();
            Assert.Equal(EIMPORTSCRIPTRESULT.eSuccess, scheduler.Init(new ReadOnlyCollection<BasicConfiguration>(new BasicConfiguration[] { conf })));
            BatchListItem next = scheduler.OnGetFirstBatch();
            // The scheduler prefixes the script's batch id with the channel id and |, giving
            // "<id>|S1".
            Assert.Equal(conf.Id + "|S1", next.Id);
            Assert.Equal(EIMPORTSCRIPTRESULT.eSuccess, scheduler.OnImportBatch(next.Id));
            Assert.Equal(new[] { "S1" }, imported);
            Assert.Single(Directory.GetFiles(Path.Combine(root, "Queues", "QWFC"), "*.xml"));
            Assert.Null(scheduler.OnGetFirstBatch());

            // The script handler receives the code and the id without the channel prefix, so it
            // records "-1 S1".
            scheduler.OnImportError(-1, next.Id);
            Assert.Equal(new[] { "-1 S1" }, errors);
            Connection.Disconnect();
        }
    }
}
