/*
 * Drives the add-in manager and its storage manager against a throwaway runtime root. AddInFixture
 * builds that root once, and every test in AddInManagerTests shares it through xUnit's class
 * fixture. The fixture points the registry into the root, writes a connector profile, then
 * attaches and connects a controller. It also gives a CID an invoice document and a VSTA
 * repository listing this test assembly as the data-script add-in "Test", and hands that CID to
 * the controller. Manager tests create a manager by ProgId and connect it to the controller, most
 * then loading the add-ins for the role "Validation", and call CleanUp when done. The storage
 * tests unpack a VB template zip built on the fly, and the import test swaps the CID's repository
 * and fires events through the controller's script manager.
 */
using System;
using System.IO;
using Microsoft.VisualBasic;
using Microsoft.Win32;
using Xunit;
using Zendelor.AddIn;
using Zendelor.AddIn.AddInManager;
using Zendelor.DCID.Interop;
using Zendelor.DCore.Interop;
using Zendelor.LibDGraph2.Interop;
using Manager = Zendelor.AddIn.AddInManager.AddInManager;

/// <summary>
/// A runtime root with a registry profile, a CID whose add-in repository holds this test assembly as the data-script
/// add-in "Test" (deployed as DataScript/Test/X4DTestAddIn.dll), and an add-in manager created by its ProgId.
/// </summary>
public sealed class AddInFixture : IDisposable
{
    /// <summary>
    /// A fresh folder per fixture, named with a new GUID, so nothing written below meets files of
    /// another run; Dispose deletes it again.
    /// </summary>
    public readonly string Root = Path.Combine(Path.GetTempPath(), "addin-tests-" + Guid.NewGuid().ToString("N"));
    public readonly ControllerClass Controller = new ControllerClass();
    public readonly CID Cid = new CIDClass();

    public AddInFixture()
    {
        // Mono keeps its file-based registry where this variable points, so the profile key
        // written next lands inside Root; it is set before that key is created.
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(Root, "registry"));
        // The key path ends in the same Server\AddInTests that Attach is given below, and its Root
        // value is the temporary folder.
        using (RegistryKey cp = Registry.LocalMachine.CreateSubKey(@"Software\Zendelor\Jalnevo\DCore\Profiles\Server\AddInTests\ConnectorProfile"))
            cp.SetValue("Root", Root);
        Directory.CreateDirectory(Path.Combine(Root, "Config", "UserTables"));
        // LoadingAnAddIn_RegistersADebugHostOfThisProcess later reads rows of this table through
        // Config.GetUserParameterRowList("VSTADebugging", ...).
        File.WriteAllText(Path.Combine(Root, "Config", "UserTables", "VSTADebugging.xml"), "<Table />");   // the debug hosts' table
        Controller.Attach(@"Server\AddInTests");
        Controller.Connect();
        IDocumentTemplate template = Cid.DocumentTemplates.Create("InvoiceTemplate");
        // The document name "Invoice" is the one that InvoiceDocumentHandler and the constraint
        // tests use.
        Cid.Documents.Create("Invoice", "InvoiceTemplate");
        string deployed = Path.Combine(Root, "AddIns", "DataScript", "Test", "X4DTestAddIn.dll");
        Directory.CreateDirectory(Path.GetDirectoryName(deployed));
        // The test assembly itself, which holds TestScriptApp, becomes the add-in binary. It is
        // named after the pattern X4D<name>AddIn.dll that the import test and CreateAddIn's
        // AssemblyName also follow.
        File.Copy(typeof(TestScriptApp).Assembly.Location, deployed);
        var repository = new DGraphClass();
        // The entry is saved under a node "AddIns" of a new graph with no role added. That graph
        // becomes the CID's custom node "VSTA", which the import test later replaces on this same
        // shared CID.
        new AddInEntry(EAddInType.DataScript, "Test").SaveToCustomNode(repository.Root.CreateChild("AddIns"));
        Cid.BaseConfiguration.set_CustomNode("VSTA", repository);
        Controller.Config.CID = Cid;
    }

    public Manager CreateManager()
    {
        // Created through its ProgId by late binding, not with new, so the registered COM class is
        // what the tests exercise.
        var manager = (Manager)Interaction.CreateObject("Zendelor.AddIn.AddInManager");
        ((StorageManager)manager.StorageManager).AddInDirectory = Path.Combine(Root, "AddIns");
        return manager;
    }

    public void Dispose()
    {
        Controller.Disconnect();
        // Only an IOException from the delete is swallowed; any other exception still leaves
        // Dispose.
        try { Directory.Delete(Root, true); } catch (IOException) { }
    }
}

