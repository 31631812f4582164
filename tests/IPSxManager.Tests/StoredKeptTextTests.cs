/*
 * Checks that a batch's field values and validation states survive a check-in through the local
 * project service and a check-out into a new tree. The test points the repository and cache at a
 * unique temp folder, makes a user current, swaps a local service for that user into the facade,
 * exports and opens a project, then types values in the project's culture. xUnit builds and
 * disposes the class once per test case, so each case captures the global settings it changes in
 * fields and restores them in Dispose.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using IPSxCore;
using IPSxServiceApi;
using Xunit;

// A batch typed as the field-entry panel does it in a project's culture - values its types read, texts they don't
// (kept as text, invalid) and one overruled - is checked in and out through 008 (local service, repository below the temp
// folder) with every value and validation state.
public class StoredKeptTextTests : IDisposable
{
    /// <summary>
    /// A unique folder per instance, so repository, cache and project data of one case never meet
    /// another's.
    /// </summary>
    readonly string _root = Path.Combine(Path.GetTempPath(), "ipsx-kept-" + Guid.NewGuid().ToString("N"));
    readonly string _oldRepository = SystemVariables.DefaultRepositoryPath;
    readonly object _oldCache = SystemVariables.CacheDirectory;
    readonly User _oldUser = ProjectManager.CurrentUser;
    readonly Culture _oldCulture = Culture.Current;
    /// <summary>
    /// Captured before the test replaces the batch types with its own invoice type.
    /// </summary>
    readonly IndexingTypeCollection _oldTypes = TypesContext.BatchTypes;

    public void Dispose()
    {
        // Closes the project the test opened before the repository and cache it lives in are put
        // back.
        ManagedProjectServiceFacade.CloseProject();
        SystemVariables.DefaultRepositoryPath = _oldRepository;
        SystemVariables.CacheDirectory = _oldCache;
        ProjectManager.CurrentUser = _oldUser;
        Culture.Current = _oldCulture;
        TypesContext.BatchTypes = _oldTypes;
        // Deleting can fail while a file is still held; the IOException is swallowed so a leftover
        // temp folder does not fail the test.
        try { Directory.Delete(_root, true); } catch (IOException) { }
    }

    /// <summary>
    /// The cases swap roles: with "de-DE" the text "31.12.2026" reads as a date and "12/31/2026" is
    /// kept as text, with the empty culture name the reverse; the amounts swap the same way.
    /// </summary>
    [Theory]
    [InlineData("de-DE", "31.12.2026", "12/31/2026", "1.234,50", "1,234.50")]
    [InlineData("", "12/31/2026", "31.12.2026", "1,234.50", "1.234,50")]
    public void KeptTextsAndAnOverruleComeBackFromCheckOut(string culture, string date, string keptDate, string amount, string keptAmount)
    {
        var anna = new User(Guid.NewGuid(), "anna", Group.AllUserId);
        SystemVariables.DefaultRepositoryPath = Path.Combine(_root, "Repository");
        SystemVariables.CacheDirectory = Path.Combine(_root, "Cache");
        Directory.CreateDirectory(ProjectManager.LocalRepositoryPath);
        ProjectManager.CurrentUser = anna;                                          // the station's start for anna
        ManagedProjectServiceFacade.CloseProject();
        // The local service is switched off, replaced through reflection by one bound to the test
        // user, then switched on, so the facade works with that instance.
        ManagedProjectServiceFacade.SetLocalService(false);
        typeof(ManagedProjectServiceFacade).GetProperty("LocalService").SetValue(null, new ManagedProjectLocalService(anna));
        ManagedProjectServiceFacade.SetLocalService(true);
        string dir = Path.Combine(SystemVariables.GetDataDir(), "Projects", "Invoices");
        Directory.CreateDirectory(dir);
        File.WriteAllText(Path.Combine(dir, "project.ipsx"), "<Project version=\"7\" />");
        var project = ManagedProjectServiceFacade.ExportToService(new Project { DisplayName = "Invoices" }, null);
        Assert.True(ManagedProjectServiceFacade.OpenProject(project.Id, "Invoices"));
        // Set after the project is opened, so the typed values below are read in this culture.
        Culture.Current = new Culture(culture);                                     // the project's culture

        var type = new IndexingType("Invoice");
        // Each entry is "Name:BaseType"; "Total:TypeDecimal", for example, becomes a field named
        // Total whose type is parsed from the enum name TypeDecimal.
        foreach (var f in new[] { "Due:TypeDate", "Paid:TypeDate", "Total:TypeDecimal", "Net:TypeDecimal", "Estimate:TypeInt", "Note:TypeString" })
            type.Fields.Add(new FieldDescriptor(f.Split(':')[0], new FieldType((BaseType)Enum.Parse(typeof(BaseType), f.Split(':')[1])), null));
        TypesContext.SetIndexingTypes(ItemType.Batch, new List<IndexingType> { type });
        var batch = new Node(ItemType.Batch, "LD-0001", new Folder());
        ((Folder)batch.Item).SetKind(type);
        var fields = (FieldCollection)((Folder)batch.Item).Fields;
        string[] typed = { date, keptDate, amount, keptAmount, "ca. 80", "Rush" };
        // Fields keep the order they were added in, so typed[i] lands in field i.
        for (int i = 0; i < typed.Length; i++) fields[i].SetUserValue(batch, typed[i]);
        // Field 4 is Estimate, whose text "ca. 80" is no integer; the overrule is what makes it
        // count as valid below.
        fields[4].OverruleValidation();
        // Read values become a DateTime and a decimal; kept texts and the overruled estimate stay
        // strings.
        var expected = new object[] { new DateTime(2026, 12, 31), keptDate, 1234.50m, keptAmount, "ca. 80", "Rush" };
        Assert.Equal(expected, fields.Select(f => f.Value));

        ManagedProjectServiceFacade.UpdateManagedProjectBatch(batch);
        // The returned task is not running yet, so it is started and then waited for; the
        // check-out below follows the same pattern.
        var task = ManagedProjectServiceFacade.BatchCheckIn(batch);
        task.Start();
        task.Wait();
        Guid id = ((Item)batch.Item).Guid;
        ManagedProjectServiceFacade.EndBatchCheckIn(ManagedProjectServiceFacade.GetManagedBatch(id));
        // The checked-out batch is added under this node as its single child.
        var root = new Node("Master");
        task = ManagedProjectServiceFacade.LocalService.BatchCheckOut(project.Id, ManagedProjectServiceFacade.GetManagedBatch(id), root);
        task.Start();
        task.Wait();

        var read = (FieldCollection)((Folder)root.Children.Single().Item).Fields;
        Assert.Equal(expected, read.Select(f => f.Value));
        // Only the two kept texts are invalid; the overruled Estimate counts as valid.
        var valid = new[] { true, false, true, false, true, true };
        Assert.Equal(valid, read.Select(f => f.IsValid));
        Assert.Equal(valid, read.Select(f => f.Validate()));                        // validated again: the overrule holds
    }
}
