/*
 * Tests project-manager batch state kept over ODBC. Each test instance runs mariadb-install-db
 * into a fresh data folder, starts mariadbd on a free loopback port without grant tables, and
 * retries creating the ipsx database until the server answers. The tests create tables with
 * InitOdbc and write settings that switch a repository to the database. They then call the private
 * MigrateToDb through reflection to copy in-memory projects, batches and history into the batches,
 * logs, locks and stats tables, and read rows back with plain ODBC commands. Dispose kills the
 * server and deletes the folder.
 */
using System;
using System.Collections.Generic;
using System.Data.Odbc;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using System.Security;
using System.Threading;
using IPSxCore;
using IPSxServiceApi;
using Xunit;

// Batch state on ODBC, against a MariaDB server that the test starts on 127.0.0.1 with a
// temporary data folder, reached through unixODBC and the MariaDB ODBC driver.
public class OdbcBatchStateTests : IDisposable
{
    /// <summary>
    /// Fixed path of the MariaDB ODBC driver library. The constructor throws if this file or the
    /// server binary is missing.
    /// </summary>
    const string Driver = "/usr/lib/x86_64-linux-gnu/odbc/libmaodbc.so";
    readonly string _dir = Path.Combine(Path.GetTempPath(), "ipsx-odbc-" + Guid.NewGuid().ToString("N"));
    readonly Process _server;
    readonly string _server0; // connection string without a database

    public OdbcBatchStateTests()
    {
        if (!File.Exists("/usr/sbin/mariadbd") || !File.Exists(Driver))
            throw new InvalidOperationException("MariaDB is needed: apt-get install -y mariadb-server odbc-mariadb unixodbc");
        string data = Path.Combine(_dir, "data");
        Directory.CreateDirectory(data);
        // Creates the system tables in the fresh data folder. Run throws if the tool exits
        // non-zero.
        Run("mariadb-install-db", "--no-defaults --user=root --datadir=" + data + " --auth-root-authentication-method=normal --skip-test-db");
        // The port comes from binding to port 0 and releasing it again, and the server is started
        // on it right after.
        int port = FreePort();
        // Without grant tables, root connects with no password. The socket and pid file live under
        // this instance's folder, so servers of separate instances don't share them.
        _server = Process.Start(new ProcessStartInfo("/usr/sbin/mariadbd",
            "--no-defaults --user=root --datadir=" + data + " --socket=" + Path.Combine(_dir, "s.sock") +
            " --bind-address=127.0.0.1 --port=" + port + " --skip-grant-tables --pid-file=" + Path.Combine(_dir, "p.pid"))
            { UseShellExecute = false, RedirectStandardError = true, RedirectStandardOutput = true });
        // Both streams are read asynchronously so the server can't block on a full pipe.
        _server.BeginErrorReadLine();
        _server.BeginOutputReadLine();
        _server0 = "Driver=" + Driver + ";Server=127.0.0.1;Port=" + port + ";User=root;";
        // The server takes connections only once it has started. The first statement is retried
        // every 200 ms and gives up after about 100 tries (roughly 20 seconds) or once the process
        // has exited.
        for (int i = 0; ; i++)
        {
            try { Exec(_server0, "create database ipsx"); break; }
            catch (OdbcException) { if (i > 100 || _server.HasExited) throw; Thread.Sleep(200); }
        }
    }

    public void Dispose()
    {
        // HasExited and Kill throw InvalidOperationException if there is no process to act on, and
        // that is ignored.
        try { if (!_server.HasExited) { _server.Kill(); _server.WaitForExit(10000); } } catch (InvalidOperationException) { }
        try { Directory.Delete(_dir, true); } catch (IOException) { }
    }

    static void Run(string file, string args)
    {
        var p = Process.Start(new ProcessStartInfo(file, args) { UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardError = true });
        // Both streams are read to the end before waiting. On a non-zero exit, stderr goes into
        // the exception message.
        string err = p.StandardError.ReadToEnd();
        p.StandardOutput.ReadToEnd();
        p.WaitForExit();
        if (p.ExitCode != 0) throw new InvalidOperationException(file + " failed: " + err);
    }

    static int FreePort()
    {
        var l = new TcpListener(IPAddress.Loopback, 0);
        l.Start();
        int port = ((IPEndPoint)l.LocalEndpoint).Port;
        l.Stop();
        return port;
    }

