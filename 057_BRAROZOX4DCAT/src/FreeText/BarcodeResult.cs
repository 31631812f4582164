/*
 * Carries one engine's barcode output; the DisplayNames and Barcodes getters swap an unset field
 * for a fresh empty array or empty read-only list, so callers get no null from them.
 */
using System.Collections.Generic;
using System.Collections.ObjectModel;


namespace BRAROZO.X4D.CAT.FreeText
	{
	public class BarcodeResult
		{
		internal List<Barcode> _oBarcodes;
		internal string _sName;
		internal string[] _oDispNames;

		public string EngineId
			{
			get
				{
				return Internal.Aux.Str(_sName);
				}
			}
		public string[] DisplayNames
			{
			get
				{
				if (null != _oDispNames)
					{
					return _oDispNames;
					}
				return new string[0];
				}
			}
		public ReadOnlyCollection<Barcode> Barcodes
			{
			get
				{
				if (null != _oBarcodes)
					{
					// The wrapper is a view over _oBarcodes, not a copy, so later changes to that
					// list show through it.
					return new ReadOnlyCollection<Barcode>(_oBarcodes);
					}
				return new ReadOnlyCollection<Barcode>(new List<Barcode>());
				}
			}

		public BarcodeResult()
			{
			}
		}
	}