public partial class AddInManagerTests : IClassFixture<AddInFixture>
{
    readonly AddInFixture f;
    public AddInManagerTests(AddInFixture fixture) { f = fixture; }

    [Fact]
    public void LoadsTheDataScriptAddInOfTheCid_AndPublishesItsHandlersAndConstraints()
    {
        Manager manager = f.CreateManager();
        manager.Connect(f.Controller);
        manager.LoadAddInsForComponentRole(EAddInType.DataScript, "Validation", 1);
        try
        {
            // AmountFieldHandler overrides only OnValidate, so OnApprove is expected to count as
            // absent for the same field.
            Assert.True(manager.ExistsDataEvent(EDataHandlerType.Field, "OnValidate", "Amount"));
            Assert.False(manager.ExistsDataEvent(EDataHandlerType.Field, "OnApprove", "Amount"));
            Assert.True(manager.ExistsConstraint("Invoice", "GrossIsNetPlusVat"));
            ConstraintInfo c = manager.GetConstraints("Invoice")["GrossIsNetPlusVat"];
            // The three fields are the three X4DUseField attributes on CheckGross: Net, Vat and
            // Gross.
            Assert.Equal(3, c.Fields.Count);
        }
        finally { manager.CleanUp(); }
    }

    [Fact]
    public void LoadingAnAddIn_RegistersADebugHostOfThisProcess()
    {
        Manager manager = f.CreateManager();
        manager.Connect(f.Controller);
        manager.LoadAddInsForComponentRole(EAddInType.DataScript, "Validation", 1);
        // Each filter row is column, operator and value; together they select rows of this process
        // for data-script add-ins.
        object[] filter = { new object[] { "PROCESS_ID", "=", System.Diagnostics.Process.GetCurrentProcess().Id }, new object[] { "ADDIN_TYPE", "=", "DataScript" } };
        int[] rows = (int[])f.Controller.Config.GetUserParameterRowList("VSTADebugging", filter, null, 10);
        // Exactly one matching row is expected, and its PIPE_ID is expected to be an empty string.
        Assert.Single(rows);
        Assert.Equal("", f.Controller.Config.GetUserParameter("VSTADebugging", rows[0], "PIPE_ID"));
        manager.CleanUp();
    }

    [Fact]
    public void ConnectingAnotherController_LogsToTheNewController()
    {
        // A second profile whose root sits below the first, so its log folder is Root/Second/Log
        // and can be told apart from the fixture controller's.
        using (RegistryKey cp = Registry.LocalMachine.CreateSubKey(@"Software\Zendelor\Jalnevo\DCore\Profiles\Server\AddInTests2\ConnectorProfile"))
            cp.SetValue("Root", Path.Combine(f.Root, "Second"));
        var second = new ControllerClass();
        second.Attach(@"Server\AddInTests2");
        Manager manager = f.CreateManager();
        manager.Connect(f.Controller);
        manager.Connect(second);
        try
        {
            // GetFiles(...)[0] throws if the second controller's log folder holds no .log file, so
            // reconnecting has to have written one there.
            string log = File.ReadAllText(Directory.GetFiles(Path.Combine(f.Root, "Second", "Log"), "*.log")[0]);
            Assert.Contains("AddInManager connected", log);
        }
        finally { manager.CleanUp(); }
    }

