using System;
using System.Collections.Generic;
using BRAROZO.X4D.CAT.Database;
using BRAROZO.X4D.CAT.FreeText;
using BRAROZO.X4D.CAT.Internal;

namespace BRAROZO.X4D.CAT.Extended
{
	/// <summary>
	/// The class to configure a barcode search.
	/// </summary>
	public class BarcodeSearch
	{
		/// <summary>Write a debug listing to Windows Console?<para>Internal use only!</para></summary>
		internal bool _bDebugCfg;
		/// <summary>
		/// Not exposed as a property; only Clone, the XML round trip, WriteData and MkTstCfg touch
		/// it, and zero means "not set" and is never written out.
		/// </summary>
		int		_iTypeId;
		string _sRecoName;
		string _sTypeRexp;
		string _sValueRexp;
		string _sTable;
		string _sColumn;
		string _sFilterColumn;
		string _sFilterValue;
		bool _bMatchIgnoresCase;
		bool _bFilterIgnoresCase;

		/// <summary>
		/// Get the search configuration as XML string.<para>
		/// This method can be used to store the configuration.
		/// It's content is like this<code>
		/// Config.Save(GetConfiguration());     // save
		/// SetConfiguration(Config.Load());     // load</code></para>
		/// </summary>
		/// <returns>The XML string.</returns>
		public string GetConfiguration()
		{
			return WriteToXML();
		}

		/// <summary>
		/// Set the search configuration from an XML string.
		/// </summary>
		/// <param name="sXML">
		/// The XML string as was obtained from a previous
		/// call to GetConfiguration().
		/// </param>
		public void SetConfiguration(string sXML)
		{
			LoadFromXML(sXML);
		}

		/// <summary>
		/// The name of the barcode recognition, as displayed in
		/// XoR-gui's barcode reco tab.
		/// </summary>
		public string RecoName
		{
			get{return _sRecoName;}
			set{_sRecoName = value;}
		}

		/// <summary>
		/// The search value is matched against the barcode type as well.
		/// It's name or regular expression can be specified here.
		/// Common examples: "QRCode", "iss", "gtin", "EAN13"
		/// </summary>
		public string TypeRegex
		{
			get{return _sTypeRexp;}
			set{_sTypeRexp = value;}
		}

		/// <summary>
		/// The regular expression which matches the barcode content.
		/// </summary>
		public string ValueRegex
		{
			get{return _sValueRexp;}
			set{_sValueRexp = value;}
		}

		/// <summary>
		/// The (name of the) table which contains the column
		/// this barcode will match against.
		/// </summary>
		public string Table
		{
			get{return _sTable;}
			set{_sTable = value;}
		}

		/// <summary>
		/// The (name of the) table column this barcode will match against.
		/// </summary>
		public string Column
		{
			get{return _sColumn;}
			set{_sColumn = value;}
		}

		/// <summary>
		/// The (name of the) filter column.
		/// </summary>
		public string FilterColumn
		{
			get{return _sFilterColumn;}
			set{_sFilterColumn = value;}
		}

		/// <summary>
		/// The (name of the) filter value.
		/// </summary>
		public string FilterValue
		{
			get{return _sFilterValue;}
			set{_sFilterValue = value;}
		}

		/// <summary>
		/// Set to true to match the value case-insensitively.
		/// </summary>
		public bool MatchIgnoresCase
		{
			get{return _bMatchIgnoresCase;}
			set{_bMatchIgnoresCase = value;}
		}

		/// <summary>
		/// Set to true to filter the value case-insensitively.
		/// </summary>
		public bool FilterIgnoresCase
		{
			get{return _bFilterIgnoresCase;}
			set{_bFilterIgnoresCase = value;}
		}

		/// <summary>
		/// The region of the text area, a match can be found.<para>
		/// If no region is defined (that is, the region object is null),
		/// matches can be found everywhere on the text.</para>
		/// </summary>
		public Region Region { get; set; }

