#define TRACE
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.Runtime.InteropServices;

namespace BRAROZO.X4D.Import.XImportExtension
{
  /// <summary>
  /// Base class for all grayscaling filters.
  /// </summary>
  [ComVisible(false)]
  abstract class Grayscale : IFilter
  {
    private float cr;
    private float cg;
    private float cb;

    //// Initializes a new instance of the <see cref="Grayscale"/> class.
    ////
    //// <param name="cr">Coeff for red component.</param>
    //// <param name="cg">Coeff for green component.</param>
    //// <param name="cb">Coeff for blue component.</param>
    ////
    //// The coeffs are used for building grayscale value using the folloving expression:
    //// gray = cr * R + cg * G + cb * B
    ////
    //// The cumulative amount coefficient should be 1.
    public Grayscale(float cr, float cg, float cb)
    {
      this.cr = cr;
      this.cg = cg;
      this.cb = cb;
    }

    ///// <summary>
    ///// Apply filter to an image.
    ///// </summary>
    /////
    ///// <param name="srcImg">Source image to process.</param>
    /////
    ///// <returns>Returns processed image.</returns>
    /////
    ///// <remarks><para>Color images are converted to 24 bpp before processing, 8 bpp grayscale images are cloned.
    ///// The result of filtering is always 8 bpp grayscale image.</para>
    ///// </remarks>

    public Bitmap Apply(Bitmap srcImg)
    {
      // 8bpp indexed input whose indices are its gray levels is returned as an unchanged clone;
      // one with any other palette is converted like a color image.
      if (Image.IsGrayscale(srcImg))
      {
        return (Bitmap)srcImg.Clone();
      }
      // check pixel format
      bool delete = false;
      Bitmap rgbSrc;
      if (srcImg.PixelFormat != System.Drawing.Imaging.PixelFormat.Format24bppRgb)
      {
        // convert source image to 24 bpp RGB format
        rgbSrc = Image.Clone(srcImg, System.Drawing.Imaging.PixelFormat.Format24bppRgb);
        delete = true;
        srcImg = rgbSrc;
      }
      // Any format Clone could not turn into 24bpp RGB is rejected here.
      if (srcImg.PixelFormat != System.Drawing.Imaging.PixelFormat.Format24bppRgb)
        throw new ArgumentException();
      int w = srcImg.Width;
      int h = srcImg.Height;

      BitmapData srcData = srcImg.LockBits(
          new Rectangle(0, 0, w, h),
          ImageLockMode.ReadOnly, System.Drawing.Imaging.PixelFormat.Format24bppRgb);

      Bitmap retImage = Image.CreateGrayscaleImage(w, h);

      BitmapData dstData = retImage.LockBits(
          new Rectangle(0, 0, w, h),
          ImageLockMode.ReadWrite, System.Drawing.Imaging.PixelFormat.Format8bppIndexed);

      // Row padding in bytes: for w=10, a source stride of 32 gives 2 padding bytes, and the
      // pointers skip it after each row.
      int xx = srcData.Stride - (w * 3);
      int xy = dstData.Stride - w;

#pragma warning disable CA1416 // Validate platform compatibility
      unsafe
      {
        byte* src = (byte*)srcData.Scan0.ToPointer();
        byte* dst = (byte*)dstData.Scan0.ToPointer();

        for (int y = 0; y < h; y++)
        {
          for (int x = 0; x < w; x++, src += 3, dst++)
          {
            // 24bpp GDI+ pixels are stored in B, G, R order.
            byte b = *src;
            byte g = *(src + 1);
            byte r = *(src + 2);
            // The result is truncated, not rounded; coefficients summing above 1 can exceed 255
            // and wrap when cast.
            byte g2 = (byte)(this.cr * r + this.cg * g + this.cb * b);
            *dst = g2;
          }

          src += xx;
          dst += xy;
        }
      }
#pragma warning restore CA1416 // Validate platform compatibility

      // unlock images
      retImage.UnlockBits(dstData);
      srcImg.UnlockBits(srcData);
      // delete source rgbImage
      if (delete)
        srcImg.Dispose();
      // return grayscale image
      return retImage;
    }
  }
}
