using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using IPSxCore;
using IPSxCore.Expression;
using IPSxProjectServer;
using IPSxServiceApi;
using StringExpression = IPSxCore.Expression.StringExpression;
using Xunit;

// The script panel's test of a function (FunctionTypeDialog) and the Project Manager's connection to a project server
// (ProjectManagerSettingsControl), each through 008 as those panels call it; repositories below the temp folder.
public class ScriptAndServerTests : IDisposable
{
    readonly string _dir = Path.Combine(Path.GetTempPath(), "ScriptAndServerTests", Guid.NewGuid().ToString("N"));
    readonly string _oldRepository = SystemVariables.DefaultRepositoryPath;

    public ScriptAndServerTests() { Directory.CreateDirectory(_dir); }

    public void Dispose()
    {
        SystemVariables.DefaultRepositoryPath = _oldRepository;
        ManagedProjectServiceSettings.Settings = null;
        try { Directory.Delete(_dir, true); } catch (IOException) { }
    }

    // Script types, test of a function: a Visual Basic script's function is what Function.<name>(…) calls.
    [Fact]
    public void ScriptFunctionIsCalledFromAnExpression()
    {
        string file = Path.Combine(_dir, "Boxes.vb");
        File.WriteAllText(file, "Public Class Packing\n  Public Shared Function Boxes(items As Integer) As Integer\n    Return (items + 4) \\ 5\n  End Function\nEnd Class\n");
        var project = new Project();
        ScriptType script = project.ScriptTypes.AddScript(file);

        ((ScriptTypeCollection)project.ScriptTypes).CompileScripts();

        Assert.Empty((IEnumerable<string>)script.Errors);
        var call = new IntegerExpression { Expression = "Function.Boxes(12)" };   // as the dialog builds it
        Assert.True(call.Parse());
        Assert.Equal(3, Convert.ToInt32(call.Evaluate(new VariableCollection(), false)));
    }

    // A Visual Basic script compiles as a VB project does, with Microsoft.VisualBasic imported and referenced.
    [Fact]
    public void VisualBasicScriptCallsTheVisualBasicRuntime()
    {
        string file = Path.Combine(_dir, "Codes.vb");
        File.WriteAllText(file, "Public Class Codes\n  Public Shared Function Shout(s As String) As String\n    Return UCase(s)\n  End Function\nEnd Class\n");
        var project = new Project();
        ScriptType script = project.ScriptTypes.AddScript(file);

        ((ScriptTypeCollection)project.ScriptTypes).CompileScripts();

        Assert.Empty((IEnumerable<string>)script.Errors);
        Assert.Equal("MAIL", new StringExpression("Function.Shout(\"mail\")").Evaluate(new VariableCollection(), false));
    }

    // Licence check: an export refused registration at its send is refused again at the next Run of its context; the
    // stream names no batch or document (as 065's import hands images on), so the run reaches the connector's naming settings
    // first, at their defaults, and the refusal reaches the caller with its message.
    [Fact]
    public void ExportRefusedRegistrationIsRefusedAgainAtTheNextRun()
    {
        typeof(IPSxPlugin.ConnectorDrareNoFactory).ToString();
        Project.Current = new Project();
        var settings = (IPSxPlugin.ConnectorDrareNoSettings)PluginManager.GetFactory("ConnectorDrareNo").CreateSettings();
        settings.Target = "DrareNo.FTP.dll";                                  // a connector that loads
        settings.BaseDirectory = AppDomain.CurrentDomain.BaseDirectory;
        settings.External = true;
        Plugin plugin = PluginManager.GetFactory("ConnectorDrareNo").CreateInstance(null);
        IPluginContext context = plugin.Begin(settings);
        context.Stream = new StreamContext { LastImage = true };
        context.Stream.Global.Variables["OutImagePath"] = Path.Combine(_dir, "page1.jpg");   // the image to send
        context.Stream.Global.Summary.DestinationsCount = 1;

        Assert.Contains("Not registered", Assert.Throws<UserException>(() => plugin.Run(context)).Message);
        Assert.Throws<UserException>(() => plugin.Run(context));
    }

    // Connect to a project server: the server's users come over into <repository>/LocalProjects/Server.
    [Fact]
    public void ConnectionCopiesTheServersUsers()
    {
        string server = Path.Combine(_dir, "server");
        Directory.CreateDirectory(Path.Combine(server, "Projects"));
        var serverConfiguration = ProjectManager.Load(server, new AccessControl(), true);
        serverConfiguration.AddUser("bert", "pw", default(UserStatus), new ObservableCollection<Guid> { Group.AllUserId });
        serverConfiguration.SaveUsers();
        SystemVariables.DefaultRepositoryPath = Path.Combine(_dir, "client");
        var l = new TcpListener(IPAddress.Loopback, 0); l.Start(); int port = ((IPEndPoint)l.LocalEndpoint).Port; l.Stop();
        Directory.CreateDirectory(ProjectManager.ProjectManagerPath);
        File.WriteAllText(ManagedProjectServiceSettings.FilePath, "<ServiceSettings useRemoteServer=\"True\" server=\"127.0.0.1:" + port + "\" username=\"anna\" password=\"secret\" />");
        ManagedProjectServiceSettings.Settings = null;
        using (new ProjectServerHost(server, port, new Dictionary<string, string> { { "anna", "secret" } }))
        {
            ManagedProjectServiceFacade.SetRemoteService(true);
            Assert.NotNull(ManagedProjectServiceFacade.RemoteService);
            string saveFolder = Path.Combine(ProjectManager.LocalRepositoryPath, "Server");   // what 043 does once connected
            Directory.CreateDirectory(saveFolder);
            ManagedProjectServiceFacade.RemoteService.ProjectManagerService.CurrentConfiguration.SaveUsers(saveFolder);
            ManagedProjectServiceFacade.SetRemoteService(false);

            Assert.NotNull(ProjectManager.Load(saveFolder, new AccessControl(), true).FindUser("bert"));
        }
    }
}
