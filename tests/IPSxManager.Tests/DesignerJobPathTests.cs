using System;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Xml;
using IDRSNET;
using IPSxCore;
using IPSxPlugin;
using IPSxServiceApi;
using Xunit;

// The model under the designer's wizards and panels (026, WPF) where they leave the designer: the loaded project as the
// core's context, zones the auto-learning pages make, the default document type, a folder's fields, the operation stack
// and its preview image, an output type's naming.
public class DesignerJobPathTests
{
    static string TempFile(string name)
    {
        return Path.Combine(Path.GetTempPath(), "ipsx-jobs-" + Guid.NewGuid().ToString("N"), name);
    }

    // New batch dialog: the project loaded is the core's context, which names a new batch after its type.
    [Fact]
    public void LoadedProjectNamesNewBatches()
    {
        var project = new Project();
        var batch = new BatchDefinition { DisplayName = "Invoices" };
        batch.IndexingType.Name = "Invoices";
        ((IHierarchicalData)batch).Parent = project.Batches;
        string path = TempFile("project.ipsx");
        project.Save(path);
        try
        {
            var loaded = ProjectCollection.Instance.Load(path);
            Assert.Same(loaded, Core.Context);
            Assert.Equal("Invoices", (string)Core.Context.GetName(ItemType.Batch, new VariableCollection()));
        }
        finally { Project.UnloadCurrent(); }
    }

    // Auto-learning, barcode page: the zone the page makes in the extraction gives the image variable of its name.
    [Fact]
    public void LearnedBarcodeZoneGivesItsVariable()
    {
        var project = new Project();
        var extract = ExtractDataFactory.MyCreateSettings();
        extract.Parent = project.Operations;
        var zone = new Zone("Barcode", Zone.AreaType.Bcr, new CIDRSRect(10, 10, 200, 60), 0, null);
        zone.Parent = extract.Zones;

        Assert.True(zone.IsBarcodeOrPatch);
        Assert.NotNull(project.FindVariable("Image.Barcode"));
    }

    // Batch and document types: the types set as default are those new items and custom separations take.
    [Fact]
    public void TypesSetAsDefaultAreTheDefaultTypes()
    {
        var letter = new DocumentDefinition { DisplayName = "Letter" };
        var mail = new BatchDefinition { DisplayName = "Mail" };
        letter.IsDefault = true;
        mail.IsDefault = true;
        Assert.Same(letter.IndexingType, IndexingTypeCollection.DefaultDocumentType);
        Assert.Same(mail.IndexingType, IndexingTypeCollection.DefaultBatchType);
        IndexingTypeCollection.ClearDefault();
    }

    // Create-project wizard and a zone's page condition: a type's fields are reached as a definition's, and
    // the page type made for a zone's condition is the project's.
    [Fact]
    public void TypesFieldsAreTheDefinitionsAndNewPageTypeIsTheProjects()
    {
        var project = new Project();
        foreach (IndexingDefinition definition in new IndexingDefinition[] { new BatchDefinition(), new DocumentDefinition(), new PageDefinition() })
        {
            definition.Fields.Add(new FieldDescriptor("Field1"));
            Assert.Single((System.Collections.IEnumerable)((dynamic)definition).Fields);
        }

        var page = new PageDefinition(project.Pages);
        Assert.Same(page, project.Pages.Single());
    }

    // Field-entry panel, browser: a folder given a type has one set of fields, read alike as folder and as item.
    [Fact]
    public void FolderTypedHasTheTypesFields()
    {
        var type = new IndexingType("Invoice");
        type.Fields.Add(new FieldDescriptor("Amount"));
        var folder = new Folder();

        folder.SetKind(type);
        Assert.Same(type, folder.IndexingType);
        Assert.Equal("Invoice", (string)folder.Kind);
        Assert.Same(folder.Fields, ((ItemWithFields)folder).Fields);
        Assert.Equal("Amount", ((FieldCollection)folder.Fields).Single().Name);
    }

    // Image operations: the operations chosen are added to the stack in order, with their options, and the
    // preview loads the sample image.
    [Fact]
    public void ChosenImageOperationsAreStackedAndSampleLoads()
    {
        var project = new Project();
        var stack = new OperationStackSettings { Parent = project.Operations };   // the wizard's new stack lands in the project
        Assert.Same(stack, project.Operations.Single());
        stack.Stack.Add("Deskew", true);
        stack.AddRotation(90);
        stack.AddLineRemoval(true, false);

        Assert.Equal(new[] { "Deskew", "Rotate", "LineRemoval" }, stack.Stack.Elements.Select(e => e.Settings.Name));
        Assert.Equal("90", stack.Stack.Elements[1].Settings.Options["Angle"]);
        Assert.Equal("False", stack.Stack.Elements[2].Settings.Options["Horizontal"]);

        string path = TempFile("sample.png");
        Directory.CreateDirectory(Path.GetDirectoryName(path));
        using (var bitmap = new Bitmap(40, 30)) bitmap.Save(path, System.Drawing.Imaging.ImageFormat.Png);
        using (var image = new CImage(new CIDRS()))
        {
            image.Load(path);
            Assert.Equal(40, image.Width);
        }
    }

    // Output types: the naming read from the definition is an expression the naming wizard copies and edits.
    [Fact]
    public void OutputTypeNamingIsAnExpression()
    {
        var xml = XmlReader.Create(new StringReader("<OutputType name=\"Archive\" filename=\"Document.Name\"/>"));
        xml.MoveToContent();
        var output = new OutputType(xml, null);

        var naming = (IPSxCore.Expression.StringExpression)output.Filename.Clone();
        naming.Expression = "Batch.Name";
        Assert.Equal("Document.Name", (string)output.Filename.Expression);
        Assert.NotNull(new OutputType(null).Filename.Clone());
    }
}
