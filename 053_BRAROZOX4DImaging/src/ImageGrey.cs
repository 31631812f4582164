/*
 * Presents an 8-bit greyscale image for the shared ImageBase interface, backed by a native
 * CIImageGrey held in a NativeGreyHandle. Size and resolution are read from the native image,
 * pixel data moves in and out through CharBuffer, and TIFF writing and rotation are passed on to
 * helpers. A bitmap header is built on demand and cached in m_BMI. Assign and Reset discard it, so
 * it is rebuilt from the current size and resolution.
 */
namespace BRAROZO.X4D.Imaging
{
	using System;
	using System.Runtime.ExceptionServices;
	using System.Runtime.InteropServices;

	public partial class ImageGrey : ImageBase, IDisposable
	{
		public override ImageType ImageType
		{
			get
			{
				return ImageType.ImageGrey;
			}
		}

		public override int BitsPerPixel
		{
			get
			{
				return 8;
			}
		}

		public override int Width
		{
			get
			{
				unsafe
				{
					// A missing native image reports a width of 0, and likewise a height of 0,
					// which makes IsEmpty true.
					CIImageGrey* image = m_ImageGrey.GetNative();
					return image == null ? 0 : Module1.GetGreyWidth(image);
				}
			}
		}

		public override int Height
		{
			get
			{
				unsafe
				{
					CIImageGrey* image = m_ImageGrey.GetNative();
					return image == null ? 0 : Module1.GetGreyHeight(image);
				}
			}
		}

		public override double XResolution
		{
			get
			{
				return Module1.cGetImageXRES(this.m_ImageGrey);
			}

			set
			{
				Module1.cSetImageXRES(this.m_ImageGrey, value);
			}
		}

		public override double YResolution
		{
			get
			{
				return Module1.cGetImageYRES(this.m_ImageGrey);
			}

			set
			{
				Module1.cSetImageYRES(this.m_ImageGrey, value);
			}
		}

		public override void OverwriteImageResolution(double xResolution, double yResolution)
		{
			unsafe
			{
				// The doubles are narrowed to float before being stored, so any precision beyond
				// float is lost.
				Module1.cSetImageXRES(this.m_ImageGrey, (float)xResolution);
				Module1.cSetImageYRES(this.m_ImageGrey, (float)yResolution);
			}
		}

		public override IntPtr HImage
		{
			get
			{
				IntPtr result;
				unsafe
				{
					NativeGreyHandle greyHandle = this.m_ImageGrey;
					// Returns the raw native pointer as it stands, which is IntPtr.Zero when no
					// image is held.
					result = new IntPtr((void*)greyHandle.GetNative());
				}
				return result;
			}

			set
			{
				unsafe
				{
					// The setter adopts the given pointer through Assign.
					CIImageGrey* image = (CIImageGrey*)((void*)value);
					this.Assign(image);
				}
			}
		}

		public override void SetPixelArray(PixelArrayFormat format, byte[] pixelArray, int width, int height, double resolutionX, double resolutionY)
		{
			CharBuffer pixelBuffer = null;
			try
			{
				// The temporary buffer is disposed in finally, so it is released even if
				// SetPixelBuffer throws.
				pixelBuffer = new CharBuffer(pixelArray);
				this.SetPixelBuffer(format, pixelBuffer, width, height, resolutionX, resolutionY);
			}
			finally
			{
				if (pixelBuffer != null)
				{
					pixelBuffer.Dispose();
				}
			}
		}

		public override CharBuffer GetPixelBuffer(PixelArrayFormat format)
		{
			CharBuffer result;
			unsafe
			{
				result = PixelBufferIO.ImageToBuffer(this.m_ImageGrey.GetNative(), format);
			}
			return result;
		}

		public override void ReadFromFile(string filePath)
		{
			this.ReadFromFile(filePath, FileFormat.Any);
		}

		public override void WriteToTiffFile(string filePath)
		{
			this.WriteToTiffFile(filePath, (TiffParams)null);
		}

		public override ImageBase Copy()
		{
			return new ImageGrey(this);
		}

		public override ImageBase GetRotatedImage(double degreesCCW, ImageRotationParams @params)
		{
			return ImageRotation.Rotate(this, degreesCCW, @params);
		}

		private void __dtor()
		{
			this.Reset();
		}

		[HandleProcessCorruptedStateExceptions]
		protected override void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
		{
			if (disposing)
			{
				// Each later step sits in a finally, so the base class cleanup and the disposal of
				// the handle still run if an earlier step throws.
				try
				{
					this.__dtor();
				}
				finally
				{
					try
					{
						base.Dispose(disposing);
					}
					finally
					{
						this.m_ImageGrey.Dispose();
					}
				}
			}
			else
			{
				try
				{
					// The finalizer path releases the native image but does not dispose the handle
					// object.
					this.__finalize();
				}
				finally
				{
					base.Dispose(disposing);
				}
			}
		}

		private void __finalize()
		{
			this.Reset();
		}

		internal unsafe CIImageGrey* GetNative()
		{
			return this.m_ImageGrey.GetNative();
		}

		internal unsafe CIImageGrey* ObtainNative()
		{
			return this.m_ImageGrey.ObtainNative();
		}

		private unsafe bool HasNative
		{
			[return: MarshalAs(UnmanagedType.U1)]
			get
			{
				return this.m_ImageGrey.GetNative() != null;
			}
		}

		private NativeGreyHandle Wrapper
		{
			get
			{
				return this.m_ImageGrey;
			}
		}

		private unsafe void Assign(CIImageGrey* image)
		{
			// SetGreyPoint is called on the image with null before the pointer is stored. A null
			// image skips that call and just empties the handle.
			if (image != null)
			{
				Module1.SetGreyPoint(image, null);
			}
			// Drops the cached header first, since it describes the previous image's size and
			// resolution.
			this.ResetBitmapV4Info();
			this.m_ImageGrey.Reset(image);
			this.DebugCheckCoherence();
		}

		private unsafe BITMAPV4HEADER* ObtainMSBitmapV4Info()
		{
			if (this.m_BMI == null)
			{
				// Built once from the current Width, Height and resolutions. It stays unchanged
				// until ResetBitmapV4Info runs.
				this.m_BMI = new BitmapHeaderWrapper(BitmapHeaderWrapper.Mode.Greyscale, this.Width, this.Height, this.XResolution, this.YResolution);
			}
			return this.m_BMI.GetNative();
		}

		private void ResetBitmapV4Info()
		{
			IDisposable pBMI_temp = this.m_BMI;
			if (pBMI_temp != null)
			{
				pBMI_temp.Dispose();
			}
			this.m_BMI = null;
		}

		public override unsafe void Reset()
		{
			this.ResetBitmapV4Info();
			this.m_ImageGrey.Reset(null);
		}

		public override bool IsEmpty
		{
			[return: MarshalAs(UnmanagedType.U1)]
			get
			{
				return this.Width <= 0 || this.Height <= 0;
			}
		}

		private readonly NativeGreyHandle m_ImageGrey;

		private BitmapHeaderWrapper m_BMI;
	}
}
