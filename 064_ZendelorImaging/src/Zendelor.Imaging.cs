/*
 * Turns images into byte arrays and converts bitmaps between file formats and pixel depths. IO
 * either encodes a whole image in a chosen format or copies its locked pixel rows. Each depth
 * converter creates a target in the new format with the source's resolution and locks both
 * bitmaps. It then walks rows by Stride with unsafe pointers and unlocks both at the end. Three
 * static lookup tables are filled on first use and shared by every later call.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using Zendelor.Imaging.WindowsAPI;
using Zendelor.Imaging.Utils;
using System.Runtime.InteropServices;

namespace Zendelor.Imaging
{
	public static class IO
	{
		/// <summary>
		/// Konvertiert eine Bitmap/Bild in ein byte array.
		/// Das Byte Array hat den spezifischen Bildformat.
		/// </summary>
		/// <param name="Bild">Image/Bitmap (Abbild), die in ein Byte-Array umgewandelt wird</param>
		/// <param name="Bildformat">Einstellung des Bildformates</param>
		public static byte[] BitmapToByteArray(Image Bild, System.Drawing.Imaging.ImageFormat Bildformat)
		{
			MemoryStream TempStream = new MemoryStream();
			Bild.Save(TempStream, Bildformat);
			TempStream.Flush();
			// ToArray copies the full stream content regardless of the stream's current position.
			byte[] RückgabeByte = TempStream.ToArray();
			TempStream.Dispose();
			return RückgabeByte;
		}

		/// <summary>
		/// Copies raw pixel rows, not an encoded file. The image must be a Bitmap, because the cast
		/// throws for any other Image type.
		/// </summary>
		public static byte[] BitmapToByteArray(Image image)
		{

			var bmp = (Bitmap)image;
			// Locks the whole image in its own pixel format, so the bytes keep that layout without
			// any conversion.
			BitmapData bmpData = bmp.LockBits(new Rectangle(0, 0, bmp.Width, bmp.Height), ImageLockMode.ReadOnly, bmp.PixelFormat);

			// Stride is already a byte count per row, so the buffer holds every locked row's bytes.
			long bytes = bmpData.Stride * bmpData.Height;
			// For example, a row 3 pixels wide at 24bpp holds 9 data bytes padded to a Stride of
			// 12, so the 3 padding bytes of each row are copied too.
			byte[] values = new byte[bytes];


			var ptr = bmpData.Scan0;
			Marshal.Copy(ptr, values, 0, (int)bytes);

			bmp.UnlockBits(bmpData);

			return values;
		}
	}

	public static class Convert
	{
		#region BitmapToImageFormat
		/// <summary>
		/// Always returns a new Bitmap. A source already in destFormat is cloned instead of being
		/// re-encoded.
		/// </summary>
		public static Bitmap BitmapToImageFormat(Bitmap inputBmp, ImageFormat destFormat)
		{
			if (inputBmp.RawFormat.Equals(destFormat))
			{
				return (Bitmap)inputBmp.Clone();
			}
			// The stream stays undisposed because a Bitmap built from a stream needs that stream
			// open for its whole lifetime.
			Stream tempStream = new MemoryStream();
			inputBmp.Save(tempStream, destFormat);
			return new Bitmap(tempStream);
		}
		#endregion BitmapToImageFormat

		#region BitmapTo1BitBitmap
		/// <summary>
		/// Thresholds each pixel to black or white. A source that is already 1bpp is returned
		/// itself, not a copy, so the caller then shares it. A null source returns null.
		/// </summary>
		public static unsafe Bitmap BitmapTo1BitBitmap(Bitmap bmp)
		{
			if (bmp == null) return null;
			if (bmp.PixelFormat == PixelFormat.Format1bppIndexed)
			{
				return bmp;
			}
			// The loops below only OR bits in, so a pixel under its threshold keeps whatever bit
			// the new target already had.
			Bitmap target = new Bitmap(bmp.Width, bmp.Height, PixelFormat.Format1bppIndexed);

			target.SetResolution(bmp.HorizontalResolution, bmp.VerticalResolution);
			int height = bmp.Height;
			int width = bmp.Width;

			BitmapData targetData = target.LockBits(new Rectangle(0, 0, target.Width, target.Height), ImageLockMode.WriteOnly, target.PixelFormat);
			byte* targetPtr = (byte*)targetData.Scan0.ToPointer();

			BitmapData sourceData = bmp.LockBits(new Rectangle(0, 0, bmp.Width, bmp.Height), ImageLockMode.ReadOnly, bmp.PixelFormat);
			byte* sourcePtr = (byte*)sourceData.Scan0.ToPointer();
			// Tracks which bitmap holds the current source lock. That way the cleanup unlocks the
			// right one even after the default case swaps in a copy.
			Bitmap sourceBmp = bmp;
			// Pins the target's locked-data object; the handle is freed in the cleanup, before
			// either unlock.
			GCHandle startHandle = GCHandle.Alloc(targetData, GCHandleType.Pinned);

			// Strides are per-row byte steps that include padding, so the row pointers advance by
			// them and not by width.
			int sourceOffset = sourceData.Stride;
			int targetOffset = targetData.Stride;

			switch (bmp.PixelFormat)
			{
				case PixelFormat.Format8bppIndexed:
					for (int y = 0; y < height; y++)
					{
						byte* sourcePixel = sourcePtr;
						for (int x = 0; x < width; x++, sourcePixel++)
						{
							// Compares the palette index byte itself, not the colour it maps to:
							// any index of 71 or more sets the bit.
							if (*sourcePixel > 70)
							{
								// Packs pixel x most significant bit first, into byte x >> 3 with
								// bit 128 >> (x & 7); x = 10 sets bit 0x20 in byte 1.
								targetPtr[x >> 3] |= (byte)(128 >> (x & 7));
							}
						}
						sourcePtr += sourceOffset;
						targetPtr += targetOffset;
					}
					break;
				case PixelFormat.Format24bppRgb:
					for (int y = 0; y < height; y++)
					{
						byte* sourcePixel = sourcePtr;
						for (int x = 0; x < width; x++)
						{
							// C# evaluates operands left to right, so this reads the first two
							// channel bytes and the next line reads the third. The pixel turns
							// white when its brightest channel exceeds 128, as in (10,200,50).
							byte max = Math.Max(*sourcePixel++, *sourcePixel++);
							if (Math.Max(max, *sourcePixel++) > 128)
							{
								targetPtr[x >> 3] |= (byte)(128 >> (x & 7));
							}
						}
						sourcePtr += sourceOffset;
						targetPtr += targetOffset;
					}
					break;
				case PixelFormat.Format32bppArgb:
					for (int y = 0; y < height; y++)
					{
						byte* sourcePixel = sourcePtr;
						for (int x = 0; x < width; x++)
						{
							// Same test on the first three bytes of each 4-byte pixel.
							byte max = Math.Max(*sourcePixel++, *sourcePixel++);
							if (Math.Max(max, *sourcePixel++) > 128)
							{
								targetPtr[x >> 3] |= (byte)(128 >> (x & 7));
							}
							// Skips the fourth byte, the alpha, so transparency plays no part in
							// the threshold.
							sourcePixel++;
						}
						sourcePtr += sourceOffset;
						targetPtr += targetOffset;
					}
					break;
				default:
					// Any other format is first drawn onto a 24bpp copy of the same size and
					// resolution. It is then thresholded exactly as in the 24bpp case.
					Bitmap source24bpp = new Bitmap(bmp.Width, bmp.Height, PixelFormat.Format24bppRgb);
					source24bpp.SetResolution(bmp.HorizontalResolution, bmp.VerticalResolution);

					Graphics g = Graphics.FromImage(source24bpp);
					g.DrawImage(bmp, new Point(0, 0));
					g.Dispose();
					// The original's lock is released here because sourceData is reused for the
					// lock on the copy.
					bmp.UnlockBits(sourceData);

					sourceData = source24bpp.LockBits(new Rectangle(0, 0, bmp.Width, bmp.Height), ImageLockMode.ReadOnly, PixelFormat.Format24bppRgb);
					sourceBmp = source24bpp;
					sourcePtr = (byte*)sourceData.Scan0.ToPointer();
					sourceOffset = sourceData.Stride;

					for (int y = 0; y < height; y++)
					{
						byte* sourcePixel = sourcePtr;
						for (int x = 0; x < width; x++)
						{
							byte max = Math.Max(*sourcePixel++, *sourcePixel++);
							if (Math.Max(max, *sourcePixel++) > 128)
							{
								targetPtr[x >> 3] |= (byte)(128 >> (x & 7));
							}
						}
						sourcePtr += sourceOffset;
						targetPtr += targetOffset;
					}
					break;
			}
			// Cleanup:
			startHandle.Free();
			// Unlocks whichever bitmap sourceBmp points at, then the target. The target's written
			// rows are committed into the bitmap on UnlockBits.
			sourceBmp.UnlockBits(sourceData);
			target.UnlockBits(targetData);

			return target;
		}
		#endregion BitmapTo1BitBitmap

		#region BitmapTo8BitBitmap
		/// <summary>
		/// Expands a 1-bit source into 8-bit greys in a fresh bitmap with a grey palette, and
		/// returns null for a null source. Only a source depth of 1 has a case below, so for any
		/// other depth the pixel loop does not run.
		/// </summary>
		public static unsafe Bitmap BitmapTo8BitBitmap(Bitmap bmp)
		{
			if (bmp == null) return null;

			int Width = bmp.Width;
			int Height = bmp.Height;
			int x;
			Bitmap target = new Bitmap(Width, Height, PixelFormat.Format8bppIndexed);
			target.SetResolution(bmp.HorizontalResolution, bmp.VerticalResolution);
			BitmapData targetData = target.LockBits(new Rectangle(0, 0, target.Width, target.Height), ImageLockMode.WriteOnly, target.PixelFormat);
			byte* targetPtr = (byte*)targetData.Scan0.ToPointer();
			int targetOffset = targetData.Stride;

			BitmapData sourceData = bmp.LockBits(new Rectangle(0, 0, bmp.Width, bmp.Height), ImageLockMode.ReadOnly, bmp.PixelFormat);
			byte* sourcePtr = (byte*)sourceData.Scan0.ToPointer();
			int sourceOffset = sourceData.Stride;

			// Palette returns a copy, so the edited copy must be assigned back to take effect.
			// Entry i becomes opaque grey (i,i,i), which makes each 8bpp byte its own grey level.
			ColorPalette palette = target.Palette;
			for (x = 0; x < 256; x++)
			{
				palette.Entries[x] = Color.FromArgb(255, x, x, x);
			}
			target.Palette = palette;
			int depth = System.Drawing.Image.GetPixelFormatSize(bmp.PixelFormat);
			switch (depth)
			{
				case 1: //1bppBinary to 8bppGrey
					// Filled on first use and then kept: entry b holds the eight greys of bit
					// pattern b.
					if (BinaryToGreyLookup == null)
					{
						BinaryToGreyLookup = new GDI.GREYOCTUPLE[256];
						for (int i = 0; i < 256; i++)
						{
							BinaryToGreyLookup[i] = new GDI.GREYOCTUPLE((byte)i);
						}
					}
					// Full source bytes go through the table eight pixels at a time, and the bits
					// of a partial last byte are handled one by one. For width 10, wholes is 1 and
					// rest is 2.
					int wholes = Width / 8;
					byte rest = (byte)(Width % 8);
					for (int y = 0; y < Height; y++)
					{
						byte* sourcePixel = sourcePtr;
						byte* targetPixel = targetPtr;
						// Each 8-byte GREYOCTUPLE store writes eight target pixels from a single
						// source byte.
						for (int w = 0; w < wholes; w++)
						{
							*(GDI.GREYOCTUPLE*)targetPixel = BinaryToGreyLookup[*sourcePixel];
							sourcePixel++;
							targetPixel += 8;
						}
						// sourcePixel now points at the partial byte, and bit 128 >> i is its
						// pixel i. With rest 2, only the top two bits are read.
						for (int i = 0; i < rest; i++)
						{
							*targetPixel = (((*sourcePixel) & (128 >> i)) > 0 ? (byte)255 : (byte)0);
							targetPixel++;
						}
						sourcePtr += sourceOffset;
						targetPtr += targetOffset;
					}
					break;
			}
			bmp.UnlockBits(sourceData);
			target.UnlockBits(targetData);
			return target;
		}
		#endregion

		#region BitmapTo32BitBitmap
		/// <summary>
		/// Expands a 1-bit source into opaque black-and-white 32bpp ARGB and returns null for a
		/// null source. As with the 8-bit converter, only a depth of 1 is expanded.
		/// </summary>
		public static unsafe Bitmap BitmapTo32BitBitmap(Bitmap bmp)
		{
			if (bmp == null) return null;

			// Filled on the first call: entry i is opaque grey (i,i,i).
			if (GreyToARGBLookup == null)
			{
				GreyToARGBLookup = new GDI.ARGB[256];
				for (int i = 0; i < 256; i++)
				{
					GreyToARGBLookup[i] = new GDI.ARGB((byte)i);
				}
			}
			int Width = bmp.Width;
			int Height = bmp.Height;

			Bitmap target = new Bitmap(Width, Height, PixelFormat.Format32bppArgb);
			target.SetResolution(bmp.HorizontalResolution, bmp.VerticalResolution);
			BitmapData targetData = target.LockBits(new Rectangle(0, 0, target.Width, target.Height), ImageLockMode.WriteOnly, target.PixelFormat);
			byte* targetPtr = (byte*)targetData.Scan0.ToPointer();
			int targetOffset = targetData.Stride;

			BitmapData sourceData = bmp.LockBits(new Rectangle(0, 0, bmp.Width, bmp.Height), ImageLockMode.ReadOnly, bmp.PixelFormat);
			byte* sourcePtr = (byte*)sourceData.Scan0.ToPointer();
			int sourceOffset = sourceData.Stride;

			int depth = Image.GetPixelFormatSize(bmp.PixelFormat);
			switch (depth)
			{
				case 1: //1bppBinary to 32bppArgb
					// Built once: entry b holds the eight pixels of bit pattern b. ByteToPixel
					// position k tests bit 128 >> k, so position 0 is the leftmost pixel.
					if (BinaryToARGBLookup == null)
					{
						BinaryToARGBLookup = new GDI.ARGBOCTUPLE[256];
						for (int i = 0; i < 256; i++)
						{
							BinaryToARGBLookup[i] = new GDI.ARGBOCTUPLE(
								HelperFunctions.ByteToPixel((byte)i, 0),
								HelperFunctions.ByteToPixel((byte)i, 1),
								HelperFunctions.ByteToPixel((byte)i, 2),
								HelperFunctions.ByteToPixel((byte)i, 3),
								HelperFunctions.ByteToPixel((byte)i, 4),
								HelperFunctions.ByteToPixel((byte)i, 5),
								HelperFunctions.ByteToPixel((byte)i, 6),
								HelperFunctions.ByteToPixel((byte)i, 7));
						}
					}
					int wholes = Width / 8;
					byte rest = (byte)(Width % 8);
					for (int y = 0; y < Height; y++)
					{
						byte* sourcePixel = sourcePtr;
						byte* targetPixel = targetPtr;
						// One ARGBOCTUPLE store writes 8 pixels × 4 bytes = 32 bytes, hence the
						// 32-byte step.
						for (int w = 0; w < wholes; w++)
						{
							*(GDI.ARGBOCTUPLE*)targetPixel = BinaryToARGBLookup[*sourcePixel];
							sourcePixel++;
							targetPixel += 32;
						}
						// The remaining pixels of a partial last byte are built one at a time as
						// white or black, 4 bytes each.
						for (int i = 0; i < rest; i++)
						{
							*(GDI.ARGB*)targetPixel = new GDI.ARGB(((*sourcePixel) & (128 >> i)) > 0);
							targetPixel += 4;
						}
						sourcePtr += sourceOffset;
						targetPtr += targetOffset;
					}
					break;
			}
			bmp.UnlockBits(sourceData);
			target.UnlockBits(targetData);
			return target;
		}
		#endregion BitmapTo32BitBitmap

		/// <summary>
		/// Lookup caches shared by all calls, each null until the first conversion that needs it.
		/// Each has 256 entries, indexed by a source byte.
		/// </summary>
		private static GDI.ARGBOCTUPLE[] BinaryToARGBLookup;
		/// <summary>
		/// Indexed by grey level 0 to 255.
		/// </summary>
		private static GDI.ARGB[] GreyToARGBLookup;
		private static GDI.GREYOCTUPLE[] BinaryToGreyLookup;
	}
}
