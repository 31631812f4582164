using System;
using System.Linq;

namespace PdfSharp
{
	/// <summary>
	/// Class to work with TIFF images.
	/// </summary>
	public partial class TiffClass : IDisposable
	{
		#region Enums
		// Storage include compression, tiling, strip size, and other parameters that tell how to interpret a file's data. TIFF's flexibility in these areas is both a blessing and a curse. A mandatory set of storage characteristics for TIFF 6.0 has yet to be defined. Today TIFF functionality is often constrained by the reader or writer software (e.g., fax, document imaging, desktop publishing, GIS, etc.). This compatibility guide defines TIFF storage options for black and white, grayscale, palette color, RGB, YCbCr, and CMYK raster image data. It is intended to simplify TIFF so that basic TIFF readers and writers are easier to implement, are more interoperable, and can easily be expanded to support additional features.
		// http://partners.adobe.com/public/developer/en/tiff/TIFF6.pdf
		// see libtiff.h
		internal enum TifTag : uint
		{
			// Tags irregularly used
			SUBFILETYPE = 254U,			// subfile data descriptor
			IMAGEWIDTH = 256U,			// image width in pixels
			IMAGELENGTH = 257U,			// image height in pixels
			BITSPERSAMPLE = 258U,		// bits per channel (sample)
			COMPRESSION = 259U,			// data compression technique
			PHOTOMETRIC = 262U,			// photometric interpretation
			FILLORDER = 266U,			// fill order
			DOCUMENTNAME = 269U,		// name of doc. image is from
			SAMPLESPERPIXEL = 277U,		// samples per pixel
			ROWSPERSTRIP = 278U,		// rows per strip of data
			PLANARCONFIG = 284U,		// storage organization
			XRESOLUTION = 282U,			// x resolution in pixels/unit
			YRESOLUTION = 283U,			// y resolution in pixels/unit
			RESOLUTIONUNIT = 296U,		// units of resolutions
			ORIENTATION = 274U,			// picture orientation
			SOFTWARE = 305U,			// name & release
			PREDICTOR = 317U,			// predictor (image differencing) to use with image
			COLORMAP = 320U,			// RGB map for pallette image
			YCBCRSUBSAMPLING = 530U,	// YCbCr subsampling factors
			JPEGQUALITY = 65537U,		// Pseudo-tag used internally
			JPEGCOLORMODE = 65538U,		// Pseudo-tag used internally
			JPEGTABLESMODE = 65539U,	// Pseudo-tag used internally
		}

		//  TIFFCompression short
		// Compression types from libtiff
		// TIFFSetField(xxx, TIFFTAG_COMPRESSION, TIFFCompression)
		internal enum TiffCompression : ushort
		{
			NONE = 1,					// dump mode
			CCITTRLE = 2, 				// CCITT modified Huffman RLE
			CCITTFAX3 = 3,				// CCITT Group 3 fax encoding
			CCITTFAX4 = 4, 				// CCITT Group 4 fax encoding
			LZW = 5, 					// Lempel-Ziv  & Welch
			OJPEG = 6,					// 6.0 JPEG
			JPEG = 7,					// JPEG DCT compression (obsolete)  
			NEXT = 32766, 				// NeXT 2-bit RLE;  storage scheme
			CCITTRLEW = 32771, 			// #1 w/ word alignment
			PACKBITS = 32773, 			// Macintosh RLE; storage scheme
			THUNDERSCAN = 32809, 		// ThunderScan RLE; storage scheme
			IT8CTPAD = 32895, 			// IT8 CT w/padding  
			IT8LW = 32896, 				// IT8 Linework RLE  
			IT8MP = 32897,				// IT8 Monochrome picture  
			IT8BL = 32898,				// IT8 Binary line art  
			PIXARFILM = 32908,			// Pixar companded 10bit LZW  
			PIXARLOG = 32909,			// Pixar companded 11bit ZIP  
			DEFLATE = 32946,			// Deflate compression  
			ADOBE_DEFLATE = 8,			// Adobe deflate compression  
			DCS = 32947,				// Kodak DCS encoding  
			JBIG = 34661,				// ISO JBIG
			SGILOG = 34676,				// SGI Log Luminance RLE
			SGILOG24 = 34677,
			JP2000 = 34712				// Leadtools JPEG2000  
		}

