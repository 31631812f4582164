using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using Zendelor.Imaging.WindowsAPI;

namespace Zendelor.Imaging
{
	/// <summary>
	/// Provides methods that manipulate images.
	/// </summary>
	public static class Editing
	{
		/// <summary>
		/// Rotates the image any angle in degrees. Resizes bitmap to show whole image, background set to white.
		/// <param name="image">Image to rotate.</param>
		/// <param name="angle">Angle in degrees to rotate image.</param>
		/// </summary>
		public static Bitmap RotateImage(Image image, float angle)
		{
			if (image == null)
				throw new ArgumentNullException("image");

#if DEBUG
			int test = Environment.TickCount;
#endif
			double oldWidth = image.Width;
			double oldHeight = image.Height;

			double radian = (angle * Math.PI) / 180;

			double radian2 = radian;

			while (radian2 < 0)
				radian2 = radian2 + (Math.PI * 2);     //if angle is negative, add 360 degrees till it becomes positive



			double width;
			double height;
			int newWidth;
			int newHeight;

			double a1;
			double b1;
			double a2;
			double b2;

			if ((radian2 >= 0 && radian2 < Math.PI / 2) || (radian2 >= Math.PI && radian2 < ((3 * Math.PI) / 2)))
			{
				a1 = Math.Abs(Math.Cos(radian2)) * oldWidth;
				b1 = Math.Abs(Math.Sin(radian2)) * oldWidth;
				a2 = Math.Abs(Math.Cos(radian2)) * oldHeight;
				b2 = Math.Abs(Math.Sin(radian2)) * oldHeight;
			}
			else
			{
				a1 = Math.Abs(Math.Sin(radian2)) * oldHeight;
				b1 = Math.Abs(Math.Cos(radian2)) * oldHeight;
				a2 = Math.Abs(Math.Sin(radian2)) * oldWidth;
				b2 = Math.Abs(Math.Cos(radian2)) * oldWidth;
			}

			width = a1 + b2;
			height = a2 + b1;

			newWidth = (int)Math.Ceiling(width);
			newHeight = (int)Math.Ceiling(height);

			Bitmap horse = new Bitmap(newWidth, newHeight);
			using (Graphics horseGraphics = Graphics.FromImage(horse))
			{
				horseGraphics.FillRectangle(Brushes.White, 0, 0, newWidth, newHeight);

				Point[] points;

				if (radian2 >= 0 && radian2 < Math.PI / 2)
				{
					points = new Point[] {
							new Point((int)b2, 0),
							new Point(newWidth, (int)b1),
							new Point(0, (int)a2)};
				}
				else if (radian2 >= Math.PI / 2 && radian2 < Math.PI)
				{
					points = new Point[] {
							new Point(newWidth, (int)b1),
							new Point((int)a1, newHeight),
							new Point((int)b2, 0)};

				}
				else if (radian2 >= Math.PI && radian2 < (3 * Math.PI) / 2)
				{
					points = new Point[] {
							new Point((int)a1, newHeight),
							new Point(0, (int)a2),
							new Point(newWidth, (int)b1)};
				}
				else
				{
					points = new Point[] {
							new Point(0, (int)a2),
							new Point((int)b2, 0),
							new Point((int)a1, newHeight)};
				}

				horseGraphics.DrawImage(image, points);
			}
#if DEBUG
			System.Diagnostics.Trace.WriteLine(Environment.TickCount - test, "Rotate Image");
#endif
			return horse;
		}

		/// <summary>
		/// Crops an image
		/// </summary>
		/// <param name="image">Image to crop</param>
		/// <param name="xOffset">Distance from the left</param>
		/// <param name="yOffset">Distance from the top</param>
		/// <returns></returns>
		public static Bitmap Crop(Image image, int xOffset, int yOffset)
		{
			Bitmap cropMap = new Bitmap(image.Width - (xOffset * 2), image.Height - (yOffset * 2));

			using (Graphics cropGraphics = Graphics.FromImage(cropMap))
			{
				Rectangle destinationRect = new Rectangle(0, 0, cropMap.Width, cropMap.Height);
				Rectangle sourceRect = new Rectangle(
					xOffset,
					yOffset,
					(image.Width - (xOffset * 2)),
					(image.Height - (yOffset * 2)));

				cropGraphics.DrawImage(
					image,
					destinationRect,
					sourceRect,
					GraphicsUnit.Pixel);
			}

			return cropMap;
		}

