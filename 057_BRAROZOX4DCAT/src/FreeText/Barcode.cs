using System.Drawing;
using BRAROZO.X4D.CAT.Internal;


namespace BRAROZO.X4D.CAT.FreeText
	{
	/// <summary>
	/// Interface for reading the barcodes recognized by the barcode engine.
	/// </summary>
	public class Barcode
		{
		internal BarcodeItem _oItem;

		internal Barcode(BarcodeItem oItem)
			{
			_oItem = oItem;
			}

		/// <summary>
		/// Shows the type of the barcode as an explicit text.
		/// Example: PDF417.
		/// </summary>
		public string TypeName
			{
			get
				{
				// Without an item the text properties give an empty string.
				return null != _oItem ? Aux.Str(_oItem.FullType) : "";
				}
			}

		/// <summary>
		/// Returns the decoded barcode value.
		/// </summary>
		public string Value
			{
			get
				{
				return null != _oItem ? Aux.Str(_oItem.Value) : "";
				}
			}

		internal int PageIndex
			{
			get
				{
				// -1 marks a barcode with no item.
				return null != _oItem ? _oItem.Page : -1;
				}
			}

		/// <summary>
		/// Returns the location of the barcode on the document.
		/// </summary>
		public Rectangle BoundingBox
			{
			get
				{
				if (null != _oItem)
					{
					return _oItem.Box.Rectangle;
					}
				// Without an item the box is the empty rectangle.
				return new Rectangle();
				}
			}

		/// <summary>
		/// same as Value
		/// </summary>
		public override string ToString()
			{
			return Value;
			}
		}
	}
