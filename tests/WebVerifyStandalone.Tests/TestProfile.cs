using System;
using System.IO;
using System.Security;

/// <summary>
/// A Verify profile in Mono's file registry (MONO_REGISTRY_PATH): Profiles\Verify\Verify_Test with the
/// FS connector and a root folder of its own, where the DCore stand-in keeps queues and documents.
/// </summary>
public static class TestProfile
{
    public const string Name = @"Verify\Verify_Test";
    public const string Queue = "QVerify";

    public static void Write(string registry)
    {
        string key = Path.Combine(registry, "LocalMachine", "software", "zendelor", "jalnevo", "dcore", "profiles", "verify", "verify_test");
        Values(key, "Connector", "ConnectorFS.Connector", "DisplayName", "Verify test profile");
        Values(Path.Combine(key, "connectorprofile"), "Root", Path.Combine(registry, "root"), "Queue", Queue);
    }

    static void Values(string dir, params string[] nv)
    {
        Directory.CreateDirectory(dir);
        string xml = "<values>";
        for (int i = 0; i < nv.Length; i += 2)
            xml += "<value name=\"" + nv[i] + "\" type=\"string\">" + SecurityElement.Escape(nv[i + 1]) + "</value>";
        File.WriteAllText(Path.Combine(dir, "values.xml"), xml + "</values>");
    }
}
