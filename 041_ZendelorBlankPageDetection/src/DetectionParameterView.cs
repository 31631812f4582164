/*
 * Turns a DetectionParameter into an editable 8-bit view of the page. The constructor copies the
 * grey document into pinned byte arrays and builds a mask from either a differently sized
 * LastMaskBitmap or the stored MaskDataArray. It then renders each pixel through a lookup table
 * into the palette bitmap View. View indices 0–127 hold unmasked pixels and 128–255 hold masked
 * ones, so SetPalette can colour dark, masked and plain pixels apart, and the threshold can change
 * without touching pixel data. PixelRectangle, PixelLine and ClearMask edit the mask while keeping
 * the per-luminance histograms summed by CurrentPixelCount in step. Clear must dispose View before
 * the pinned arrays are released.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using System.Diagnostics;
using System.Drawing.Imaging;
using ObdaRia;

namespace Zendelor.BlankPageDetection
{
    using DraneLio = ObdaRia.DraneLio;
	[ComVisible(false)]
	public class DetectionParameterView : IDisposable
	{
		/// <summary>
		/// Largest per-axis size difference, in pixels, at which a differently sized mask is laid
		/// over the document as it is. Beyond it, the mask is rescaled to the document size.
		/// </summary>
		private const Int32 maxAllowDifferenceX = 10;
		private const Int32 maxAllowDifferenceY = 10;
		/// <summary>
		/// The handles keep the three arrays at fixed addresses. _gcViewData matters most, because
		/// View draws straight from _viewDataArray.
		/// </summary>
		GCHandle _gcDocumentData;
		GCHandle _gcViewData;
		GCHandle _gcMaskData;
		Bitmap _view;
		/// <summary>
		/// _viewDataArray holds palette indices, _documentDataArray the grey values, and
		/// _maskDataArray 1 for masked and 0 otherwise. All three use the document's stride layout
		/// of _length = _stride * _height bytes.
		/// </summary>
		byte[] _viewDataArray;
		byte[] _documentDataArray;
		byte[] _maskDataArray;
		Int32 _stride;
		Int32 _length;
		Int32 _height;
		Int32 _width;
		byte _luminanceThreshold;
		decimal _threshold;
		DetectionMethod _method;
		DetectionGeometry _detectionGeometry;

		private const string ModuleName = "DetectionParameterView";
		/// <summary>
		/// Writes a diagnostic line to System.Diagnostics.Trace, prefixed with ModuleName and the
		/// given function text.
		/// </summary>
		private void myDebug(string function, string message)
		{
			System.Diagnostics.Trace.WriteLine(ModuleName + function + " " + message);
		}


		/// <summary>
		/// rowIndexLUT[y] = _stride * y, which is the array offset of row y.
		/// </summary>
		Int32[] rowIndexLUT;

		/// <summary>
		/// unmaskedPixelHist counts pixels per grey value regardless of the mask, while
		/// maskedPixelHist counts only pixels whose mask is 0. The editing methods keep the latter
		/// in step with every mask change.
		/// </summary>
		int[] unmaskedPixelHist = new int[256];
		int[] maskedPixelHist = new int[256];
		/// <summary>
		/// Lookup tables from grey value to view index. unmaskedPixelLUT halves the value into
		/// 0–127 (200 gives round(99.9) = 100, and 201 gives round(100.4) = 100). maskedPixelLUT
		/// adds 0x80 to that, giving 128–255.
		/// </summary>
		byte[] unmaskedPixelLUT = new byte[256];
		byte[] maskedPixelLUT = new byte[256];

		public Bitmap View
		{
			get
			{
				return _view;
			}
		}
		public byte[] MaskDataArray
		{
			get
			{
				return _maskDataArray;
			}
		}
		public int Height
		{
			get
			{
				return _height;
			}
		}
		public int Width
		{
			get
			{
				return _width;
			}
		}
		public Size Size
		{
			get
			{
				return new Size(_width, _height);
			}
		}

		public byte LuminanceThreshold
		{
			get
			{
				return _luminanceThreshold;
			}
			// Values above 254, and calls made before a view exists, are ignored. Otherwise only
			// the palette is rebuilt, so pixels at or below the new threshold are recoloured
			// without rewriting view data, and CurrentPixelCount uses the new value.
			set
			{
				if (value > 254)
					return;
				else
				{
					if (_view == null)
						return;
					_luminanceThreshold = value;
					ColorPalette palette = _view.Palette;
					SetPalette(ref palette, _luminanceThreshold);
					// Palette returns a copy, so the edited copy has to be assigned back for the
					// change to take effect.
					_view.Palette = palette;
				}
			}
		}
		public decimal Threshold
		{
			get
			{
				return _threshold;
			}
			set
			{
				_threshold = value;
			}
		}
		public DetectionMethod Method
		{
			get
			{
				return _method;
			}
			set
			{
				_method = value;
			}
		}
		public DetectionGeometry detectionGeometry
		{
			get
			{
				return _detectionGeometry;
			}
			set
			{
				_detectionGeometry = value;
			}
		}
		/// <summary>
		/// Settings are copied first so they are set even when the parameter has no document. In
		/// that case the constructor returns with View and all arrays left null.
		/// </summary>
		public DetectionParameterView(DetectionParameter parameter)
		{
			long ticks1 = Environment.TickCount;
			
			_luminanceThreshold = parameter.LuminanceThreshold;
			_threshold = parameter.Threshold;
			_method = parameter.Method;
			_detectionGeometry = parameter.detectionGeometry;

            if (parameter.Document == null)
				return;
			
			// Bits are locked only to read stride and size. The copy loops below read one byte per
			// column, so the document must hold one byte per pixel.
			BitmapData bmpData = parameter.Document.LockBits(
				new Rectangle(0, 0, parameter.Document.Width, parameter.Document.Height),
				ImageLockMode.ReadOnly, parameter.Document.PixelFormat);
			this._stride = bmpData.Stride;
			this._height = bmpData.Height;
			this._width = bmpData.Width;

			_length = _stride * _height;
			
			parameter.Document.UnlockBits(bmpData);

			rowIndexLUT	= new int[_height];
			for (int i = 0; i<this._height; i++)
				rowIndexLUT[i] = this._stride * i;

			for (int i = 0; i < 256; i++)
			{
				unmaskedPixelLUT[i] = (byte)Math.Round(i*0.5-0.1);
				maskedPixelLUT[i] = (byte)(unmaskedPixelLUT[i] + 0x80);
			}

			byte[] msk_data = null;
			GCHandle gcMskData = new GCHandle();
			long ticks2 = Environment.TickCount;
			bool buildFromDocument = true;

			// A LastMaskBitmap is used only when its size differs from the document's. A
			// same-sized one is passed over, and the mask then comes from MaskDataArray further
			// down.
			if (parameter.LastMaskBitmap != null)
			{
				if ((parameter.LastMaskBitmap.Height != parameter.Document.Height)
					|| (parameter.Document.Width != parameter.LastMaskBitmap.Width))
				{
					int doc_w = parameter.Document.Width;
					int doc_h = parameter.Document.Height;
					int overlap_h = Math.Min(doc_h, parameter.LastMaskBitmap.Height);
					int overlap_w = Math.Min(doc_w, parameter.LastMaskBitmap.Width);
					int max_h = Math.Max(doc_h, parameter.LastMaskBitmap.Height);
					int max_w = Math.Max(doc_w, parameter.LastMaskBitmap.Width);

					Bitmap maskBmp = parameter.LastMaskBitmap;

					myDebug(ModuleName, "Document size: " + parameter.Document.Size.ToString());
					myDebug(ModuleName, "Bitmask size: " + maskBmp.Size.ToString());

					// The bitmap is replaced in the parameter by its 8-bit grey conversion and the
					// old one is disposed, so the parameter's reference changes.
					if (maskBmp.PixelFormat != PixelFormat.Format8bppIndexed)
					{
						myDebug(ModuleName, "Change bitmask format to 8 Bit gray bitmap");
						maskBmp = DraneLio.BitmapTo8BitGrayBitmap(parameter.LastMaskBitmap);
						parameter.LastMaskBitmap.Dispose();
						parameter.LastMaskBitmap = maskBmp;
					}

					bool disposeResizedBitmap = false;
					// Example: a 2480×3508 document with a 2475×3500 mask gives differences of 5
					// and 8, both within 10, so the mask is used as is over a 2475×3500 overlap. A
					// difference of 11 on either axis rescales the mask to the document size and
					// makes the overlap the whole page.
					if ((max_h - overlap_h > DetectionParameterView.maxAllowDifferenceY)
						|| (max_w - overlap_w > DetectionParameterView.maxAllowDifferenceX))
					{
						myDebug(ModuleName, "Resize needed");

						maskBmp = DraneLio.RescaleBitmap(parameter.LastMaskBitmap, doc_w, doc_h);
						overlap_h = doc_h;
						overlap_w = doc_w;
						disposeResizedBitmap = true;
					}
					// msk_data starts as all zeros, so document pixels outside the overlap stay
					// unmasked.
					msk_data = new byte[_length];

					gcMskData = GCHandle.Alloc(msk_data, GCHandleType.Pinned);
					unsafe
					{
						BitmapData marshalMskBmpData = maskBmp.LockBits(
							new Rectangle(0, 0, maskBmp.Width, maskBmp.Height),
							ImageLockMode.ReadOnly, maskBmp.PixelFormat);
						this._documentDataArray = new byte[this._length];
						_gcDocumentData = GCHandle.Alloc(this._documentDataArray, GCHandleType.Pinned);
						this._viewDataArray = new byte[this._length];
						_gcViewData = GCHandle.Alloc(this._viewDataArray, GCHandleType.Pinned);
						this._maskDataArray = new byte[this._length];
						_gcMaskData = GCHandle.Alloc(this._maskDataArray, GCHandleType.Pinned);
						// View is built on the pinned _viewDataArray itself, so later writes to
						// that array show in the bitmap without any copying.
						this._view = new Bitmap(
							this._width, this._height, this._stride, PixelFormat.Format8bppIndexed,
							Marshal.UnsafeAddrOfPinnedArrayElement(this._viewDataArray, 0));
							this._view.SetResolution(parameter.Document.VerticalResolution, parameter.Document.HorizontalResolution);

						BitmapData marshalDocBmpData = parameter.Document.LockBits(
							new Rectangle(0, 0, parameter.Document.Width, parameter.Document.Height),
							ImageLockMode.ReadOnly, parameter.Document.PixelFormat);

						// ignorePx counts document pixels outside the overlap. Those pixels get no
						// mask value and are left out of both histograms.
						long ignorePx = 0;
						byte* mskRow = (byte*)marshalMskBmpData.Scan0.ToPointer();
						byte* documentRow = (byte*)marshalDocBmpData.Scan0.ToPointer();
						byte* documentCol;
						byte* mskCol;
						int doc_stride;
						System.Drawing.Imaging.PixelFormat maskPixelFormat;

						maskPixelFormat = maskBmp.PixelFormat;
						// The document row is read through its own pointer while doc_stride
						// indexes the arrays. The mask row pointer advances only while y is inside
						// the overlap.
						for (int y = 0; y < this._height; y++)
						{
							mskCol = mskRow;
							doc_stride = this.rowIndexLUT[y];
							documentCol = documentRow;
							for (int x = 0; x < this._width; ++x)
							{
								this._documentDataArray[doc_stride] = *(documentCol++);
								byte luminance = this._documentDataArray[doc_stride];
								if ((y < overlap_h) && (x < overlap_w))
								{
									// A mask pixel counts as masked only when it is fully black,
									// meaning the 8-bit value or the largest of the three colour
									// bytes is 0. The alpha byte of 32-bit pixels is read only to
									// advance the pointer, and pixels in unlisted formats stay
									// unmasked.
									switch (maskPixelFormat)
									{
										case PixelFormat.Format8bppIndexed:
											msk_data[doc_stride] = (*(mskCol++) == 0) ? (byte)0x01 : (byte)0x00;
											break;
										case PixelFormat.Format24bppRgb:
											byte b, g, r;
											r = *(mskCol++);
											g = *(mskCol++);
											b = *(mskCol++);
											msk_data[doc_stride] = (Math.Max(b, Math.Max(r, g)) == 0) ? (byte)0x01 : (byte)0x00;
											break;
										case PixelFormat.Format32bppArgb:
											byte a;
											r = *(mskCol++);
											g = *(mskCol++);
											b = *(mskCol++);
											a = *(mskCol++);
											msk_data[doc_stride] = (Math.Max(b, Math.Max(r, g)) == 0) ? (byte)0x01 : (byte)0x00;
											break;
									}
								}
								else
								{
									ignorePx++;
								}

								// Unmasked pixels get a 0–127 view index and are counted in
								// maskedPixelHist. Masked ones get 128–255 and set _maskDataArray.
								// In both cases unmaskedPixelHist counts the pixel when it lies in
								// the overlap.
								if (msk_data[doc_stride] == 0)
								{
									this._viewDataArray[doc_stride] = unmaskedPixelLUT[this._documentDataArray[doc_stride]];
									if ((y < overlap_h) && (x < overlap_w))
										maskedPixelHist[luminance]++;
								}
								else
								{
									this._maskDataArray[doc_stride] = 1;
									this._viewDataArray[doc_stride] = maskedPixelLUT[this._documentDataArray[doc_stride]];
								}
								if ((y < overlap_h) && (x < overlap_w))
									unmaskedPixelHist[luminance]++;

								++doc_stride;
							}

							documentRow += this._stride;
							if (y < overlap_h)
								mskRow += marshalMskBmpData.Stride;
						}
						Trace.WriteLine("ignorePx = " + ignorePx.ToString());

						parameter.Document.UnlockBits(marshalDocBmpData);
						maskBmp.UnlockBits(marshalMskBmpData);
						if (disposeResizedBitmap)
							maskBmp.Dispose();
						// Clearing the flag skips the build from MaskDataArray below.
						buildFromDocument = false;
					}
				}
			}
			Trace.WriteLine("XTime: Create nask bitmap " + (Environment.TickCount - ticks2));

			if (buildFromDocument)
			{
				// On this path msk_data is always null, so the mask comes from the parameter's
				// MaskDataArray. That array must use the same stride layout and length as the
				// document.
				if (msk_data == null)
					msk_data = parameter.MaskDataArray;

				unsafe
				{
					this._documentDataArray = new byte[this._length];
					_gcDocumentData = GCHandle.Alloc(this._documentDataArray, GCHandleType.Pinned);
					this._maskDataArray = new byte[this._length];
					this._viewDataArray = new byte[this._length];
					_gcViewData = GCHandle.Alloc(this._viewDataArray, GCHandleType.Pinned);
					_gcMaskData = GCHandle.Alloc(this._maskDataArray, GCHandleType.Pinned);
					this._view = new Bitmap(
						this._width, this._height, this._stride, PixelFormat.Format8bppIndexed,
						Marshal.UnsafeAddrOfPinnedArrayElement(this._viewDataArray, 0));
					this._view.SetResolution(parameter.Document.VerticalResolution, parameter.Document.HorizontalResolution);

					BitmapData marshalDocBmpData = parameter.Document.LockBits(
						new Rectangle(0, 0, parameter.Document.Width, parameter.Document.Height),
						ImageLockMode.ReadOnly, parameter.Document.PixelFormat);
					byte* docRow = (byte*)marshalDocBmpData.Scan0.ToPointer();
					byte* docCol;

					// With a stored mask, any non-zero byte marks a pixel as masked. Without one,
					// every pixel is unmasked and both histograms end up equal.
					if (msk_data != null)
					{
						for (int y = 0; y < this._height; y++)
						{
							int thisIndex = this._stride * y;
							docCol = docRow;
							for (int x = 0; x < this._width; ++x)
							{
								this._documentDataArray[thisIndex] = *(docCol++);
								if (msk_data[thisIndex] == 0)
								{
									this._viewDataArray[thisIndex] = unmaskedPixelLUT[this._documentDataArray[thisIndex]];
									maskedPixelHist[this._documentDataArray[thisIndex]]++;
								}
								else
								{
									this._maskDataArray[thisIndex] = 1;
									this._viewDataArray[thisIndex] = maskedPixelLUT[this._documentDataArray[thisIndex]];
								}
								unmaskedPixelHist[this._documentDataArray[thisIndex]]++;
								thisIndex++;
							}
							docRow += this._stride;
						}
					}
					else
					{
						for (int y = 0; y < this._height; y++)
						{
							int thisIndex = this._stride * y;
							docCol = docRow;
							for (int x = 0; x < this._width; ++x)
							{
								this._documentDataArray[thisIndex] = *(docCol++);
								this._viewDataArray[thisIndex] = unmaskedPixelLUT[this._documentDataArray[thisIndex]];
								byte luminance = this._documentDataArray[thisIndex];
								maskedPixelHist[luminance]++;
								unmaskedPixelHist[luminance]++;
								++thisIndex;
							}
							docRow += this._stride;
						}
					}

					parameter.Document.UnlockBits(marshalDocBmpData);
				}
			}
			// The palette is applied last, after either build path has created View.
			ColorPalette p = _view.Palette;
			SetPalette(ref p, _luminanceThreshold);
			_view.Palette = p;
			// The pin on msk_data is released once the mask has been copied into _maskDataArray.
			if (gcMskData.IsAllocated)
				gcMskData.Free();
			Trace.WriteLine("XTime: Create DetectionParameterView " + (Environment.TickCount - ticks1));
		}

		private bool _disposed = false;

		public void Dispose()
		{
			Dispose(true);
			// Prevent finalization of disposed object
			System.GC.SuppressFinalize(this);
		}

		/// <summary>
		/// The disposing flag is not consulted. The first call runs Clear and later calls do
		/// nothing.
		/// </summary>
		private void Dispose(bool disposing)
		{
			if (!_disposed)
			{
				Clear();
				_disposed = true;
			}
		}

		/// <summary>
		/// Exports the mask as an 8-bit bitmap with 0 for masked and 255 for unmasked pixels, the
		/// same black-means-masked rule the constructor reads. The bytes are built in a temporary
		/// pinned array wrapped by maskBitmap, whose palette is reused. They are then copied row by
		/// row, _width bytes each, into a separate bitmap, so the result no longer depends on that
		/// array, which is freed before returning.
		/// </summary>
		public Bitmap CreateMaskBitmask8bpp()
		{
			byte[] viewData = new byte[this._length];
			GCHandle gcViewData = GCHandle.Alloc(viewData, GCHandleType.Pinned);
			Bitmap maskBitmap = new Bitmap(this._width, this._height, this._stride, PixelFormat.Format8bppIndexed,
				Marshal.UnsafeAddrOfPinnedArrayElement(viewData, 0));
			maskBitmap.SetResolution(this._view.VerticalResolution, this._view.HorizontalResolution);
			for (int y = 0; y < this._height; y++)
			{
				int thisIndex = this.rowIndexLUT[y];
				for (int x = 0; x < this._width; ++x)
				{
					if (this._maskDataArray[thisIndex] == 1)
						viewData[thisIndex] = 0;
					else
						viewData[thisIndex] = 255;
					thisIndex++;
				}
			}
			Bitmap resultBitmap = new Bitmap(this._width, this._height, PixelFormat.Format8bppIndexed);
			resultBitmap.SetResolution(this._view.VerticalResolution, this._view.HorizontalResolution);
			resultBitmap.Palette = maskBitmap.Palette;
			BitmapData resultData = resultBitmap.LockBits(new Rectangle(0, 0, this._width, this._height),
				ImageLockMode.WriteOnly, resultBitmap.PixelFormat);
			for (int y = 0; y < this._height; y++)
				Marshal.Copy(viewData, this.rowIndexLUT[y],
					new IntPtr(resultData.Scan0.ToInt64() + (long)y * resultData.Stride), this._width);
			resultBitmap.UnlockBits(resultData);
			maskBitmap.Dispose();
			gcViewData.Free();
			return resultBitmap;
		}
		/// <summary>
		/// Exports the mask at one bit per pixel. For each unmasked pixel, the bit for column x is
		/// set in byte x &gt;&gt; 3 with 0x80 &gt;&gt; (x &amp; 7), most significant bit first; for
		/// example, x = 10 sets 0x20 in byte 1. Masked pixels get no bit set here.
		/// </summary>
		public unsafe Bitmap CreateMaskBitmask1bpp()
		{
			Bitmap maskBitmap = new Bitmap(this._width, this._height, PixelFormat.Format1bppIndexed);
			maskBitmap.SetResolution(this._view.HorizontalResolution, this._view.VerticalResolution);
			BitmapData bmpData = maskBitmap.LockBits(new Rectangle(0, 0, maskBitmap.Width, maskBitmap.Height),
				ImageLockMode.WriteOnly, maskBitmap.PixelFormat);
			byte* ptr = (byte*)bmpData.Scan0.ToPointer();
			GCHandle gcViewData = GCHandle.Alloc(bmpData, GCHandleType.Pinned);
			int stride = bmpData.Stride;
			for (int y = 0; y < this._height; y++)
			{
				int thisIndex = this.rowIndexLUT[y];
				for (int x = 0; x < this._width; ++x)
				{
					if (this._maskDataArray[thisIndex] != 1)
					{
						byte* p = ptr + (x >> 3);
						*p |= (Byte)(0x80 >> (x & 0x7));
					}
					thisIndex++;
				}
				ptr += stride;
			}
			gcViewData.Free();
			maskBitmap.UnlockBits(bmpData);
			return maskBitmap;
		}
		/// <summary>
		/// Returns the stored grey value of the document at the point, not the view index.
		/// Coordinates outside the image give 0.
		/// </summary>
		public byte ViewGetPixel(Point x)
		{
			if ((x.X < 0) || (x.X >= this._width))
				return 0;
			if ((x.Y < 0) || (x.Y >= this._height))
				return 0;
			return this._documentDataArray[this.rowIndexLUT[x.Y] + x.X];
		}
		/// <summary>
		/// Counts pixels with grey values from 0 up to and including the luminance threshold.
		/// IgnoreMaskedPixel counts only unmasked pixels, and any other method counts every
		/// histogrammed pixel. With the default threshold of 128, this sums 129 histogram bins.
		/// </summary>
		public Int32 CurrentPixelCount(DetectionMethod method)
		{
			if (method == DetectionMethod.IgnoreMaskedPixel)
			{
				int count = 0;
				for (int luminance = 0; luminance <= _luminanceThreshold; luminance++)
				{
					count += maskedPixelHist[luminance];
				}
				return count;
			}
			else
			{
				int count = 0;
				for (int luminance = 0; luminance <= _luminanceThreshold; luminance++)
				{
					count += unmaskedPixelHist[luminance];
				}
				return count;
			}
		}
		/// <summary>
		/// View is disposed before the handles are freed because it reads from the pinned
		/// _viewDataArray. All arrays, histograms and tables are then set to null, so the editing
		/// and export methods can no longer be used on this instance.
		/// </summary>
		public void Clear()
		{
			if (_view != null)
			{
				_view.Dispose();
				_view = null;
			}
			if (_gcDocumentData.IsAllocated)
				_gcDocumentData.Free();
			if (_gcMaskData.IsAllocated)
				_gcMaskData.Free();
			if (_gcViewData.IsAllocated)
				_gcViewData.Free();
			this._viewDataArray = null;
			this._documentDataArray = null;
			this._maskDataArray = null;
			this.unmaskedPixelHist = null;
			this.maskedPixelHist = null;
			this.rowIndexLUT = null;
			this.unmaskedPixelLUT = null;
			this.maskedPixelLUT = null;
		}

		/// <summary>
		/// Unmasks every pixel. Since no pixel is masked any more, it then copies the full
		/// histogram into maskedPixelHist.
		/// </summary>
		public void ClearMask()
		{
			for (int y = 0; y < this._height; y++)
			{
				int thisIndex = this.rowIndexLUT[y];
				for (int x = 0; x < this._width; ++x)
				{
					this._viewDataArray[thisIndex] = unmaskedPixelLUT[this._documentDataArray[thisIndex]];
					this._maskDataArray[thisIndex] = 0;
					thisIndex++;
				}
			}
			for (int luminance = 0; luminance < 256; luminance++)
			{
				this.maskedPixelHist[luminance] = this.unmaskedPixelHist[luminance];
			}
		}

		/// <summary>
		/// Masks or unmasks a 2w by 2w square starting at (X - w, Y - w), clipped to the image;
		/// point (1, 1) with w = 3 gives a 4×4 block covering x and y 0 to 3. A view index below
		/// 128 means the pixel was unmasked, so maskedPixelHist changes only for pixels that
		/// actually switch state.
		/// </summary>
		public void PixelRectangle(Point x, int w, bool maskPixel)
		{
			Rectangle roi = new Rectangle(x.X - w, x.Y - w, 2 * w, 2 * w);
			Rectangle bounding = new Rectangle(0, 0, this._width, this._height);
			Rectangle r = Rectangle.Intersect(roi, bounding);
			if (maskPixel)
			{
				for (int dy = r.Top; dy < r.Bottom; ++dy)
				{
					int docIndex = this.rowIndexLUT[dy] + r.Left;
					for (int dx = r.Left; dx < r.Right; ++dx)
					{
						if (this._viewDataArray[docIndex] < 128)
							maskedPixelHist[this._documentDataArray[docIndex]]--;
						this._viewDataArray[docIndex] = this.maskedPixelLUT[this._documentDataArray[docIndex]];
						this._maskDataArray[docIndex] = 1;
						docIndex++;
					}
				}
			}
			else
			{
				for (int dy = r.Top; dy < r.Bottom; ++dy)
				{
					int docIndex = this.rowIndexLUT[dy] + r.Left;
					for (int dx = r.Left; dx < r.Right; ++dx)
					{
						if (this._viewDataArray[docIndex] > 127)
							maskedPixelHist[this._documentDataArray[docIndex]]++;
						this._viewDataArray[docIndex] = this.unmaskedPixelLUT[this._documentDataArray[docIndex]];
						this._maskDataArray[docIndex] = 0;
						docIndex++;
					}
				}
			}
		}
		/// <summary>
		/// Paints a stroke from start to end with a Bresenham-style walk. halfRunLine accumulates
		/// the minor-axis error, and each step moves either along the major axis or diagonally,
		/// painting only the strip the square brush newly covers.
		/// </summary>
		public void PixelLine(Point start, Point end, int w, bool maskPixel)
		{
			// The endpoints are clamped: start ends up between w + 1 and _width - w (or _height -
			// w), and end between w and _width - w (or _height - w).
			start.X = Math.Max(1, start.X - w); start.Y = Math.Max(1, start.Y - w);
			start.X = Math.Min(start.X + w, this._width - w); start.Y = Math.Min(start.Y + w, this._height - w);
			end.X = Math.Max(0, end.X - w); end.Y = Math.Max(0, end.Y - w);
			end.X = Math.Min(end.X + w, this._width - w); end.Y = Math.Min(end.Y + w, this._height - w);
			int dx = end.X - start.X;
			int dy = end.Y - start.Y;
			int incDirectXSign = Math.Sign(dx);
			int incDirectYSign = Math.Sign(dy);
			if (dx < 0) 
				dx = -dx;
			if (dy < 0) 
				dy = -dy;

			int incDirectX;
			int incDirectY;
			int incCrossX;
			int incCrossY;
			int riseLine;
			int runLine;
			if (dx > dy)
			{
				incDirectX = incDirectXSign;
				incDirectY = 0;
				incCrossX = incDirectXSign;
				incCrossY = incDirectYSign;
				riseLine = dy;
				runLine = dx;
			}
			else
			{
				incDirectX = 0;
				incDirectY = incDirectYSign;
				incCrossX = incDirectXSign;
				incCrossY = incDirectYSign;
				riseLine = dx;
				runLine = dy;
			}
			int x = start.X;
			int y = start.Y;
			// Example: start (10, 10) and end (16, 12) give runLine 6 and riseLine 2. halfRunLine
			// starts at 3 and goes 1, -1→5, 3, 1, -1→5, 3, so steps 2 and 5 are diagonal and the
			// walk ends at (16, 12). Equal endpoints give runLine 0 and paint nothing.
			int halfRunLine = runLine / 2;
			{
				if (maskPixel)
				{
					for (int i = 0; i < runLine; i++)
					{
						halfRunLine -= riseLine;
						if (halfRunLine < 0)
						{
							halfRunLine += runLine;
							MaskPixelRectangleDelta(x, y, w, incCrossX, incCrossY);
							x += incCrossX; y += incCrossY;
						}
						else
						{
							MaskPixelRectangleDelta(x, y, w, incDirectX, incDirectY);
							x += incDirectX; y += incDirectY;
						}
					}
				}
				else //UnmaskedPixel
				{
					for (int i = 0; i < runLine; i++)
					{
						halfRunLine -= riseLine;
						if (halfRunLine < 0)
						{
							halfRunLine += runLine;
							UnmaskPixelRectangleDelta(x, y, w, incCrossX, incCrossY);
							x += incCrossX; y += incCrossY;
						}
						else
						{
							UnmaskPixelRectangleDelta(x, y, w, incDirectX, incDirectY);
							x += incDirectX; y += incDirectY;
						}
					}
				}
			}
		}
		/// <summary>
		/// Paints the strip a brush of 2w + 1 pixels newly covers when its centre moves by (dx,
		/// dy): a column at the leading edge for x motion and a row for y motion, so a diagonal
		/// step paints both. For example, x = 10, w = 2, dx = 1 paints column 12. Only negative
		/// coordinates are clamped, and maskedPixelHist drops only for pixels that were unmasked.
		/// </summary>
		void MaskPixelRectangleDelta(int x, int y, int w, int dx, int dy)
		{
			int px, py, indexByte;
			if (dx != 0)
			{
				if (dx > 0)
					px = (x + w) + dx - 1;
				else
					px = (x - w) + dx;
				py = (y - w) + dy - 1;
				if (px < 0)
					px = 0;
				if (py < 0)
					py = 0;

				indexByte = this.rowIndexLUT[py] + px;

				for (int i = 0; i < (2 * w + 1); i++)
				{
					if (this._viewDataArray[indexByte] < 128)
						maskedPixelHist[this._documentDataArray[indexByte]] -= 1;

					this._viewDataArray[indexByte] = maskedPixelLUT[this._documentDataArray[indexByte]];
					this._maskDataArray[indexByte] = 1;
					indexByte += this._stride;
				}
			}
			if (dy != 0)
			{
				px = (x - w) + dx - 1;
				if (dy > 0)
					py = (y + w) + dy - 1;
				else
					py = (y - w) + dy;
				if (px < 0)
					px = 0;
				if (py < 0)
					py = 0;

				indexByte = this.rowIndexLUT[py] + px;

				for (int i = 0; i < (2 * w + 1); i++)
				{
					if (this._viewDataArray[indexByte] < 128)
						maskedPixelHist[this._documentDataArray[indexByte]] -= 1;

					this._viewDataArray[indexByte] = maskedPixelLUT[this._documentDataArray[indexByte]];
					this._maskDataArray[indexByte] = 1;
					indexByte++;
				}
			}
		}
		/// <summary>
		/// Mirror of MaskPixelRectangleDelta that unmasks the strip. maskedPixelHist rises only for
		/// pixels whose view index was 128 or more, that is, pixels that were masked.
		/// </summary>
		void UnmaskPixelRectangleDelta(int x, int y, int w, int dx, int dy)
		{
			int px, py, indexByte;
			if (dx != 0)
			{
				if (dx > 0)
					px = (x + w) + dx - 1;
				else
					px = (x - w) + dx;
				py = (y - w) + dy - 1;
				if (px < 0)
					px = 0;
				if (py < 0)
					py = 0;

				indexByte = this.rowIndexLUT[py] + px;

				for (int i = 0; i < (2 * w + 1); i++)
				{
					if (this._viewDataArray[indexByte] > 127)
						maskedPixelHist[this._documentDataArray[indexByte]] += 1;
					this._viewDataArray[indexByte] = unmaskedPixelLUT[this._documentDataArray[indexByte]];
					this._maskDataArray[indexByte] = 0;
					indexByte += this._stride;
				}
			}
			if (dy != 0)
			{
				px = (x - w) + dx - 1;
				if (dy > 0)
					py = (y + w) + dy - 1;
				else
					py = (y - w) + dy;
				if (px < 0)
					px = 0;
				if (py < 0)
					py = 0;

				indexByte = this.rowIndexLUT[py] + px;

				for (int i = 0; i < (2 * w + 1); i++)
				{
					if (this._viewDataArray[indexByte] > 127)
						maskedPixelHist[this._documentDataArray[indexByte]] += 1;
					this._viewDataArray[indexByte] = unmaskedPixelLUT[this._documentDataArray[indexByte]];
					this._maskDataArray[indexByte] = 0;
					indexByte++;
				}
			}
		}
		/// <summary>
		/// Grey value l maps to palette entry Math.Round(l * 0.5) for unmasked pixels and to that
		/// entry + 128 for masked ones. Values up to _luminanceThreshold get red, or dark blue when
		/// masked. Brighter values get their own grey, or a blue tint when masked. The loops read
		/// the field _luminanceThreshold, and the argument only stops the call when it is above
		/// 254.
		/// </summary>
		private void SetPalette(ref ColorPalette palette, int threshold)
		{
			if (threshold > 254)
				return;

			for (int luminance = 0; luminance <= this._luminanceThreshold; luminance++)
			{
				int l_05 = (int)Math.Round(luminance * 0.5);
				palette.Entries[l_05] = Color.FromArgb(255, 0, 0);
				palette.Entries[l_05 + 128] = Color.FromArgb(32, 32, 150);
			}
			for (int luminance = this._luminanceThreshold + 1; luminance < 255; luminance++)
			{
				int l_05 = (int)Math.Round(luminance*0.5);
				palette.Entries[l_05] = Color.FromArgb(luminance, luminance, luminance);
				palette.Entries[l_05+128] = Color.FromArgb((int)Math.Round(luminance*0.5), (int)Math.Round(luminance*0.5), 200);
			}
		}
	}
}
