namespace PdfSharp
{
	using System;
	using System.Drawing;
	using System.Drawing.Imaging;

	/// <summary>
	/// The part of TiffClass that writes a bitmap as the next page of the open TIFF file.
	/// </summary>
	public partial class TiffClass
	{
		public bool SaveAdd(System.Drawing.Bitmap bitmap)
		{
			if (outtiff == IntPtr.Zero)
			{
				imglib.TiffError("SAVEADD", "No TIFF file open");
				return (false);
			}
			bool bilevel = bitmap.PixelFormat == PixelFormat.Format1bppIndexed && compression != (ushort)TiffCompression.JPEG;
			ushort comp = compression;
			if (comp == 0xFFFF)
				comp = (ushort)(bilevel ? TiffCompression.CCITTFAX4 : TiffCompression.LZW);
			if (!bilevel && (comp == (ushort)TiffCompression.CCITTFAX3 || comp == (ushort)TiffCompression.CCITTFAX4 || comp == (ushort)TiffCompression.JBIG))
				comp = (ushort)TiffCompression.LZW;
			int width = bitmap.Width, height = bitmap.Height;
			int stride = bilevel ? howMany8(width) : width * 3;
			byte[] buf = new byte[stride * height];
			Rectangle rect = new Rectangle(0, 0, width, height);
			BitmapData data = bitmap.LockBits(rect, ImageLockMode.ReadOnly, bilevel ? PixelFormat.Format1bppIndexed : PixelFormat.Format24bppRgb);
			try
			{
				for (int y = 0; y < height; y++)
					System.Runtime.InteropServices.Marshal.Copy(new IntPtr(data.Scan0.ToInt64() + (long)y * data.Stride), buf, y * stride, stride);
			}
			finally { bitmap.UnlockBits(data); }
			if (bilevel)
			{
				// GDI+ index 0 is black; TIFF MINISWHITE stores 1 as black, so invert when entry 0 is dark.
				if (bitmap.Palette.Entries.Length > 0 && bitmap.Palette.Entries[0].GetBrightness() < 0.5f)
					for (int i = 0; i < buf.Length; i++) buf[i] = (byte)~buf[i];
			}
			else
			{
				for (int i = 0; i + 2 < buf.Length; i += 3) { byte b = buf[i]; buf[i] = buf[i + 2]; buf[i + 2] = b; }
			}
			imglib.TiffSetField(outtiff, (uint)TifTag.IMAGEWIDTH, width);
			imglib.TiffSetField(outtiff, (uint)TifTag.IMAGELENGTH, height);
			imglib.TiffSetField(outtiff, (uint)TifTag.BITSPERSAMPLE, bilevel ? 1 : 8);
			imglib.TiffSetField(outtiff, (uint)TifTag.SAMPLESPERPIXEL, bilevel ? 1 : 3);
			imglib.TiffSetField(outtiff, (uint)TifTag.PHOTOMETRIC, (ushort)(bilevel ? TifPhotometric.MINISWHITE : TifPhotometric.RGB));
			imglib.TiffSetField(outtiff, (uint)TifTag.COMPRESSION, comp);
			if (comp == (ushort)TiffCompression.JPEG)
				imglib.TiffSetField(outtiff, (uint)TifTag.JPEGQUALITY, m_quality);
			imglib.TiffSetField(outtiff, (uint)TifTag.PLANARCONFIG, (ushort)TifPlanarconfig.CONTIG);
			imglib.TiffSetField(outtiff, (uint)TifTag.XRESOLUTION, bitmap.HorizontalResolution);
			imglib.TiffSetField(outtiff, (uint)TifTag.YRESOLUTION, bitmap.VerticalResolution);
			imglib.TiffSetField(outtiff, (uint)TifTag.RESOLUTIONUNIT, (ushort)TiffResunit.INCH);
			imglib.TiffSetField(outtiff, (uint)TifTag.ROWSPERSTRIP, height);
			if (-1 == imglib.TiffWriteEncodedStrip(outtiff, 0, buf, 0, buf.Length) || imglib.TiffWriteDirectory(outtiff) == 0)
			{
				imglib.TiffError("SAVEADD", "Error writing the page");
				return (false);
			}
			return (true);
		}
	}
}
