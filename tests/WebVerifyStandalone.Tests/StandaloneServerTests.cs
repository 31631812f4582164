using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Text.RegularExpressions;
using System.Xml;
using Xunit;

// The WebVerify server through WebVerifyStandalone.exe's HTTP listener and its Multiplexer.exe workers.
public class StandaloneServerTests : IClassFixture<ServerFixture>
{
    readonly ServerFixture server;

    public StandaloneServerTests(ServerFixture server) { this.server = server; }

    static XmlDocument Xml(string text) { var d = new XmlDocument(); d.LoadXml(text); return d; }

    [Fact] // the server runs and sends the root to the start page
    public void RootRedirectsToStart()
    {
        using (var r = server.Get(""))
        {
            Assert.Equal(301, (int)r.StatusCode);
            Assert.EndsWith("/start", r.Headers["Location"]);
            Assert.Equal("DENY", r.Headers["X-Frame-Options"]);
        }
    }

    [Fact] // the root's query goes with the redirect, after the start page's path
    public void RootWithQueryRedirectsToStartWithThatQuery()
    {
        using (var r = server.Get("?Lang=de-DE"))
        {
            Assert.Equal(301, (int)r.StatusCode);
            Assert.EndsWith("/start?Lang=de-DE", r.Headers["Location"]);
        }
    }

    [Fact] // a port in use ends the program with exit code 1
    public void PortInUseGivesExitCode1()
    {
        var output = new StringBuilder();
        var p = ServerFixture.Start("--port " + server.Port, server.Registry, output);
        p.StandardInput.Close();
        Assert.True(p.WaitForExit(60000));
        Assert.Equal(1, p.ExitCode);
    }

    [Fact] // the shell page with the language and the profile list call injected
    public void StartPageIsInjected()
    {
        string page = server.GetText("start?Lang=de-DE");
        Assert.Contains("uilanguage='de-DE';", page);
        Assert.Contains("BRAROZO.X4D.WebVerifyClient.Utils.ShowProfileList();", page);
        Assert.Contains("uilanguage='fr-FR';", server.GetText("start", "fr-FR,fr;q=0.8"));
        Assert.Contains("uilanguage='en-US';", server.GetText("start")); // no Accept-Language at all
        Assert.Contains("StartProfile('Verify_Test', '')", server.GetText("profile_Verify_Test"));
    }

    [Fact] // static files below the exe; a missing one gives the empty image
    public void StaticFiles()
    {
        using (var r = server.Get("static/css/main.css"))
            Assert.Equal("text/css", r.ContentType);
        using (var r = server.Get("static/img/empty.png"))
            Assert.Equal("max-age=43200, public", r.Headers["Cache-Control"]);
        using (var r = server.Get("static/nothing/here.js"))
            Assert.Equal("image/png", r.ContentType);
    }

    [Fact] // the profile list and the UI strings, each from a one-shot worker
    public void ProfileListAndUiStrings()
    {
        var list = Xml(server.GetText("GetProfileList"));
        Assert.Equal(1, list.SelectNodes("/Root/ProfileList").Count);
        var profile = (XmlElement)list.SelectSingleNode("/Root/ProfileList/Profile");
        Assert.Equal(TestProfile.Name, profile.GetAttribute("Name"), StringComparer.OrdinalIgnoreCase); // Mono keeps key names in lower case
        Assert.Equal("Verify test profile", profile.GetAttribute("DisplayName"));

        var strings = Xml(server.GetText("GetUiStrings?Lang=en-US"));
        Assert.Equal("Abort", ((XmlElement)strings.SelectSingleNode("/Root/I18N/Strings/String[@Key='Abort']")).GetAttribute("Value"));
    }

    [Fact] // connect in a worker, forward the job list and the job, disconnect
    public void SessionThroughWorker()
    {
        string jobId = server.AddJob("Batch 1");
        using (var r = server.Get("Connect?Profile=" + Uri.EscapeDataString(TestProfile.Name) + "&Lang=en-US"))
        {
            string body = new StreamReader(r.GetResponseStream()).ReadToEnd();
            var conn = (XmlElement)Xml(body).SelectSingleNode("/Root/Connection");
            Assert.True(conn != null, body);
            string id = conn.GetAttribute("ExternalHandle");
            Assert.True(long.Parse(id) > 1000000);
            Assert.Equal("womconnid=" + id + ";Max-Age=259200", r.Headers["Set-Cookie"]);

            string list = server.GetText("GetJobList?ConnectionId=" + id + "&RequestId=1");
            Assert.True(Xml(list).SelectSingleNode("/Root/Joblist/Job[@Name='Batch 1'][@Id='" + jobId + "']") != null, list);

            var job = Xml(server.GetText("GetJob?ConnectionId=" + id + "&RequestId=2&JobId=" + jobId));
            Assert.EndsWith("You need a license with enabled WebVerify feature!", ((XmlElement)job.SelectSingleNode("/Root/Exception")).GetAttribute("Message"));

            server.GetText("Disconnect?ConnectionId=" + id + "&RequestId=3");
            Assert.Contains("Connection lost.", server.GetText("Keepalive?ConnectionId=" + id + "&RequestId=4"));
        }
    }

    [Fact] // a request without a connection id gets the 500 branch at once
    public void NoConnectionIdIs500()
    {
        using (var r = server.Get("GetJobList"))
            Assert.Equal(500, (int)r.StatusCode);
    }

    [Fact] // logininfo stores credentials and answers with an empty body
    public void LoginInfo()
    {
        Func<string, string> b64 = s => Uri.EscapeDataString(Convert.ToBase64String(Encoding.UTF8.GetBytes(s)));
        using (var r = server.Get("logininfo?username=" + b64("user") + "&password=" + b64("pw") + "&domain=" + b64("dom")))
        {
            Assert.Equal(200, (int)r.StatusCode);
            Assert.Equal(0, new StreamReader(r.GetResponseStream()).ReadToEnd().Length);
        }
    }
}
