/*
 * Runs a project server host on a free loopback port, with a server repository and one user
 * account. The client's service settings and default repository point at folders below a per-test
 * root. The tests go from the raw connection (availability, upload and download with fingerprint
 * checks) to SynchronizeToServer runs. In those runs a batch's state is read from a marker file
 * named <batch>.cs.<state> in each repository's Batches/<project> folder. StartService shares a
 * project and runs a first sync. AddBatch then writes a batch's entry, content files and state on
 * either side, and each further Run moves the batch one step.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using IPSxProjectServer;
using IPSxService;
using IPSxServiceApi;
using Xunit;

/// <summary>The project server connection, file transfers with it and the service's batch synchronisation,
/// against the project server stand-in on 127.0.0.1; client and server repositories below the temp folder.</summary>
[Collection("IPSx service")]
public class BatchSynchronisationTests : IDisposable
{
    /// <summary>
    /// One root per test instance, holding both repositories; Dispose deletes it.
    /// </summary>
    readonly string _root = Path.Combine(Path.GetTempPath(), "ipsx-batch-tests-" + Guid.NewGuid().ToString("N"));
    readonly string _client, _server;
    readonly int _port;
    readonly ProjectServerHost _host;

    public BatchSynchronisationTests()
    {
        _client = Path.Combine(_root, "client");
        _server = Path.Combine(_root, "server");
        IPSxCore.SystemVariables.DefaultRepositoryPath = _client;
        // FreePort binds port 0 to get a free loopback port from the system, then stops the
        // listener so the host can bind that port.
        _port = FreePort();
        Directory.CreateDirectory(Path.Combine(_server, "Projects"));
        // The host serves _server and knows one user, whose credentials match the settings file
        // written below.
        _host = new ProjectServerHost(_server, _port, new Dictionary<string, string> { { "anna", "secret" } });
        Directory.CreateDirectory(Path.Combine(_client, "ProjectManager"));
        // The settings file the service reads turns the remote server on, with the address and
        // port just chosen and the same credentials as the host.
        File.WriteAllText(ManagedProjectServiceSettings.FilePath,
            "<ServiceSettings useRemoteServer=\"True\" server=\"127.0.0.1:" + _port + "\" username=\"anna\" password=\"secret\" />");
        // Resets the static Settings, so the service uses the file just written and no values left
        // by an earlier test.
        ManagedProjectServiceSettings.Settings = null;
    }

    public void Dispose()
    {
        // Turns the remote service off only if a test turned it on, and does so before the host it
        // talks to is disposed.
        if (ManagedProjectServiceFacade.RemoteService != null) ManagedProjectServiceFacade.SetRemoteService(false);
        _host.Dispose();
        try { Directory.Delete(_root, true); } catch (IOException) { }
    }

    static int FreePort()
    {
        var l = new TcpListener(IPAddress.Loopback, 0); l.Start();
        int port = ((IPEndPoint)l.LocalEndpoint).Port; l.Stop();
        return port;
    }

    [Fact]
    public void RunningServerIsAvailableAndClosedPortIsNot()
    {
        var server = new ManagedProjectServer("127.0.0.1:" + _port);
        server.Init();
        server.CheckAvailability();
        Assert.True(server.Available, server.ConnectionError);
        Assert.True(ManagedProjectServiceFacade.CheckRemoteService());

        // A second free port with no host bound to it is a closed port, so the check fails and
        // records an error text.
        var closed = new ManagedProjectServer("127.0.0.1:" + FreePort());
        closed.Init();
        closed.CheckAvailability();
        Assert.False(closed.Available);
        Assert.NotEqual(string.Empty, closed.ConnectionError);
    }

    [Fact]
    public void FileGoesToTheServerAndBackAndFingerprintsTellChanges()
    {
        ManagedProjectServiceFacade.SetRemoteService(true);
        // AsyncService does the file transfers. Remote paths are relative to the server
        // repository, as the check against _server below shows.
        var transfer = ((ProjectManagerRemoteService)ManagedProjectServiceFacade.RemoteService).AsyncService;
        string local = Path.Combine(_root, "page1.jpg");
        File.WriteAllBytes(local, new byte[] { 1, 2, 3, 4, 5 });
        string remote = Path.Combine("Batches", "p", "page1.jpg");

        // Before the upload the remote file does not exist, so the fingerprints differ.
        Assert.False(transfer.FileEqualsSync(local, remote));
        // Upload and Download return the number of bytes copied, 5 here.
        Assert.Equal(5, transfer.Upload(local, remote, CancellationToken.None));
        Assert.Equal(new byte[] { 1, 2, 3, 4, 5 }, File.ReadAllBytes(Path.Combine(_server, remote)));
        Assert.True(transfer.FileEqualsSync(local, remote));

        // Rewriting the local file as one byte makes the fingerprints differ again, so the
        // download copies all 5 bytes back.
        File.WriteAllBytes(local, new byte[] { 9 });
        Assert.False(transfer.FileEqualsSync(local, remote));
        Assert.Equal(5, transfer.Download(remote, local, CancellationToken.None));
        Assert.Equal(new byte[] { 1, 2, 3, 4, 5 }, File.ReadAllBytes(local));
        Assert.Equal(0, transfer.Download(remote, local, CancellationToken.None));   // same fingerprint: nothing copied
    }

    /// <summary>A shared project on the server, synchronised once (its first run only recovers), and the service's sync.</summary>
    SynchronizeToServer StartService(out Guid projectId)
    {
        // Writes a shared project "Invoices" into the server repository, using the helper of the
        // other test class.
        projectId = SynchronizeToServerTests.AddProject(_server, "Invoices", true);
        // The sync runs as the automatic sync user, the same user AddBatch records on every
        // update.
        ProjectManager.CurrentUser = User.AutoSyncUser;
        ManagedProjectServiceFacade.SetRemoteService(true);
        var sync = new SynchronizeToServer();
        sync.Init(ManagedProjectServiceFacade.RemoteService, User.AutoSyncUser);
        sync.Run();
        return sync;
    }

    /// <summary>A batch of the repository with its content (&lt;batch&gt;.idx/.dat beside its folder, a page in it) and its state.</summary>
    static ManagedBatch AddBatch(ManagedProjectLocalService service, Guid projectId, string name, ActivityStatus status, ContentState state, bool withImage = true, Guid id = default(Guid))
    {
        // default(Guid) means a new id. Passing an id lets a test give the same batch an entry on
        // both sides.
        if (id == Guid.Empty) id = Guid.NewGuid();
        var batch = service.CreateManagedBatchSync(name, projectId, id);
        // The content goes beside the entry in Batches/<project>: <id>.idx, <id>.dat and a folder
        // <id> holding page1.jpg, unless withImage is false.
        string dir = Path.Combine(service.ProjectManagerService.CurrentConfiguration.RepositoryPath, "Batches", projectId.ToString());
        File.WriteAllText(Path.Combine(dir, id + ".idx"), "index of " + name);
        File.WriteAllText(Path.Combine(dir, id + ".dat"), "data of " + name);
        Directory.CreateDirectory(Path.Combine(dir, id.ToString()));
        if (withImage) File.WriteAllText(Path.Combine(dir, id.ToString(), "page1.jpg"), "page of " + name);
        // The content state is set on the batch before UpdateManagedBatch stores it together with
        // the status.
        batch.ContentState = state;
        service.UpdateManagedBatch(batch, status, User.AutoSyncUser.Id, "");
        return batch;
    }

    static string State(string repository, Guid projectId, Guid batchId)
    {
        // The state is the suffix of the first <id>.cs.* file. For <id>.cs.complete this returns
        // "complete", and with no such file it returns null.
        var file = Directory.GetFiles(Path.Combine(repository, "Batches", projectId.ToString()), batchId + ".cs.*");
        return file.Length == 0 ? null : file[0].Substring(file[0].LastIndexOf('.') + 1);
    }

    /// <summary>
    /// The station's side of the sync lives in LocalProjects under the client path, which is where
    /// State and the client-side assertions look.
    /// </summary>
    string Local { get { return Path.Combine(_client, "LocalProjects"); } }

    [Fact]
    public void CompletedClientBatchIsUploadedAndRequestedServerBatchDownloaded()
    {
        Guid p;
        var sync = StartService(out p);
        var client = new ManagedProjectLocalService(User.AutoSyncUser);
        var server = new ManagedProjectLocalService(User.AutoSyncUser, new ProjectManagerService(_server));
        // Scan 1 is a completed batch only on the client, and Scan 2 is a ready batch only on the
        // server.
        var scanned = AddBatch(client, p, "Scan 1", ActivityStatus.Completed, ContentState.ServiceComplete);
        var waiting = AddBatch(server, p, "Scan 2", ActivityStatus.Ready, ContentState.ServiceComplete);

        sync.Run();   // the server gets an entry for Scan 1 and the client one for Scan 2, both without content
        Assert.Equal("empty", State(_server, p, scanned.Id));
        Assert.Equal("empty", State(Local, p, waiting.Id));
        sync.Run();   // Scan 1 goes up and leaves the client
        Assert.Equal("page of Scan 1", File.ReadAllText(Path.Combine(_server, "Batches", p.ToString(), scanned.Id.ToString(), "page1.jpg")));
        Assert.Equal("index of Scan 1", File.ReadAllText(Path.Combine(_server, "Batches", p.ToString(), scanned.Id + ".idx")));
        Assert.Equal("complete", State(_server, p, scanned.Id));
        // After the upload nothing carrying the batch id is left in the client's folder, the entry
        // included.
        Assert.Empty(Directory.GetFileSystemEntries(Path.Combine(Local, "Batches", p.ToString()), scanned.Id + "*"));

        var requested = client.GetManagedBatch(p, waiting.Id);   // the station asks for Scan 2
        // Saving the state Requested is how the station asks for content; the next sync run
        // downloads it.
        requested.ContentState = ContentState.Requested;
        client.SaveManagedBatchState(requested);
        sync.Run();
        Assert.Equal("page of Scan 2", File.ReadAllText(Path.Combine(Local, "Batches", p.ToString(), waiting.Id.ToString(), "page1.jpg")));
        Assert.Equal("index of Scan 2", File.ReadAllText(Path.Combine(Local, "Batches", p.ToString(), waiting.Id + ".idx")));
        Assert.Equal("complete", State(Local, p, waiting.Id));
        // The server keeps an entry for Scan 2, but its state becomes empty and its lock file is
        // gone after the transfer.
        Assert.Equal("empty", State(_server, p, waiting.Id));
        Assert.False(File.Exists(Path.Combine(_server, "Batches", p.ToString(), waiting.Id + ".lock")));
    }

    [Fact]
    public void DownloadedBatchIsNotUpdatedOnTheServerAgainAtTheNextTick()
    {
        Guid p;
        var sync = StartService(out p);
        var waiting = AddBatch(new ManagedProjectLocalService(User.AutoSyncUser, new ProjectManagerService(_server)), p, "Scan 2", ActivityStatus.Ready, ContentState.ServiceComplete);
        File.WriteAllText(Path.Combine(_server, "Batches", p.ToString(), waiting.Id + ".stat"), "42;1");   // its completion: size;image count
        sync.Run();   // the station gets an entry, with the server's completion
        var client = new ManagedProjectLocalService(User.AutoSyncUser);
        var requested = client.GetManagedBatch(p, waiting.Id);
        requested.ContentState = ContentState.Requested;
        client.SaveManagedBatchState(requested);
        sync.Run();   // downloaded: station complete, server empty
        Assert.Equal("complete", State(Local, p, waiting.Id));
        // Records the server's activity signal files <id>.ac.* after the download, to compare
        // after the next run.
        var signals = Directory.GetFiles(Path.Combine(_server, "Batches", p.ToString()), waiting.Id + ".ac.*");

        sync.Run();   // the station holds the content and the server's completion: nothing to send back
        // An unchanged set of .ac files shows that the third run sent no update back to the
        // server.
        Assert.Equal(signals, Directory.GetFiles(Path.Combine(_server, "Batches", p.ToString()), waiting.Id + ".ac.*"));
        Assert.Equal("empty", State(_server, p, waiting.Id));
    }

    [Fact]
    public void BatchWithoutImagesFailsToUploadAndIsTakenBackFromTheServer()
    {
        Guid p;
        var sync = StartService(out p);
        // A completed batch whose folder holds no image.
        var scanned = AddBatch(new ManagedProjectLocalService(User.AutoSyncUser), p, "Scan 1", ActivityStatus.Completed, ContentState.ServiceComplete, withImage: false);

        sync.Run();
        // The first run only creates the server entry, as in the upload test.
        Assert.Equal("empty", State(_server, p, scanned.Id));
        sync.Run();

        // The second run's upload fails. The client marks the batch failed, every server file for
        // it is removed, and no client lock file remains.
        Assert.Equal("failed", State(Local, p, scanned.Id));
        Assert.Empty(Directory.GetFiles(Path.Combine(_server, "Batches", p.ToString()), scanned.Id + ".*"));
        Assert.False(File.Exists(Path.Combine(Local, "Batches", p.ToString(), scanned.Id + ".lock")));
    }

    [Fact]
    public void BatchTheStationDeletedGoesOnBothSidesAndOneItCanceledReturnsToTheServer()
    {
        Guid p;
        var sync = StartService(out p);
        var client = new ManagedProjectLocalService(User.AutoSyncUser);
        var server = new ManagedProjectLocalService(User.AutoSyncUser, new ProjectManagerService(_server));
        // Each batch has an entry on both sides under the same id. On the client one is marked
        // deleted by the service and the other canceled, while the server holds both as complete.
        var deleted = AddBatch(client, p, "Scan 1", ActivityStatus.Ready, ContentState.ServiceDeleted);
        AddBatch(server, p, "Scan 1", ActivityStatus.Ready, ContentState.ServerComplete, id: deleted.Id);
        var canceled = AddBatch(client, p, "Scan 2", ActivityStatus.Ready, ContentState.Canceled);
        AddBatch(server, p, "Scan 2", ActivityStatus.Ready, ContentState.ServerComplete, id: canceled.Id);

        sync.Run();

        // The deleted batch loses every file and folder on both sides in a single run.
        Assert.Empty(Directory.GetFileSystemEntries(Path.Combine(Local, "Batches", p.ToString()), deleted.Id + "*"));
        Assert.Empty(Directory.GetFileSystemEntries(Path.Combine(_server, "Batches", p.ToString()), deleted.Id + "*"));
        // The canceled batch keeps its server content, and the client drops back to an empty
        // entry.
        Assert.Equal("empty", State(Local, p, canceled.Id));
        Assert.Equal("complete", State(_server, p, canceled.Id));
    }
}
