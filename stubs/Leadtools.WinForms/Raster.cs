// Stand-in for the imaging SDK's raster image and codecs (Leadtools, Leadtools.Codecs): a page of an image
// file held as a System.Drawing bitmap, loaded (optionally resampled to a size) and painted.
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;

namespace Leadtools
{
    [Flags] public enum RasterSizeFlags { None = 0, Resample = 1 }
    public enum RasterPaintEngine { Gdi, GdiPlus }

    public class RasterPaintProperties
    {
        public RasterPaintEngine PaintEngine { get; set; } = RasterPaintEngine.Gdi;
    }

    [Serializable]
    public class RasterImage : IDisposable
    {
        private readonly Bitmap[] _pages;
        private int _page = 1;

        public RasterImage(params Bitmap[] pages) { _pages = pages; }

        public int PageCount => _pages.Length;
        /// <summary>The current page, from 1.</summary>
        public int Page
        {
            get => _page;
            set { if (value < 1 || value > _pages.Length) throw new ArgumentOutOfRangeException(nameof(Page)); _page = value; }
        }
        public int ImageWidth => _pages[_page - 1].Width;
        public int ImageHeight => _pages[_page - 1].Height;
        public bool Transparent { get; set; }
        public bool EventsEnabled { get; private set; } = true;
        /// <summary>
        /// These only flip the flag; no image in this stub raises change events either way.
        /// </summary>
        public void DisableEvents() => EventsEnabled = false;
        public void EnableEvents() => EventsEnabled = true;

        /// <summary>
        /// The paint properties are ignored: this stub always draws with GDI+ bicubic scaling,
        /// whatever PaintEngine says, and Transparent is never applied.
        /// </summary>
        public void Paint(Graphics g, Rectangle destRect, RasterPaintProperties properties)
        {
            g.InterpolationMode = InterpolationMode.HighQualityBicubic;
            g.DrawImage(_pages[_page - 1], destRect);
        }

        public void Dispose() { foreach (var b in _pages) b.Dispose(); }
    }
}

namespace Leadtools.Codecs
{
    public class RasterCodecs
    {
        public static bool Started { get; private set; }
        public static void Startup() => Started = true;

        /// <summary>All pages of an image file; with a size, each page is resampled to fit it.</summary>
        public RasterImage Load(string fileName, Size fitInto)
        {
            using (var img = Image.FromFile(fileName))
            {
                int n = img.GetFrameCount(FrameDimension.Page);
                var pages = new Bitmap[n];
                for (int i = 0; i < n; i++)
                {
                    img.SelectActiveFrame(FrameDimension.Page, i);
                    if (fitInto.IsEmpty) { pages[i] = new Bitmap(img); continue; }
                    var r = Leadtools.WinForms.RasterImageList.GetFixedAspectRatioImageRectangle(img.Width, img.Height, new Rectangle(Point.Empty, fitInto));
                    pages[i] = new Bitmap(Math.Max(1, r.Width), Math.Max(1, r.Height));
                    using (var g = Graphics.FromImage(pages[i])) { g.InterpolationMode = InterpolationMode.HighQualityBicubic; g.DrawImage(img, 0, 0, pages[i].Width, pages[i].Height); }
                }
                return new RasterImage(pages);
            }
        }
    }
}
