/*
 * Starts throwaway FTP and SFTP servers on loopback for the connector tests, each on a port the OS
 * reported free. Each server is a child process: Python's pyftpdlib for FTP, OpenSSH's sshd for
 * SFTP. Each constructor waits until the port accepts connections. Disposing kills the process if
 * it is still running. `Servers` holds the shared helpers: finding a port, waiting on it and
 * running a tool to completion.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Threading;

/// <summary>
/// An FTP server on 127.0.0.1 (Debian's pyftpdlib) serving a folder to the user "ftpuser" with the password "secret";
/// it answers SIZE in either transfer type, as the servers the connector was made for do.
/// </summary>
internal sealed class FtpServer : IDisposable
{
    private readonly Process server;
    public readonly int Port = Servers.FreePort();

    public FtpServer(string root)
    {
        // The script is written beside the served root, not inside it, so it is not served itself.
        string script = Path.Combine(Path.GetDirectoryName(root), "ftpd.py");
        // The handler switches to binary type before each SIZE so SIZE works in either type. The
        // user gets the full permission set on the root passed as the second script argument.
        File.WriteAllText(script, string.Join("\n",
            "import sys",
            "from pyftpdlib.authorizers import DummyAuthorizer",
            "from pyftpdlib.handlers import FTPHandler",
            "from pyftpdlib.servers import FTPServer",
            "class Handler(FTPHandler):",
            "    def ftp_SIZE(self, path):",
            "        self._current_type = 'i'",
            "        return FTPHandler.ftp_SIZE(self, path)",
            "Handler.authorizer = DummyAuthorizer()",
            "Handler.authorizer.add_user('ftpuser', 'secret', sys.argv[2], perm='elradfmwMT')",
            "FTPServer(('127.0.0.1', int(sys.argv[1])), Handler).serve_forever()", ""));
        server = Process.Start(new ProcessStartInfo("/usr/bin/python3", script + " " + Port + " " + root) { UseShellExecute = false, RedirectStandardError = true });
        // Standard error is redirected and read asynchronously into an empty handler. This keeps
        // the pipe drained so the server never blocks on a full buffer.
        server.ErrorDataReceived += (s, e) => { };
        server.BeginErrorReadLine();
        // Throws if nothing answers on the port within about 10 s.
        Servers.Wait(Port);
    }

    public void Dispose()
    {
        if (!server.HasExited) server.Kill();
    }
}

/// <summary>OpenSSH's server on 127.0.0.1 for the current user, by key only, its SFTP starting in a given folder.</summary>
internal sealed class SftpServer : IDisposable
{
    private readonly Process sshd;
    public readonly int Port = Servers.FreePort();
    public readonly string KeyFile;

    public SftpServer(string dir, string root)
    {
        // sshd refuses to start unless this directory exists.
        Directory.CreateDirectory("/run/sshd");
        KeyFile = Path.Combine(dir, "client");
        // Host and client keys are 2048-bit RSA in PEM format with an empty passphrase, so the
        // connector can use the client key without a passphrase.
        Servers.Run("ssh-keygen", "-q -t rsa -b 2048 -m PEM -N \"\" -f " + Path.Combine(dir, "host"));
        Servers.Run("ssh-keygen", "-q -t rsa -b 2048 -m PEM -N \"\" -f " + KeyFile);
        // The client's public key is the only authorized key.
        File.Copy(KeyFile + ".pub", Path.Combine(dir, "authorized_keys"));
        string config = Path.Combine(dir, "sshd_config");
        // Allows key login only. StrictModes is off so the temp folder's permissions are accepted,
        // and PAM is off. `internal-sftp -d` starts each SFTP session in the served root.
        File.WriteAllText(config, string.Join("\n",
            "ListenAddress 127.0.0.1", "Port " + Port, "HostKey " + Path.Combine(dir, "host"), "PidFile " + Path.Combine(dir, "sshd.pid"),
            "AuthorizedKeysFile " + Path.Combine(dir, "authorized_keys"), "PasswordAuthentication no", "KbdInteractiveAuthentication no",
            "PermitRootLogin prohibit-password", "StrictModes no", "UsePAM no", "Subsystem sftp internal-sftp -d " + root, ""));
        // `-D` keeps sshd in the foreground as this process, and `-e` sends its log to standard
        // error.
        sshd = Process.Start(new ProcessStartInfo("/usr/sbin/sshd", "-D -e -f " + config) { UseShellExecute = false });
        Servers.Wait(Port);
    }

    public void Dispose()
    {
        if (!sshd.HasExited) sshd.Kill();
    }
}

internal static class Servers
{
    public static int FreePort()
    {
        // Port 0 lets the OS pick a free port, which is read back and released.
        var l = new TcpListener(IPAddress.Loopback, 0);
        l.Start();
        int port = ((IPEndPoint)l.LocalEndpoint).Port;
        l.Stop();
        return port;
    }

    /// <summary>
    /// Tries to connect up to 100 times, 100 ms apart, returning on the first success and throwing
    /// after about 10 s.
    /// </summary>
    public static void Wait(int port)
    {
        for (int i = 0; i < 100; i++)
        {
            try { using (new TcpClient("127.0.0.1", port)) return; }
            catch (SocketException) { Thread.Sleep(100); }
        }
        throw new InvalidOperationException("no server on port " + port);
    }

    /// <summary>
    /// Waits for the tool to exit; its exit code is not checked.
    /// </summary>
    public static void Run(string file, string args)
    {
        using (Process p = Process.Start(new ProcessStartInfo(file, args) { UseShellExecute = false }))
            p.WaitForExit();
    }
}
