// Does the configurator's part for the import worker: stores a standard batch channel and a plain-folder channel
// in the runtime's configuration, for the runtime's client. Usage: ImportChannels.exe <standard batch folder> <plain folder> [profile]
using System.IO;
using BRAROZO.X4D.Import.Configuration;
using BRAROZO.X4D.Import.Configuration.Configurations;
using Zendelor.DCore.Interop;

static class Program
{
    static void Main(string[] args)
    {
        Controller c = new ControllerClass();
        c.Attach(@"\HKEY_LOCAL_MACHINE\Software\Zendelor\Jalnevo\DCore\Profiles\Import\" + (args.Length > 2 ? args[2] : "Profile_FS"));
        c.Connect(-1);
        var std = new StandardImportConfig("std");
        std.SetPropertyValue(std.ImportPath, new DirectoryInfo(args[0]));
        var plain = new PlainFolderConfig("plain");
        plain.SetPropertyValue(plain.ImportPath, new DirectoryInfo(args[1]));
        plain.SetPropertyValue(plain.SignalCreationWaitTime, 0);
        var handling = new ConfigurationHandling(c.Connector.ConnectionHandle, c);
        foreach (BasicConfiguration conf in new BasicConfiguration[] { std, plain })
        {
            conf.SetPropertyValue(conf.Enabled, true);
            conf.ClientId = c.Config.ClientId;
            conf.SetPropertyValue(conf.MapId, new MapIdClass(c.Config.InstanceId));
            conf.Commit();
            handling.AddImportConfiguration(conf);
        }
        c.Disconnect();
    }
}
