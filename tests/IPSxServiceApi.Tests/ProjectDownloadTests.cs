/*
 * Tests ProjectManager.Download and DownloadBatches against a server class built in the test.
 * Server answers a project request with a ManagedProject of the asked id named "Invoices", and
 * returns an empty batch collection. ServerWithABatch returns a single batch named "scan". The
 * tests check that the manager lists the ids of the server's Projects and owns its project
 * collection, and that downloaded batches end up on the project found by id.
 */
using System;
using System.Linq;
using IPSxCore;
using IPSxServiceApi;
using Xunit;

// Projects taken from a project server: the manager holds what the server sent.
public class ProjectDownloadTests
{
    class Server : IProjectManagerRemoteService
    {
        /// <summary>
        /// args[0] is cast to Guid, so a caller must pass the project id first; any other first
        /// argument throws here.
        /// </summary>
        public override dynamic GetManagedProject(params object[] args) { return new ManagedProject { Id = (Guid)args[0], Name = "Invoices" }; }
        public override dynamic GetBatchCollection(params object[] args) { return new BatchCollection(); }
    }

    class ServerWithABatch : Server
    {
        /// <summary>
        /// A new batch id on every call, so only the name "scan" can be checked.
        /// </summary>
        public override dynamic GetBatchCollection(params object[] args) { return new BatchCollection { new ManagedBatch { Id = Guid.NewGuid(), Name = "scan" } }; }
    }

    [Fact]
    public void DownloadedProjectsAreTheManagersProjects()
    {
        var id = Guid.NewGuid();
        var server = new Server { Projects = new ObservableCollectionEx<ManagedProjectTO> { new ManagedProjectTO { Id = id, Name = "Invoices" } } };

        // Download builds the manager from the server's Projects listing.
        var pm = ProjectManager.Download(server);

        Assert.Equal(new[] { id }, pm.ManagedProjectIds);
        Assert.Same(pm, pm.ManagedProjects.Parent);
    }

    [Fact]
    public void DownloadedBatchesAreTheProjectsBatches()
    {
        var id = Guid.NewGuid();
        var server = new ServerWithABatch { Projects = new ObservableCollectionEx<ManagedProjectTO> { new ManagedProjectTO { Id = id, Name = "Invoices" } } };
        var pm = ProjectManager.Download(server);

        // The batches are fetched by project id and attached to that project of the manager.
        pm.DownloadBatches(server, id);

        Assert.Equal("scan", pm.FindProject(id).Batches.Single().Name);
    }
}
