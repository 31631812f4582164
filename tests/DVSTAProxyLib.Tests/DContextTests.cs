using System;
using System.IO;
using Microsoft.Win32;
using Xunit;

// setting MONO_REGISTRY_PATH while another test's thread reads the environment can crash the test host
[assembly: CollectionBehavior(DisableTestParallelization = true)]

// 019's DContext wrappers: the script's document splitting connects a context engine, which the runtime stand-in
// grants no licence.
public class DContextTests
{
    // Mono reads MONO_REGISTRY_PATH once per process: one registry folder for the tests of the run
    static readonly string Reg = Path.Combine(Path.GetTempPath(), "ctx019-reg-" + Guid.NewGuid().ToString("N"));

    /// <summary>Runs the check on a script's controller over a runtime connection with a CID and FFreeText on its pages.</summary>
    static void OnScriptController(Action<Zendelor.AddIn.DCore.Controller> check)
    {
        string root = Path.Combine(Path.GetTempPath(), "ctx019-" + Guid.NewGuid().ToString("N"));
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Reg);
        Directory.CreateDirectory(Path.Combine(root, "Config"));
        File.WriteAllText(Path.Combine(root, "Config", "Config.xml"), "<Config><DocLevels Count=\"2\"><Level Index=\"0\"><Property Name=\"FFreeText\" VarType=\"8209\"/></Level><Level Index=\"1\"/></DocLevels></Config>");
        using (RegistryKey cp = Registry.LocalMachine.CreateSubKey(@"Software\Zendelor\Jalnevo\DCore\Profiles\Server\Ctx019\ConnectorProfile"))
            cp.SetValue("Root", root);
        var com = new Zendelor.DCore.Interop.ControllerClass();
        com.Attach(@"Server\Ctx019", null);
        com.Connect();
        try
        {
            com.Config.CID = new Zendelor.DCID.Interop.CIDClass();
            check(new Zendelor.AddIn.DCore.Controller(com));
        }
        finally
        {
            com.Disconnect();
            Directory.Delete(root, true);
            if (Directory.Exists(Reg)) Directory.Delete(Reg, true);
        }
    }

    [Fact]
    public void ScriptDocSplittingIsRefusedWithoutLicence()
    {
        OnScriptController(app =>
        {
            var page = new Zendelor.AddIn.DCore.Page(new Zendelor.DCore.Interop.PageClass());
            var ex = Assert.Throws<ApplicationException>(() => Zendelor.AddIn.DContext.DocSplitting.CombineSearchesToSplitDecision(app, page));
            Assert.Equal("No license ContextEngine found", ex.Message);
        });
    }

    [Fact]
    public void ScriptsGetTheRuntimesContextEngine_WhoseLicensedMembersRefuse()
    {
        OnScriptController(app =>
        {
            Zendelor.AddIn.DContext.Context ctx = new Zendelor.AddIn.ObjectFactory(app).GetContextEngine();
            Assert.NotNull(ctx);
            var ex = Assert.Throws<ApplicationException>(() => ctx.CreateAddressMatching());
            Assert.Equal("No license ContextEngine found", ex.Message);
        });
    }
}