		// TIFFResunit short
		// TIFFTAG_RESOLUTIONUNIT 296 resolution units
		internal enum TiffResunit : ushort
		{
			NONE = 1,
			INCH = 2,
			CENTIMETER = 3
		}

		// TIFFPlanarconfig short
		// TIFFTAG_PLANARCONFIG = 284 storage organization
		internal enum TifPlanarconfig : ushort
		{
			CONTIG = 1,			// single image plane
			SEPARATE = 2		// separate planes of data
		}

		// TIFFFillorder short
		// TIFFTAG_FILLORDER 266  data order within a byte
		internal enum TifFillorder : ushort
		{
			MSB2LSB = 1,
			LSB2MSB = 2
		}

		// TIFFPhotometric short
		// TIFFTAG_PHOTOMETRIC 262  photometric interpretation
		internal enum TifPhotometric : ushort
		{
			MINISWHITE = 0,			// min value is white
			MINISBLACK = 1,			// min value is black
			RGB = 2,				// RGB color model
			PALETTE = 3,			// color map indexed
			MASK = 4,				// holdout mask
			SEPARATED = 5,			// color separations
			YCBCR = 6,				// CCIR 601
			CIELAB = 8,				// 1976 CIE L*a*b*
			ICCLAB = 9,				// ICC L*a*b*
			ITULAB = 10,			// ITU L*a*b*
			LOGL = 32844,			// CIE Log2(L)
			LOGLUV = 32845			// CIE Log2(L) (u',v')
		}
		// TIFFOrientation short
		// TIFFTAG_ORIENTATION 274 image orientation
		internal enum TifOrientation : ushort
		{
			TOPLEFT = 1,
			TOPRIGHT = 2,
			BOTRIGHT = 3,
			BOTLEFT = 4,
			LEFTTOP = 5,
			RIGHTTOP = 6,
			RIGHTBOT = 7,
			LEFTBOT = 8
		}
		#endregion

		public enum CompressionType
		{
			DEFAULT = 0,
			G3 = 1,
			G4 = 2,
			LZW = 3,
			ZIP = 4,
			JPEG = 5,
			NONE = 6,
			JBIG = 7,
			// spellings of the writers in 039 and 013
			cDEFAULT = DEFAULT, cG3 = G3, cG4 = G4, cLZW = LZW, cZIP = ZIP, cJPEG = JPEG, cNONE = NONE,
			Default = DEFAULT, Zip = ZIP, Jpeg = JPEG, None = NONE
		}
		internal enum JPEGCOLORMODE
		{
			RAW = 0,
			RGB = 1
		}

		#region Private Fields
		IntPtr outtiff;					// Output TIFF pointer
		string m_error;				// Error Message String
		ImageLib.ImageLib imglib;
		ushort compression;
		int jpegcolormode;
		int m_quality;
		int m_j2000quality;
		CompressionType m_compression;
		ushort predictor;
		uint rowsperstrip;
		bool disposed = false;
		#endregion



		#region IDisposable
		public void Dispose()
		{
			Dispose(true);
			GC.SuppressFinalize(this);
		}


		private void Dispose(bool disposing)
		{
			// The flag makes repeated Dispose calls do nothing. Disposing only closes the open
			// output file through flush.
			if (!disposed)
			{
				flush();
				disposed = true;
			}
		}
		#endregion

		#region Properties