		/// <summary>
		/// Rotates a supplied rectangle
		/// </summary>
		/// <param name="rect">Rectangle to rotate</param>
		/// <param name="angle">Angle in degrees to Rotate rectangle</param>
		/// <returns>The newly rotated rectangle.</returns>
		public static System.Drawing.RectangleF RotateRectangle(System.Drawing.RectangleF rect, float angle)
		{
			return calculateRotatedRect(rect, angle);
		}

		/// <summary>
		/// Overlays a .Bitmap on to another .Bitmap
		/// </summary>
		/// <param name="destBmp">The .Bitmap to be overlayed</param>
		/// <param name="bmpToOverlay">The .Bitmap to overlay</param>
		/// <param name="overlayPoint">Coordinate of the upper left hand corner of the image to use for the overlay</param>
		/// <returns>Composite image containing the two supplied images overlayed.</returns>
		public static Bitmap OverlayBitmap(Bitmap destBmp, Bitmap bmpToOverlay, System.Drawing.Point overlayPoint)
		{
			// Create a new bitmap to overlay
			Bitmap secondBmp = new Bitmap(destBmp.Size.Width, destBmp.Size.Height);
			Graphics handle = Graphics.FromImage(secondBmp);

			// load the base bitmap in
			handle.DrawImage(
				destBmp,
				new Rectangle(0, 0, destBmp.Size.Width, destBmp.Size.Height),
				0,
				0,
				destBmp.Size.Width,
				destBmp.Size.Height,
				GraphicsUnit.Pixel);

			//Our bitmap overlay
			Bitmap bmpOverlay = new Bitmap(bmpToOverlay.Size.Width, bmpToOverlay.Size.Height);

			// Set the Color of the overlay's top left pixel transparent.  Assuming its a background there.
			bmpOverlay.MakeTransparent(bmpOverlay.GetPixel(0, 0));

			Graphics overLayHandle = System.Drawing.Graphics.FromImage(bmpOverlay);
			Rectangle overlayRect = new Rectangle(0, 0, bmpToOverlay.Size.Width, bmpToOverlay.Size.Height);

			// Set or Overlay Mask color transparent also
			bmpToOverlay.MakeTransparent(bmpToOverlay.GetPixel(0, 0));

			overLayHandle.DrawImage(
				bmpToOverlay,
				overlayRect,
				0,
				0,
				bmpToOverlay.Size.Width,
				bmpToOverlay.Size.Height,
				GraphicsUnit.Pixel);

			overLayHandle.Dispose();

			// Create a rectangle overlay.
			handle.DrawImage(
				bmpOverlay,
				new Rectangle(
				overlayPoint.X,
				overlayPoint.Y,
				bmpToOverlay.Width,
				bmpToOverlay.Height),
				overlayRect,
				GraphicsUnit.Pixel);

			//Our graphics handle gets passed back in our .Bitmap if the method is called
			handle.Dispose();

			return Convert.BitmapToImageFormat(secondBmp, destBmp.RawFormat);
		}