    /// <summary>A storage manager below the root's folder of that name, with the data-script add-in "Orders" made from a VB template.</summary>
    StorageManager CreateOrdersAddIn(string folder)
    {
        // The zip is built only once per fixture; the second caller of this helper finds it
        // already present under the shared Root and reuses it.
        string templates = Path.Combine(f.Root, "Templates");
        Directory.CreateDirectory(Path.Combine(templates, "VB"));
        if (!File.Exists(Path.Combine(templates, "VB", "DataScript.zip")))
            using (var zip = System.IO.Compression.ZipFile.Open(Path.Combine(templates, "VB", "DataScript.zip"), System.IO.Compression.ZipArchiveMode.Create))
            {
                // Disposing the writer closes the entry's stream before the next CreateEntry,
                // which a ZipArchive in Create mode needs, as it allows one open entry at a time.
                Action<string, string> add = (name, text) => { using (var w = new StreamWriter(zip.CreateEntry(name).Open())) w.Write(text); };
                zip.CreateEntry("DataScript/");             // a template holds its folders as entries of their own
                zip.CreateEntry("DataScript/DataScript/");
                add("DataScript/DataScript.sln", "Project(\"{F184B08F-C81C-45F6-A57F-5ABD9991F28F}\") = \"DataScript\", \"DataScript\\DataScript.vbproj\", \"{1}\"\r\nEndProject\r\n");
                add("DataScript/DataScript/DataScript.vbproj", "<Project><PropertyGroup><AssemblyName>DataScript</AssemblyName></PropertyGroup></Project>");
                add("DataScript/DataScript/DataScriptApp.designer.vb", "Imports Zendelor.AddIn\r\nPartial Public Class DataScriptApp\r\n    Inherits Zendelor.AddIn.DataScriptApplication\r\nEnd Class\r\n");
            }
        // Each caller names its own folder, so the create and rename tests never meet the same
        // "Orders" add-in.
        var storage = new StorageManager { AddInDirectory = Path.Combine(f.Root, folder), AddInTemplateDirectory = templates };
        storage.SetCID(new CIDClass());
        // Expected by the callers: the template entry DataScript/DataScript/DataScript.vbproj is
        // unpacked as <folder>/DataScript/Orders/Orders/Orders.vbproj, with its AssemblyName
        // DataScript becoming X4DOrdersAddIn.
        storage.CreateAddIn(EAddInType.DataScript, EAddInLanguage.VB, "Orders");
        return storage;
    }

    [Fact]
    public void CreateAddIn_UnpacksTheLanguageTemplate_UnderTheNewName()
    {
        StorageManager storage = CreateOrdersAddIn("Created");

        string project = Path.Combine(f.Root, "Created", "DataScript", "Orders", "Orders", "Orders.vbproj");
        Assert.Contains("<AssemblyName>X4DOrdersAddIn</AssemblyName>", File.ReadAllText(project));
        Assert.Contains("\"Orders\", \"Orders\\Orders.vbproj\"", File.ReadAllText(Path.Combine(f.Root, "Created", "DataScript", "Orders", "Orders.sln")));
        Assert.True(storage.ExistsAddIn(EAddInType.DataScript, "Orders"));
        // A data-script add-in takes no roles, and the exact message is asserted.
        Assert.Equal("Roles can't be added to the DataScript addin", Assert.Throws<Exception>(() => storage.AddRoleToAddIn(EAddInType.DataScript, "Orders", "Validation")).Message);
    }

    [Fact]
    public void RenameAddIn_KeepsTheAddInUnderItsNewName()
    {
        StorageManager storage = CreateOrdersAddIn("Renamed");

        // After the rename the project is looked for as Invoices/Invoices/Invoices.vbproj, with
        // AssemblyName X4DInvoicesAddIn.
        storage.RenameAddIn(EAddInType.DataScript, "Orders", "Invoices");

        Assert.True(storage.ExistsAddIn(EAddInType.DataScript, "Invoices"));
        Assert.False(storage.ExistsAddIn(EAddInType.DataScript, "Orders"));
        Assert.Contains("<AssemblyName>X4DInvoicesAddIn</AssemblyName>", File.ReadAllText(Path.Combine(f.Root, "Renamed", "DataScript", "Invoices", "Invoices", "Invoices.vbproj")));
    }

    [Fact]
    public void StartIDE_OpensTheAddInsSolution_InTheScriptHostsIde()
    {
        Manager manager = f.CreateManager();
        manager.Connect(f.Controller);
        var addIn = new AddInEntry(EAddInType.DataScript, "Test");
        // Without a solution file in the add-in's folder, StartIDE is expected to fail with a
        // message containing "nicht gefunden".
        Assert.Contains("nicht gefunden", Assert.Throws<Exception>(() => manager.StartIDE(addIn, "Default", false)).Message);
        // An empty Test.sln beside the deployed DLL is enough to pass the lookup, so the second
        // call fails only later, at loading the IDE.
        File.WriteAllText(Path.Combine(f.Root, "AddIns", "DataScript", "Test", "Test.sln"), "");
        // the script host's IDE is not installed here
        Assert.StartsWith("Loading of the VSTA IDE failed", Assert.Throws<Exception>(() => manager.StartIDE(addIn, "Default", false)).Message);
        manager.CleanUp();
    }

