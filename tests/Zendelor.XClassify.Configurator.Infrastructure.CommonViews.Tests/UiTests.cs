/*
 * UI tests for the common configurator views: the class name dialogs, the rules editor, the target
 * class menu manager, the list view container, the background worker, the command queue and the
 * directory guard. Most tests show a real form and call Shell.Pump so that message-driven updates
 * happen before they assert. Field reads the private controls and state that the tests check or
 * click. Temp folders are created under a unique parent, and each test deletes that parent itself.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using Infragistics.Win;
using Infragistics.Win.UltraWinExplorerBar;
using Infragistics.Win.UltraWinListView;
using Zendelor.XClassify.Configurator.Infrastructure.CommonViews;
using Zendelor.XClassify.Configurator.Infrastructure.CommonViews.UI.ListViewContainer;
using Zendelor.XClassify.Configurator.Infrastructure.CommonViews.UI.MruStripMenu;
using Zendelor.XClassify.Configurator.Infrastructure.CommonViews.UI.RuleEditor;
using Zendelor.XClassify.Configurator.Infrastructure.Interface.Services;
using Xunit;
using Appearance = Infragistics.Win.Appearance;

public class UiTests
{
    /// <summary>
    /// Reads a private instance field by name. If the field is renamed, GetField returns null and
    /// the call fails with a NullReferenceException.
    /// </summary>
    static T Field<T>(object o, string name) => (T)o.GetType().GetField(name, BindingFlags.Instance | BindingFlags.NonPublic).GetValue(o);

    static string TempDir(params string[] subfolders)
    {
        // The returned path ends in "Import" below a unique folder, so callers remove the unique
        // folder with GetDirectoryName(root). With no subfolders given, nothing is created.
        string root = Path.Combine(Path.GetTempPath(), "cv-tests-" + Guid.NewGuid().ToString("N"), "Import");
        foreach (var f in subfolders) Directory.CreateDirectory(Path.Combine(root, f));
        return root;
    }

    // The class name is proposed from the folder name and checked
    [Fact]
    public void ClassNameDialogProposesAndChecksTheName()
    {
        string root = TempDir("Letters 2019");
        using (var dlg = new CheckClassNameDialog { RootPath = Path.Combine(root, "Letters 2019"), ExistingClassesList = new List<string> { "Invoice" } })
        {
            dlg.Show(); Shell.Pump();
            var name = Field<TextBox>(dlg, "txtClassName");
            var ok = Field<Button>(dlg, "cmdOk");
            // The proposal comes from the folder name "Letters 2019", with the space turned into
            // an underscore.
            Assert.Equal("Letters_2019", name.Text);
            Assert.True(ok.Enabled);
            name.Text = "invoice";             // exists already (any case)
            Assert.False(ok.Enabled);
            name.Text = "2019 Letters";        // no identifier
            Assert.False(ok.Enabled);
            // An invalid name is shown in red as well as disabling OK.
            Assert.Equal(Color.Red, name.ForeColor);
            name.Text = "Orders";
            ok.PerformClick();
            Assert.Equal("Orders", dlg.ClassName);
        }
        Directory.Delete(Path.GetDirectoryName(root), true);
    }

    // One class per folder, invalid proposals unchecked, and the chosen folders listed
    [Fact]
    public void ClassNamesDialogMapsFoldersToClasses()
    {
        string root = TempDir("Letters", "Purchase-Orders", "2019");
        // The file's content does not matter: the dialog counts it as one image, so the Letters
        // row gets ImageCount 1.
        File.WriteAllText(Path.Combine(root, "Letters", "a.tif"), "");
        // The case-insensitive dictionary lets "letters" match the folder "Letters", and that row
        // reports the class id 7 as ClassExists.
        using (var dlg = new CheckClassNamesDialog { RootPath = root, ExistingClassesList = new Dictionary<string, int>(StringComparer.OrdinalIgnoreCase) { { "letters", 7 } } })
        {
            dlg.Show(); Shell.Pump();
            var table = Field<System.Data.DataTable>(dlg, "_dataSource");
            // Rows are sorted by FolderName, so the order in which the dialog fills its table does
            // not matter.
            var rows = table.Rows.Cast<System.Data.DataRow>().OrderBy(r => (string)r["FolderName"]).ToList();
            // "Purchase-Orders" is proposed as "Purchase_Orders". "2019" is still proposed but its
            // row is unchecked, as the next assertion shows.
            Assert.Equal(new[] { "2019", "Letters", "Purchase_Orders" }, rows.Select(r => (string)r["ClassName"]));
            Assert.Equal(new object[] { false, true, true }, rows.Select(r => r["Enable"]));
            Assert.Equal(1, rows[1]["ImageCount"]);
            Assert.Equal(7, rows[1]["ClassExists"]);
            Field<Button>(dlg, "cmdOk").PerformClick();
            Assert.Equal(new[] { "Letters", "Purchase_Orders" }, dlg.GetSelectedClassList().OrderBy(x => x));
            // The directory list keeps the folder names as they are on disk, hyphen included,
            // while the class list has the fixed names.
            Assert.Equal(new[] { "Letters", "Purchase-Orders" }, dlg.GetSelectedDirectoryList().OrderBy(x => x));
        }
        Directory.Delete(Path.GetDirectoryName(root), true);
    }

    // The rules editor colours its keywords
    [Fact]
    public void RulesEditorColoursKeywords()
    {
        using (var form = new Form())
        {
            var editor = new RulesEditor { Dock = DockStyle.Fill };
            form.Controls.Add(editor); form.Show();
            editor.AddKeywords(new[] { "AND", "NOT" });
            editor.Text = "Invoice AND NOT Letter";
            Shell.Pump();
            var box = Field<RichTextBox>(editor, "syntaxRichTextBox");
            // In "Invoice AND NOT Letter", characters 8 to 10 are "AND" and must be red, while 0
            // to 6, "Invoice", must not be.
            box.Select(8, 3); Assert.Equal(Color.Red.ToArgb(), box.SelectionColor.ToArgb());
            box.Select(0, 7); Assert.NotEqual(Color.Red.ToArgb(), box.SelectionColor.ToArgb());
        }
    }

    [Fact]
    public void RulesEditorIsClearedByAnEmptyText()
    {
        using (var editor = new RulesEditor())
        {
            editor.Text = "Invoice AND Letter";
            // Setting an empty text must leave the editor empty, not holding the earlier rule.
            editor.Text = "";
            Assert.Equal("", editor.Text);
        }
    }

    // A short class list becomes menu entries, a long one a combo box; a click reports the class's tag
    [Fact]
    public void TargetClassMenuReportsTheChosenClass()
    {
        using (var s = new Shell())
        {
            var menuItem = new ToolStripMenuItem("Move to");
            // With this manager, two classes give plain menu entries and four give a combo box, as
            // the two SetStaticList calls below show.
            var mgr = new TargetClassCtxMenuMgr(menuItem, "doc-17", 3);
            s.WorkItem.Items.Add(mgr);
            var clicks = new List<string>();
            mgr.Click += (o, e) => clicks.Add(e.ItemTag + "@" + e.Tag);
            mgr.SetStaticList(new[] { "1", "2" }, new[] { "Invoice", "Letter" });
            // The drop-down holds an entry named "dummy" besides the classes, so it is filtered
            // out before the classes are compared.
            var entries = menuItem.DropDownItems.Cast<ToolStripItem>().Where(i => i.Text != "dummy").ToList();
            Assert.Equal(new[] { "Invoice", "Letter" }, entries.Select(i => i.Text));
            mgr.HideItem("2");
            // HideItem disables the entry for tag "2" but keeps it in the menu, so entries[1] is
            // still the Letter entry.
            Assert.False(entries[1].Enabled);
            entries[0].PerformClick();
            // A click reports the entry's tag and the manager's tag, here "1" and "doc-17".
            Assert.Equal(new[] { "1@doc-17" }, clicks);
            mgr.SetStaticList(new[] { "1", "2", "3", "4" }, new[] { "Invoice", "Letter", "Order", "Memo" });
            // The second list replaces the menu entries with exactly one combo box.
            var combo = menuItem.DropDownItems.OfType<ToolStripComboBox>().Single();
            Assert.Equal(5, combo.Items.Count);   // the prompt and the four classes
        }
    }

    [Fact]
    public void TargetClassComboReportsNoClickOnThePrompt()
    {
        var menuItem = new ToolStripMenuItem("Move to");
        using (var mgr = new TargetClassCtxMenuMgr(menuItem, "doc-17", 3))
        {
            var clicks = new List<string>();
            mgr.Click += (o, e) => clicks.Add(e.ItemTag);
            mgr.SetStaticList(new[] { "1", "2", "3", "4" }, new[] { "Invoice", "Letter", "Order", "Memo" });
            var combo = menuItem.DropDownItems.OfType<ToolStripComboBox>().Single();
            // With the prompt at index 0 selected, a click reports nothing. Index 3 is then the
            // third class, Order, whose tag "3" is the only one reported.
            combo.PerformClick();                 // the prompt is selected
            combo.SelectedIndex = 3;
            combo.PerformClick();
            Assert.Equal(new[] { "3" }, clicks);
        }
    }

    [Fact]
    public void TargetClassMenuLeavesItsItemsToTheFinalizer()
    {
        var menuItem = new ToolStripMenuItem("Move to");
        var mgr = new TargetClassCtxMenuMgr(menuItem, "doc-17", 3);
        mgr.SetStaticList(new[] { "1", "2" }, new[] { "Invoice", "Letter" });
        // Calls the protected Dispose(false), as a finalizer would, and the class entries stay in
        // the menu item.
        typeof(TargetClassCtxMenuMgr).GetMethod("Dispose", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(mgr, new object[] { false });
        Assert.Contains(menuItem.DropDownItems.Cast<ToolStripItem>(), i => i.Text == "Invoice");
    }

    [Fact]
    public void TargetClassMenuComboIsDisposedWithItsMenuItemOnAClosedForm()
    {
        var form = new Form();
        var strip = new MenuStrip();
        var menuItem = new ToolStripMenuItem("Move to");
        strip.Items.Add(menuItem); form.Controls.Add(strip);
        var mgr = new TargetClassCtxMenuMgr(menuItem, "doc-17", 3);
        mgr.SetStaticList(new[] { "1", "2", "3", "4" }, new[] { "Invoice", "Letter", "Order", "Memo" });
        var combo = menuItem.DropDownItems.OfType<ToolStripComboBox>().Single();
        form.Show(); Shell.Pump();
        // Closing the form disposes the strip, its menu item and the combo box with them.
        form.Close();
        Assert.True(combo.IsDisposed);
        // The manager is disposed after the combo box is already gone, and this call must not
        // throw.
        mgr.Dispose();   // the work item ends after the form
    }

    // A click in the list of an inactive group activates the group and then reports the item
    [Fact]
    public void ListContainerActivatesItsGroupAndReportsTheItem()
    {
        using (var form = new Form { ClientSize = new Size(300, 400) })
        {
            var bar = new UltraExplorerBar { Dock = DockStyle.Fill };
            form.Controls.Add(bar);
            var reference = new UltraListView();
            var menu = new ContextMenuStrip();
            menu.Items.Add("Open");
            var containers = new List<ListViewContainer>();
            var activated = new List<string>();
            foreach (var name in new[] { "Invoices", "Letters" })
            {
                var group = bar.Groups.Add(name, name);
                // Every container shares the same context menu and reference list view, and each
                // is given its own group.
                var lvc = new ListViewContainer(null, bar, group, menu, group, reference, new Appearance(), new Appearance(), name, null);
                foreach (var n in new[] { "1", "2", "3" }) lvc.Items.Add(name + n, name + " " + n);
                lvc.ItemActivatedFiltered += (o, e) => activated.Add(e.Item.Text);
                containers.Add(lvc);
            }
            form.Show();
            bar.ActiveGroup = bar.Groups[0];
            bar.Groups[1].Expanded = true;      // open, but not the active group
            Shell.Pump();
            var letters = containers[1];
            var item = letters.Items[1];
            var r = item.UIElement.Rect;
            // OnMouseDown is protected on Control, so it is invoked by reflection at a point 5 by
            // 3 pixels inside the second Letters item.
            typeof(Control).GetMethod("OnMouseDown", BindingFlags.Instance | BindingFlags.NonPublic)
                .Invoke(letters, new object[] { new MouseEventArgs(MouseButtons.Left, 1, r.X + 5, r.Y + 3, 0) });
            Shell.Pump();
            Assert.Same(bar.Groups[1], bar.ActiveGroup);
            // Distinct lets the event fire more than once, as long as only "Letters 2" is
            // reported.
            Assert.Equal(new[] { "Letters 2" }, activated.Distinct());
            Assert.Equal(new[] { item }, letters.GetSelectedItems());
        }
    }

    // Switching to another group and back keeps the highlight of the active appearance the lists share
    [Fact]
    public void ListContainerKeepsTheSharedActiveAppearanceAcrossGroupChanges()
    {
        using (var form = new Form())
        {
            var bar = new UltraExplorerBar();
            form.Controls.Add(bar);
            var active = new Appearance { BackColor = Color.Yellow };
            var lists = new[] { "Invoices", "Letters" }.Select(name =>
                new ListViewContainer(null, bar, bar.Groups.Add(name, name), new ContextMenuStrip(), bar.Groups[0], new UltraListView(), active, new Appearance(), name, null)).ToList();
            bar.ActiveGroup = bar.Groups[0];
            bar.ActiveGroup = bar.Groups[1];
            bar.ActiveGroup = bar.Groups[0];
            Assert.Equal(Color.Yellow, lists[0].ItemSettings.ActiveAppearance.BackColor);
            // Same proves the shared object itself is kept after the group changes, not a copy
            // with the same colour.
            Assert.Same(active, lists[0].ItemSettings.ActiveAppearance);
        }
    }

    // The background pool runs queued work in order, and queued work can be cancelled
    [Fact]
    public void BackgroundWorkerRunsQueuedWorkAndCancels()
    {
        var done = new List<int>();
        var gate = new ManualResetEvent(false);
        using (var worker = new BackgroundWorker(1))
        {
            // The single worker blocks on gate, so items 1 to 3 are still queued when the cancel
            // removes the one whose state equals 2.
            worker.QueueUserWorkItem(_ => gate.WaitOne(), null);
            foreach (var i in new[] { 1, 2, 3 }) worker.QueueUserWorkItem(st => { lock (done) done.Add((int)st); }, i);
            worker.CancelUserWorkItem(2, (refState, state) => Equals(refState, state));
            var last = new ManualResetEvent(false);
            // Queued last on one worker, so once it has run, items 1 and 3 have already run in
            // order.
            worker.QueueUserWorkItem(_ => last.Set(), null);
            gate.Set();
            Assert.True(last.WaitOne(5000));
        }
        Assert.Equal(new[] { 1, 3 }, done);
    }

    /// <summary>
    /// Wraps an Action as a command, so a test can queue steps that record their run or throw.
    /// </summary>
    class Step : Zendelor.XClassify.Configurator.Infrastructure.Interface.Commands.ICommand
    {
        readonly Action _a; public Step(Action a) { _a = a; }
        public void Execute() => _a();
    }

    [Fact]
    public void GuardRefusesTheCurrentDirectoryGivenWithATrailingSeparator()
    {
        // The current directory with a separator appended must still be refused for deletion.
        Assert.False(Zendelor.XClassify.Configurator.Infrastructure.Interface.Guard.DirectoryCanBeDeleted(Environment.CurrentDirectory + Path.DirectorySeparatorChar));
    }

    // A failing command goes to the exception policy and the commands behind it still run
    [Fact]
    public void CommandQueueRunsTheCommandsBehindAFailingOne()
    {
        var done = new List<string>();
        var queue = new Zendelor.XClassify.Configurator.Infrastructure.Interface.Commands.CommandQueue();
        queue.Add(new Step(() => done.Add("first")));
        queue.Add(new Step(() => throw new InvalidOperationException("broken")));
        queue.Add(new Step(() => done.Add("third")));
        // WaitOne(0) returns at once, so the handle must already be signalled after the Add calls.
        Assert.True(queue.NewCommandWaitHandle.WaitOne(0));
        queue.Run();
        // Run has finished all commands before it returns, since the assertion follows it
        // directly.
        Assert.Equal(new[] { "first", "third" }, done);
    }
}