		/// <summary>
		/// Quality of a JPEG Compression.
		/// </summary>
		public int JPEGQuality
		{
			get { return m_quality; }
			set
			{
				// Accepts 0 to 100 inclusive; anything else throws and keeps the old value.
				if ((value < 0) || (value > 100))
					throw new System.ApplicationException(string.Format("Value must be between 0 and 100. '{0:D}'", value));
				m_quality = value;
			}
		}
		/// <summary>
		/// Quality of a JPEG Compression.
		/// </summary>
		public int JPEG2000Quality
		{
			get { return m_j2000quality; }
			set
			{
				// Only negative values are refused; there is no upper bound.
				if ((value < 0))
					throw new System.ApplicationException(string.Format("Value must be greater than 0. '{0:D}'", value));
				m_j2000quality = value;
			}
		}

		public uint RowsPerStrip
		{
			get { return (rowsperstrip); }
			set { rowsperstrip = value; }
		}

		/// <summary>
		/// Compression type.
		/// </summary>
		public CompressionType Compression
		{
			get { return (m_compression); }
			set
			{
				m_compression = value;
				// 0xFFFF is not a TIFF compression code. It marks DEFAULT and also remains for any
				// value not listed below.
				compression = 0xFFFF;
				switch (m_compression)
				{
					case CompressionType.DEFAULT:
						compression = 0xFFFF;
						break;
					case CompressionType.G3:
						compression = (ushort)TiffCompression.CCITTFAX3;
						break;
					case CompressionType.G4:
						compression = (ushort)TiffCompression.CCITTFAX4;
						break;
					case CompressionType.JBIG:
						compression = (ushort)TiffCompression.JBIG;
						break;
					case CompressionType.LZW:
						compression = (ushort)TiffCompression.LZW;
						break;
					case CompressionType.ZIP:
						compression = (ushort)TiffCompression.DEFLATE;
						break;
					case CompressionType.JPEG:
						compression = (ushort)TiffCompression.JPEG;
						break;
					case CompressionType.NONE:
						compression = (ushort)TiffCompression.NONE;
						break;
				}
			}
		}

		public string ErrorMessage
		{
			get
			{
				// Never returns null.
				if (string.IsNullOrEmpty(m_error))
					return (string.Empty);
				return (m_error);
			}
		}
		#endregion

		#region Constructors

		/// <summary>
		/// Default constructor
		/// </summary>
		public TiffClass()
		{
			imglib = new ImageLib.ImageLib();
			RowsPerStrip = 8;
			m_quality = 75;
			m_j2000quality = 128;
			outtiff = IntPtr.Zero;
			m_error = string.Empty;
			compression = 0xFFFF;
			m_compression = CompressionType.DEFAULT;
			jpegcolormode = (int)JPEGCOLORMODE.RGB;
			predictor = 0;
			// imglibTIFFError turns each reported library error into an ApplicationException, so
			// callers may get an exception instead of a false result.
			imglib.TiffErrorEvent += new ImageLib.TiffEventHandler(imglibTIFFError);
		}

		#endregion

		#region private functions

		/// <summary>
		/// flush a TIFF Strip
		/// </summary>
		public void flush()
		{
			try
			{
				if (outtiff != IntPtr.Zero)
				{
					// Resetting the handle lets flush run again, and lets Open and Save reopen,
					// without closing twice.
					imglib.TiffClose(outtiff);
					outtiff = IntPtr.Zero;
				}
			}
			catch
			{
				throw;
			}
		}

		public bool isOpen()
		{
			return (outtiff != IntPtr.Zero);
		}

		public bool Open(string TiffFileName, bool append)
		{
			try
			{
				m_error = string.Empty;
				if (outtiff != IntPtr.Zero)
					this.flush();
				// "a" adds new pages after the existing ones; "w" starts a new file and replaces
				// an existing one.
				if (append)
					outtiff = imglib.TiffOpen(TiffFileName, "a");
				else
					outtiff = imglib.TiffOpen(TiffFileName, "w");
				if (outtiff == IntPtr.Zero)
				{
					imglib.TiffError("OPEN", string.Format("Unable to open {0}", TiffFileName));
					return (false);
				}
				return (true);
			}
			catch
			{
				throw;
			}
		}

