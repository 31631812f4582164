/*
 * Drives the upload connector through its `Output` API against real FTP and SFTP servers on
 * loopback. Each test gets its own temp folder holding a served root with an "upload" folder and
 * two source files. `Connector` loads the connector and configures one connection with a ruleset
 * for "Invoice". It also sets `Batch.Name` to "42", so the folder rule names the batch folder
 * "B_42". Tests then upload both files with `AddObject` and check what arrived on the served side
 * and what error was reported.
 */
using System;
using System.IO;
using System.Linq;
using DrareNo;
using DrareNo.Api;
using Xunit;

public class OutputApiTests : IDisposable
{
    /// <summary>
    /// Unique per test instance, so parallel runs and repeated tests never share files.
    /// </summary>
    private readonly string dir = Path.Combine(Path.GetTempPath(), "drareno-ftp-tests-" + Guid.NewGuid().ToString("N"));
    private readonly string served, files;

    public OutputApiTests()
    {
        served = Directory.CreateDirectory(Path.Combine(dir, "served")).FullName;
        Directory.CreateDirectory(Path.Combine(served, "upload"));
        files = Directory.CreateDirectory(Path.Combine(dir, "files")).FullName;
        File.WriteAllText(Path.Combine(files, "a.txt"), "first");
        File.WriteAllText(Path.Combine(files, "b.txt"), "second");
    }

    public void Dispose()
    {
        // Any failure to delete is swallowed so cleanup never fails a test.
        try { Directory.Delete(dir, true); } catch { }
    }

    /// <summary>The host's part: loads the connector, configures one connection with a folder rule named by a field and a document rule.</summary>
    private const string Rules = "<rule type=\"Folder\" path=\"/upload\" name=\"'B_' + Batch.Name\" overwrite=\"1\"/><rule type=\"Document\" name=\"filename\" overwrite=\"1\"/>";

    private Output Connector(string connection, string rules = Rules)
    {
        var output = new Output();
        Assert.True(output.Load("DrareNo.FTP.dll"));
        // The ruleset's type "Invoice" is the object type each `AddObject` call passes.
        string config = "<config target=\"DrareNo.FTP.dll\"><connection " + connection + "><ruleset type=\"Invoice\">" + rules + "</ruleset></connection></config>";
        // The empty second argument is passed as is. The last argument is the trace file checked
        // in the first test.
        Assert.True(output.Initialize(config, "", Path.Combine(dir, "trace.txt")));
        output.SetField("Batch.Name", "42");
        return output;
    }

    private string Ftp(int port)
    {
        // The password attribute is written encrypted with `Crypto.Encrypt`, as the connector
        // reads it.
        return "protocol=\"0\" server=\"127.0.0.1\" port=\"" + port + "\" username=\"ftpuser\" password=\"" + Crypto.Encrypt("secret") + "\"";
    }

    /// <summary>
    /// A new array on each read, so a test cannot alter another's list.
    /// </summary>
    private string[] Files { get { return new[] { Path.Combine(files, "a.txt"), Path.Combine(files, "b.txt") }; } }

    [Fact]
    public void Uploads_two_files_by_its_rules_to_an_ftp_server()
    {
        using (var server = new FtpServer(served))
        {
            Output output = Connector(Ftp(server.Port));
            // On failure, the last error becomes the assert message.
            Assert.True(output.AddObject("Invoice", "inv", Files), output.GetLastError()?.ToString());
        }
        Assert.Equal("first", File.ReadAllText(Path.Combine(served, "upload", "B_42", "a.txt")));
        Assert.Equal("second", File.ReadAllText(Path.Combine(served, "upload", "B_42", "b.txt")));
        // The trace names each remote path written.
        Assert.Contains("/upload/B_42/b.txt", File.ReadAllText(Path.Combine(dir, "trace.txt")));
    }

