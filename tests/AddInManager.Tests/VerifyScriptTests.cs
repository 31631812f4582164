// WebVerify's script events (007 VerifyScripting) through the runtime's script manager to the verify add-in of the role.
extern alias addin;
using System.AddIn.Contract.Collections;
using System.IO;
using Microsoft.Win32;
using Xunit;
using Zendelor.AddIn.AddInManager;
using Zendelor.DCore.Interop;
using Zendelor.LibDGraph2.Interop;
using addin::Zendelor.AddIn;

/// <summary>The verify add-in the test loads: the entry class as the verify template makes it, with one event and one menu function.</summary>
public class TestVerifyApp : VerifyApplication
{
    protected TestVerifyApp(IRemoteArgumentArrayContract initArgs) : base(initArgs) { }
    public object FireComponentEventIntPtr(string EventName, object[] Parameters, string[] ParameterTypes)
    {
        return addin::Zendelor.AddIn.AddInManager.DataScriptDispatcher.FireComponentEventIntPtr(typeof(TestVerifyApp).Assembly, this, EventName, Parameters, ParameterTypes);
    }
    public void FreeWrapperRessources() { WrapperList.FreeWrapperList(); }
    public override string OnGetDocumentDisplayName(string DocumentName) { return DocumentName + " (checked)"; }
    public string CheckAll(int EntryId) { return "checked by menu entry " + EntryId; }   // a script menu's function
    public override addin::Zendelor.AddIn.Verify.EReturnValue OnFieldExit(addin::Zendelor.AddIn.DRID.Field Field)
    {
        return Field.Value.Text == "4711" ? addin::Zendelor.AddIn.Verify.EReturnValue.vfNormal : addin::Zendelor.AddIn.Verify.EReturnValue.vfCancel;
    }
    public override void OnJobListPrepare(addin::Zendelor.AddIn.LibDGraph2.DGraph Graph) { Graph.Root.Attribute["Jobs"] = Graph.Root.Children.Count.ToString(); }
    public override addin::Zendelor.AddIn.Verify.DBDialogConfig OnPrepareDBSearch(addin::Zendelor.AddIn.DRID.Field Field)
    {
        addin::Zendelor.AddIn.Verify.DBDialogConfig config = CreateVerifyDBDialogConfig();   // made by the host, set through its proxy
        config.TableName = "Vendors";
        config.AddNewColumn("Name", "Vendor", Field.Value.Text, addin::Zendelor.AddIn.DCAT.EDBSearchMode.Fuzzy, false, true, 120, true);
        return config;
    }
}

public partial class AddInManagerTests
{
    [Fact]
    public void WebVerifysScriptEvents_ReachTheRolesVerifyAddIn_ThroughTheRuntimesScriptManager()
    {
        // a verify component of the role Verify, whose project deploys the verify add-in "Checks" for that role
        using (RegistryKey cp = Registry.LocalMachine.CreateSubKey(@"Software\Zendelor\Jalnevo\DCore\Profiles\Verify\AddInTests\ConnectorProfile"))
            cp.SetValue("Root", f.Root);
        var verify = new ControllerClass();
        verify.Attach(@"Verify\AddInTests");
        verify.Connect();
        string deployed = Path.Combine(f.Root, "AddIns", "Verify", "Checks", "X4DChecksAddIn.dll");
        Directory.CreateDirectory(Path.GetDirectoryName(deployed));
        File.Copy(typeof(TestVerifyApp).Assembly.Location, deployed, true);
        var repository = new DGraphClass();
        var checks = new AddInEntry(EAddInType.Verify, "Checks");
        checks.AddRole(verify.ComponentRole);
        checks.SaveToCustomNode(repository.Root.CreateChild("AddIns"));
        verify.Config.CID.BaseConfiguration.set_CustomNode("VSTA", repository);   // this controller's copy of the stored CID

        // as VerifyScripting asks (IsEventExists) and fires (CallScript)
        Assert.True(verify.ScriptManager.CompEventHandlerExists("OnGetDocumentDisplayName"));
        Assert.False(verify.ScriptManager.CompEventHandlerExists("OnGetFieldDisplayName"));     // only in the base class
        object result = null;
        object[] parameters = { "Invoice" };
        Assert.True(verify.ScriptManager.FireCompEvent("OnGetDocumentDisplayName", ref result, ref parameters));
        Assert.Equal("Invoice (checked)", result);
        Assert.False(verify.ScriptManager.FireCompEvent("OnGetFieldDisplayName", ref result, ref parameters));

        // a script menu entry of the Extras menu (MenuController.CallMenuEntry: the function with the entry's id)
        parameters = new object[] { 3 };
        Assert.True(verify.ScriptManager.FireCompEvent("CheckAll", ref result, ref parameters));
        Assert.Equal("checked by menu entry 3", result);

        // a field event: the field crosses as the engine's object and the add-in reads its value
        var rid = new Zendelor.DRID.Interop.RIDClass { Name = "Invoice" };
        var field = (Zendelor.DRID.Interop.IField)rid.Regions.Create("OrderNo", Zendelor.DRID.Interop.ERegionType.riField);
        field.Value.Text = "4711";
        parameters = new object[] { field };
        Assert.True(verify.ScriptManager.FireCompEvent("OnFieldExit", ref result, ref parameters));
        Assert.Equal(2, result);     // vfNormal
        field.Value.Text = "0815";
        Assert.True(verify.ScriptManager.FireCompEvent("OnFieldExit", ref result, ref parameters));
        Assert.Equal(0, result);     // vfCancel

        // the job list event (JobController's OnJobListPrepare): the graph crosses as the engine's object and the add-in reads it
        var jobList = new DGraphClass();
        jobList.Root.CreateChild("Job");
        jobList.Root.CreateChild("Job");
        parameters = new object[] { jobList };
        Assert.True(verify.ScriptManager.FireCompEvent("OnJobListPrepare", ref result, ref parameters));
        Assert.Equal("2", jobList.Root.get_Attribute("Jobs"));

        // the database lookup: the host's dialog configuration, filled by the add-in through its proxy
        parameters = new object[] { field };
        Assert.True(verify.ScriptManager.FireCompEvent("OnPrepareDBSearch", ref result, ref parameters));
        Assert.Equal("Vendors", ((object[])result)[0]);
        Assert.Equal(new object[] { "Name" }, ((object[])result)[1]);
        verify.Disconnect();
    }
}