    static void Exec(string cs, string sql)
    {
        // Opens a new connection for each statement.
        using (var c = new OdbcConnection(cs)) { c.Open(); var cmd = c.CreateCommand(); cmd.CommandText = sql; cmd.ExecuteNonQuery(); }
    }

    // The stored settings switch the repository to the database; Load then checks the tables.
    static ProjectManager LoadOnDb(string repo, string cs)
    {
        Directory.CreateDirectory(repo);
        // SecurityElement.Escape keeps quotes, ampersands and angle brackets in the connection
        // string from breaking the XML attribute.
        File.WriteAllText(Path.Combine(repo, "settings.xml"),
            "<Settings useDb=\"True\" connectionString=\"" + SecurityElement.Escape(cs) + "\"/>");
        return ProjectManager.Load(repo, null, false);
    }

    [Fact]
    public void InitOdbcCreatesTheTablesAndMigrationWritesTheBatchState()
    {
        string cs = _server0 + "Database=ipsx;";
        string repo = Path.Combine(_dir, "repo");
        Directory.CreateDirectory(repo);
        var first = ProjectManager.Load(repo, null, false);
        // InitOdbc on a repository loaded without the database creates the tables.
        // ConnectionIsValid and ErrorMessage report the outcome.
        first.InitOdbc(cs);
        Assert.True(first.ConnectionIsValid, first.ErrorMessage);

        var pm = LoadOnDb(repo, cs);
        Assert.True(pm.ConnectionIsValid, pm.ErrorMessage);
        Assert.True(pm.UseDb);

        var project = new ManagedProject { Id = Guid.NewGuid() };
        var batch = new ManagedBatch
        {
            Id = Guid.NewGuid(), SubstituteId = Guid.NewGuid(), VersionRef = Guid.NewGuid(),
            Name = "Invoices 1", Description = "two pages", AutoCheckout = true,
            HistoryLog = new List<HistoryLogEntry> { new HistoryLogEntry {
                ActivityRef = Guid.NewGuid(), UserRef = Guid.NewGuid(), UserName = "anna",
                Start = new DateTime(2024, 3, 1, 10, 30, 0), Status = "Completed", Comment = "scanned" } }
        };
        project.Batches = new BatchCollection();
        project.Batches.Add(batch);
        pm.ManagedProjects.Add(project);

        // MigrateToDb is what DoMigration runs once its confirmation boxes (WPF) are answered.
        var migrateToDb = typeof(ProjectManager).GetMethod("MigrateToDb", BindingFlags.NonPublic | BindingFlags.Instance);
        // A leftover lock row is inserted before migrating, and the count below shows the
        // migration empties the locks table.
        Exec(cs, "insert into locks(guid, data) values(uuid(), 'stale')");
        migrateToDb.Invoke(pm, new object[] { cs });
        Assert.True(pm.ConnectionIsValid, pm.ErrorMessage);

        using (var c = new OdbcConnection(cs))
        {
            c.Open();
            var cmd = c.CreateCommand();
            cmd.CommandText = "select project_guid, name, description, autocheckout from batches where guid=?";
            // The guid is bound as 36 characters, the textual form the tables compare against.
            cmd.Parameters.Add("@guid", OdbcType.Char, 36).Value = batch.Id.ToString();
            using (var r = cmd.ExecuteReader())
            {
                Assert.True(r.Read());
                Assert.Equal(project.Id.ToString(), r.GetString(0));
                Assert.Equal("Invoices 1", r.GetString(1));
                Assert.Equal("two pages", r.GetString(2));
                // AutoCheckout true is stored as the single character T.
                Assert.Equal("T", r.GetString(3));
                Assert.False(r.Read());
            }
            // The same guid parameter is reused, because logs rows refer to the batch through
            // batch_guid.
            cmd.CommandText = "select user_name, start_date, status, comment_text from logs where batch_guid=?";
            using (var r = cmd.ExecuteReader())
            {
                Assert.True(r.Read());
                Assert.Equal("anna", r.GetString(0));
                Assert.Equal(new DateTime(2024, 3, 1, 10, 30, 0), r.GetDateTime(1));
                Assert.Equal("Completed", r.GetString(2));
                Assert.Equal("scanned", r.GetString(3));
            }
            // The parameter is cleared because count(*) has no placeholder.
            cmd.Parameters.Clear();
            cmd.CommandText = "select count(*) from locks";
            Assert.Equal(0L, Convert.ToInt64(cmd.ExecuteScalar()));
        }

        // A second migration replaces the rows instead of adding to them, and InitOdbc creates
        // only a missing table and keeps the others with their rows.
        migrateToDb.Invoke(pm, new object[] { cs });
        // Dropping stats makes it the one missing table for the next InitOdbc.
        Exec(cs, "drop table stats");
        pm.InitOdbc(cs);
        Assert.True(pm.ConnectionIsValid, pm.ErrorMessage);
        pm.CheckOdbc();
        Assert.True(pm.ConnectionIsValid, pm.ErrorMessage);
        using (var c = new OdbcConnection(cs))
        {
            c.Open();
            var cmd = c.CreateCommand();
            cmd.CommandText = "select count(*) from batches";
            Assert.Equal(1L, Convert.ToInt64(cmd.ExecuteScalar()));
        }
    }