    [Fact]
    public void Uploads_two_files_by_its_rules_to_an_sftp_server_with_a_key()
    {
        using (var server = new SftpServer(dir, served))
        {
            // Key authentication against the generated key file. The password is the encryption of
            // an empty string. Strict host-key checking is turned off.
            Output output = Connector("protocol=\"2\" authmode=\"1\" server=\"127.0.0.1\" port=\"" + server.Port + "\" username=\"" + Environment.UserName
                + "\" password=\"" + Crypto.Encrypt("") + "\" keyPath=\"" + server.KeyFile + "\" disableStrictHostKeyVerification=\"1\"");
            Assert.True(output.AddObject("Invoice", "inv", Files), output.GetLastError()?.ToString());
            // `Terminate` is called while the server still runs, before disposal stops it.
            output.Terminate();
        }
        Assert.Equal("first", File.ReadAllText(Path.Combine(served, "upload", "B_42", "a.txt")));
        Assert.Equal("second", File.ReadAllText(Path.Combine(served, "upload", "B_42", "b.txt")));
    }

    [Fact]
    public void An_sftp_host_key_other_than_the_configured_fingerprint_is_refused()
    {
        using (var server = new SftpServer(dir, served))
        {
            // Strict host-key checking is on and a fingerprint is pinned; the test expects the
            // server's host key not to match it.
            Output output = Connector("protocol=\"2\" authmode=\"1\" server=\"127.0.0.1\" port=\"" + server.Port + "\" username=\"" + Environment.UserName
                + "\" password=\"" + Crypto.Encrypt("") + "\" keyPath=\"" + server.KeyFile + "\" hostKeyFingerprint=\"" + string.Join(":", new string[16].Select(x => "00"))
                + "\" disableStrictHostKeyVerification=\"0\"");
            Assert.False(output.AddObject("Invoice", "inv", Files));
            output.Terminate();
        }
        // The refused connection created no batch folder.
        Assert.False(Directory.Exists(Path.Combine(served, "upload", "B_42")));
    }

    [Fact]
    public void An_sftp_connection_without_a_fingerprint_after_one_with_a_fingerprint_is_not_checked_against_it()
    {
        using (var server = new SftpServer(dir, served))
        {
            string sftp = "protocol=\"2\" authmode=\"1\" server=\"127.0.0.1\" port=\"" + server.Port + "\" username=\"" + Environment.UserName
                + "\" password=\"" + Crypto.Encrypt("") + "\" keyPath=\"" + server.KeyFile + "\" disableStrictHostKeyVerification=\"0\"";
            // A first connection pins a fingerprint and fails. The second, with the same
            // attributes but no fingerprint, must still upload.
            Output pinned = Connector(sftp + " hostKeyFingerprint=\"" + string.Join(":", new string[16].Select(x => "00")) + "\"");
            Assert.False(pinned.AddObject("Invoice", "inv", Files));
            pinned.Terminate();
            Output output = Connector(sftp);
            Assert.True(output.AddObject("Invoice", "inv", Files), output.GetLastError()?.ToString());
            output.Terminate();
        }
        Assert.Equal("second", File.ReadAllText(Path.Combine(served, "upload", "B_42", "b.txt")));
    }

    [Fact]
    public void A_taken_folder_is_renamed_and_a_taken_file_refused_by_the_rule()
    {
        using (var server = new FtpServer(served))
        {
            Assert.True(Connector(Ftp(server.Port)).AddObject("Invoice", "inv", Files));
            // The second run finds B_42 taken and, by the test's final check, uploads into B_42_1.
            Assert.True(Connector(Ftp(server.Port)).AddObject("Invoice", "inv", Files));
            // This rule writes straight into /upload/B_42 with overwrite off, where a.txt already
            // exists from the first run.
            const string refuse = "<rule type=\"Document\" path=\"/upload/B_42\" name=\"filename\" overwrite=\"0\"/>";
            Output refusing = Connector(Ftp(server.Port), refuse);
            Assert.False(refusing.AddObject("Invoice", "inv", Files));
            // The refusal stops at a.txt, the first file in the list.
            Assert.Equal("Document a.txt already exists", refusing.GetLastError().Message);
        }
        Assert.True(File.Exists(Path.Combine(served, "upload", "B_42_1", "b.txt")));
    }

    [Fact]
    public void A_software_key_not_made_for_this_machine_is_refused()
    {
        var output = new Output();
        Assert.True(output.Load("DrareNo.FTP.dll"));
        // `SetParameter` fails for this key, and the last error's title says why.
        Assert.False(output.SetParameter("magickey", "0123456789abcdef"));
        Assert.Equal("Invalid key", output.GetLastError().Title);
    }
}