		/// <summary>
		/// Encodes the bitmap as JPEG into the stream. Quality is passed on as given; the
		/// JPEGQuality property is not used here.
		/// </summary>
		public bool Save(System.Drawing.Bitmap bitmap, System.IO.Stream stream, int Quality)
		{
			if (imglib.jpeg_SaveToMem(bitmap, stream, Quality) == true)
				return (true);

			return (false);
		}
		/// <summary>
		/// Save the current image to a given TIFF file.  If the file exists it will be overwritten.
		/// </summary>
		/// <param name="TiffFileName">Full Path Name to create TIFF file in.</param>
		/// <param name="append">if true the image will be added to the end of the file.</param>
		/// <returns>true if TIFF file created successfully</returns>
		public bool Save(string TiffFileName, bool append)
		{
			string Filename = null;
			return (Save(TiffFileName, append, Filename));
		}

		/// <summary>
		/// Save the current image to a given TIFF file.  If the file exists it will be overwritten.
		/// </summary>
		/// <param name="TiffFileName">Full Path Name to create TIFF file in.</param>
		/// <param name="append">if true the image will be added to the end of the file.</param>
		/// <returns>true if TIFF file created successfully</returns>
		public bool Save(string TiffFileName, bool append, string Filename)
		{
			try
			{
				m_error = string.Empty;
				if (outtiff != IntPtr.Zero)
					this.flush();
				if (append)
					outtiff = imglib.TiffOpen(TiffFileName, "a");
				else
					outtiff = imglib.TiffOpen(TiffFileName, "w");
				if (outtiff == IntPtr.Zero)
				{
					imglib.TiffError("SAVE", string.Format("Unable to open {0}", TiffFileName));
					return (false);
				}
				return (SaveAdd(Filename));
			}
			catch
			{
				throw;
			}
		}

		/// <summary>
		/// Save the current image to a given TIFF file.  If the file exists it will be overwritten.
		/// </summary>
		/// <param name="TiffFileName">Full Path Name to create TIFF file in.</param>
		/// <param name="append">if true the image will be added to the end of the file.</param>
		/// <returns>true if TIFF file created successfully</returns>
		public bool Save(string TiffFileName, bool append, System.Drawing.Bitmap bitmap)
		{
			try
			{
				m_error = string.Empty;
				if (outtiff != IntPtr.Zero)
					this.flush();
				if (append)
					outtiff = imglib.TiffOpen(TiffFileName, "a");
				else
					outtiff = imglib.TiffOpen(TiffFileName, "w");
				if (outtiff == IntPtr.Zero)
				{
					imglib.TiffError("SAVE", string.Format("Unable to open {0}", TiffFileName));
					return (false);
				}
				return (SaveAdd(bitmap));
			}
			catch
			{
				throw;
			}
		}

		/// <summary>
		/// Save the current image to a given TIFF file.  If the file exists it will be overwritten.
		/// </summary>
		/// <param name="Filename">Bitmap to use for creation.</param>
		/// <returns>true if TIFF file created successfully</returns>
		public bool SaveAdd(string Filename)
		{
			try
			{
				// load up the bitmap
				System.Drawing.Bitmap image = new System.Drawing.Bitmap(Filename);

				// process it.
				bool result = SaveAdd(image);
				// The bitmap loaded from the file is disposed once it has been written.
				image.Dispose();
				return (result);
			}
			catch
			{
				throw;
			}
		}

