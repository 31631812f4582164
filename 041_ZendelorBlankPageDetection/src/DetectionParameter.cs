/*
 * Holds the detection settings together with the page and mask images they apply to, and saves or
 * restores all of it as one binary-serialized object. Document keeps an 8-bit grey copy of any
 * bitmap assigned to it and takes ownership of the bitmap it was given. Dispose and Clear release
 * both bitmaps and keep the numeric settings.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Runtime.Serialization.Formatters.Binary;
using System.IO;
using ObdaRia;

namespace Zendelor.BlankPageDetection
{
    using DraneLio = ObdaRia.DraneLio;
	[Serializable()]
	[ComVisible(false)]
	public class DetectionParameter : IDisposable
	{
		#region Member
		private Bitmap _document;
		private Bitmap _lastMaskBitmap;
		private decimal _threshold;
		private byte _luminanceThreshold;
		private byte[] _maskDataArray;
		private DetectionMethod _method;
		private DetectionGeometry _detectionGeometry;
		#endregion
		#region Properties
		public Bitmap Document
		{
			get
			{
				return _document;
			}
			set
			{
				// Assigning the instance already stored does nothing. Any other bitmap is
				// converted and then disposed, so the caller must not use it afterwards.
				if (_document != value) // new bitmap allocated
				{
					Bitmap bmp = value;
					_document = DraneLio.BitmapTo8BitGrayBitmap(bmp);
					bmp.Dispose();
				}
			}
		}

		public Bitmap LastMaskBitmap
		{
			get
			{
				return _lastMaskBitmap;
			}
			set
			{
				_lastMaskBitmap = value;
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

		public byte LuminanceThreshold
		{
			get
			{
				return _luminanceThreshold;
			}
			set
			{
				_luminanceThreshold = value;
			}
		}

		public byte[] MaskDataArray
		{
			get
			{
				return _maskDataArray;
			}
			set
			{
				_maskDataArray = value;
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
		#endregion

		#region Methods
		public DetectionParameter()
		{
			_document = null;
			// Defaults: threshold 5.00, a luminance cut-off of 128
			// (DetectionParameterView.CurrentPixelCount counts grey values 0 to 128), and every
			// pixel counted.
			_threshold = 5.00m;
			_luminanceThreshold = 128;
			_method = DetectionMethod.CountAllPixel;
		}

		public DetectionParameter(Stream stream)
		{
			Deserialize(stream);
		}

		/// <summary>
		/// Writes this object, including its bitmaps and mask array, through BinaryFormatter.
		/// Deserialize reads the same layout back.
		/// </summary>
		public void Serialize(Stream stream)
		{
			BinaryFormatter formatter = new BinaryFormatter();
			formatter.Serialize(stream, this);
		}

		/// <summary>
		/// Reads a whole DetectionParameter from the stream and copies each of its fields into this
		/// instance. The bitmaps are taken over by reference, not duplicated.
		/// </summary>
		public void Deserialize(Stream stream)
		{
			BinaryFormatter formatter = new BinaryFormatter();
			DetectionParameter s = (formatter.Deserialize(stream) as DetectionParameter);
			_document = s.Document;
			_threshold = s.Threshold;
			_luminanceThreshold = s.LuminanceThreshold;
			_method = s.Method;
			_maskDataArray = s.MaskDataArray;
			_lastMaskBitmap = s.LastMaskBitmap;
			_detectionGeometry = s.detectionGeometry;
		}

		private bool _disposed = false;

		public void Dispose()
		{
			Dispose(true);
			// Prevent finalization of disposed object
			System.GC.SuppressFinalize(this);
		}

		/// <summary>
		/// The disposing flag is not consulted. The first call clears the bitmaps and later calls
		/// do nothing.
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
		/// Disposes and nulls both bitmaps. The settings and MaskDataArray are kept, so the object
		/// can still be serialized or passed on without images.
		/// </summary>
		public void Clear()
		{
			if (_document != null)
			{
				_document.Dispose();
				_document = null;
			}
			if (_lastMaskBitmap != null)
			{
				_lastMaskBitmap.Dispose();
				_lastMaskBitmap = null;
			}
		}
		#endregion
	}
}
