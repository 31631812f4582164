using IPSxCore;
using IPSxServiceApi;
using WPFLocalizeExtension.Engine;
using Xunit;

// The non-visual model logic that the designer's panels (026, WPF) run: what runs here under Mono.
public class DesignerLogicTests
{
    // The project properties panel and the Save-As dialog rename a project only to a valid name.
    [Fact]
    public void ProjectNameMustNotBeBlankNorHoldFileNameCharacters()
    {
        string reason;
        Assert.True(Project.IsValidName("Invoices 2026", out reason));
        Assert.Null(reason);

        Assert.False(Project.IsValidName("  ", out reason));
        Assert.Equal(Babl.GetString("EmptyName"), reason);

        Assert.False(Project.IsValidName("In/voices", out reason));
        Assert.Equal(Babl.GetString("ErrNameInvalidCharacters"), reason);
    }

    // An input type the panel adds takes the project's input types as its parent and so lands in that list.
    [Fact]
    public void InputTypeGivenTheProjectsInputTypesAsParentIsAddedToThem()
    {
        var project = new Project();
        var type = new InputType("InputScan");

        ((IHierarchicalData)type).Parent = project.InputTypes;

        Assert.Same(type, Assert.Single(project.InputTypes));
    }

    // The panel sets both counters to -1 to show the ones stored in the project's counters file.
    [Fact]
    public void CounterSetToMinusOneIsReadAgainFromTheProjectFolder()
    {
        string dir = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "DesignerLogicTests", System.Guid.NewGuid().ToString("N"));
        System.IO.Directory.CreateDirectory(dir);
        try
        {
            var saved = new Project { FilePath = System.IO.Path.Combine(dir, "project.ipsx") };
            saved.BatchCounterValue = 12;
            saved.DocumentCounterValue = 40;
            saved.WriteCounters();

            var shown = new Project { FilePath = saved.FilePath };
            shown.BatchCounterValue = -1;
            shown.DocumentCounterValue = -1;

            Assert.Equal(12, (int)shown.BatchCounterValue);
            Assert.Equal(40, (int)shown.DocumentCounterValue);
        }
        finally { System.IO.Directory.Delete(dir, true); }
    }

    // The wizard gives its blank definitions the first name no definition of the project bears.
    [Fact]
    public void WizardDefinitionNamesSkipNamesTheProjectHas()
    {
        var project = new Project { Batches = new BatchDefinitionCollection() };
        project.Batches.Add(new BatchDefinition { DisplayName = "Batch 1" });

        Assert.Equal(Babl.GetString("Batch") + " 2", project.GetUniqueBatchDefinitionName());
        Assert.Equal("Lot 1", project.GetUniqueBatchDefinitionName("Lot"));
    }

    // The fields panel's Add makes a descriptor with the collection's default name in that collection.
    [Fact]
    public void NewFieldDescriptorLandsInItsCollectionUnderAFreeName()
    {
        var fields = new FieldDescriptorCollection();

        var first = new FieldDescriptor(fields.GetDefaultName(), fields);
        var second = new FieldDescriptor(fields.GetDefaultName(), fields);

        Assert.Equal(new[] { first, second }, fields);
        Assert.NotEqual(first.Name, second.Name);
    }

    // An output type added to the project's output types is named apart from the others and holds its destinations.
    [Fact]
    public void OutputTypeIsNamedApartAndKeepsItsDestinations()
    {
        var outputTypes = new OutputTypeCollection();
        new OutputType(outputTypes).GenerateName();
        var added = new OutputType(outputTypes);
        added.GenerateName();
        var destination = new OutputDestination("Folder", "Folder");

        added.AddDestination(destination);
        added.AddDestination(destination);

        Assert.Equal(2, outputTypes.Count);
        Assert.NotEqual(outputTypes[0].DisplayName, added.DisplayName);
        Assert.Same(destination, Assert.Single(added.Destinations));
        added.RemoveDestination(destination);
        Assert.Empty(added.Destinations);
    }
    // The parameters panel adds a parameter under a free name; the project then finds it by name and value.
    [Fact]
    public void ParameterAddedInThePanelIsFoundInTheProject()
    {
        var project = new Project();
        project.Parameters.AddParameter(Babl.GetString("Parameter") + " 1", "No", null, false);
        var copy = new ProjectParametersCollection(null);
        foreach (ProjectParameter p in project.Parameters) new ProjectParameter(p.DisplayName, p.Value, p.ParameterList, p.IsDefault, copy);
        var added = new ProjectParameter(Babl.GetString("Parameter"), null, null, false, copy);
        added.GenerateName(added.DisplayName, copy);

        added.Value = "Yes";
        added.Parent = project.Parameters;

        Assert.Same(added, project.Parameters.GetParameter(Babl.GetString("Parameter") + " 2"));
        Assert.True(project.Parameters.FindParameter(added.DisplayName, "yes"));
        Assert.False(project.Parameters.FindParameter(Babl.GetString("Parameter") + " 1", "Yes"));
    }
}