		/// <summary>
		/// Search matches in the recognized text and
		/// return a list of the matches found.<para>
		/// The matches are ordered in reading order.</para>
		/// </summary>
		/// <param name="oFreeText">
		/// The text object.
		/// </param>
		/// <param name="oDataSet">
		/// The dataset object. This argument can be <b>null</b>.
		/// </param>
		/// <returns>
		/// A list of the matches as a BarcodeCaptureCollection object.
		/// </returns>
		public BarcodeCaptureCollection Match(FreeText.FreeText oFreeText, DataSet oDataSet)
		{
			return Exec(oFreeText, oDataSet);
		}

		/// <summary>
		/// Builds a throwaway Data node from the current settings for each call, so changing
		/// properties between calls takes effect on the next search.
		/// </summary>
		BarcodeCaptureCollection Exec(FreeText.FreeText oFreeText, DataSet oDataSet)
		{
			var l = new List<BarcodeCapture>();
			using (Data dat = new Data())
			{
				WriteData(dat);
				if (_bDebugCfg) Msg.Prt(dat.ToString());
				Pages pages = oFreeText._oPages;
				// A null dataset is passed on as a null database, so the search runs without any
				// table lookup.
				DbBase dbBase = (oDataSet == null) ? null : oDataSet._oDbBase;
				foreach (BarcodeMatch match in Ftxt.SearchBarcodes(pages, dat, dbBase))
				{
					match.Page += oFreeText._iPageOffset;	// the document's page, as for text matches
					l.Add(new BarcodeCapture(match));
				}
			}
			return new BarcodeCaptureCollection(l);
		}

		internal BarcodeSearch Clone()
		{
			var o = new BarcodeSearch();
			// Region.Copy is called even when Region is null, so a clone keeps whatever Copy
			// returns for null.
			o.Region = Region.Copy(Region);
			o._iTypeId = _iTypeId;
			o._sRecoName = _sRecoName;
			o._sTypeRexp = _sTypeRexp;
			o._sValueRexp = _sValueRexp;
			o._sTable = _sTable;
			o._sColumn = _sColumn;
			o._sFilterColumn = _sFilterColumn;
			o._sFilterValue = _sFilterValue;
			o._bMatchIgnoresCase = _bMatchIgnoresCase;
			o._bFilterIgnoresCase = _bFilterIgnoresCase;
			return o;
		}

		internal string WriteToXML(Data oData)
		{
			// Positions a fresh Data on its root before children are added, so the caller may pass
			// an empty object.
			if (!oData.IsNode()) oData.SetToRoot();			
			if (_sRecoName != null)
			{
				oData.CreateChildStr("RecoName", _sRecoName);
			}
			// Null strings, a zero TypeId and false flags are omitted; LoadFromXML reads missing
			// children back as null, zero or false, so the round trip keeps them.
			if (_iTypeId != 0)
			{
				oData.CreateChildStr("TypeId", _iTypeId.ToString());
			}
			if (_sTypeRexp != null)
			{
				oData.CreateChildStr("TypeRexp", _sTypeRexp);
			}
			if (_sValueRexp != null)
			{
				oData.CreateChildStr("ValueRexp", _sValueRexp);
			}
			if (_sTable != null)
			{
				oData.CreateChildStr("Table", _sTable);
			}
			if (_sColumn != null)
			{
				oData.CreateChildStr("Column", _sColumn);
			}
			if (_sFilterColumn != null)
			{
				oData.CreateChildStr("FilterColumn", _sFilterColumn);
			}
			if (_sFilterValue != null)
			{
				oData.CreateChildStr("FilterValue", _sFilterValue);
			}
			if (_bMatchIgnoresCase)
			{
				oData.CreateChildStr("MatchIgnoresCase", _bMatchIgnoresCase.ToString());
			}
			if (_bFilterIgnoresCase)
			{
				oData.CreateChildStr("FilterIgnoresCase", _bFilterIgnoresCase.ToString());
			}
			if (Region != null) Region.WriteToXML(oData);
			return oData.ToString();
		}

