using System.Collections.Generic;
using System.Collections.ObjectModel;
using BRAROZO.X4D.CAT.FreeText;
using System.Drawing;
using BRAROZO.X4D.CAT.Internal;

namespace BRAROZO.X4D.CAT.Extended
{
	/// <summary>
	/// Contains all properties of a regular expression match.
	/// </summary>
	public class Capture : SubText
	{
		/// <summary>Match probability percentage<para>Internal use only!</para></summary>
		internal int _iProb;
		
		/// <summary>
		/// Gets the result text (that is, the value of the result column) as a string.
		/// </summary>
		public string Result
		{
			get{return _sResult;}
		}

		/// <summary>
		/// Gets the probability with which this match has been found.
		/// </summary>
		public double Probability
		{
			// The stored value is a percentage, so 85 gives 0.85.
			get{return _iProb / 100.0;}	
		}

		/// <summary>
		/// Gets the match as a SubText object.
		/// </summary>
		public SubText SubText
		{
			// Returns a new SubText on each access, spanning the same Beg and End as this capture.
			get{return new SubText(_oFreeText, Beg, End);}
		}

		/// <summary>
		/// Starts as an empty string rather than null, so Result is never null until assigned.
		/// </summary>
		internal string _sResult = "";
		internal Capture(FreeText.FreeText oFreeText, int iBeg, int iEnd) : base(oFreeText, iBeg, iEnd)
		{
		}

		internal void Prt()
		{
			System.Console.WriteLine(
				"{0,3}%: Page={1}, Line={2,2}, Pos={3,4}: {4} ('{5}' {6})",
				_iProb, PageIndex, LocalLineIndex, CharIndex, Result, this, GetBox()
			);
			// Text built from a plain string has no common line data, so the check runs only for
			// recognized pages.
			if (!_oFtxt.IsFromString)
				Msg.Assert(CommonLineIndex >= 0, "CommonLineIndex >= 0");
		}
	}

	/// <summary>
	/// Contains all properties of a barcode match.
	/// </summary>
	public class BarcodeCapture
	{
		/// <summary>
		/// Every property reads straight through to this match; nothing is copied at construction.
		/// </summary>
		internal BarcodeMatch _oMatch;

		/// <summary>
		/// Gets the barcode reader name under which this barcode
		/// has been recognized.
		/// </summary>
		public string RecoName
		{
			get{return _oMatch.RecoName;}
		}

		/// <summary>
		/// Gets the index of the page where this barcode has been recognized.
		/// </summary>
		public int PageIndex
		{
			get{return _oMatch.Page;}
		}

		/// <summary>
		/// Gets the rectangle of the recognized barcode area.
		/// </summary>
		public Rectangle BoundingBox
		{
			// The box is converted to a Rectangle on each read.
			get{return _oMatch.Box.Rectangle;}
		}

		/// <summary>
		/// Gets the barcode type identifier.
		/// </summary>
		public int TypeId
		{
			get{return _oMatch.TypeId;}
		}

		/// <summary>
		/// Gets the barcode type name.<para>
		/// This is a simple string like "QRCode" or "org.gs1.GCP.gtin".</para>
		/// </summary>
		public string TypeName
		{
			get{return _oMatch.FullType;}
		}

		/// <summary>
		/// Gets the contents of the barcode.
		/// </summary>
		public string Value
		{
			get{return _oMatch.Value;}
		}

		/// <summary>
		/// Gets the string (if any) used to capture this barcode..<para>
		/// The Capture() and CaptureAll() methods define this string
		/// as the captured field.</para>
		/// </summary>
		public string SelectedText
		{
			get{return _oMatch.Text;}
		}

		/// <summary>
		/// Gets the index of the DB column that matched against the barcode value.<para>
		/// Remember, use DbMatch.GetKeyColumn() to determine the column name.</para>
		/// </summary>
		public int KeyIndex
		{
			get{return _oMatch.Key;}
		}

		/// <summary>
		/// Gets the row index of the DB table where a match has been found.
		/// </summary>
		public int RowIndex
		{
			get{return _oMatch.Row;}
		}

		/// <summary>
		/// Gets the database entry which matched against the barcode value.
		/// </summary>
		public string DatabaseEntry
		{
			get{return _oMatch.Entry;}
		}

		internal BarcodeCapture(BarcodeMatch oMatch)
		{
			_oMatch = oMatch;
		}

		internal void Prt()
		{
			System.Console.WriteLine(
				"RecoName='{0}' Page={1} Pos={2} TypeId={3} FullType='{4}' Value='{5}' Text='{6}' Key={7} Row={8}, Entry='{9}'",
				_oMatch.RecoName,
				_oMatch.Page,
				_oMatch.Box.Fmt(),
				_oMatch.TypeId,
				_oMatch.FullType,
				_oMatch.Value,
				_oMatch.Text,
				_oMatch.Key,
				_oMatch.Row,
				_oMatch.Entry);
		}
	}

	/// <summary>
	/// Provides the collection of all matches.
	/// </summary>
	public class CaptureCollection : ReadOnlyCollection<Capture>
	{
		/// <summary>
		/// Wraps the given list without copying, so later changes to that list show through the
		/// read-only view.
		/// </summary>
		internal CaptureCollection(IList<Capture> oList) : base (oList)
		{
		}

		internal void Prt()
		{
			foreach (Capture c in this)
			{
				c.Prt();
			}
			System.Console.WriteLine("{0} Matches found", Count);
		}
	}

	/// <summary>
	/// Provides the collection of all barcodes.
	/// </summary>
	public class BarcodeCaptureCollection : ReadOnlyCollection<BarcodeCapture>
	{
		/// <summary>
		/// Wraps the given list without copying, as in CaptureCollection.
		/// </summary>
		internal BarcodeCaptureCollection(IList<BarcodeCapture> oList) : base (oList)
		{
		}

		internal void Prt()
		{
			foreach (BarcodeCapture c in this)
			{
				c.Prt();
			}
			System.Console.WriteLine("{0} Matches found", Count);
		}
	}
}
