/*
 * Checks project-level synchronisation. A project host on a free loopback port serves a server
 * repository, and the client reads service settings whose password each test chooses.
 * SynchronizeToServer then copies shared projects into the client's LocalProjects. AddProject
 * writes a project's .ipmx entry and its folder with project.ipsx and a sample file, and the batch
 * tests of the same collection use it too. The tests cover a download, a sync built from given
 * services, the deletion of shared local projects that the server no longer has while unshared
 * ones stay, and a failed login.
 */
using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Collections.Generic;
using IPSxProjectServer;
using IPSxService;
using IPSxServiceApi;
using Xunit;

/// <summary>The service's synchronisation against the project server stand-in on 127.0.0.1; client and server repositories below Tmp.</summary>
[Collection("IPSx service")]
public class SynchronizeToServerTests : IDisposable
{
    /// <summary>
    /// Static, so all instances share one root, deleted when the AppDomain unloads; Dispose deletes
    /// nothing.
    /// </summary>
    static readonly string Tmp = Path.Combine(Path.GetTempPath(), "ipsx-service-tests-" + Guid.NewGuid().ToString("N"));
    readonly string _client = Path.Combine(Tmp, "client-" + Guid.NewGuid().ToString("N"));
    readonly string _server = Path.Combine(Tmp, "server-" + Guid.NewGuid().ToString("N"));
    readonly int _port;
    readonly ProjectServerHost _host;

    static SynchronizeToServerTests()
    {
        // Deletion is best effort: an IOException, for example from a file still open, is
        // swallowed.
        AppDomain.CurrentDomain.DomainUnload += (s, e) => { try { Directory.Delete(Tmp, true); } catch (IOException) { } };
    }

    public SynchronizeToServerTests()
    {
        IPSxCore.SystemVariables.DefaultRepositoryPath = _client;
        // Binds port 0 to learn a free loopback port, then releases it for the host to bind.
        var l = new TcpListener(IPAddress.Loopback, 0); l.Start(); _port = ((IPEndPoint)l.LocalEndpoint).Port; l.Stop();
        Directory.CreateDirectory(Path.Combine(_server, "Projects"));
        _host = new ProjectServerHost(_server, _port, new Dictionary<string, string> { { "anna", "secret" } });
    }

    public void Dispose()
    {
        if (ManagedProjectServiceFacade.RemoteService != null) ManagedProjectServiceFacade.SetRemoteService(false);
        _host.Dispose();
    }

    /// <summary>A project in a repository: its .ipmx entry and its folder with project.ipsx.</summary>
    internal static Guid AddProject(string repository, string name, bool shared)
    {
        Guid id = Guid.NewGuid();
        string projects = Path.Combine(repository, "Projects");
        Directory.CreateDirectory(Path.Combine(projects, id.ToString(), "Samples"));
        // The entry holds the id, the name, the shared flag written as True or False, and one
        // manual Capture activity open to the all-users group.
        File.WriteAllText(Path.Combine(projects, id + ".ipmx"),
            "<ManagedProject guid=\"" + id + "\" name=\"" + name + "\" shareProject=\"" + shared + "\" modificationDateTime=\"2026-12-01T10:00:00.0000000Z\">\n" +
            "  <Description><![CDATA[" + name + " of the test]]></Description>\n  <Activities>\n" +
            "    <Activity name=\"Capture\" executionMode=\"Manual\"><Group id=\"" + Group.AllUserId + "\" /></Activity>\n  </Activities>\n</ManagedProject>");
        File.WriteAllText(Path.Combine(projects, id.ToString(), "project.ipsx"), "<Project version=\"7\" guid=\"" + id + "\"><Name>" + name + "</Name></Project>");
        File.WriteAllText(Path.Combine(projects, id.ToString(), "Samples", "page1.txt"), "sample of " + name);
        return id;
    }

    /// <summary>
    /// Writes the settings file with the given password, then resets the static Settings so the
    /// service reads this file.
    /// </summary>
    void Settings(string password)
    {
        Directory.CreateDirectory(Path.Combine(_client, "ProjectManager"));
        File.WriteAllText(ManagedProjectServiceSettings.FilePath,
            "<ServiceSettings useRemoteServer=\"True\" server=\"127.0.0.1:" + _port + "\" username=\"anna\" password=\"" + password + "\" />");
        ManagedProjectServiceSettings.Settings = null;
    }

    [Fact]
    public void SharedServerProjectIsDownloadedIntoTheLocalRepository()
    {
        Guid id = AddProject(_server, "Invoices", true);
        Settings("secret");
        var sync = new SynchronizeToServer();
        // SetRemoteService comes before Init, which takes the remote service it created.
        ManagedProjectServiceFacade.SetRemoteService(true);
        Assert.NotNull(ManagedProjectServiceFacade.RemoteService);
        sync.Init(ManagedProjectServiceFacade.RemoteService, User.AutoSyncUser);

        sync.Run();

        string local = Path.Combine(_client, "LocalProjects", "Projects");
        Assert.True(File.Exists(Path.Combine(local, id + ".ipmx")));
        // The project file must arrive with exactly the server's text, and the Samples folder
        // comes along with it.
        Assert.Equal(File.ReadAllText(Path.Combine(_server, "Projects", id.ToString(), "project.ipsx")), File.ReadAllText(Path.Combine(local, id.ToString(), "project.ipsx")));
        Assert.Equal("sample of Invoices", File.ReadAllText(Path.Combine(local, id.ToString(), "Samples", "page1.txt")));
    }

    [Fact]
    public void SyncBuiltFromGivenServicesDownloadsASharedProject()
    {
        Guid id = AddProject(_server, "Invoices", true);
        Settings("secret");
        ManagedProjectServiceFacade.SetRemoteService(true);
        // Here the sync gets its remote and local services through the constructor instead of
        // Init.
        var sync = new SynchronizeToServer((ProjectManagerRemoteService)ManagedProjectServiceFacade.RemoteService, new ManagedProjectLocalService(User.AutoSyncUser));

        sync.Run();

        Assert.True(File.Exists(Path.Combine(_client, "LocalProjects", "Projects", id + ".ipmx")));
    }

    [Fact]
    public void SharedLocalProjectGoneFromTheServerIsDeletedAndUnsharedOneKept()
    {
        string local = Path.Combine(_client, "LocalProjects");
        // The project "Old" is shared but absent on the server; "Mine" is not shared.
        Guid gone = AddProject(local, "Old", true);
        Guid mine = AddProject(local, "Mine", false);
        AddProject(_server, "Invoices", true);
        Settings("secret");
        var sync = new SynchronizeToServer();
        ManagedProjectServiceFacade.SetRemoteService(true);
        sync.Init(ManagedProjectServiceFacade.RemoteService, User.AutoSyncUser);

        sync.Run();

        Assert.False(File.Exists(Path.Combine(local, "Projects", gone + ".ipmx")));
        Assert.False(Directory.Exists(Path.Combine(local, "Projects", gone.ToString())));
        Assert.True(File.Exists(Path.Combine(local, "Projects", mine + ".ipmx")));
        Assert.Equal(2, Directory.GetFiles(Path.Combine(local, "Projects"), "*.ipmx").Length);   // Mine and the downloaded Invoices
    }

    [Fact]
    public void WrongPasswordLeavesNoRemoteService()
    {
        // With a wrong password SetRemoteService does not throw; it leaves RemoteService null.
        Settings("wrong");
        ManagedProjectServiceFacade.SetRemoteService(true);
        Assert.Null(ManagedProjectServiceFacade.RemoteService);
    }
}
