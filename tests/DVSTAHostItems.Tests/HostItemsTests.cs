/*
 * Tests the script host items directly, with no running controller. It covers the constraint
 * registry's duplicate rules and its sealing and reset, the refusal of Documents without a
 * connection, the import host's default events, the object factory, and how DBDialogConfig packs
 * its columns into a 13-slot array for COM.
 */
using System;
using Xunit;
using Zendelor.AddIn;
using Zendelor.AddIn.AddInManager;
using Zendelor.AddIn.Verify;

public class HostItemsTests
{
    [Fact]
    public void ConstraintRegistry_CollectsConstraintsAndFields_UntilSealed()
    {
        var app = new DataScriptApplication();
        // A constraint is keyed by handler type, template name and field; the returned info
        // collects its fields.
        ConstraintInfo c = app.AddConstraintEntry(EDataHandlerType.Document, "Invoice", "GrossAmount", "CheckGross", EConstraintType.ValidatingConstraint, 10);
        app.AddFieldToConstraint(c, "Net", true, true);
        Assert.True(c.Fields.Exists("Net"));
        // the same name under the template key is allowed, a second one under the same key is not
        app.AddConstraintEntry(EDataHandlerType.DocumentTemplate, "Invoice", "GrossAmount", "CheckGross", EConstraintType.ValidatingConstraint, 10);
        // A second entry under the same Document key is refused even with another name, type and
        // priority.
        Assert.Throws<Exception>(() => app.AddConstraintEntry(EDataHandlerType.Document, "Invoice", "GrossAmount", "X", EConstraintType.GeneratingConstraint, 1));
        // A field can be added to a constraint only once, whatever its flags.
        Assert.Throws<Exception>(() => app.AddFieldToConstraint(c, "Net", false, false));
        app.Seal();
        // After Seal, even entries without execution are refused.
        Assert.Throws<Exception>(() => app.AddConstraintNoExecutionEntry(EDataHandlerType.Document, "Invoice", "GrossAmount"));
        app.ResetConstraintInfo();
        // After ResetConstraintInfo the key that was taken before can be registered again.
        app.AddConstraintEntry(EDataHandlerType.Document, "Invoice", "GrossAmount", "CheckGross", EConstraintType.ValidatingConstraint, 10);
    }

    [Fact]
    public void Documents_NeedAConnectedController()
    {
        // The property is read inside the lambda, so the exception comes from its getter.
        Assert.Throws<Exception>(() => new DataScriptApplication().Documents);
    }

    [Fact]
    public void ImportHostItem_DefaultEventsOfferNoBatch()
    {
        var app = new ImportApplication();
        Assert.Null(app.OnGetFirstBatch());
    }

    [Fact]
    public void ObjectFactory_CreatesEngineObjectsForScripts()
    {
        var factory = new ObjectFactory();
        Assert.NotNull(factory.CreateDGraph());
        Assert.NotNull(factory.CreateFieldDictionary());
    }

    [Fact]
    public void DBDialogConfig_PacksColumnsIntoThirteenSlots()
    {
        var conf = new DBDialogConfig();
        conf.TableName = "Creditors";
        conf.AddNewColumn("NAME", "Name", "", Zendelor.AddIn.DCAT.EDBSearchMode.Fuzzy, true, false, 120, true);
        conf.AddNewColumn("CITY", "City", "B", Zendelor.AddIn.DCAT.EDBSearchMode.Fuzzy, false, true, 80, false);
        conf.SortBy = 1;
        // Each per-column slot holds one array entry per column, in the order the columns were
        // added; flags are stored as the strings "true" and "false".
        object[] com = DBDialogConfig.GetCOMRepresentation(conf);
        Assert.Equal(13, com.Length);
        Assert.Equal("Creditors", com[0]);
        Assert.Equal(new object[] { "NAME", "CITY" }, (object[])com[1]);
        Assert.Equal(new object[] { "false", "true" }, (object[])com[6]);
        Assert.Equal(new object[] { "true", "false" }, (object[])com[12]);
    }
}