		/// <summary>
		/// Bytes needed for x bits, rounded up: 13 gives 2, 16 gives 2.
		/// </summary>
		private int howMany8(int x)
		{
			if ((x & 7) == 0)
				return ((x >> 3));
			return ((x >> 3) + 1);
		}
		public bool ConvertToLZW(string SourceTiffName, string DestTiffName)
		{
			IntPtr intiff = IntPtr.Zero;
			// A local handle, separate from the field, so a file opened by Open or Save is left as
			// it is.
			IntPtr outtiff = IntPtr.Zero;
			try
			{
				m_error = string.Empty;
				outtiff = imglib.TiffOpen(DestTiffName, "w");
				if (outtiff == IntPtr.Zero)
				{
					imglib.TiffError("ConvertToLZW", "Unable to open DestTiffName");
					return (false);
				}
				// From here on imglibTIFFError is detached, so library errors during the page loop
				// do not become exceptions and failures come back as false. It is not attached
				// again for this instance.
				imglib.TiffErrorEvent -= imglibTIFFError;
				intiff = imglib.TiffOpen(SourceTiffName, "r");
				if (intiff != IntPtr.Zero)
				{
					// The first page is current right after opening. Each pass copies one page and
					// ends it as an output directory, and the loop stops when TiffReadDirectory
					// returns anything but 1.
					do
					{
						// copy the Image
						if (this.tiffcvt(intiff, outtiff) == false)
						{
							imglib.TiffClose(outtiff);
							imglib.TiffClose(intiff);
							return (false);
						}
						// Write the information to the file.
						if (imglib.TiffWriteDirectory(outtiff) == 0)
						{
							imglib.TiffClose(outtiff);
							imglib.TiffClose(intiff);
							return (false);
						}
					} while (imglib.TiffReadDirectory(intiff) == 1);
					imglib.TiffClose(intiff);
				}
				else
				{
					imglib.TiffError("ConvertToLZW", "Unable to open SourceTiffName");
					imglib.TiffClose(outtiff);
					return (false);
				}
				// Close the file
				imglib.TiffClose(outtiff);
				return (true);
			}
			catch
			{
				// Closes whichever handles are still open before rethrowing.
				if (intiff != IntPtr.Zero)
					imglib.TiffClose(intiff);
				if (outtiff != IntPtr.Zero)
					imglib.TiffClose(outtiff);
				throw;
			}
		}


