/*
 * Chooses the encoder by pixel format. An image that is not 1 bpp goes straight to Bitmap.Save
 * with the caller's encoder and parameters. A 1 bpp image is locked, copied row by row into a
 * LibTiff writer opened on the same stream, and written as one CCITT group 4 directory.
 */
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using BitMiracle.LibTiff.Classic;

namespace BRAROZO.X4D.Import.XImportExtension
{
    /// <summary>
    /// Saves page images as TIFF: 1 bpp pages CCITT group 4 compressed through LibTiff (GDI+ on Mono has no
    /// CCITT4 encoder), all others with the given GDI+ encoder and parameters.
    /// </summary>
    internal static class Ccitt4Tiff
    {
        public static void Save(Bitmap image, Stream stream, ImageCodecInfo encoder, EncoderParameters parameters)
        {
            if (image.PixelFormat != PixelFormat.Format1bppIndexed)
            {
                image.Save(stream, encoder, parameters);
                return;
            }
            int width = image.Width, height = image.Height;
            // If palette index 0 is brighter than mid-grey, a zero bit is white; the photometric
            // tag MINISWHITE then lets the bits be written unchanged.
            bool whiteIsZero = image.Palette.Entries.Length > 0 && image.Palette.Entries[0].GetBrightness() > 0.5f;
            BitmapData data = image.LockBits(new Rectangle(0, 0, width, height), ImageLockMode.ReadOnly, PixelFormat.Format1bppIndexed);
            // The stride can be padded past the packed row, so only (width + 7) / 8 bytes are
            // copied per line; for example, 1700 pixels give 213 bytes.
            byte[] row = new byte[(width + 7) / 8];
            using (Tiff tiff = Tiff.ClientOpen("page", "w", stream, new TiffStream()))
            {
                tiff.SetField(TiffTag.IMAGEWIDTH, width);
                tiff.SetField(TiffTag.IMAGELENGTH, height);
                tiff.SetField(TiffTag.BITSPERSAMPLE, 1);
                tiff.SetField(TiffTag.SAMPLESPERPIXEL, 1);
                // A single strip holds every row.
                tiff.SetField(TiffTag.ROWSPERSTRIP, height);
                tiff.SetField(TiffTag.COMPRESSION, Compression.CCITTFAX4);
                tiff.SetField(TiffTag.PHOTOMETRIC, whiteIsZero ? Photometric.MINISWHITE : Photometric.MINISBLACK);
                tiff.SetField(TiffTag.FILLORDER, FillOrder.MSB2LSB);
                tiff.SetField(TiffTag.XRESOLUTION, (double)image.HorizontalResolution);
                tiff.SetField(TiffTag.YRESOLUTION, (double)image.VerticalResolution);
                tiff.SetField(TiffTag.RESOLUTIONUNIT, ResUnit.INCH);
                for (int y = 0; y < height; y++)
                {
                    System.Runtime.InteropServices.Marshal.Copy(data.Scan0 + y * data.Stride, row, 0, row.Length);
                    tiff.WriteScanline(row, y);
                }
                tiff.WriteDirectory();
            }
            image.UnlockBits(data);
        }
    }
}
