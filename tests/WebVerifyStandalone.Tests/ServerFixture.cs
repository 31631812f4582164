/*
 * Runs one WebVerifyStandalone.exe under mono for a whole test class, on a free loopback port and
 * with a fresh registry folder that TestProfile fills before the start. Both output streams are
 * copied into Output, and the constructor waits up to 300 × 100 ms, about 30 s, for the text
 * "Please browse" to appear. Get and GetText send plain HTTP to that port, AddJob puts a job in
 * the profile's queue, and Dispose kills the process and deletes the folder.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;

/// <summary>Starts WebVerifyStandalone.exe (with Multiplexer.exe and static/ beside it) on a free port of 127.0.0.1.</summary>
public class ServerFixture : IDisposable
{
    public readonly int Port;
    public readonly string Registry;
    public readonly Process Server;
    public readonly StringBuilder Output = new StringBuilder();

    public ServerFixture()
    {
        // Taken once, so the same port goes on the command line and into every request.
        Port = FreePort();
        Registry = Path.Combine(Path.GetTempPath(), "wvreg_" + Guid.NewGuid().ToString("N"));
        TestProfile.Write(Registry);
        Server = Start("--port " + Port, Registry, Output);
        for (int i = 0; i < 300 && !Output.ToString().Contains("Please browse"); i++) Thread.Sleep(100);
    }

    public static int FreePort()
    {
        // Port 0 lets the system choose a free port; the listener is stopped again so the server
        // can bind it.
        var l = new TcpListener(IPAddress.Loopback, 0);
        l.Start();
        int p = ((IPEndPoint)l.LocalEndpoint).Port;
        l.Stop();
        return p;
    }

    public static Process Start(string args, string registry, StringBuilder output)
    {
        string exe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "WebVerifyStandalone.exe");
        var psi = new ProcessStartInfo("mono", "\"" + exe + "\" " + args)
        {
            UseShellExecute = false, RedirectStandardInput = true, RedirectStandardOutput = true, RedirectStandardError = true,
            WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory,
        };
        psi.EnvironmentVariables["MONO_REGISTRY_PATH"] = registry;
        var p = Process.Start(psi);
        // Both handlers run on reader threads and share one builder, hence the lock.
        p.OutputDataReceived += (s, e) => { lock (output) output.AppendLine(e.Data); };
        p.ErrorDataReceived += (s, e) => { lock (output) output.AppendLine(e.Data); };
        p.BeginOutputReadLine();
        p.BeginErrorReadLine();
        return p;
    }

    public HttpWebResponse Get(string path, string acceptLanguage = null, string cookie = null)
    {
        var req = (HttpWebRequest)WebRequest.Create("http://127.0.0.1:" + Port + "/" + path);
        // Redirects are not followed so tests can see the 301 and its Location header.
        req.AllowAutoRedirect = false;
        req.Timeout = 60000;
        if (acceptLanguage != null) req.Headers["Accept-Language"] = acceptLanguage;
        if (cookie != null) req.Headers["Cookie"] = cookie;
        // Error statuses come back as WebException; their response is returned so tests can read a
        // 500 too.
        try { return (HttpWebResponse)req.GetResponse(); }
        catch (WebException e) when (e.Response != null) { return (HttpWebResponse)e.Response; }
    }

    public string GetText(string path, string acceptLanguage = null, string cookie = null)
    {
        using (var r = Get(path, acceptLanguage, cookie))
        using (var sr = new StreamReader(r.GetResponseStream(), Encoding.UTF8))
            return sr.ReadToEnd();
    }

    /// <summary>Puts a batch job into the profile's queue through the DCore stand-in, as an import worker would.</summary>
    public string AddJob(string name)
    {
        // The environment variable is process-wide, so calls are serialized on the fixture type.
        lock (typeof(ServerFixture))
        {
            Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Registry);
            var c = new Zendelor.DCore.Interop.ControllerClass();
            c.Attach(@"\HKEY_LOCAL_MACHINE\SOFTWARE\Zendelor\Jalnevo\DCore\Profiles\" + TestProfile.Name);
            c.Connect();
            var batch = c.CreateSuperDoc();
            batch.Name = name;
            c.SendJob(TestProfile.Queue, batch, 0);
            c.Disconnect();
            string dir = Path.Combine(Registry, "root", "Queues", TestProfile.Queue);
            // The first .xml file in the queue folder names the job, and its name without
            // extension is returned as the job id.
            return Path.GetFileNameWithoutExtension(Directory.GetFiles(dir, "*.xml")[0]);
        }
    }

    public void Dispose()
    {
        try { Server.Kill(); } catch (Exception) { }
        try { Directory.Delete(Registry, true); } catch (Exception) { }
    }
}
