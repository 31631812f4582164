using System;
using BRAROZO.X4D.CAT.Internal;


namespace BRAROZO.X4D.CAT.FreeText
	{
	/// <summary>
	/// Alternative characters recognized for a particular position.
	/// </summary>
	public class CharAlternative
		{

		/// <summary>
		/// Position of this reading among the alternatives of its character.
		/// </summary>
		int _iAlt;						// index of the alternative
		FuzzyChar _oFuzzyChar;			// owner


		internal CharAlternative(FuzzyChar oFuzzyChar, int iAlt)
			{
			this._oFuzzyChar = oFuzzyChar;
			this._iAlt = iAlt;
			}

		private int GetDeviation()
			{

			// After disposal the native text is gone; reads give 0 and an empty string instead of
			// failing.
			if(_oFuzzyChar._oFreeText.Disposed)
				{
				return 0;
				}
			int i = _oFtxt.FuzChrAltErr(_iChr, _iAlt);
			if(i>0)
				{
				// Deviation is clamped to 0..100 so Confidence stays within 0..100, e.g. 130 gives
				// confidence 0.
				return (i < 100 ? i : 100);
				}
			else
				{
				return 0;
				}
			}

		private string GetValue()
			{

			if (_oFuzzyChar._oFreeText.Disposed)
				{
				return "";
				}
			return _oFtxt.FuzChrAlt(_iChr, _iAlt);
			}

		private int _iChr
			{
			get
				{
				return _oFuzzyChar._iChr;
				}
			}

		private Ftxt _oFtxt
			{
			get
				{
				return _oFuzzyChar._oFtxt;
				}
			}

		/// <summary>
		/// Confidence level of this alternative.
		/// </summary>
		public int Confidence
			{
			get
				{
				return 100-GetDeviation();
				}
			}

		/// <summary>
		/// First alternative character of this alternative.
		/// </summary>
		public string Value
			{
			get
				{
				return GetValue();
				}
			}

			/// <summary>
			/// Empty when the owning text has been disposed.
			/// </summary>
			public override string ToString()
			{
			return Value;
			}




		/// <summary>
		/// Parent element of this alternative.
		/// </summary>
		public Page Page
			{
			get
				{
				return _oFuzzyChar.Page;
				}
			}

		/// <summary>
		/// Parent element of this alternative.
		/// </summary>
		public Line Line
			{
			get
				{
				return _oFuzzyChar.Line;
				}
			}

		/// <summary>
		/// Parent element of this alternative.
		/// </summary>
		public Segment Segment
			{
			get
				{
				return _oFuzzyChar.Segment;
				}
			}

		/// <summary>
		/// Parent element of this alternative.
		/// </summary>
		public FuzzyChar FuzzyChar
			{
			get
				{
				return _oFuzzyChar;
				}
			}


		/// <summary>
		/// User variable available for custom storing.
		/// </summary>
		public Object UserTag
			{
			get;
			set;
			}
		}	// CharAlternative


	}
