/*
 * Runs Multiplexer.exe under mono as a child process and talks to it over redirected standard
 * streams. A request line "id|command" gets back three lines: the id, a Base64-encoded XML body
 * and a content type. One test passes a registry path through the Base64 environment argument and
 * reads the profile list. The other passes an argument that is not Base64 and expects a crash
 * report.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Text;
using System.Xml;
using Xunit;

// Multiplexer.exe as the worker process, one request a line on stdin, three lines back on stdout.
public class WorkerProcessTests
{
    static Process StartWorker(string environment)
    {
        string exe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Multiplexer.exe");
        // The environment string, such as "MONO_REGISTRY_PATH=<escaped path>", travels as Base64
        // of its UTF-8 bytes in the first argument.
        string arg = Convert.ToBase64String(Encoding.UTF8.GetBytes(environment));
        var psi = new ProcessStartInfo("mono", "\"" + exe + "\" " + arg)
        {
            UseShellExecute = false, RedirectStandardInput = true, RedirectStandardOutput = true, RedirectStandardError = true,
        };
        var p = Process.Start(psi);
        // Standard error is read asynchronously and dropped, so a full error pipe cannot stall the
        // worker while the test waits on standard output.
        p.ErrorDataReceived += (s, e) => { };
        p.BeginErrorReadLine();
        return p;
    }

    /// <summary>
    /// Decodes a Base64 response line to UTF-8 text and parses it as XML.
    /// </summary>
    static XmlDocument Body(string base64)
    {
        var d = new XmlDocument();
        d.LoadXml(Encoding.UTF8.GetString(Convert.FromBase64String(base64)));
        return d;
    }

    [Fact] // the environment from args[0] reaches the worker: its registry is the one named there
    public void EnvironmentAndProtocol()
    {
        string reg = Path.Combine(Path.GetTempPath(), "wvmux_" + Guid.NewGuid().ToString("N"));
        string key = Path.Combine(reg, "LocalMachine", "software", "zendelor", "jalnevo", "dcore", "profiles", "verify", "verify_a");
        Directory.CreateDirectory(key);
        File.WriteAllText(Path.Combine(key, "values.xml"), "<values><value name=\"DisplayName\" type=\"string\">A</value></values>");
        try
        {
            var p = StartWorker("MONO_REGISTRY_PATH=" + Uri.EscapeDataString(reg));
            p.StandardInput.WriteLine("42|GetProfileList");
            p.StandardInput.Flush();
            Assert.Equal("42", p.StandardOutput.ReadLine());
            var list = Body(p.StandardOutput.ReadLine());
            Assert.Equal("text/xml", p.StandardOutput.ReadLine());
            // The profile name is lower-cased before comparing, so its case need not match the
            // folder names.
            Assert.Equal(@"verify\verify_a", ((XmlElement)list.SelectSingleNode("/Root/ProfileList/Profile")).GetAttribute("Name").ToLower());

            p.StandardInput.Close(); // an empty line ends the worker without a crash report
            Assert.True(p.WaitForExit(30000));
            // After exit the output stream is at its end, so ReadLine returns null and nothing
            // followed the last response.
            Assert.Null(p.StandardOutput.ReadLine());
        }
        finally { Directory.Delete(reg, true); }
    }

    [Fact] // a worker that cannot start reports the crash with the id 18446744073709551615
    public void CrashIsReported()
    {
        string exe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Multiplexer.exe");
        var p = Process.Start(new ProcessStartInfo("mono", "\"" + exe + "\" not-base64!") { UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardInput = true });
        Assert.Equal(ulong.MaxValue.ToString(), p.StandardOutput.ReadLine());
        // The crash report body is XML whose Root/Exception element carries the exception class in
        // its Class attribute.
        var err = Body(p.StandardOutput.ReadLine());
        Assert.Equal("FormatException", ((XmlElement)err.SelectSingleNode("/Root/Exception")).GetAttribute("Class"));
        p.WaitForExit(30000);
    }
}
