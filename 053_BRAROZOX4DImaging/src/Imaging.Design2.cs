using System;
using System.Collections.Generic;
using System.Drawing.Imaging;
using System.IO;
using System.Windows;
using BRAROZO.X4D.Imaging.Internal;
using ImagingEngine;

// Members the designer helpers (025) call on the imaging facade: black-pixel count and boundary,
// a scaled copy, an Image made from a binary image, and the pages of an image file.
namespace BRAROZO.X4D.Imaging
{
    public enum ScaleType { DraneLio2_ScaleType_Nearest }

    public unsafe partial class ImageBin
    {
        /// <summary>The number of black pixels.</summary>
        public int BlackPixelCount
        {
            get { int n = 0; foreach (byte v in Pixels.Pix) if (v != 0) n++; return n; }
        }

        /// <summary>The smallest rectangle holding every black pixel; Int32Rect.Empty when there is none.</summary>
        public Int32Rect GetBlackPixelBoundary()
        {
            Raster r = Pixels;
            int minX = r.Width, minY = r.Height, maxX = -1, maxY = -1;
            for (int y = 0; y < r.Height; y++)
                for (int x = 0; x < r.Width; x++)
                    if (r.Pix[y * r.Width + x] != 0)
                    {
                        if (x < minX) minX = x; if (x > maxX) maxX = x;
                        if (y < minY) minY = y; if (y > maxY) maxY = y;
                    }
            return maxX < 0 ? Int32Rect.Empty : new Int32Rect(minX, minY, maxX - minX + 1, maxY - minY + 1);
        }
    }

    public unsafe partial class Image
    {
        /// <summary>An image holding a copy of the binary image.</summary>
        public Image(ImageBin bin) : this()
        {
            if (!IsNullOrEmpty(bin)) Set(ImagingHelpers.RasterOf(bin.GetNative()).Clone());
        }

        internal Image(Raster r) : this() { Set(r); }

        /// <summary>A copy scaled by the factors (nearest neighbour); the resolution scales with it.</summary>
        public Image GetScaledImage(double factorX, double factorY, ScaleType scaleType)
        {
            Raster src = Pixels;
            int w = Math.Max(1, (int)Math.Round(src.Width * factorX)), h = Math.Max(1, (int)Math.Round(src.Height * factorY));
            var dst = new Raster(w, h, src.Bits) { XRes = src.XRes * factorX, YRes = src.YRes * factorY };
            for (int y = 0; y < h; y++)
            {
                int sy = Math.Min(src.Height - 1, (int)(y / factorY));
                for (int x = 0; x < w; x++) dst.Pix[y * w + x] = src.Pix[sy * src.Width + Math.Min(src.Width - 1, (int)(x / factorX))];
            }
            var result = new Image();
            result.Set(dst);
            return result;
        }
    }

    /// <summary>The pages of an image file, each an Image.</summary>
    public class Images
    {
        public List<Image> Items { get; } = new List<Image>();

        public void ReadFromFile(string filePath)
        {
            Items.Clear();
            using (var bmp = new System.Drawing.Bitmap(filePath))
            {
                int pages = bmp.GetFrameCount(FrameDimension.Page);
                if (pages <= 1) { var one = new Image(); one.ReadFromFile(filePath, FileFormat.Any); Items.Add(one); return; }
                byte[] data = File.ReadAllBytes(filePath);
                for (int i = 0; i < pages; i++) Items.Add(new Image(Store.ReadTiff(data, (short)i)));
            }
        }
    }
}
