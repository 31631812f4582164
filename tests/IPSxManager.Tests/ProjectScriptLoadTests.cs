using System;
using System.IO;
using System.Linq;
using IPSxCore;
using IPSxCore.Expression;
using IPSxServiceApi;
using StringExpression = IPSxCore.Expression.StringExpression;
using Xunit;

// A program that loads a project (the service, a station) names its batches with the project's script functions
// without the designer's script panel; projects below the temp folder.
public class ProjectScriptLoadTests : IDisposable
{
    readonly string _dir = Path.Combine(Path.GetTempPath(), "ProjectScriptLoadTests", Guid.NewGuid().ToString("N"));

    public void Dispose()
    {
        Project.UnloadCurrent();
        try { Directory.Delete(_dir, true); } catch (IOException) { }
    }

    // Script functions outside the designer: a project copied elsewhere (as published and downloaded) and
    // opened with a plain new Project(path, true) names its batch through its script; the next project loaded drops it.
    [Fact]
    public void LoadedProjectNamesBatchesThroughItsScript()
    {
        string designed = Path.Combine(_dir, "designer", "Mail");
        var project = new Project();
        var batch = new BatchDefinition { DisplayName = "Mail" };
        batch.IndexingType.Naming = new StringExpression("Function.Code(Batch.Counter)");
        ((IHierarchicalData)batch).Parent = project.Batches;
        project.SaveAs(Path.Combine(designed, "project.ipsx"));
        File.WriteAllText(Path.Combine(designed, "Codes.cs"), "public static class Codes { public static string Code(int n) { return \"MAIL-\" + (1000 + n); } }");
        project.ScriptTypes.AddScript(Path.Combine(designed, "Codes.cs"));   // as the script panel adds the file chosen
        project.SaveAs(Path.Combine(designed, "project.ipsx"));
        string station = Path.Combine(_dir, "station", "Mail");
        Directory.CreateDirectory(station);
        foreach (string file in Directory.GetFiles(designed)) File.Move(file, Path.Combine(station, Path.GetFileName(file)));
        Directory.CreateDirectory(Path.Combine(_dir, "other"));
        new Project().SaveAs(Path.Combine(_dir, "other", "project.ipsx"));

        var loaded = new Project(Path.Combine(station, "project.ipsx"), true);

        Assert.Equal("MAIL-1001", loaded.GetName(ItemType.Batch, new VariableCollection()));
        new Project(Path.Combine(_dir, "other", "project.ipsx"), true);
        Assert.False(new StringExpression("Function.Code(1)").Parse());
    }

    // An unloaded project leaves no script function callable.
    [Fact]
    public void UnloadedProjectLeavesNoScriptFunction()
    {
        Directory.CreateDirectory(_dir);
        var project = new Project();
        project.SaveAs(Path.Combine(_dir, "project.ipsx"));
        File.WriteAllText(Path.Combine(_dir, "Codes.cs"), "public static class Codes { public static string Code(int n) { return \"C\" + n; } }");
        project.ScriptTypes.AddScript(Path.Combine(_dir, "Codes.cs"));
        project.SaveAs(Path.Combine(_dir, "project.ipsx"));
        new Project(Path.Combine(_dir, "project.ipsx"), true);
        Assert.True(new StringExpression("Function.Code(1)").Parse());

        Project.UnloadCurrent();

        Assert.False(new StringExpression("Function.Code(1)").Parse());
    }
}
