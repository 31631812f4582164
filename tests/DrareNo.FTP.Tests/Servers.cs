using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using System.Security.Claims;
using System.Threading.Tasks;
using FubarDev.FtpServer;
using FubarDev.FtpServer.AccountManagement;
using FubarDev.FtpServer.FileSystem.DotNet;
using Microsoft.Extensions.DependencyInjection;

/// <summary>An FTP server on 127.0.0.1 serving a folder to the user "ftpuser" with the password "secret".</summary>
internal sealed class FtpServer : IDisposable
{
    private readonly ServiceProvider services;
    private readonly IFtpServerHost host;
    public readonly int Port = Servers.FreePort();

    public FtpServer(string root)
    {
        var sc = new ServiceCollection();
        sc.Configure<DotNetFileSystemOptions>(o => o.RootPath = root);
        sc.Configure<FtpServerOptions>(o => { o.ServerAddress = "127.0.0.1"; o.Port = Port; });
        sc.AddFtpServer(b => b.UseDotNetFileSystem());
        sc.AddSingleton<IMembershipProvider, Member>();
        services = sc.BuildServiceProvider();
        host = services.GetRequiredService<IFtpServerHost>();
        host.StartAsync(CancellationToken.None).Wait();
    }

    private class Member : IMembershipProvider
    {
        public Task<MemberValidationResult> ValidateUserAsync(string username, string password)
        {
            return Task.FromResult(username == "ftpuser" && password == "secret"
                ? new MemberValidationResult(MemberValidationStatus.AuthenticatedUser, new ClaimsPrincipal(new ClaimsIdentity(new[] { new Claim(ClaimTypes.Name, username) }, "ftp")))
                : new MemberValidationResult(MemberValidationStatus.InvalidLogin));
        }
    }

    public void Dispose()
    {
        host.StopAsync(CancellationToken.None).Wait();
        services.Dispose();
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
        Directory.CreateDirectory("/run/sshd");
        KeyFile = Path.Combine(dir, "client");
        Servers.Run("ssh-keygen", "-q -t rsa -b 2048 -m PEM -N \"\" -f " + Path.Combine(dir, "host"));
        Servers.Run("ssh-keygen", "-q -t rsa -b 2048 -m PEM -N \"\" -f " + KeyFile);
        File.Copy(KeyFile + ".pub", Path.Combine(dir, "authorized_keys"));
        string config = Path.Combine(dir, "sshd_config");
        File.WriteAllText(config, string.Join("\n",
            "ListenAddress 127.0.0.1", "Port " + Port, "HostKey " + Path.Combine(dir, "host"), "PidFile " + Path.Combine(dir, "sshd.pid"),
            "AuthorizedKeysFile " + Path.Combine(dir, "authorized_keys"), "PasswordAuthentication no", "KbdInteractiveAuthentication no",
            "PermitRootLogin prohibit-password", "StrictModes no", "UsePAM no", "Subsystem sftp internal-sftp -d " + root, ""));
        sshd = Process.Start(new ProcessStartInfo("/usr/sbin/sshd", "-D -e -f " + config) { UseShellExecute = false, RedirectStandardError = true });
        for (int i = 0; i < 50; i++)
        {
            try { using (new TcpClient("127.0.0.1", Port)) return; }
            catch (SocketException) { Thread.Sleep(100); }
        }
        throw new InvalidOperationException("sshd did not start: " + sshd.StandardError.ReadToEnd());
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
        var l = new TcpListener(IPAddress.Loopback, 0);
        l.Start();
        int port = ((IPEndPoint)l.LocalEndpoint).Port;
        l.Stop();
        return port;
    }

    public static void Run(string file, string args)
    {
        using (Process p = Process.Start(new ProcessStartInfo(file, args) { UseShellExecute = false }))
            p.WaitForExit();
    }
}