		/// <summary>
		/// Overlays a .Bitmap on to another .Bitmap and adds transparency to give an "Underglow" or "Watermark" effect.
		/// </summary>
		/// <param name="destBmp">The .Bitmap to be overlayed.</param>
		/// <param name="bmpToOverlay">The .Bitmap to overlay.</param>
		/// <param name="overlayPoint">Coordinate of the upper left hand corner of the image to use for the overlay.</param>
		/// <param name="overlayAlpha">The transparency to apply to the overlayed image.</param>
		/// <returns>Composite image containing the two supplied images overlayed.</returns>
		public static Bitmap OverlayBitmap(Bitmap destBmp, Bitmap bmpToOverlay, System.Drawing.Point overlayPoint, int overlayAlpha)
		{
			//Convert the supplied alpha value to a value between 0 and 1
			float alpha = overlayAlpha / 100.0F;

			// Create a new bitmap to overlay
			Bitmap secondBmp = new Bitmap(destBmp.Size.Width, destBmp.Size.Height);
			Graphics handle = Graphics.FromImage(secondBmp);

			handle.DrawImage(
								destBmp,
								new Rectangle(0, 0, destBmp.Size.Width, destBmp.Size.Height),
								0,
								0,
								destBmp.Size.Width,
								destBmp.Size.Height,
								GraphicsUnit.Pixel);

			//Our bitmap overlay
			Bitmap bmpOverlay = new Bitmap(bmpToOverlay.Size.Width, bmpToOverlay.Size.Height);

			// Set the Color of the overlay's top left pixel transparent.  Assuming its a background there.
			bmpOverlay.MakeTransparent(bmpOverlay.GetPixel(0, 0));

			Graphics overLayHandle = System.Drawing.Graphics.FromImage(bmpOverlay);

			//Create the alpha transparency matrix
			float[][] matrixItems = {
					new float[] {1, 0, 0, 0, 0},
					new float[] {0, 1, 0, 0, 0},
					new float[] {0, 0, 1, 0, 0},
					new float[] {0, 0, 0, alpha, 0},
					new float[] {0, 0, 0, 0, 1}};

			System.Drawing.Imaging.ColorMatrix colorMatrix = new ColorMatrix(matrixItems);
			ImageAttributes imageAttributes = new ImageAttributes();

			imageAttributes.SetColorMatrix(
				colorMatrix,
				ColorMatrixFlag.Default,
				ColorAdjustType.Bitmap);

			Rectangle overlayRect = new Rectangle(0, 0, bmpToOverlay.Size.Width, bmpToOverlay.Size.Height);

			overLayHandle.DrawImage(
				bmpToOverlay,
				overlayRect,
				0, 0,
				bmpToOverlay.Size.Width,
				bmpToOverlay.Size.Height,
				GraphicsUnit.Pixel,
				imageAttributes);

			overLayHandle.Dispose();

			handle.DrawImage(
				bmpOverlay,
				new Rectangle(
				overlayPoint.X,
				overlayPoint.Y,
				bmpToOverlay.Width,
				bmpToOverlay.Height),
				overlayRect,
				GraphicsUnit.Pixel);

			//Our graphics handle gets passed back in our .Bitmap if the method is called
			handle.Dispose();
			return Convert.BitmapToImageFormat(secondBmp, destBmp.RawFormat);
		}

		/// <summary>
		/// Places a Windows Bitmap on an image
		/// </summary>
		/// <param name="bmp">Image to place bitmap on.</param>
		/// <param name="insertLocation">Position on the page to place dib</param>
		/// <param name="insertBmpt">Bitmap to place on page.</param>
		public static unsafe void InsertBitmap(Bitmap bmp, Point insertLocation, Image insertBmpt)
		{
			Bitmap insertDib = (Bitmap)insertBmpt;
			if (bmp == null || insertDib == null)
				return;

			if (bmp.PixelFormat != insertDib.PixelFormat)
				return;

			Rectangle intersection = Rectangle.Intersect(
				new Rectangle(insertLocation.X, insertLocation.Y, insertDib.Width, insertDib.Height),
				new Rectangle(0, 0, bmp.Width, bmp.Height));
			if (intersection.IsEmpty)
				return;
			if (intersection.Size != insertDib.Size)
			{
				insertDib = (Bitmap)BitmapFromBitmap(insertDib,
					new Rectangle(intersection.X - insertLocation.X, intersection.Y - insertLocation.Y, intersection.Width, intersection.Height));
			}

			BitmapData picData = bmp.LockBits(
				new Rectangle(System.Drawing.Point.Empty, bmp.Size),
				ImageLockMode.ReadWrite,
				bmp.PixelFormat);
			byte* pByte = (byte*)picData.Scan0.ToPointer();
			int picStride = picData.Stride;

			BitmapData insData = insertDib.LockBits(
				new Rectangle(System.Drawing.Point.Empty, insertDib.Size),
				ImageLockMode.ReadOnly,
				insertDib.PixelFormat);

			byte* pInsertByte = (byte*)insData.Scan0.ToPointer();
			int insertStride = insData.Stride;

			int bpp = Image.GetPixelFormatSize(bmp.PixelFormat);
			switch (bpp)
			{
				case 1:
					{
						byte shiftLeft = (byte)(intersection.Left % 8);
						byte shiftRight = (byte)(8 - shiftLeft);
						int insertWidth = intersection.Width;
						int insertByteWidth = (insertWidth + shiftLeft) / 8 - 1;
						byte insertRemains = (byte)((insertWidth + shiftLeft) % 8);

						int dynamicRightEdge = 0;
						if (insertWidth < 8)
						{
							dynamicRightEdge = (byte)(255 << (8 - insertWidth)) >> shiftLeft;
						}
						else
						{
							dynamicRightEdge = (byte)(255 >> shiftLeft);
						}

						byte dynamicLeftEdge = (byte)~dynamicRightEdge;

						pByte = (byte*)(picData.Scan0.ToPointer()) +
							intersection.Top * picStride +
							intersection.Left / 8;

						if (insertWidth < 9)
						{
							for (int h = 0; h < intersection.Height; h++)
							{
								*pByte = (byte)((*pByte & dynamicLeftEdge) | (*pInsertByte >> shiftLeft));
								if (insertWidth + shiftLeft > 8)
								{
									byte spillMask = (byte)(255 >> insertRemains);
									*(pByte + 1) = (byte)((*(pByte + 1) & spillMask) | ((byte)(*pInsertByte << shiftRight) & ~spillMask));
								}
								pByte += picStride;
								pInsertByte += insertStride;
							}
						}
						else
						{
							byte rootTest = (byte)(255 >> insertRemains);
							for (int h = 0; h < intersection.Height; h++)
							{
								byte* pData = pByte;
								byte* pInsData = pInsertByte;
								//create the left edge
								*pData = (byte)((*pData & dynamicLeftEdge) | (*pInsData >> shiftLeft));
								pData++;

								for (int w = insertByteWidth; w > 0; w--)
								{
									*(pData++) = (byte)((*pInsData++ << shiftRight) | (*pInsData >> shiftLeft));
								}
								if (insertRemains > 0)
									*(pData) = (byte)(*pData & rootTest | (byte)(*pInsData++ << shiftRight) | (byte)(*pInsData >> shiftLeft));
								pByte += picStride;
								pInsertByte += insertStride;
							}
						}
						bmp.UnlockBits(picData);
						insertDib.UnlockBits(insData);
					}
					break;
				default:
					{
						bmp.UnlockBits(picData);
						insertDib.UnlockBits(insData);
					}
					break;
			}
		}

