/*
 * Sets up a folder registry for Mono whose FS profile names ConnectorFS.Connector as its
 * connector. It starts a real Multiplexer.exe under mono and enters that process id for the
 * profile in the multiplexer's static profileToPID map. It then expects the private static
 * CheckFSLock to refuse the profile with a message containing "already running".
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using Xunit;

// Connect on a file-system profile: a second worker for a profile whose worker still runs is refused.
public class FSLockTests
{
    static readonly string Reg = Path.Combine(Path.GetTempPath(), "wvlock_" + Guid.NewGuid().ToString("N"));

    /// <summary>
    /// The static constructor sets MONO_REGISTRY_PATH before the test body runs, so profile values
    /// come from the values.xml written here.
    /// </summary>
    static FSLockTests()
    {
        string key = Path.Combine(Reg, "LocalMachine", "software", "zendelor", "jalnevo", "dcore", "profiles", "verify", "verify_fs");
        Directory.CreateDirectory(key);
        File.WriteAllText(Path.Combine(key, "values.xml"), "<values><value name=\"Connector\" type=\"string\">ConnectorFS.Connector</value></values>");
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Reg);
    }

    [Fact] // the running worker is started through mono, as RunAs starts it here
    public void SecondConnectOnARunningFSProfileIsRefused()
    {
        var type = typeof(BRAROZO.X4D.WebVerify.Multiplexer.Multiplexer);
        var pids = (Dictionary<string, int>)type.GetField("profileToPID", BindingFlags.NonPublic | BindingFlags.Static).GetValue(null);
        MethodInfo check = type.GetMethod("CheckFSLock", BindingFlags.NonPublic | BindingFlags.Static);
        string exe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Multiplexer.exe");
        var worker = System.Diagnostics.Process.Start(new System.Diagnostics.ProcessStartInfo("mono", "\"" + exe + "\"") { UseShellExecute = false, RedirectStandardInput = true, RedirectStandardOutput = true });
        try
        {
            // The half-second pause gives the worker time to start before its id is entered as the
            // profile's running worker.
            System.Threading.Thread.Sleep(500);
            pids[@"Verify\Verify_FS"] = worker.Id;
            // Reflection wraps the thrown exception in TargetInvocationException, so the message
            // is checked on InnerException.
            var e = Assert.Throws<TargetInvocationException>(() => check.Invoke(null, new object[] { @"Verify\Verify_FS" }));
            Assert.Contains("already running", e.InnerException.Message);
        }
        finally { worker.Kill(); }
    }
}
