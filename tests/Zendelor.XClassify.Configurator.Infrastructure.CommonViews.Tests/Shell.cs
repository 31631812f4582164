/*
 * A shared fixture for the view tests. It builds a universe and a document in a temp folder, a
 * root work item with a config service, and a child work item whose "main" workspace fills a shown
 * 800 by 600 form. Show puts a view in that workspace and pumps messages. Dispose closes the form
 * and removes the folder.
 */
using System;
using System.IO;
using System.Windows.Forms;
using ConfiguratorShell;
using Microsoft.Practices.CompositeUI;
using Microsoft.Practices.CompositeUI.WinForms;
using Zendelor.XClassify.Configurator.Infrastructure.Interface;
using Zendelor.XClassify.Configurator.Infrastructure.Interface.Services;
using Zendelor.XClassify.Configurator.XClassifyProject.BusinessEntities;

/// <summary>The shell's part, as the example does it: a project and a two-page document in a temp folder, the root work item with the shell's services, a child work item and a window with a workspace.</summary>
public sealed class Shell : IDisposable
{
    public readonly string Folder = Path.Combine(Path.GetTempPath(), "cv-tests-" + Guid.NewGuid().ToString("N"));
    public readonly Universe Universe;
    public readonly string Tif;
    public readonly WorkItem Root, WorkItem;
    public readonly Form Form = new Form { ClientSize = new System.Drawing.Size(800, 600) };
    public readonly DeckWorkspace Workspace = new DeckWorkspace { Dock = DockStyle.Fill };

    public Shell(bool advanced = false)
    {
        Universe = Program.MakeUniverse(Folder);
        // Each inner array is one page of the document, and each string is a line of text on it.
        Tif = Program.MakeDocument(Folder, new[] { new[] { "INVOICE", "No. 4711" }, new[] { "Payment", "due" } });
        Root = Program.CreateRootWorkItem(Universe);
        var cfg = new EnvConfigurationOptions { ShowAdvancedOptions = advanced };
        // The advanced constructor argument only sets ShowAdvancedOptions on the config service
        // that views read.
        Root.Services.Add<IConfigService>(new ConfigServiceSimple(new EnvEnvironmentOptions(), cfg));
        WorkItem = Root.WorkItems.AddNew<WorkItem>();
        WorkItem.Workspaces.Add(Workspace, "main");
        Form.Controls.Add(Workspace);
        Form.Show();
        Pump();
    }

    public T Show<T>(T view) { Workspace.Show(view); Pump(); return view; }

    /// <summary>
    /// Five rounds of DoEvents with 20 ms pauses give queued window messages, such as layout and
    /// paint, about 100 ms to run before a test checks the controls.
    /// </summary>
    public static void Pump() { for (int i = 0; i < 5; i++) { Application.DoEvents(); System.Threading.Thread.Sleep(20); } }

    public void Dispose()
    {
        Form.Dispose();
        // IOException is swallowed, so a file still in use does not fail a test after its
        // assertions passed.
        try { Directory.Delete(Folder, true); } catch (IOException) { }
    }
}