    [Fact]
    public void TheImportWorkersScriptChannel_ReachesItsImportAddIn_ThroughTheRuntimesScriptManager()
    {
        // an import channel of this instance that runs the import add-in "Orders", deployed for the controller's role
        var channel = new BRAROZO.X4D.Import.Configuration.Configurations.VSTAAddInConfig("orders");
        // Enabled, the fixture controller's ClientId and a MapId built from its InstanceId tie the
        // channel to this running instance before it is committed and registered.
        channel.SetPropertyValue(channel.Enabled, true);
        channel.ClientId = f.Controller.Config.ClientId;
        channel.SetPropertyValue(channel.MapId, new BRAROZO.X4D.Import.Configuration.Configurations.MapIdClass(f.Controller.Config.InstanceId));
        channel.SetPropertyValue(channel.addin, "Orders");
        channel.Commit();
        new BRAROZO.X4D.Import.Configuration.ConfigurationHandling(f.Controller.Connector.ConnectionHandle, f.Controller).AddImportConfiguration(channel);
        string deployed = Path.Combine(f.Root, "AddIns", "Import", "Orders", "X4DOrdersAddIn.dll");
        Directory.CreateDirectory(Path.GetDirectoryName(deployed));
        File.Copy(typeof(TestImportApp).Assembly.Location, deployed, true);
        // The new repository replaces the shared CID's VSTA node, so it lists "Test" again for the
        // other tests besides "Orders", which gets the controller's component role.
        var repository = new DGraphClass();
        DNode addIns = repository.Root.CreateChild("AddIns");
        new AddInEntry(EAddInType.DataScript, "Test").SaveToCustomNode(addIns);
        var orders = new AddInEntry(EAddInType.Import, "Orders");
        orders.AddRole(f.Controller.ComponentRole);
        orders.SaveToCustomNode(addIns);
        f.Cid.BaseConfiguration.set_CustomNode("VSTA", repository);

        // as the import worker's ImportEvents asks and fires (event names prefixed "<add-in>%%<channel id>%%")
        string prefix = "Orders%%" + channel.Id + "%%";
        // TestImportApp overrides OnGetFirstBatch but not OnDeleteBatch, which is why one handler
        // exists and the other does not.
        Assert.True(f.Controller.ScriptManager.CompEventHandlerExists(prefix + "OnGetFirstBatch"));
        Assert.False(f.Controller.ScriptManager.CompEventHandlerExists(prefix + "OnDeleteBatch"));
        object result = null;
        object parameters = new object[0];
        Assert.True(f.Controller.ScriptManager.FireCompEvent(prefix + "OnGetFirstBatch", ref result, ref parameters));
        // The BatchListItem returned by OnGetFirstBatch arrives flattened to id, description and
        // state, the state eImpScanned being expected as the string "1".
        Assert.Equal(new object[] { "B0815", "Orders of the day", "1" }, (object[])result);
        // from the second event on the add-in's own remote agent takes the call
        result = null;
        Assert.True(f.Controller.ScriptManager.FireCompEvent(prefix + "OnGetFirstBatch", ref result, ref parameters));
        Assert.Equal("B0815", ((object[])result)[0]);
    }