		/// <summary>
		/// Crops bitmaps
		/// </summary>
		/// <param name="srcBmpt">Image to crop.</param>
		/// <param name="region">Region to crop.</param>
		/// <returns>Cropped image.</returns>
		public static unsafe Image BitmapFromBitmap(Image srcBmpt, Rectangle region)
		{
			Bitmap srcBmp = (Bitmap)srcBmpt;
			if (srcBmp == null)
				return null;
			Rectangle intersection = Rectangle.Intersect(region,
				new Rectangle(
				Point.Empty,
				srcBmp.Size));
			if (intersection.IsEmpty)
				return null;
			Bitmap bmp = new Bitmap(
				intersection.Width,
				intersection.Height,
				srcBmp.PixelFormat);
			bmp.SetResolution(srcBmp.HorizontalResolution, srcBmp.VerticalResolution);

			BitmapData srcData = srcBmp.LockBits(new Rectangle(
				Point.Empty,
				srcBmp.Size),
				ImageLockMode.ReadOnly,
				srcBmp.PixelFormat);
			byte* pSrc = (byte*)srcData.Scan0.ToPointer();
			int srcStride = srcData.Stride;

			BitmapData bmpData = bmp.LockBits(
				new Rectangle(
				Point.Empty,
				bmp.Size),
				ImageLockMode.WriteOnly,
				bmp.PixelFormat);
			byte* pBmp = (byte*)bmpData.Scan0.ToPointer();
			int bmpStride = bmpData.Stride;
			int srcBitsPerPixel = Image.GetPixelFormatSize(srcBmp.PixelFormat);
			// Switch copy algorithm depending on the bitmap pixel format.
			// Use CopyMemory rather than Bitblt for full-byte pixel types.
			switch (srcBitsPerPixel)
			{
				case 1:
				case 4:
					{
						byte shiftRight = (byte)(intersection.Left * srcBitsPerPixel % 8);
						byte shiftLeft = (byte)(8 - shiftRight);
						int width = (int)Math.Round(intersection.Width * srcBitsPerPixel / 8.0 + 0.5);
						pSrc = (byte*)(srcData.Scan0.ToPointer()) +
							intersection.Top * srcStride +
							intersection.Left * srcBitsPerPixel / 8;
						for (int h = 0; h < intersection.Height; h++)
						{
							byte* pByteSrc = pSrc;
							byte* pByteBmp = pBmp;
							for (int w = width; w > 0; w--)
							{
								*(pByteBmp++) = (byte)((*pByteSrc++ << shiftRight) | (*pByteSrc >> shiftLeft));
							}
							pSrc += srcStride;
							pBmp += bmpStride;
						}
						srcBmp.UnlockBits(srcData);
						bmp.UnlockBits(bmpData);
						bmp.Palette = srcBmp.Palette;
					}
					break;
				case 8:
				case 16:
				case 24:
				case 32:
				case 48:
				case 64:
					{
						int bPerPixel = Image.GetPixelFormatSize(srcBmp.PixelFormat) / 8;
						int jointWidth = intersection.Width * bPerPixel;
						pSrc = (byte*)(srcData.Scan0.ToPointer()) +
							intersection.Top * srcStride +
							intersection.Left * bPerPixel;
						for (int h = 0; h < intersection.Height; h++)
						{
							Win32.CopyMemory(pBmp, pSrc, jointWidth);
							pSrc += srcStride;
							pBmp += bmpStride;
						}
						srcBmp.UnlockBits(srcData);
						bmp.UnlockBits(bmpData);
						if (srcBitsPerPixel == 8)
						{
							ColorPalette pal = bmp.Palette;
							for (int p = 0; p < Math.Pow(2, srcBitsPerPixel); p++)
							{
								pal.Entries[p] = srcBmp.Palette.Entries[p];
							}
							bmp.Palette = pal;
						}
					}
					break;
				default:
					{
						srcBmp.UnlockBits(srcData);
						bmp.UnlockBits(bmpData);
						Graphics gr = Graphics.FromImage(bmp);
						gr.DrawImageUnscaled(srcBmp, -intersection.X, -intersection.Y);
						gr.Dispose();
					}
					break;
			}
			return bmp;
		}

