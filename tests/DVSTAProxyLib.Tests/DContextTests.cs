using System;
using System.IO;
using Microsoft.Win32;
using Xunit;

// 019's DContext wrappers: the script's document splitting connects a context engine, which the runtime stand-in
// grants no licence.
public class DContextTests
{
    [Fact]
    public void ScriptDocSplittingIsRefusedWithoutLicence()
    {
        string root = Path.Combine(Path.GetTempPath(), "ctx019-" + Guid.NewGuid().ToString("N"));
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", root + "-reg");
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
            var app = new Zendelor.AddIn.DCore.Controller(com);
            var page = new Zendelor.AddIn.DCore.Page(new Zendelor.DCore.Interop.PageClass());
            var ex = Assert.Throws<ApplicationException>(() => Zendelor.AddIn.DContext.DocSplitting.CombineSearchesToSplitDecision(app, page));
            Assert.Equal("No license ContextEngine found", ex.Message);
        }
        finally
        {
            com.Disconnect();
            Directory.Delete(root, true);
            Directory.Delete(root + "-reg", true);
        }
    }
}
