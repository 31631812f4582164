// Stand-in for the capture engine's DraneLio2 imaging interop (Zendelor.DraneLio2.Interop): a page image and the pages of an
// image file, held as System.Drawing bitmaps.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Runtime.InteropServices;

namespace Zendelor.DraneLio2.Interop
{
    /// <summary>One page image; an image made with new and never filled is empty (0 x 0).</summary>
    public class Image
    {
        internal Bitmap Bitmap;

        public int Width { get { return Bitmap == null ? 0 : Bitmap.Width; } }
        public int Height { get { return Bitmap == null ? 0 : Bitmap.Height; } }

        /// <summary>The image turned by Angle degrees (clockwise), on a white canvas just large enough to hold it.</summary>
        public Image GetRotatedInBoxImage(double Angle)
        {
            if (Bitmap == null) return new ImageClass();
            double rad = Angle * Math.PI / 180, c = Math.Abs(Math.Cos(rad)), s = Math.Abs(Math.Sin(rad));
            int w = (int)Math.Ceiling(Width * c + Height * s), h = (int)Math.Ceiling(Width * s + Height * c);
            var b = new Bitmap(Math.Max(1, w), Math.Max(1, h), PixelFormat.Format24bppRgb);
            b.SetResolution(Bitmap.HorizontalResolution, Bitmap.VerticalResolution);
            using (Graphics g = Graphics.FromImage(b))
            {
                g.Clear(Color.White);
                g.InterpolationMode = InterpolationMode.HighQualityBicubic;
                g.TranslateTransform(w / 2f, h / 2f);
                g.RotateTransform((float)Angle);
                g.DrawImage(Bitmap, -Width / 2f, -Height / 2f, Width, Height);
            }
            return new ImageClass { Bitmap = b };
        }
    }
    [ProgId("DraneLio2.Image")]
    public class ImageClass : Image { }

    /// <summary>The pages of an image file (every frame of a TIFF).</summary>
    public class Images
    {
        private readonly List<Image> pages = new List<Image>();

        public int Count { get { return pages.Count; } }
        public Image this[int Index] { get { return pages[Index]; } }

        public void Clear()
        {
            foreach (var p in pages) if (p.Bitmap != null) p.Bitmap.Dispose();
            pages.Clear();
        }

        /// <summary>Appends every page of the file.</summary>
        public void ReadFromFile(string FileName)
        {
            using (var src = System.Drawing.Image.FromFile(FileName))
            {
                int n = src.GetFrameCount(FrameDimension.Page);
                for (int i = 0; i < n; i++)
                {
                    src.SelectActiveFrame(FrameDimension.Page, i);
                    var b = new Bitmap(src);
                    b.SetResolution(src.HorizontalResolution, src.VerticalResolution);
                    pages.Add(new ImageClass { Bitmap = b });
                }
            }
        }
    }
    [ProgId("DraneLio2.Images")]
    public class ImagesClass : Images { }
}