		/// <summary>
		/// Creates a new empty image.
		/// </summary>
		/// <param name="size">Size of the empty image to created.</param>
		/// <param name="format">Format of the image to be created.</param>
		/// <returns></returns>
		public unsafe static Bitmap EmptyBitmap(Size size, PixelFormat format)
		{
			if (size.IsEmpty)
				return new Bitmap(0, 0, format);
			Bitmap bmp = new Bitmap(size.Width, size.Height, format);
			bmp.SetResolution(300.0f, 300.0f);
			BitmapData picData = bmp.LockBits(
				new Rectangle(System.Drawing.Point.Empty, size),
				ImageLockMode.WriteOnly,
				format);
			Win32.memset((IntPtr)picData.Scan0.ToPointer(),
				255,
				picData.Stride * picData.Height);
			bmp.UnlockBits(picData);
			return bmp;
		}

		/// <summary>
		/// Scales the image by the zoom factor.
		/// </summary>
		/// <param name="srcImage">Image to zoom.</param>
		/// <param name="zoom">Zoom factor.</param>
		/// <returns>Zoomed image.</returns>
		public static Image ScaleBitmap(Image srcImage, float zoom)
		{
			return new Bitmap(srcImage,System.Convert.ToInt32(srcImage.Width*zoom),System.Convert.ToInt32(srcImage.Height*zoom));
		}

		/// <summary>
		/// Calculates a rotated rectangle for the given angle.
		/// </summary>
		/// <param name="r">Source rectangle.</param>
		/// <param name="angle">Angleto rotate the rectangle.</param>
		/// <returns></returns>
		public static Rectangle CalculateRotatedRect(Rectangle r, float angle)
		{

			Point[] calcPolyPoints = new Point[] {
				new Point(r.Left, r.Top),
				new Point(r.Right, r.Top),
				new Point(r.Left, r.Bottom),
				new Point(r.Right, r.Bottom)};

			Matrix rect_matrix = new Matrix();
			rect_matrix.RotateAt(angle, new Point(r.Left + r.Width / 2, r.Top + r.Height / 2), MatrixOrder.Append);
			rect_matrix.TransformPoints(calcPolyPoints);

			int minX = Math.Min(Math.Min(Math.Min(calcPolyPoints[0].X, calcPolyPoints[1].X), calcPolyPoints[2].X), calcPolyPoints[3].X);
			int maxY = Math.Max(Math.Max(Math.Max(calcPolyPoints[0].Y, calcPolyPoints[1].Y), calcPolyPoints[2].Y), calcPolyPoints[3].Y);
			int maxX = Math.Max(Math.Max(Math.Max(calcPolyPoints[0].X, calcPolyPoints[1].X), calcPolyPoints[2].X), calcPolyPoints[3].X);
			int minY = Math.Min(Math.Min(Math.Min(calcPolyPoints[0].Y, calcPolyPoints[1].Y), calcPolyPoints[2].Y), calcPolyPoints[3].Y);
			Rectangle newRect = new Rectangle(new Point(minX, minY), new Size(maxX - minX, maxY - minY));

			return newRect;
		}