    // A migrated batch is read back through LoadBatch with its state and the owner of its lock,
    // which the local service of another user can't take.
    [Fact]
    public void MigratedBatchIsReadBackAndItsLockIsRefusedToAnotherUser()
    {
        string cs = _server0 + "Database=ipsx;";
        string oldRoot = SystemVariables.DefaultRepositoryPath;
        // ProjectManager.LocalRepositoryPath is taken below after this static path is changed, and
        // the path is restored in finally.
        SystemVariables.DefaultRepositoryPath = Path.Combine(_dir, "root");
        try
        {
            string repo = ProjectManager.LocalRepositoryPath;
            Directory.CreateDirectory(repo);
            ProjectManager.Load(repo, null, false).InitOdbc(cs);
            var pm = LoadOnDb(repo, cs);
            var project = new ManagedProject { Id = Guid.NewGuid(), Batches = new BatchCollection() };
            var batch = new ManagedBatch { Id = Guid.NewGuid(), SubstituteId = Guid.NewGuid(), VersionRef = Guid.NewGuid(),
                Name = "Invoices 2", Description = "one page", AutoCheckout = true, HistoryLog = new List<HistoryLogEntry>() };
            project.Batches.Add(batch);
            pm.ManagedProjects.Add(project);
            typeof(ProjectManager).GetMethod("MigrateToDb", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(pm, new object[] { cs });
            // A stats row holds size and image count as text separated by a semicolon. LoadBatch
            // below returns 2048 as Size and 3 as ImageCount.
            Exec(cs, "insert into stats(batch_guid, data) values('" + batch.Id + "', '2048;3')");

            // The auto-sync user's service takes the lock first, and a service of the server user
            // is then refused the same batch.
            Assert.True((bool)new ManagedProjectLocalService(User.AutoSyncUser).TryLockBatch(project.Id, batch));
            Assert.False((bool)new ManagedProjectLocalService(User.ServerUser).TryLockBatch(project.Id, batch));

            ManagedBatch read = pm.LoadBatch(project.Id, batch.Id);
            Assert.NotSame(batch, read);
            Assert.Equal("Invoices 2", read.Name);
            Assert.Equal("one page", (string)read.Description);
            Assert.True((bool)read.AutoCheckout);
            Assert.Equal((Guid)batch.SubstituteId, (Guid)read.SubstituteId);
            Assert.Equal(2048L, (long)read.Size);
            Assert.Equal(3, (int)read.ImageCount);
            Assert.Same(User.AutoSyncUser, read.Owner);
            // Reading the batch back doesn't add it to the project's list a second time.
            Assert.Single(project.Batches);
        }
        finally { SystemVariables.DefaultRepositoryPath = oldRoot; }
    }

    [Fact]
    public void InitOdbcReportsAnUnknownDatabase()
    {
        string repo = Path.Combine(_dir, "repo");
        Directory.CreateDirectory(repo);
        var pm = ProjectManager.Load(repo, null, false);
        // The server answers but the database doesn't exist, and the error message names that
        // database.
        pm.InitOdbc(_server0 + "Database=nosuchdb;");
        Assert.False(pm.ConnectionIsValid);
        Assert.Contains("nosuchdb", pm.ErrorMessage);
    }
}