		/// <summary>
		/// Treats an empty child value like a missing one, so an empty string saved in XML loads
		/// back as null.
		/// </summary>
		string GetChildVal(Data oData, string sChild)
		{
			string s = oData.GetChildValStr(sChild, (string)null);
			if(!string.IsNullOrEmpty(s)) return s;
			return null;
		}

		internal void LoadFromXML(Data oData)
		{
			_iTypeId = Data.ReadChildInt(oData, "TypeId", 0);
			_sRecoName = GetChildVal(oData, "RecoName"); 
			_sTypeRexp = GetChildVal(oData, "TypeRexp"); 
			_sValueRexp = GetChildVal(oData, "ValueRexp"); 
			_sTable = GetChildVal(oData, "Table"); 
			_sColumn = GetChildVal(oData, "Column");
			_sFilterColumn = GetChildVal(oData, "FilterColumn"); 
			_sFilterValue = GetChildVal(oData, "FilterValue");
			_bMatchIgnoresCase = Data.ReadChildBool(oData, "MatchIgnoresCase", false);
			_bFilterIgnoresCase = Data.ReadChildBool(oData, "FilterIgnoresCase", false);
			// Always builds a Region first, then drops it when it is trivial, so "no region" stays
			// null after a load.
			Region = new Region();
			Region.LoadFromXML(oData);
			if (Region.IsTrivial()) Region = null;
		}

		internal string WriteToXML()
		{
			using (Data oData = new Data())
			{
				return WriteToXML(oData);
			}
		}

		internal void LoadFromXML(string sXML)
		{
			using (Data oData = new Data(sXML))
			{
				LoadFromXML(oData);
			}
		}

		/// <summary>
		/// Writes the engine format, whose tag names differ from WriteToXML (for example ValRexp,
		/// Tab, Col, MatchNoCase); the two formats are not interchangeable.
		/// </summary>
		void WriteData(Data oData)
		{
			if (_iTypeId != 0)
			{
				oData.CreateChildInt("TypeId", _iTypeId);
			}
			if (_sRecoName != null)
			{
				oData.CreateChildStr("RecoName", _sRecoName);
			}
			if (_sTypeRexp != null)
			{
				oData.CreateChildStr("TypeRexp", _sTypeRexp);
			}
			if (_sValueRexp != null)
			{
				oData.CreateChildStr("ValRexp", _sValueRexp);
			}
			if (_sTable != null)
			{
				oData.CreateChildStr("Tab", _sTable);
			}
			if (_sColumn != null)
			{
				oData.CreateChildStr("Col", _sColumn);
			}
			if (_sFilterColumn != null)
			{
				oData.CreateChildStr("FilterCol", _sFilterColumn);
			}
			if (_sFilterValue != null)
			{
				oData.CreateChildStr("FilterVal", _sFilterValue);
			}
			if (_bMatchIgnoresCase)
			{
				oData.CreateChildBool("MatchNoCase", true);
			}
			if (_bFilterIgnoresCase)
			{
				oData.CreateChildBool("FilterNoCase", true);
			}
			if (Region != null) Region.DumpCfg(oData);
			// The Type attribute is only set when something made the Data a node; with no settings
			// at all nothing is written.
			if (oData.IsNode()) oData.SetAttVal("Type", "BarcodeSearch");
		}

		internal void DebugCfg()
		{
			using (Data oData = new Data())
			{
				WriteData(oData);
				Msg.Prt("");
				Msg.Prt(oData.ToString());
			}
		}

		/// <summary>
		/// Fills every field with fixed sample values; used to exercise the configuration output.
		/// </summary>
		internal void MkTstCfg()
		{
			_iTypeId = 999;
			_sRecoName = "Barcodes-AA";
			_sTypeRexp = "iss";
			_sValueRexp = "N.*";
			_sTable = "KlickTel";
			_sColumn = "Name";
			_sFilterColumn = "Ort";
			_sFilterValue = "KÖLN";
			_bMatchIgnoresCase = true;
			_bFilterIgnoresCase = true;
		}
	}
}