    [Fact]
    public void FiresTheDocumentAndPageHandlers_IntoTheLoadedAddIn()
    {
        Manager manager = f.CreateManager();
        manager.Connect(f.Controller);
        manager.LoadAddInsForComponentRole(EAddInType.DataScript, "Validation", 1);
        try
        {
            Zendelor.DRID.Interop.RID rid = new Zendelor.DRID.Interop.RIDClass { Name = "Invoice" };
            // Gross starts empty; OnComplete fills it, so it must not be read as a number before
            // then.
            foreach (var nv in new[] { new[] { "Net", "100.00" }, new[] { "Vat", "19.00" }, new[] { "Gross", "" } })
                ((Zendelor.DRID.Interop.IField)rid.Regions.Create(nv[0], Zendelor.DRID.Interop.ERegionType.riField)).Value.Text = nv[1];
            Assert.True(manager.ExistsDataEvent(EDataHandlerType.Document, "OnComplete", "Invoice"));
            object[] parameters = { new SuperDocClass { Id = "D1", Level = 1 }, rid };
            // The handler returns true because the SuperDoc's Id "D1" is not null, and it writes
            // 100.00 + 19.00 = 119.00 into Gross, where decimal addition keeps two places.
            Assert.Equal(true, manager.FireDataEvent(EDataHandlerType.Document, "OnComplete", "Invoice", ref parameters, false, null));
            Assert.Equal("119.00", ((Zendelor.DRID.Interop.IField)rid.Regions["Gross"]).Value.Text);

            Assert.True(manager.ExistsDataEvent(EDataHandlerType.Page, "OnPageExtracted", ""));
            // The front page of the sheet with Id "P1" is passed with lCommand 1 and lStep 2.
            // GlobalPageHandler returns true only for page Id "P1_F" at step 2.
            object[] page = { ((Sheet)new SuperDocClass { Id = "P1", Level = 0 }.ClassData).FrontPage, 1, 2 };
            Assert.Equal(true, manager.FireDataEvent(EDataHandlerType.Page, "OnPageExtracted", "", ref page, false, null));
        }
        finally { manager.CleanUp(); }
    }

    [Fact]
    public void FiresFieldValidationsAndConstraints_IntoTheLoadedAddIn()
    {
        Manager manager = f.CreateManager();
        manager.Connect(f.Controller);
        manager.LoadAddInsForComponentRole(EAddInType.DataScript, "Validation", 1);
        try
        {
            Zendelor.DRID.Interop.RID rid = new Zendelor.DRID.Interop.RIDClass { Name = "Invoice" };
            Func<string, string, Zendelor.DRID.Interop.IField> field = (name, text) =>
            {
                var x = (Zendelor.DRID.Interop.IField)rid.Regions.Create(name, Zendelor.DRID.Interop.ERegionType.riField);
                x.Value.Text = text;
                return x;
            };
            // "12.50" parses under NumberStyles.Number in the invariant culture, so the first
            // validation is expected to pass.
            Zendelor.DRID.Interop.IField amount = field("Amount", "12.50");
            var fields = new Zendelor.Scripting.Interop.DictionaryClass();
            foreach (var nv in new[] { new[] { "Net", "100.00" }, new[] { "Vat", "19.00" }, new[] { "Gross", "119.00" } })
            {
                object key = nv[0], item = field(nv[0], nv[1]);
                fields.Add(ref key, ref item);
            }

            object[] parameters = { rid, amount };
            Assert.Equal(true, manager.FireDataEvent(EDataHandlerType.Field, "OnValidate", "Amount", ref parameters, false, null));
            amount.Value.Text = "twelve";
            // The parameters hold the same field object, so changing its text to "twelve" reaches
            // the handler, and the parse fails.
            Assert.Equal(false, manager.FireDataEvent(EDataHandlerType.Field, "OnValidate", "Amount", ref parameters, false, null));

            object[] constraint = { rid, fields };
            // CheckGross reads the dictionary's fields: 100.00 + 19.00 equals 119.00, so the
            // constraint passes.
            Assert.Equal(EConstraintReturnValue.ValidationOK, manager.FireConstraint("Invoice", "GrossIsNetPlusVat", null, ref constraint));
            ((Zendelor.DRID.Interop.IField)rid.Regions["Gross"]).Value.Text = "120.00";
            // The dictionary holds the fields created in rid's regions, so raising Gross to 120.00
            // is meant to reach CheckGross; 119.00 no longer equals 120.00.
            Assert.Equal(EConstraintReturnValue.ValidationFailed, manager.FireConstraint("Invoice", "GrossIsNetPlusVat", null, ref constraint));
            // A constraint name the add-in does not declare is expected to throw rather than to
            // return a failed value.
            Assert.Throws<Exception>(() => manager.FireConstraint("Invoice", "NoSuchConstraint", null, ref constraint));
        }
        finally { manager.CleanUp(); }
    }
}
