namespace BRAROZO.X4D.CAT.Iface
{
	using System;
	using System.Text;
	using System.Collections.Generic;
	/// <summary>
	/// Column configuration object.
	/// </summary>
	public class ColumnConfig
	{
		/// <summary>
		/// Create an empty column configuration object.
		/// </summary>
		public ColumnConfig()
		{
		}

		/// <summary>
		/// Create a column configuration object.
		/// </summary>
		/// <param name="sName">The columnname.</param>
		public ColumnConfig( string sName )
		{
			// Value stays null here; _ColumnMatch and _Lookup then turn it into an empty string
			// through the implicit conversion.
			this.Column = sName;
		}

		/// <summary>
		/// Create a column configuration object.
		/// </summary>
		/// <param name="sName">The columnname.</param>
		/// <param name="sValue">The input value.</param>
		public ColumnConfig( string sName, string sValue )
		{
			this.Column = sName;
			this.Value = sValue;
		}

		/// <summary>
		/// Column name.
		/// </summary>
		public string Column { get; set; }
		/// <summary>
		/// Input value.
		/// </summary>
		public Text Value { get; set; }
		/// <summary>
		/// Case sensitive flag.
		/// </summary>
		public bool CaseSensitive { get; set; }
		/// <summary>
		/// Expand umlauts flag.
		/// </summary>
		public bool GermanUmlauts { get; set; }
		/// <summary>
		/// Ignore leading character.
		/// </summary>
		public char LeadingChar { get; set; }
		/// <summary>
		/// Matching mode.
		/// </summary>
		public MatchMode MatchMode { get; set; }
		/// <summary>
		/// Search mode.
		/// </summary>
		public SearchMode SearchMode { get; set; }
		/// <summary>
		/// Minimal key length for completion.
		/// </summary>
		public int MinimalKeyLength { get; set; }
		/// <summary>
		/// Input characters to ignore.
		/// </summary>
		public string IgnoreInputCharacters { get; set; }
		/// <summary>
		/// Dictionary characters to ignore.
		/// </summary>
		public string IgnoreDictionaryCharacters { get; set; }
		/// <summary>
		/// Simple replacements.
		/// </summary>
		public string[] SimpleReplacements { get; set; }
		/// <summary>
		/// Replacementclasses.
		/// </summary>
		public string[] ReplacementClasses { get; set; }
		/// <summary>
		/// Flag to enable invers matching.
		/// </summary>
		public bool Excluding { get; set; }
	}

	/// <summary>
	/// String text object Text == String
	/// </summary>
	public class Text
	{
		/// <summary>
		/// The string.
		/// </summary>
		string _sText = "";

		/// <summary>
		/// Create an empty text.
		/// </summary>
		public Text()
		{
		}

		/// <summary>
		/// Set the value.
		/// </summary>
		/// <param name="sVal">The value.</param>
		void _SetText( string sVal )
		{
			// Null is stored as an empty string, so Value never returns null.
			if( sVal == null )
				sVal = "";
			// wegen Semantik-Unterschieden:
			sVal = sVal.Normalize( NormalizationForm.FormKC );
			_sText = sVal;
		}

		/// <summary>
		/// Create a text.
		/// </summary>
		/// <param name="sValue">The value.</param>
		public Text( string sValue )
		{
			this.Value = sValue;
		}

		/// <summary>
		/// The string value.
		/// </summary>
		public string Value
		{
			get { return _sText; }
			set { _SetText( value ); }
		}

		/// <summary>
		/// Convert to string.
		/// </summary>
		/// <returns>The string.</returns>
		public override string ToString()
		{
			return this.Value;
		}

		/// <summary>
		/// Implicit converter to string.
		/// </summary>
		/// <param name="o">The column value.</param>
		public static implicit operator string( Text o )
		{
			// A null Text converts to an empty string instead of null.
			if( o != null )
				return o.ToString();
			return "";
		}

		/// <summary>
		/// Implicit converter from string.
		/// </summary>
		/// <param name="val">The value.</param>
		public static implicit operator Text( string val )
		{
			// Strings are normalized on the way in, so a value read back can differ from the
			// string passed in.
			return new Text( val );
		}
	}

	/// <summary>
	/// Column match structure.
	/// </summary>
	struct ColMatch
	{
		/// <summary>
		/// Match text.
		/// </summary>
		internal string Value { get; set; }
		/// <summary>
		/// Match deviation.
		/// </summary>
		internal double Deviation { get; set; }
		/// <summary>
		/// Match index.
		/// </summary>
		internal int Index { get; set; }

		/// <summary>
		/// Do a comparison.
		/// </summary>
		/// <param name="x">Object x.</param>
		/// <param name="y">Object y.</param>
		internal static int Cmp( ColMatch x, ColMatch y )
		{
			// The sign is taken from the difference rather than returned as a cast, because a
			// difference below one would truncate to zero and count as equal.
			double d = x.Deviation - y.Deviation;
			if( d != 0 )
			{
				if( d > 0 )
					return 1;
				return -1;
			}
			// On equal deviation, the earlier found match sorts first.
			return x.Index - y.Index;
		}
	}
}
