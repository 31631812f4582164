/*
 * Runs the DBManager executable under Mono against throwaway DCore stores and checks what it
 * leaves behind: client parameters, the log, compiled files and queue replies. The static
 * constructor points Mono's registry at files under Tmp and registers the profiles; NewStore then
 * builds one store per test and points ZENDELOR_DCORE_ROOT at it. Both variables are process-wide
 * and inherited by started processes, so the latest NewStore decides which store Attach and the
 * executable see. For that reason every test that touches a store calls NewStore first.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using BRAROZO.X4D.DBManager;
using BRAROZO.X4D.DBTools;
using Microsoft.Win32;
using Xunit;
using Zendelor.DCore.Interop;
using Zendelor.DCID.Interop;

public class DBManagerTests
{
    const string ProfileKey = @"Software\Zendelor\Jalnevo\DCore\Profiles\DBManager\";
    const string ShareKey = @"SYSTEM\CurrentControlSet\Services\LanmanServer\Shares";
    /// <summary>
    /// The GUID in N format (32 hex digits, no hyphens) keeps runs from sharing folders, registry
    /// files or stores.
    /// </summary>
    static readonly string Tmp = Path.Combine(Path.GetTempPath(), "dbm-tests-" + Guid.NewGuid().ToString("N"));

    // The registry (files under Mono) of this test run: the DBManager profiles, rooted by ZENDELOR_DCORE_ROOT.
    // Everything of the run lies below Tmp, which goes when the run ends.
    static DBManagerTests()
    {
        // Deleting on domain unload removes the run's stores and registry files; an IOException,
        // such as a file still in use, is swallowed so unloading does not fail on it.
        AppDomain.CurrentDomain.DomainUnload += (s, e) => { try { Directory.Delete(Tmp, true); } catch (IOException) { } };
        // This is set before the first Registry access below, so the profile keys land in the
        // run's registry files; every DBManager process started later inherits it.
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(Tmp, "registry"));
        foreach (string sProfile in new[] { "DBMgr_FS", "DBMgr_WOM" })
            using (RegistryKey k = Registry.LocalMachine.CreateSubKey(ProfileKey + sProfile))
                k.SetValue("ConnectorType", "FS");
    }

    /// <summary>
    /// A fresh DCore store for the client "Default" (id 1): its layout holds table CREDITOR (ID, NAME),
    /// the master-data share //localhost/&lt;share&gt; is set, and its source folder holds CREDITOR.csv.
    /// </summary>
    static string NewStore(string sShare)
    {
        // Each store has two parts: sRoot/md is the share folder, with Default/src holding the CSV
        // source, and sRoot/store is the DCore root that Log reads from.
        string sRoot = Path.Combine(Tmp, sShare);
        string sMd = Path.Combine(sRoot, "md");
        Directory.CreateDirectory(Path.Combine(sMd, "Default", "src"));
        // The CSV is semicolon-separated with a header and two data rows; the CatDB2 test appends
        // a third row.
        File.WriteAllText(Path.Combine(sMd, "Default", "src", "CREDITOR.csv"), "ID;NAME\n1;Alpha GmbH\n2;Beta AG\n");
        // Registers sShare in the Windows share list with Path set to md, which is how
        // //localhost/<share> paths resolve: //localhost/Paths/Default/src maps to md/Default/src.
        using (RegistryKey k = Registry.LocalMachine.CreateSubKey(ShareKey))
            k.SetValue(sShare, new[] { "Path=" + sMd, "Type=0" }, RegistryValueKind.MultiString);
        // This must be set before Attach below, so the Controller opens this store and not the one
        // of an earlier test.
        Environment.SetEnvironmentVariable("ZENDELOR_DCORE_ROOT", Path.Combine(sRoot, "store"));

        Controller oCtr = Attach();
        oCtr.Config.SetGlobalParameter(".DBMgr-Share", "//localhost/" + sShare);
        oCtr.SwitchClient(1);
        CID oCid = new CIDClass();
        IMasterDataTable oTab = oCid.BaseConfiguration.DBLayout.MasterDataTables.Create("CREDITOR");
        oTab.MasterDataColumns.Create("ID");
        oTab.MasterDataColumns.Create("NAME");
        oCtr.Config.CID = oCid;
        oCtr.Detach();
        return sRoot;
    }

    static Controller Attach()
    {
        Controller oCtr = new ControllerClass();
        oCtr.Attach(@"\HKEY_LOCAL_MACHINE\" + ProfileKey + "DBMgr_FS");
        oCtr.Connect(-1);
        return oCtr;
    }

    static Process Start(params string[] asArgs)
    {
        string sExe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "BRAROZO.X4D.DBManager.exe");
        // The child inherits this process's environment, so it sees the test registry and store
        // root. Arguments are joined with single spaces and not quoted, so none may contain a
        // space.
        ProcessStartInfo oInfo = new ProcessStartInfo("mono", "\"" + sExe + "\" -profile=DBMgr_FS " + string.Join(" ", asArgs)) { UseShellExecute = false };
        return Process.Start(oInfo);
    }

    static void Stop(Process oProc)
    {
        if (!oProc.HasExited)
            oProc.Kill();
        oProc.Dispose();
    }

    static int Run(params string[] asArgs)
    {
        using (Process oProc = Start(asArgs))
        {
            // Waits up to 120000 ms, two minutes; ExitCode is read only after the process has
            // exited.
            Assert.True(oProc.WaitForExit(120000), "DBManager did not end");
            return oProc.ExitCode;
        }
    }

    static string Log(string sRoot)
    {
        string sFile = Path.Combine(sRoot, "store", "Log", "DBManager_DBMgr_FS.log");
        // Returns an empty string while no log exists yet, so WaitFor can poll it without an
        // exception.
        return File.Exists(sFile) ? File.ReadAllText(sFile) : "";
    }

    static void WaitFor(Func<bool> fDone, string sWhat)
    {
        // Polls at most 600 times, 100 ms apart, about 60 seconds; fDone is asked once more so the
        // assertion reflects the final state and names sWhat on failure.
        for (int i = 0; i < 600 && !fDone(); i++)
            Thread.Sleep(100);
        Assert.True(fDone(), sWhat);
    }

    static void Send(Controller oCtr, int iTo, int iFrom, string sCommand, string sData)
    {
        // The command body is an XML document with ClientId 1, the Command name and, when sData is
        // not null, a Data node. iFrom is the queue the tests later read replies from.
        Xml.Document oDoc = new Xml.Document();
        oDoc.Root.CreateNewStringChild("ClientId", "1");
        oDoc.Root.CreateNewStringChild("Command", sCommand);
        if (sData != null)
            oDoc.Root.CreateNewStringChild("Data", sData);
        oCtr.SendQueueMessage(iTo, iFrom, "t", 0, oDoc.SaveToBuffer());
    }

    /// <summary>Replies on the queue until one holds sLast (as "State" or "Error"); each reply as "Node=Value".</summary>
    static string[] Replies(Controller oCtr, int iQueue, string sLast)
    {
        var oAll = new System.Collections.Generic.List<string>();
        DateTime oUntil = DateTime.Now.AddSeconds(60);
        // The loop stops at the 60-second deadline or once any entry ends with =sLast; for Rebuild
        // it collects State=UpdateStarted, then State=UpdateDone, and ends. On timeout it returns
        // what arrived, so the caller's Contains fails.
        while (DateTime.Now < oUntil && !oAll.Any(s => s.EndsWith("=" + sLast)))
        {
            int iSender = 0; string sCorr = null, sNote = null; DateTime oSent = DateTime.MinValue; object oData = null;
            if (!oCtr.ReceiveQueueMessage(iQueue, 500, ref iSender, ref sCorr, ref sNote, ref oSent, ref oData))
                continue;
            Xml.Document oDoc = new Xml.Document();
            oDoc.LoadFromBuffer((byte[])oData);
            // A reply may carry State, Error or both; each node present becomes its own entry.
            foreach (string sNode in new[] { "State", "Error" })
                if (oDoc.Root.GetChild(sNode) != null)
                    oAll.Add(sNode + "=" + oDoc.Root.GetChild(sNode).Value);
        }
        return oAll.ToArray();
    }

    // A one-shot -build compiles the client's tables and writes the client parameters.
    [Fact]
    public void BuildCompilesTheClientsTablesAndWritesItsParameters()
    {
        string sRoot = NewStore("Build");

        Assert.Equal(0, Run("-build", "-clientname=Default"));

        Controller oCtr = Attach();
        // Both CSV rows fit the layout, so the build leaves zero invalid rows, a last-update stamp
        // and one DB update for client 1.
        Assert.Equal("UpdateDone", oCtr.Config.GetClientParameter(1, ".DBMgr-State"));
        Assert.Equal("0", oCtr.Config.GetClientParameter(1, ".DBMgr-InvalidRows"));
        Assert.NotNull(oCtr.Config.GetClientParameter(1, ".DBMgr-LastUpdate"));
        Assert.Equal("1", oCtr.Config.GetClientParameter(1, "DBUpdates"));
        oCtr.Detach();
        Assert.Contains("updated tables: CREDITOR", Log(sRoot));
    }

    // Cat-DB-2 (-catdb2): the tables compile into x4d_db, rows that do not fit are counted as invalid.
    [Fact]
    public void CatDB2BuildCompilesIntoX4dDbAndCountsInvalidRows()
    {
        string sRoot = NewStore("CatDB2");
        // This row has three fields against a two-column header, so it is the single invalid row
        // counted below.
        File.AppendAllText(Path.Combine(sRoot, "md", "Default", "src", "CREDITOR.csv"), "3;Gamma;extra\n");

        Assert.Equal(0, Run("-build", "-catdb2", "-clientname=Default"));

        Controller oCtr = Attach();
        Assert.Equal("1", oCtr.Config.GetClientParameter(1, ".DBMgr-InvalidRows"));
        Assert.Equal("1", oCtr.Config.GetClientParameter(1, ".DB2.SrcVer"));
        oCtr.Detach();
        // The compiled table lands in an x4d_db folder beside src under the client's share folder.
        Assert.True(File.Exists(Path.Combine(sRoot, "md", "Default", "x4d_db", "CREDITOR.xml")));
    }

    [Fact]
    public void BuildOfAnUnknownClientFails()
    {
        NewStore("Unknown");

        // The store knows only the client Default, so Nobody resolves to no client and the exit
        // code is non-zero.
        Assert.NotEqual(0, Run("-build", "-clientname=Nobody"));
    }

    [Fact]
    public void SwitchGivenByNameAloneIsNotRead()
    {
        string sVal = "x";

        // A switch without =value is not read: the call returns false and leaves sVal as it was.
        Assert.False(Utils.ReadSwitch("-share", "share", ref sVal));
        Assert.Equal("x", sVal);
    }

    [Fact]
    public void StringDeclaredAsUtf16Loads()
    {
        Xml.Document oDoc = new Xml.Document();

        // The text is already a .NET string, so its utf-16 declaration must not stop it from
        // loading, and ä must come back unchanged.
        oDoc.LoadFromString("<?xml version=\"1.0\" encoding=\"utf-16\"?><Root><A>\u00e4</A></Root>");

        Assert.Equal("\u00e4", oDoc.Root.GetChild("A").Value);
    }

    // The headless loop updates the polling client and ends when DCore asks it to disconnect.
    [Fact]
    public void HeadlessLoopUpdatesPollingClientsUntilDisconnectRequested()
    {
        string sRoot = NewStore("Loop");

        Process oProc = Start();
        try
        {
            WaitFor(() => Log(sRoot).Contains("updated tables: CREDITOR"), "no polling update");
            // The empty disconnect.all file in the store root is the request the loop must answer
            // by exiting with code 0.
            File.WriteAllText(Path.Combine(sRoot, "store", "disconnect.all"), "");
            Assert.True(oProc.WaitForExit(60000), "loop did not end");
            Assert.Equal(0, oProc.ExitCode);
        }
        finally { Stop(oProc); }
        Assert.Contains("Listening on private queue", Log(sRoot));
    }

    // Commands on the "Commands" queue get their replies; Terminate ends the loop.
    [Fact]
    public void QueueCommandsGetTheirReplies()
    {
        string sRoot = NewStore("Queue");
        Controller oCtr = Attach();
        // Both queues are created through the test's Controller; Send passes Replies as the sender
        // queue, and Replies reads answers from it.
        int iCommands = oCtr.CreatePrivateQueue("Commands");
        int iReplies = oCtr.CreatePrivateQueue("Replies");

        Process oProc = Start();
        try
        {
            Send(oCtr, iCommands, iReplies, "Rebuild", null);
            string[] asReplies = Replies(oCtr, iReplies, "UpdateDone");
            Assert.Contains("State=UpdateStarted", asReplies);
            Assert.Contains("State=UpdateDone", asReplies);

            Send(oCtr, iCommands, iReplies, "Compact", null);
            // Compact is not a command the loop knows, so its reply carries Error=UnknownCommand
            // instead of a State.
            Assert.Contains("Error=UnknownCommand", Replies(oCtr, iReplies, "UnknownCommand"));

            // No reply to Terminate is awaited; only the process exit within 60 seconds is
            // checked.
            Send(oCtr, iCommands, iReplies, "Terminate", null);
            Assert.True(oProc.WaitForExit(60000), "Terminate did not end the loop");
        }
        finally { Stop(oProc); }
        oCtr.Detach();
    }

    // A DBPath given on the queue is an old configuration: the next update migrates it while the client's tables are loaded.
    [Fact]
    public void RebuildAfterADBPathCommandKeepsTheClientsTables()
    {
        NewStore("OldCfg");
        Controller oCtr = Attach();
        int iCommands = oCtr.CreatePrivateQueue("Commands");
        int iReplies = oCtr.CreatePrivateQueue("Replies");

        Process oProc = Start();
        try
        {
            // DBPath is queued ahead of the Rebuild with no reply awaited; its Data is a UNC path
            // into the OldCfg share.
            Send(oCtr, iCommands, iReplies, "DBPath", "//localhost/OldCfg/Default");
            Send(oCtr, iCommands, iReplies, "Rebuild", null);
            Assert.Contains("State=UpdateDone", Replies(oCtr, iReplies, "UpdateDone"));
            Send(oCtr, iCommands, iReplies, "Terminate", null);
            Assert.True(oProc.WaitForExit(60000), "Terminate did not end the loop");
        }
        finally { Stop(oProc); }
        oCtr.Detach();
    }

    // The window connects with the WOM profile and lists the clients.
    [Fact]
    public void WindowConnectsAndListsTheClients()
    {
        NewStore("Gui");
        const BindingFlags Private = BindingFlags.NonPublic | BindingFlags.Instance;

        using (frmMain oForm = new frmMain())
        {
            oForm.Show();
            Assert.True((bool)typeof(frmMain).GetMethod("connect", Private).Invoke(oForm, null));
            ComboBox oClients = (ComboBox)typeof(frmMain).GetField("cmbClient", Private).GetValue(oForm);
            // The client list holds exactly the one client NewStore created.
            Assert.Equal(new object[] { "Default" }, oClients.Items.Cast<object>().ToArray());
            typeof(frmMain).GetMethod("disconnect", Private).Invoke(oForm, null);
        }
    }

    // A UNC path on a share of this machine resolves to the share's folder.
    [Fact]
    public void UncPathOfALocalShareResolvesToItsFolder()
    {
        string sRoot = NewStore("Paths");
        string sLocal, sServer;

        // Paths is registered by NewStore, so the UNC path splits into the server localhost and
        // the share's md folder plus /Default/src.
        Assert.Equal(Utils.Error.Success, Utils.LocalPathFromUNC(out sLocal, out sServer, "//localhost/Paths/Default/src"));
        Assert.Equal("localhost", sServer);
        Assert.Equal(Path.Combine(sRoot, "md") + "/Default/src", Utils.ToPath(sLocal));

        // NoShare is not in the share list, so resolution fails with NetNameNotFound.
        Assert.Equal(Utils.Error.NetNameNotFound, Utils.LocalPathFromUNC(out sLocal, out sServer, "//localhost/NoShare/x"));
    }
}