		/// <summary>
		/// Copies the current page of intiff into outtiff. Returns false on a decoding, size or
		/// writing failure; the caller writes the directory.
		/// </summary>
		private bool tiffcvt(IntPtr intiff, IntPtr outtiff)
		{
			// Constant Tags
			int width = 0;						// image width = TIFFTAG_IMAGEWIDTH
			int height = 0;						// image length = TIFFTAG_IMAGELENGTH 
			ushort spp = 0;						// TIFFTAG_SAMPLESPERPIXEL
			ushort bpp = 0;						// TIFFTAG_BITSPERSAMPLE
			ushort planarconfig = 0;			// TIFFTAG_PLANARCONFIG
			ushort incompression = 0;			// TIFFTAG_COMPRESSION of the source
			float res = 0.0F;					// TIFFTAG_XRESOLUTION & TIFFTAG_YRESOLUTION
			string name = String.Empty;			// TIFFTAG_DOCUMENTNAME & TIFFTAG_SOFTWARE
			uint subfiletype = 0;				// TIFFTAG_SUBFILETYPE
			int stripsize;
			int rowsperstripSave;
			uint numberOfStrips;
			int payload;
			int bytescount;
			int written;
			// Variable Tags
			byte[] buf = null;
			int buffoffset = 0;

			imglib.TiffGetField(intiff, (uint)TifTag.COMPRESSION, ref incompression);
			// Codes 2 to 4 are Modified Huffman RLE, Group 3 and Group 4 fax. Such pages keep
			// their pixel layout and are re-encoded as Group 4 in a single strip; every other page
			// is decoded to RGBA and written below as 8-bit LZW RGB.
			if ((incompression >= (int)TiffCompression.CCITTRLE) && (incompression <= (int)TiffCompression.CCITTFAX4))
			{
				// minimum required tags:
				// TIFFTAG_IMAGEWIDTH
				// TIFFTAG_IMAGELENGTH
				// TIFFTAG_BITSPERSAMPLE
				// TIFFTAG_SAMPLESPERPIXEL
				// TIFFTAG_ROWSPERSTRIP
				// copy the fields
				CopyField(intiff, outtiff, (uint)TifTag.IMAGEWIDTH, width);
				CopyField(intiff, outtiff, (uint)TifTag.IMAGELENGTH, height);
				CopyField(intiff, outtiff, (uint)TifTag.SUBFILETYPE, subfiletype);
				CopyField(intiff, outtiff, (uint)TifTag.BITSPERSAMPLE, bpp);
				imglib.TiffSetField(outtiff, (uint)TifTag.COMPRESSION, (ushort)TiffCompression.CCITTFAX4);
				CopyField(intiff, outtiff, (uint)TifTag.PHOTOMETRIC, spp);
				CopyField(intiff, outtiff, (uint)TifTag.ORIENTATION, spp);
				CopyField(intiff, outtiff, (uint)TifTag.SAMPLESPERPIXEL, planarconfig);
				CopyField(intiff, outtiff, (uint)TifTag.XRESOLUTION, res);
				CopyField(intiff, outtiff, (uint)TifTag.YRESOLUTION, res);
				CopyField(intiff, outtiff, (uint)TifTag.RESOLUTIONUNIT, spp);
				CopyField(intiff, outtiff, (uint)TifTag.DOCUMENTNAME, name);			// name of doc. image is from
				CopyField(intiff, outtiff, (uint)TifTag.SOFTWARE, name);				// software release
				// Fill order and planar layout are fixed for the output instead of being copied
				// from the source.
				imglib.TiffSetField(outtiff, (uint)TifTag.FILLORDER, (ushort)TifFillorder.MSB2LSB);
				imglib.TiffSetField(outtiff, (uint)TifTag.PLANARCONFIG, (ushort)TifPlanarconfig.CONTIG);
				// CopyField fills only its own copy of the value, so the height has to be read
				// here before it is used.
				imglib.TiffGetField(intiff, (uint)TifTag.IMAGELENGTH, ref height);
				// One strip covers the whole page. This overwrites the field behind RowsPerStrip,
				// and later pages converted by this instance start from it.
				rowsperstrip = (uint)height;
				imglib.TiffSetField(outtiff, (uint)TifTag.ROWSPERSTRIP, rowsperstrip);
				// Computed as long so the product cannot overflow before the check; e.g. a 1-bit
				// page 1728 pixels wide has 216-byte scanlines, and 2200 rows give 475,200 bytes.
				long totalsize = (long)imglib.TiffScanlineSize(intiff) * height;
				if (planarconfig == (uint)TifPlanarconfig.SEPARATE)
					totalsize *= spp;
				// Buffer length and strip calls take int, so any size outside int range is
				// refused.
				if (totalsize < 0 || totalsize > int.MaxValue)
				{
					imglib.TiffError("ConvertToLZW", string.Format("Image size of {0} exceeds supported limits", imglib.TiffFileName(intiff)));
					return (false);
				}
				stripsize = (int)totalsize;
				buf = new byte[stripsize];

				// TiffStripSize gives bytes per decoded strip. Each read is capped by the space
				// left in buf, so a final strip cannot write past the end.
				rowsperstripSave = this.imglib.TiffStripSize(intiff);
				numberOfStrips = imglib.TiffNumberOfStrips(intiff);
				for (uint strip = 0; strip < numberOfStrips; strip++)
				{
					// any error it will send to event handler
					payload = imglib.TiffReadEncodedStrip(intiff, strip, buf, buffoffset, Math.Min(rowsperstripSave, buf.Length - buffoffset));
					// -1 means the strip could not be decoded; the page is abandoned and
					// ConvertToLZW closes both files.
					if (payload == -1)
					{
						imglib.TiffError("ConvertToLZW", string.Format("Error on decoding strip {0:D} of {1}", strip, imglib.TiffFileName(intiff)));
						return (false);
					}
					// Strips are packed end to end because payload is the number of bytes actually
					// decoded.
					buffoffset += payload;
				}
				// The whole image has been read into the buffer (buf)
				// now write it out as one strip.
				bytescount = imglib.TiffScanlineSize(intiff) * height;
				// The library applies the Group 4 coding set above while writing this single strip
				// 0.
				written = imglib.TiffWriteEncodedStrip(outtiff, 0, buf, 0, bytescount);
				if (written == -1)
				{
					imglib.TiffError("ConvertToLZW", string.Format("Error writing encoded strip to output File {0}", imglib.TiffFileName(outtiff)));
					return (false);
				}
				return (true);
			}

			// Only copy information that is required to write the file.
			imglib.TiffGetField(intiff, (uint)TifTag.IMAGEWIDTH, ref width);
			imglib.TiffGetField(intiff, (uint)TifTag.IMAGELENGTH, ref height);
			CopyField(intiff, outtiff, (uint)TifTag.SUBFILETYPE, subfiletype);
			imglib.TiffSetField(outtiff, (uint)TifTag.IMAGEWIDTH, width);
			imglib.TiffSetField(outtiff, (uint)TifTag.IMAGELENGTH, height);
			imglib.TiffSetField(outtiff, (uint)TifTag.BITSPERSAMPLE, 8);
			imglib.TiffSetField(outtiff, (uint)TifTag.COMPRESSION, (ushort)TiffCompression.LZW);
			imglib.TiffSetField(outtiff, (uint)TifTag.PHOTOMETRIC, (ushort)TifPhotometric.RGB);
			CopyField(intiff, outtiff, (uint)TifTag.FILLORDER, spp);
			// TOPLEFT matches the orientation argument 1 given to TiffReadRGBAImageOriented in
			// cvt_whole_image.
			imglib.TiffSetField(outtiff, (uint)TifTag.ORIENTATION, (ushort)TifOrientation.TOPLEFT);
			imglib.TiffSetField(outtiff, (uint)TifTag.SAMPLESPERPIXEL, 3);
			CopyField(intiff, outtiff, (uint)TifTag.XRESOLUTION, res);
			CopyField(intiff, outtiff, (uint)TifTag.YRESOLUTION, res);
			CopyField(intiff, outtiff, (uint)TifTag.RESOLUTIONUNIT, spp);
			imglib.TiffSetField(outtiff, (uint)TifTag.PLANARCONFIG, (ushort)TifPlanarconfig.CONTIG);
			imglib.TiffSetField(outtiff, (uint)TifTag.SOFTWARE, imglib.TiffGetVersion());		// set to version of library
			CopyField(intiff, outtiff, (uint)TifTag.DOCUMENTNAME, name);					// name of doc. image is from
			return (cvt_whole_image(intiff, outtiff));
		}

