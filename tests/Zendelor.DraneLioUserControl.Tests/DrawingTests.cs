using System.Drawing;
using Zendelor.DraneLioUserControl.DGraphics;
using Xunit;

public class DrawingTests
{
    [Fact]
    public void DrawsRectangleInsideTheScrolledPageArea()
    {
        var list = new DRectangleList("boxes");
        list.BoundingBoxSettings.PenColor = Color.Black;
        list.Add(new DRectangle(60, 10, 10, 10));
        var shot = new Bitmap(100, 100);
        using (var g = Graphics.FromImage(shot))
        {
            g.Clear(Color.White);
            // Zoom 2, scrolled so that page x 50..100 is shown from the left edge.
            list.Draw(g, 2f, new RectangleF(50, 0, 50, 50), new PointF(-100, 0));
        }

        Assert.Equal(Color.Black.ToArgb(), shot.GetPixel(20, 30).ToArgb());
    }
}
