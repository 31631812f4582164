/*
 * Drives the FreeTextView window end to end: a two-page TIFF with its free text is written to a
 * temporary folder and passed as the viewer's startup arguments. The form's private controls and
 * fields are then read by reflection to check what it loaded.
 */
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Xunit;

public class Form1Tests
{
    /// <summary>
    /// Reads a private instance field by name; a wrong name makes GetField return null, and the
    /// call then throws.
    /// </summary>
    static T Field<T>(object o, string name) => (T)o.GetType().GetField(name, BindingFlags.Instance | BindingFlags.NonPublic).GetValue(o);

    // Started with a TIFF on the command line, the viewer opens it with its free text (.dft beside it)
    [Fact]
    public void OpensTheTiffWithItsFreeTextFromTheCommandLine()
    {
        string folder = Path.Combine(Path.GetTempPath(), "ftv-tests-" + Guid.NewGuid().ToString("N"));
        string tif = ConfiguratorShell.Program.MakeDocument(folder, new[] { new[] { "INVOICE", "No. 4711" }, new[] { "Payment", "due" } });
        var form1 = typeof(FreeTextView.Form1);
        // Program.Args is static, so it is set before the form is built; the first path does not
        // exist, yet the window still shows the TIFF that does.
        form1.Assembly.GetType("FreeTextView.Program").GetField("Args").SetValue(null, new[] { Path.Combine(folder, "missing.tif"), tif });
        using (var form = new FreeTextView.Form1())
        {
            form.Show();
            // Pumps pending messages so that events raised by Show are handled before the asserts.
            for (int i = 0; i < 5; i++) Application.DoEvents();
            Assert.EndsWith(": " + Path.ChangeExtension(tif, ".dft"), form.Text);   // the free text read last names the window
            Assert.Equal("of 2", Field<ToolStripLabel>(form, "lblCountItem").Text);
            Assert.Equal(new[] { "OCR" }, Field<ToolStripComboBox>(form, "tscbReco").Items.Cast<object>().Select(o => o.ToString()));
            Assert.Contains("INVOICE", Field<string>(form, "_freeTextBody"));
            var viewer = Field<Zendelor.XClassify.Configurator.Infrastructure.CommonViews.DTXViewer>(form, "dtxViewer");
            Assert.Equal(3, Field<Zendelor.XClassify.Configurator.Infrastructure.CommonViews.BusinessEntities.XPage>(viewer, "_xPage").Words.Count);   // every word of page 1 is drawn
            // Moving to the next item shows page 2, whose free text holds the second array's
            // words.
            Field<ToolStripButton>(form, "btnMoveNextItem").PerformClick();
            Assert.Contains("Payment", Field<string>(form, "_freeTextBody"));
        }
        Directory.Delete(folder, true);
    }
}
