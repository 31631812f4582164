using IPSxManager;
using Xunit;

public class JalnevoExportTests
{
    // The export goes either to a folder or to an application, never both.
    [Fact]
    public void ChoosingTheFolderTargetDropsTheApplicationTarget()
    {
        var options = new JalnevoExportUiOptions { JalnevoTarget = true, ProjectsInZIP = 1 };
        Assert.False(options.FolderTarget);

        options.FolderTarget = true;

        Assert.False(options.JalnevoTarget);
    }
}
