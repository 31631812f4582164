using System.Collections.Generic;
using System.IO;
using System.Linq;
using IPSxCore;
using IPSxCore.Expression;
using IPSxServiceApi;
using Xunit;

// The project model members that the designer's wizards and panels (026), 052's panel and the naming dialog reach: the
// variables catalogue, the operations' zones, fingerprints, data sources and script compilation.
public class ProjectVariablesTests
{
    private static Project ProjectWithInvoiceBatch()
    {
        var project = new Project();
        var batch = new BatchDefinition { DisplayName = "Invoices" };
        batch.IndexingType.Name = "Invoices";
        batch.IndexingType.DisplayName = "Invoices";
        new FieldDescriptor("Amount", batch.Fields);
        ((IHierarchicalData)batch).Parent = project.Batches;
        return project;
    }

    // Naming variables of the wizards: the catalogue holds the counters and fields of the project's types; an
    // expression of type Boolean lists no text variable, but a Boolean field.
    [Fact]
    public void VariablesHoldTheTypesCountersAndFields()
    {
        var project = ProjectWithInvoiceBatch();

        Assert.NotNull(project.FindVariable("Batch.Counters[Invoices]"));
        Assert.Equal("Fields", (string)project.FindVariable("Batch.Amount").Category);
        Assert.NotNull(project.FindVariable("Image.Zone"));
        Assert.DoesNotContain(project.GetVariables("Boolean"), v => v.FullName == "Batch.Name");
        new FieldDescriptor("Paid", project.Batches.Cast<BatchDefinition>().Single().Fields) { Type = new FieldType(BaseType.TypeBoolean) };
        Assert.Contains(project.GetVariables("Boolean"), v => v.FullName == "Batch.Paid");
    }

    // Page type and separation pages: Page.IsBlank and a zone's variable exist only once an enabled operation sets them.
    [Fact]
    public void OperationsVariablesComeFromEnabledOperationsOnly()
    {
        var project = new Project();
        Assert.Null(project.FindVariable("Page.IsBlank"));

        ((IHierarchicalData)new Settings { Name = "ExtractBlank" }).Parent = project.Operations;
        var extract = new Settings { Name = "ExtractData", Zones = new ZoneCollection() };
        ((IHierarchicalData)new Zone { DisplayName = "Barcode" }).Parent = extract.Zones;
        ((IHierarchicalData)extract).Parent = project.Operations;

        Assert.NotNull(project.FindVariable("Page.IsBlank"));
        Assert.Equal(new[] { "Page.IsBlank", "Image.Barcode" }, project.GetVariablesFromOperations().Select(v => (string)v.FullName));
        extract.IsEnabled = false;
        Assert.Empty(project.GetZones());
    }

    // Add page type: the sample the wizard adds to a new page type is one of the type's images.
    [Fact]
    public void SampleAddedToNewPageTypeIsItsImage()
    {
        var page = new PageDefinition(null, null);

        page.CurrentImages.AddImage(Path.Combine("samples", "Form.tif"));

        Assert.Equal("Form.tif", Assert.Single((IEnumerable<ImageDefinition>)page.Images).DisplayName);
    }

    // Input types, naming: an input type names its plug-in by its name, and file input offers file and folder names.
    [Fact]
    public void FileInputOffersFileNamesToNaming()
    {
        var project = new Project { InputType = new InputType("InputFile") };
        Assert.Equal("InputFile", (string)project.InputType.Plugin);
        Assert.True(project.ScanFromFiles);

        project.InputType = new InputType("InputScan");
        Assert.False(project.ScanFromFiles);
    }

    // Field-entry panel: a zone dropped on the panel becomes a field's source while the project's AutoCapture is Yes.
    [Fact]
    public void AutoCaptureFollowsTheProjectParameter()
    {
        var project = new Project();
        Assert.False(project.AutoCapture);

        project.Parameters.AddParameter("AutoCapture", "Yes", new[] { "Yes", "No" }, true);
        Assert.True(project.AutoCapture);
    }

    // Batch type panel: a variable the panel sets is what the program's expressions read.
    [Fact]
    public void VariableSetIsReadByExpressions()
    {
        ProjectWithInvoiceBatch().SetVariable("Batch.Type", "Invoices");

        var condition = new BooleanExpression { Expression = "Batch.Type == \"Invoices\"" };
        Assert.True((bool)condition.Evaluate(GlobalContext.Instance.Variables, false));
    }

    // New batch dialog: a type without naming names its batches after itself; no type gives the kind.
    [Fact]
    public void NewBatchIsNamedAfterItsType()
    {
        var variables = new VariableCollection();
        Core.Context = ProjectWithInvoiceBatch();
        try
        {
            Assert.Equal("Invoices", (string)Core.Context.GetName(ItemType.Batch, variables, "Invoices"));
            Assert.Equal("Invoices", variables["Batch.Type"]);
            Assert.Equal("Document", (string)Core.Context.GetName(ItemType.Document, variables));
        }
        finally { Core.Context = null; }
    }

