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
    public readonly string Root = Path.Combine(Path.GetTempPath(), "addin-tests-" + Guid.NewGuid().ToString("N"));
    public readonly ControllerClass Controller = new ControllerClass();
    public readonly CID Cid = new CIDClass();

    public AddInFixture()
    {
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(Root, "registry"));
        using (RegistryKey cp = Registry.LocalMachine.CreateSubKey(@"Software\Zendelor\Jalnevo\DCore\Profiles\Server\AddInTests\ConnectorProfile"))
            cp.SetValue("Root", Root);
        Directory.CreateDirectory(Path.Combine(Root, "Config", "UserTables"));
        File.WriteAllText(Path.Combine(Root, "Config", "UserTables", "VSTADebugging.xml"), "<Table />");   // the debug hosts' table
        Controller.Attach(@"Server\AddInTests");
        Controller.Connect();
        IDocumentTemplate template = Cid.DocumentTemplates.Create("InvoiceTemplate");
        Cid.Documents.Create("Invoice", "InvoiceTemplate");
        string deployed = Path.Combine(Root, "AddIns", "DataScript", "Test", "X4DTestAddIn.dll");
        Directory.CreateDirectory(Path.GetDirectoryName(deployed));
        File.Copy(typeof(TestScriptApp).Assembly.Location, deployed);
        var repository = new DGraphClass();
        new AddInEntry(EAddInType.DataScript, "Test").SaveToCustomNode(repository.Root.CreateChild("AddIns"));
        Cid.BaseConfiguration.set_CustomNode("VSTA", repository);
        Controller.Config.CID = Cid;
    }

    public Manager CreateManager()
    {
        var manager = (Manager)Interaction.CreateObject("Zendelor.AddIn.AddInManager");
        ((StorageManager)manager.StorageManager).AddInDirectory = Path.Combine(Root, "AddIns");
        return manager;
    }

    public void Dispose()
    {
        Controller.Disconnect();
        try { Directory.Delete(Root, true); } catch (IOException) { }
    }
}

public class AddInManagerTests : IClassFixture<AddInFixture>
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
            Assert.True(manager.ExistsDataEvent(EDataHandlerType.Field, "OnValidate", "Amount"));
            Assert.False(manager.ExistsDataEvent(EDataHandlerType.Field, "OnApprove", "Amount"));
            Assert.True(manager.ExistsConstraint("Invoice", "GrossIsNetPlusVat"));
            ConstraintInfo c = manager.GetConstraints("Invoice")["GrossIsNetPlusVat"];
            Assert.Equal(3, c.Fields.Count);
        }
        finally { manager.CleanUp(); }
    }
}
