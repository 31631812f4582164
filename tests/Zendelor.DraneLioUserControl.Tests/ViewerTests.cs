/*
 * Hosts a DraneLioViewer in a shown Form and checks what it draws by rendering the control with
 * DrawToBitmap. Most tests load a 100 × 50 red and blue page and check fit zooms, zoom changes and
 * their events, and mouse drags. Mouse input is fed by invoking Control's protected handlers
 * through reflection. Further tests cover annotation lists, behaviour with no page, rotation, and
 * plugins compiled at run time into the plugins folder. Colours are compared with a tolerance,
 * since scaling can blend the edge pixels.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using Zendelor.DraneLio.Plugin.Interface;
using Zendelor.DraneLioUserControl.DGraphics;
using Zendelor.DraneLioUserControl.View;
using Zendelor.Imaging.WindowsAPI;
using Xunit;

public class ViewerTests : IDisposable
{
    /// <summary>
    /// The 220 × 220 client area leaves room around the 200 × 200 viewer.
    /// </summary>
    readonly Form _form = new Form { ClientSize = new Size(220, 220) };
    readonly DraneLioViewer _viewer = new DraneLioViewer
    {
        Location = new Point(0, 0),
        Size = new Size(200, 200),
        BackColor = Color.White,
        InterpolationMode = DraneLioViewer.ImageInterpolationMode.Low
    };

    public ViewerTests()
    {
        _form.Controls.Add(_viewer);
        // Showing the form creates the control, and DoEvents handles the pending messages before a
        // test begins.
        _form.Show();
        Application.DoEvents();
    }

    /// <summary>
    /// Disposing the form disposes the controls it holds, the viewer among them.
    /// </summary>
    public void Dispose() { _form.Dispose(); }

    // 100 x 50 page: left half red, right half blue.
    static Bitmap Page()
    {
        var bmp = new Bitmap(100, 50, PixelFormat.Format24bppRgb);
        bmp.SetResolution(300, 300);
        using (var g = Graphics.FromImage(bmp))
        {
            g.FillRectangle(Brushes.Red, 0, 0, 50, 50);
            g.FillRectangle(Brushes.Blue, 50, 0, 50, 50);
        }
        return bmp;
    }

    /// <summary>
    /// Some tests call this only for its painting pass, before reading values such as
    /// DisplayedPageArea or HScrollPos.
    /// </summary>
    Bitmap Paint()
    {
        var shot = new Bitmap(_viewer.Width, _viewer.Height);
        _viewer.DrawToBitmap(shot, new Rectangle(Point.Empty, shot.Size));
        return shot;
    }

    void Mouse(string name, int x, int y)
    {
        // The handlers are protected, so they are found on Control and invoked on the viewer. The
        // call dispatches to the viewer's override, with a left button, one click and no wheel
        // delta.
        typeof(Control).GetMethod(name, BindingFlags.Instance | BindingFlags.NonPublic)
            .Invoke(_viewer, new object[] { new MouseEventArgs(MouseButtons.Left, 1, x, y, 0) });
    }

    static bool Near(Color expected, Color actual)
    {
        // Each channel may differ by up to 39; for example (230, 20, 20) still counts as red.
        return Math.Abs(expected.R - actual.R) < 40 && Math.Abs(expected.G - actual.G) < 40 && Math.Abs(expected.B - actual.B) < 40;
    }

    [Fact]
    public void ShowsLoadedImageFittedInWindow()
    {
        _viewer.LoadDocument(Page());
        Bitmap shot = Paint();

        // WindowFit: min(200/100, 200/50) less the 2.5 % margin = 1.95; the page is centred.
        Assert.Equal(1.95f, _viewer.Zoom, 3);
        Assert.Equal(new Size(100, 50), _viewer.CurrentPageSize);
        // The page takes 195 × 97.5 pixels, centred at x 2.5..197.5 and y 51.25..148.75. So (50,
        // 100) is on red, (150, 100) on blue, and (100, 20) above the page on the white
        // background.
        Assert.True(Near(Color.Red, shot.GetPixel(50, 100)), shot.GetPixel(50, 100).ToString());
        Assert.True(Near(Color.Blue, shot.GetPixel(150, 100)), shot.GetPixel(150, 100).ToString());
        Assert.True(Near(Color.White, shot.GetPixel(100, 20)), shot.GetPixel(100, 20).ToString());
    }

    [Fact]
    public void LoadsPageFromImageStream()
    {
        var stream = new MemoryStream();
        Page().Save(stream, ImageFormat.Png);
        // The page is decoded from a PNG stream rather than handed over as a Bitmap, and it gives
        // one page.
        _viewer.LoadDocument(stream);

        Assert.Equal(1, _viewer.PageCount);
        Assert.True(Near(Color.Blue, Paint().GetPixel(150, 100)));
    }

    [Fact]
    public void FitsWidthAndHeight()
    {
        _viewer.LoadDocument(Page());

        _viewer.ImageMode = DraneLioViewer.ImageViewMode.HorizontalFit;
        // Fitting the width gives 200 / 100 = 2 with no margin.
        Assert.Equal(2f, _viewer.Zoom, 3);

        // A landscape page fitted to the height needs the horizontal scrollbar, whose 17 pixels
        // are left out of the fit.
        _viewer.ImageMode = DraneLioViewer.ImageViewMode.VertikalFit;
        // (200 − 17) / 50 = 3.66.
        Assert.Equal((200f - 17f) / 50f, _viewer.Zoom, 3);
    }

    [Fact]
    public void ZoomSwitchesToCutOutAndReportsChange()
    {
        _viewer.LoadDocument(Page());
        ZommChangeEventsArgs change = null;
        _viewer.OnZoomChanged += (s, e) => change = e;

        // Setting Zoom directly switches to CutOut, and the event reports both the old fit zoom
        // 1.95 and the new value 4.
        _viewer.Zoom = 4f;

        Assert.Equal(DraneLioViewer.ImageViewMode.CutOut, _viewer.ImageMode);
        Assert.Equal(4f, change.NewZoomValue);
        Assert.Equal(1.95f, change.OldZoomValue, 3);
        // At zoom 4 the page is 400 wide, so only part of it is shown.
        Paint();
        Assert.True(_viewer.DisplayedPageArea.Width < 100);
    }

    [Fact]
    public void ZoomBelowFitFallsBackToFitMode()
    {
        _viewer.LoadDocument(Page());
        _viewer.Zoom = 4f;

        // 0.5 is below the fit zoom of 1.95, so the viewer goes back to WindowFit and to that
        // zoom.
        _viewer.Zoom = 0.5f;

        Assert.Equal(DraneLioViewer.ImageViewMode.WindowFit, _viewer.ImageMode);
        Assert.Equal(1.95f, _viewer.Zoom, 3);
    }

    [Fact]
    public void DragMovesImageInMoveMode()
    {
        _viewer.LoadDocument(Page());
        _viewer.Zoom = 4f;
        // A painting pass runs before the scroll position is read.
        Paint();
        _viewer.MouseAction = DraneLioViewer.MouseActionMode.MoveImage;
        int before = _viewer.HScrollPos;

        Mouse("OnMouseDown", 100, 100);
        Mouse("OnMouseMove", 60, 100);
        Mouse("OnMouseUp", 60, 100);

        // Dragging the mouse 40 pixels left, from x 100 to x 60, raises the horizontal scroll
        // position by the same 40.
        Assert.Equal(before + 40, _viewer.HScrollPos);
    }

    [Fact]
    public void RubberBandSelectionZoomsToArea()
    {
        _viewer.LoadDocument(Page());
        Paint();
        _viewer.MouseAction = DraneLioViewer.MouseActionMode.CutImage;
        SelectImageRectEventArgs selected = null;
        _viewer.OnSelectImageRect += (s, e) => selected = e;

        // The band is a 40 × 40 screen square, about 20.5 page units at zoom 1.95; filling 200
        // pixels with it needs a zoom well above 4.
        Mouse("OnMouseDown", 20, 60);
        Mouse("OnMouseMove", 60, 100);
        Mouse("OnMouseUp", 60, 100);

        Assert.NotNull(selected);
        Assert.Equal(DraneLioViewer.ImageViewMode.CutOut, _viewer.ImageMode);
        Assert.True(_viewer.Zoom > 4f, _viewer.Zoom.ToString());
    }

    [Fact]
    public void DrawsFilledAnnotationBoxOverImage()
    {
        _viewer.LoadDocument(Page());
        var list = new AnnotationList("boxes");
        // Alpha 255 makes the lime fill opaque, so it replaces the page colour under it.
        list.BoundingBoxSettings.SetFillColor(Color.Lime, 255);
        list.BoundingBoxSettings.Fill = true;
        list.Add(new Annotation { BoundingBox = new RectangleF(60, 10, 30, 30) });
        // Index 0 attaches the list to the first page.
        _viewer.AddAnnotationList(0, list);

        Bitmap shot = Paint();

        // Page (75, 25) is the box centre: 2.5 + 75 * 1.95 and 51.25 + 25 * 1.95.
        Assert.True(Near(Color.Lime, shot.GetPixel(149, 100)), shot.GetPixel(149, 100).ToString());
        // Screen x 180 is page x (180 − 2.5) / 1.95 ≈ 91, right of the box's 60..90, so the blue
        // page shows.
        Assert.True(Near(Color.Blue, shot.GetPixel(180, 100)));
    }

    [Fact]
    public void RasterModeFillBlendsWithoutGdi32()
    {
        _viewer.LoadDocument(Page());
        var list = new AnnotationList("marks");
        var ann = new Annotation { BoundingBox = new RectangleF(60, 10, 30, 30) };
        ann.BoundingBoxSettings.SetFillColor(Color.Red, 0, GDI.Rop2.MaskPen);
        ann.BoundingBoxSettings.Fill = true;
        list.Add(ann);
        // Index −1 adds the list to the global lists rather than to a page.
        _viewer.AddAnnotationList(-1, list);

        Color c = Paint().GetPixel(149, 100);

        // Red laid half over the blue page.
        Assert.InRange((int)c.R, 100, 160);
        Assert.InRange((int)c.B, 100, 160);
    }

    [Fact] // index -1 names the global lists: deleting one removes it and touches no page
    public void DeletesGlobalAnnotationList()
    {
        _viewer.LoadDocument(Page());
        _viewer.AddAnnotationList(-1, new AnnotationList("marks"));
        _viewer.DeleteAnnotationList("marks", -1);
        Assert.False(_viewer.IsAnnotationListExists("marks", -1));
    }

    [Fact] // no page yet, or none after Clear: there is nothing to copy
    public void ClipboardCopyWithoutPageDoesNothing()
    {
        // No page has been loaded yet; the test passes as long as neither call throws.
        _viewer.SaveContentToClipboard();
        _viewer.LoadDocument(Page());
        _viewer.Clear();
        _viewer.SaveContentToClipboard();
    }

    [Fact]
    public void ToBitmapWithoutPageIsNull()
    {
        // With no page loaded there is nothing to render, and ToBitmap gives null.
        Assert.Null(_viewer.ToBitmap());
    }

    [Fact]
    public void RotatesCurrentPageByQuarterTurn()
    {
        _viewer.LoadDocument(Page());
        _viewer.RotateImageManually();
        Size rotated = _viewer.CurrentPageSize;
        // The 100 × 50 page becomes about 50 × 100, allowing one pixel of rounding in each
        // direction.
        Assert.InRange(rotated.Width, 50, 51);
        Assert.InRange(rotated.Height, 100, 101);
    }

    [Fact]
    public void LoadsPluginsFromPluginFolder()
    {
        // The plugins folder lies next to the viewer's assembly and is emptied first, so the
        // compiled plugin is the only one found.
        string dir = Path.Combine(Path.GetDirectoryName(typeof(DraneLioViewer).Assembly.Location), "plugins");
        if (Directory.Exists(dir)) Directory.Delete(dir, true);
        Directory.CreateDirectory(dir);
        // The plugin is built against System, System.Drawing and the assembly that holds IPlugin,
        // straight into plugins/Marks.dll.
        var options = new System.CodeDom.Compiler.CompilerParameters(
            new[] { "System.dll", "System.Drawing.dll", typeof(IPlugin).Assembly.Location }, Path.Combine(dir, "Marks.dll"));
        // Marks reports the name "Marks" and uses the parameter it gets as the name of the list it
        // creates.
        var built = new Microsoft.CSharp.CSharpCodeProvider().CompileAssemblyFromSource(options,
            "public class Marks : Zendelor.DraneLio.Plugin.Interface.IPlugin {" +
            " public string Name { get { return \"Marks\"; } }" +
            " public Zendelor.DraneLioUserControl.DGraphics.AnnotationList CreateAnnotationList(object par)" +
            " { return new Zendelor.DraneLioUserControl.DGraphics.AnnotationList((string)par); } }");
        // A compile error stops the test before the viewer reads the folder.
        Assert.False(built.Errors.HasErrors);
        // The finally removes the plugins folder even when an assertion fails.
        try
        {
            _viewer.ReloadPlugins();

            Assert.Equal(new[] { "Marks" }, _viewer.GetPluginList());
            // The parameter "fields" comes back as the new list's name, which shows the call
            // reached the compiled class.
            Assert.Equal("fields", _viewer.GetPlugin("Marks").CreateAnnotationList("fields").Name);
        }
        finally { Directory.Delete(dir, true); }
    }
}