		/// <summary>
		/// Calculates a rotated rectangle for the given angle.
		/// </summary>
		/// <param name="r">Source rectangle.</param>
		/// <param name="angle">Angleto rotate the rectangle.</param>
		/// <returns></returns>
		private static Rectangle calculateRotatedRect(Rectangle r, float angle)
		{
			Point[] calcPolyPoints = new Point[] {
				new Point(r.Left, r.Top),
				new Point(r.Width, r.Top),
				new Point(r.Left, r.Height),
				new Point(r.Width, r.Height)};

			System.Drawing.Drawing2D.Matrix rect_matrix = new System.Drawing.Drawing2D.Matrix();
			rect_matrix.RotateAt(angle, new Point(r.Width / 2, r.Height / 2), MatrixOrder.Append);
			rect_matrix.TransformPoints(calcPolyPoints);

			int minX = Math.Min(Math.Min(Math.Min(calcPolyPoints[0].X, calcPolyPoints[1].X), calcPolyPoints[2].X), calcPolyPoints[3].X);
			int maxY = Math.Max(Math.Max(Math.Max(calcPolyPoints[0].Y, calcPolyPoints[1].Y), calcPolyPoints[2].Y), calcPolyPoints[3].Y);
			int maxX = Math.Max(Math.Max(Math.Max(calcPolyPoints[0].X, calcPolyPoints[1].X), calcPolyPoints[2].X), calcPolyPoints[3].X);
			int minY = Math.Min(Math.Min(Math.Min(calcPolyPoints[0].Y, calcPolyPoints[1].Y), calcPolyPoints[2].Y), calcPolyPoints[3].Y);
			Rectangle newRect = new Rectangle(new Point(minX, maxY), new Size(maxX - minX, maxY - minY));

			return newRect;
		}

		/// <summary>
		/// Calculates a rotated rectangle for the given angle.
		/// </summary>
		/// <param name="r">Source rectangle.</param>
		/// <param name="angle">Angleto rotate the rectangle.</param>
		/// <returns></returns>
		private static RectangleF calculateRotatedRect(RectangleF r, float angle)
		{
			PointF[] calcPolyPoints = new PointF[] {
				new PointF(r.Left, r.Top),
				new PointF(r.Right, r.Top),
				new PointF(r.Left, r.Bottom),
				new PointF(r.Right, r.Bottom)};

			System.Drawing.Drawing2D.Matrix rect_matrix = new System.Drawing.Drawing2D.Matrix();
			rect_matrix.RotateAt(angle, new PointF(r.Left + r.Width / 2, r.Top + r.Height / 2), MatrixOrder.Append);
			rect_matrix.TransformPoints(calcPolyPoints);

			float minX = Math.Min(Math.Min(Math.Min(calcPolyPoints[0].X, calcPolyPoints[1].X), calcPolyPoints[2].X), calcPolyPoints[3].X);
			float maxY = Math.Max(Math.Max(Math.Max(calcPolyPoints[0].Y, calcPolyPoints[1].Y), calcPolyPoints[2].Y), calcPolyPoints[3].Y);
			float maxX = Math.Max(Math.Max(Math.Max(calcPolyPoints[0].X, calcPolyPoints[1].X), calcPolyPoints[2].X), calcPolyPoints[3].X);
			float minY = Math.Min(Math.Min(Math.Min(calcPolyPoints[0].Y, calcPolyPoints[1].Y), calcPolyPoints[2].Y), calcPolyPoints[3].Y);
			RectangleF newRect = new RectangleF(new PointF(minX, minY), new SizeF(maxX - minX, maxY - minY));

			return newRect;
		}
	}
}