		/// <summary>
		/// Decodes the whole page to RGBA in memory, packs it to RGB, then writes it in strips of
		/// rowsperstrip rows.
		/// </summary>
		unsafe private bool cvt_whole_image(IntPtr intiff, IntPtr outtiff)
		{
			byte[] buf = null;
			uint imagewidth = 0;
			uint loaded_img_length = 0;
			uint row;

			imglib.TiffGetField(intiff, (uint)TifTag.IMAGEWIDTH, ref imagewidth);
			imglib.TiffGetField(intiff, (uint)TifTag.IMAGELENGTH, ref loaded_img_length);
			// Asks the library for a strip height based on the current rowsperstrip, which is 8
			// after construction or the height of an earlier fax page if one was converted; the
			// result replaces the field.
			rowsperstrip = imglib.TiffDefaultStripSize(outtiff, rowsperstrip);
			imglib.TiffSetField(outtiff, (uint)TifTag.ROWSPERSTRIP, rowsperstrip);

			// Multiplied as ulong so large dimensions cannot wrap. The limit keeps 4 bytes per
			// pixel inside int range, which the buffer offsets below need; e.g. 2550 × 3300 =
			// 8,415,000 pixels need 33,660,000 bytes. A page that is too large returns false
			// without an error message.
			ulong pixelcount = (ulong)imagewidth * (ulong)loaded_img_length;
			if (pixelcount > (ulong)(int.MaxValue / 4))
				return (false);
			buf = new byte[pixelcount * 4];
			// READ the whole image into one big RGBA buffer and reverse bitmap.
			if (0 == imglib.TiffReadRGBAImageOriented(intiff, imagewidth, loaded_img_length,
											buf, 1, 0))
				return (false);

			// pack the RGBA samples to RGB by dropping every 4th sample
			fixed (byte* ppch = buf)
			{
				byte* pch = ppch;
				byte* dest = ppch;
				// Packing runs in place: after n pixels the read pointer is at 4n and the write
				// pointer at 3n, so no source byte is overwritten before it is read. Afterwards
				// only the first 3 × width × height bytes hold pixel data, and the strip writes
				// below rely on that.
				int pixelsLeft = (int)(imagewidth * loaded_img_length);
				while (pixelsLeft-- > 0)
				{
					*dest++ = *pch++;
					*dest++ = *pch++;
					*dest++ = *pch++;
					pch++;
				}
			}
			for (row = 0; row < loaded_img_length; row += rowsperstrip)
			{
				int nrow;
				int data_width = 3;

				// The last strip may hold fewer rows; e.g. 100 rows at 8 per strip give 13 strips,
				// the last covering rows 96 to 99, so nrow is 4.
				if ((row + rowsperstrip) > loaded_img_length)
					nrow = (int)(loaded_img_length - row);
				else
					nrow = (int)rowsperstrip;

				// The strip number is row / rowsperstrip; the byte offset into the packed RGB
				// buffer is 3 × row × width.
				if (-1 == imglib.TiffWriteEncodedStrip(outtiff, row / rowsperstrip,
									  buf, (int)(data_width * row * imagewidth),
									  (int)(data_width * nrow * imagewidth)))
				{
					return (false);
				}

			}
			return (true);
		}