    // New batch dialog: the dialog opened without variables names the batch all the same.
    [Fact]
    public void NewBatchIsNamedWithoutVariables()
    {
        Assert.Equal("Invoices", ProjectWithInvoiceBatch().GetName(ItemType.Batch, null));
    }

    // New batch dialog: a naming with its type's counter gives each new batch of the type a name of its own.
    [Fact]
    public void NewBatchesAreNumberedByTheirTypesCounter()
    {
        var project = new Project();
        var batch = new BatchDefinition { DisplayName = "Mail" };
        batch.IndexingType.Naming = new IPSxCore.Expression.StringExpression("\"Mail \" + Batch.Counters[Mail]");
        ((IHierarchicalData)batch).Parent = project.Batches;

        Assert.Equal("Mail 1", project.GetName(ItemType.Batch, new VariableCollection(), "Mail"));
        Assert.Equal("Mail 2", project.GetName(ItemType.Batch, new VariableCollection(), "Mail"));
    }

    // Page panel, samples: a page type identified by fingerprint keeps the fingerprint operation running.
    [Fact]
    public void FingerprintOperationRunsWhilePageTypeUsesFingerprints()
    {
        var project = new Project();
        var operation = new Settings { Name = "ExtractFingerprint", IsEnabled = false };
        ((IHierarchicalData)operation).Parent = project.Operations;
        var page = new PageDefinition { DisplayName = "Form" };
        ((IHierarchicalData)page).Parent = project.Pages;

        page.HasFingerprint = true;
        project.ResetFingerPrint();
        Assert.True((bool)operation.IsEnabled);

        page.HasFingerprint = false;
        project.ResetFingerPrint();
        Assert.False((bool)operation.IsEnabled);
    }

    // Output destinations, data-source types: a connector destination is also a data source of the project.
    [Fact]
    public void ConnectorDestinationIsADataSourceWhileItIsThere()
    {
        Core.Context = null;
        var project = new Project();
        var output = new OutputType { DisplayName = "Export" };
        ((IHierarchicalData)output).Parent = project.OutputTypes;
        PluginFactory factory = new IPSxPlugin.ConnectorDrareNoFactory();
        Settings settings = factory.CreateSettings();
        settings.Factory = factory;
        var destination = new OutputDestination("ConnectorDrareNo", "DMS") { Settings = settings };

        output.AddDestination(destination);
        project.UpdateDataSources(true);
        Assert.Same(settings, Assert.Single((IEnumerable<DataSourceType>)project.DataSourceTypes).Settings);

        output.RemoveDestination(destination);
        project.UpdateDataSources(true);
        Assert.Empty((IEnumerable<DataSourceType>)project.DataSourceTypes);
    }

    // The Excel data-source panel (052) and the designer helper: the data context lists the types the project has now.
    [Fact]
    public void DataContextListsTheProjectsBatchTypes()
    {
        Core.Context = ProjectWithInvoiceBatch();
        try
        {
            Core.Context.UpdateDataContext();
            Assert.Equal("Invoices", (string)Assert.Single((IEnumerable<IndexingType>)TypesContext.BatchTypes).DisplayName);
        }
        finally { Core.Context = null; }
    }

    // Script types: a script compiles to its functions, typed by their results; a faulty one gives errors.
    [Fact]
    public void ScriptsCompileToFunctionsOrErrors()
    {
        string dir = Path.Combine(Path.GetTempPath(), "ProjectVariablesTests", System.Guid.NewGuid().ToString("N"));
        Directory.CreateDirectory(dir);
        try
        {
            File.WriteAllText(Path.Combine(dir, "good.cs"), "public static class Tools { public static int Twice(int x) { return 2 * x; } }");
            File.WriteAllText(Path.Combine(dir, "bad.cs"), "public static class Broken { public static int F() { return \"x\"; } }");
            var project = new Project();
            ScriptType good = project.ScriptTypes.AddScript(Path.Combine(dir, "good.cs"));   // as the panel adds the file chosen
            ScriptType bad = project.ScriptTypes.AddScript(Path.Combine(dir, "bad.cs"));

            ((ScriptTypeCollection)project.ScriptTypes).CompileScripts();

            FunctionType function = Assert.Single(((System.Collections.IEnumerable)good.Functions).Cast<FunctionType>());
            Assert.Equal("Twice", function.Name);
            Assert.Equal("Integer", (string)function.Type);
            Assert.NotEmpty((IEnumerable<string>)bad.Errors);
            Assert.Empty((System.Collections.IEnumerable)bad.Functions);
        }
        finally { Directory.Delete(dir, true); }
    }
}