		/*
		 * Copy a tag that is not supposed to change.
		 */
		private void CopyField(IntPtr intiff, IntPtr outtiff, uint tag, string v)
		{
			// Copies the tag only when the source has it, so absent tags stay unset on the output.
			// The argument only selects the value type; its value is replaced by what is read.
			if (imglib.TiffGetField(intiff, tag, ref v) != 0)
				imglib.TiffSetField(outtiff, tag, v);
		}
		private void CopyField(IntPtr intiff, IntPtr outtiff, uint tag, int v)
		{
			if (imglib.TiffGetField(intiff, tag, ref v) != 0)
				imglib.TiffSetField(outtiff, tag, v);
		}
		private void CopyField(IntPtr intiff, IntPtr outtiff, uint tag, uint v)
		{
			if (imglib.TiffGetField(intiff, tag, ref v) != 0)
				imglib.TiffSetField(outtiff, tag, v);
		}
		private void CopyField(IntPtr intiff, IntPtr outtiff, uint tag, float v)
		{
			if (imglib.TiffGetField(intiff, tag, ref v) != 0)
				imglib.TiffSetField(outtiff, tag, v);
		}
		private void CopyField(IntPtr intiff, IntPtr outtiff, uint tag, ushort v)
		{
			if (imglib.TiffGetField(intiff, tag, ref v) != 0)
				imglib.TiffSetField(outtiff, tag, v);
		}

		private void imglibTIFFError(object sender, ImageLib.TIFFEventArgs args)
		{
			// The exception propagates to the code that raised the event.
			throw new ApplicationException(args.Message);
		}
		#endregion
	}
}
