using System;
using System.Collections.Generic;

using BRAROZO.X4D.CAT;
using BRAROZO.X4D.CAT.FreeText;
using BRAROZO.X4D.CAT.Internal;


namespace BRAROZO.X4D.CAT.Database
{
	/// <summary>
	/// Optionen für die Kontrolle des Textmatchings auf die betreffenden Datensätze.<br/>
	/// Hier legt der Bediener fest, in welcher Art die Inputbuchstaben und <c>Freitext</c>-Buchstaben miteinander verglichen werden sollen.<br/>
	/// Die Inputoptionen erlauben im Gegensatz zum <c>Freitext</c> das Weglassen bestimmter Inputbuchstaben. Welche Buchstaben dies sind wird in <c>IgnoreInputCharacters</c> festgelegt.<br/>
	/// </summary>
	///
	public class Options
	{
		/// <summary>
		/// Konstruktor
		/// </summary>
		///
		public Options()
		{
			Boundaries					= new BRAROZO.X4D.CAT.FreeText.Boundaries();
			MaxDeviation				= new MaxDeviation();
			Region						= new BRAROZO.X4D.CAT.FreeText.Region();
			FilterColumns				= new List<FilterColumn>();

			MinimalKeyLength			= 1;
			// Default gap limit; the ColumnOptions constructor sets the same value, while the
			// RegexOptions constructor leaves it at 0.
			MaxGapSize					= 200;

			_iRexpMode					= 0;
		}
		/// <summary> Konstruktor </summary>
		public	Options(ColumnOptions iOptions)
		{
			MaxGapSize					= 200;
			// Init creates Boundaries, MaxDeviation and Region, but FilterColumns stays null in
			// this constructor.
			Init(iOptions);
		}
		/// <summary> Konstruktor </summary>
		internal Options(RegexOptions oOptions)
		{
			// Shares the MaxDeviation instance instead of copying it, and leaves Boundaries,
			// Region and FilterColumns null.
			MaxDeviation				= oOptions.MaxDeviation;
			IgnoreCase					= oOptions.IgnoreCase;
			ExpandUmlauts				= oOptions.ExpandUmlauts;
			IgnoreDictionaryWhitespace	= oOptions.IgnoreDictionaryWhitespace;
			// Characters ignored in the regex dictionary become ignored input characters here,
			// going through a string-to-CharSet conversion.
			IgnoreInputCharacters		= (CharSet)oOptions.IgnoreDictionaryCharacters;
			// Marks these options as regex options; IsRegexp reads this value.
			_iRexpMode					= 1;
		}
		
		/// <summary> Ignoriert die Verwendung von Groß- und Kleinbuchstaben. </summary>
		public bool IgnoreCase { get; set; }
		/// <summary> Ignoriert das Vorhandensein von Leerzeichen und Tabulatoren im Input. </summary>
		public bool IgnoreInputWhitespace { get; set; }
		/// <summary> Ignoriert das Vorhandensein von Leerzeichen und Tabulatoren im Dictionary von SmartCAT. </summary>
		public bool IgnoreDictionaryWhitespace { get; set; }
		/// <summary> Ignoriert das Vorhandensein von Sonderzeichen im Input. </summary>
		public CharSet IgnoreInputCharacters { get; set; }
		/// <summary> Ignoriert das Vorhandensein von Sonderzeichen im Dictionary. </summary>
		public CharSet IgnoreDictionaryCharacters { get; set; }
		/// <summary> Expandiert alle Umlaute in der Form "ä -> ae" </summary>
		public bool ExpandUmlauts { get; set; }
		/// <summary> Expandiert die in <c>CharSet</c> enthaltenen Zeichen in allen vorkommenden Unterscheidungsmodis. </summary>
		public Replacements Replacements
		{
			get { return _oRepl; }
			set { _oRepl = value; }
		}

		public CharSet AdditionalWordCharacters { get; set; }
		public CharSet AdditionalNonWordCharacters { get; set; }
		/// <summary> Spezifiziert zusätzliche Stop-Zeichen. Stop-Zeichen beenden das Keyword-Matching beim Betreten des jeweiligen Zeichens. </summary>
		public CharSet DictionaryStopCharacters { get; set; }
		
		public Char IgnoreLeadingCharacter { get; set; }
		/// <summary>	Ignoriert Zeichen am Anfang des OCR-Wortes. Nur der dem Anfang folgende Teil des Wortes wird für's Matching herangezogen. </summary>
		public CharSet TrimLeft { get; set; }
		/// <summary> Ignoriert Zeichen am Ende des OCR-Wortes. Nur der dem Ende vorangehende Teil des Wortes wird für's Matching herangezogen. </summary>
		public CharSet TrimRight { get; set; }

		public string TrimLeftString
		{
			get { return TrimLeft != null ? TrimLeft.SimpleString : ""; }
			// A null or empty string clears the set, so the getter then returns "" instead of
			// null.
			set { if (string.IsNullOrEmpty(value)) TrimLeft = null; else TrimLeft = new CharSet(value, false); }
		}
		public string TrimRightString
		{
			get { return TrimRight != null ? TrimRight.SimpleString : ""; }
			set { if (string.IsNullOrEmpty(value)) TrimRight = null; else TrimRight = new CharSet(value, false); }
		}

		/// <summary> Mindestlänge des ununterbrochenen Matches, welche die Match-Position eine Wort-Stopps festlegt. </summary>
		public int MinimalStopLength { get; set; }
		/// <summary> Mindestlänge des ununterbrochenen Matches, ab der ein Match zur Weiterbehandlung nach der Unscharfmode-Behandlung akzeptiert wird. </summary>
		public int MinimalMatchLength { get; set; }

		/// <summary> Ignoriert Schlüssel, die kürzer als der angefragte Text sind. 
		/// 1 entspricht dem Standardverhalten. </summary>
		public int MinimalKeyLength { get; set; }
		/// <summary> Längen- und Distanzbasierte Obergrenzen für unscharfe Matches, geteilt nach Unscharfemode. </summary>
		public MaxDeviation MaxDeviation { get; set; } 
		/// <summary> Bevorzugt ein Match aufgrund seiner Lage im Million-Scale vor einem Match aufgrund seiner Länge. </summary>
		public bool PreferDistOverLength { get; set; }
		/// <summary> maximale im Text zwischen dem Beginn des ersten Matches und dem Ende des letzten Matches </summary>
		public int MaxGapSize { get; set; }
		
		
		/// <summary> 
		/// Ermöglicht Zusammenfassung aller Zeichen im OCR-Text eines CharSets (z.B. ig) zu einem (z.B. g) im Schlüssel, auch Mehrzeichen-Multiplikationen (z.B. cL->d) sind möglich.
		/// Logik geht von hinten durch, aber besser vorne rauslassen.
		/// 
		/// VORSICHT: Wenn mit IGNORE_DIACRITICS gemacht wird und ist nötig sind ALLE Diakritika als "zu ignorieren"-Zeichen (02) anzugeben!
		/// </summary>
		public string[] MultiCharReplacements { get; set; } 

		/// <summary> Textueller Anfang für das Matching. </summary>
		internal int TextBeg { get; set; } 
		/// <summary> Länge für das Matching. </summary>
		internal int TextLength { get; set; } 
		/// <summary> Sucht nach den Keywords in angegebenen FreeText-Boundaries. Die Suche wird im Protoscan studiert.
		/// Mögliche Werte:
		/// - <see cref="Boundary.Anywhere"/>: Das Keyword darf an jeder Textstelle beginnen und aufhören
		/// (Standard-Additiv-Search).
		/// - <see cref="Boundary.WithWord"/>: Das Keyword darf nur innerhalb von Worten gefunden werden.
		/// - <see cref="Boundary.WithSegment"/>: Das Keyword darf nur innerhalb von Word-Bildern (im Gegensatz zu GUI-Worten) gefunden werden.
		/// - <see cref="Boundary.WithInput"/>: Für die Suche bekannten Freitext. In diesem Fall wird <c>Segment.IsBoundaryWithInput</c> gesetzt. 
		/// - <see cref="Boundary.AtSeparator"/>: Das Keyword muss mit einem Trennzeichen beginnen. 
		/// </summary>
		public Boundaries Boundaries { get; set; }

		/// <summary> zielt das Matching auf eine Line im Freitext, entweder wenn der angefragte Text fest auf eine Line eigeschränkt 
		/// oder alle vorkommenden Freitexte auf line-wise gematchte Segmenten eingeschränkt werden sollen </summary>
		public bool WithinLine { get; set; }
		/// <summary> zielt das Matching auf eine Line im Freitext, entweder wenn der angefragte Text fest auf eine Page eigeschränkt 
		/// oder alle vorkommenden Freitexte auf page-wise gematchte Segmenten eingeschränkt werden sollen </summary>
		public bool WithinPage { get; set; }
		public bool EnableBlockMatch { get; set; }

		/// <summary> Liefert die Regionen, in welchen Text gesucht werden soll (zusätzliche Filterung). </summary>
		public Region Region { get; set; } 
		/// <summary> Konfigurationsrelevante Attribute für die Suche in einer Ziel-Datenbank (Smart-Cat, VIST, ...) </summary>
		public string TargetConfig { get; set; }
		/// <summary> Gibt an, auf welches Ziel wir zugreifen wollen. </summary>
		public string TargetName { get { return GetTargetName(TargetConfig); } }
		public string		FilterRegex { get; set; }
		public RegularExpressions.RegexOptions FilterOptions { get; set; }
		public List<FilterColumn> FilterColumns { get; set; }
		/// <summary>
		/// Only mode 1 counts as regex; the setter maps true to 1 and false to 0.
		/// </summary>
		public bool	IsRegexp				// Regexp und Regexp alike ist gesetzt ?
		{
			get	{ return _iRexpMode == 1; }
			set { _iRexpMode = value ? 1 : 0; }
		}

		internal int[]			StartArr { get; set; } // Für abstrakte Regexp-Anfangszeichen
		internal int[]			StopArr { get; set; } // Für abstrakte Regexp-Endzeichen

		#region Copy
		/// <summary> Erstellt eine vollständige Kopie der übergebenen Instanz, sofern zum Zeitpunkt des Aufrufes die Instanz noch existiert.<br/>
		/// Keine Überführung in den Server ! </summary>
		/// <param name="o">the instance to copy or <c>null</c></param>
		/// <returns>The copy of the instance.</returns>
		public static Options Copy(Options o)
		{
			// A null argument returns null instead of throwing.
			if (o != null)
				return o.Clone();
			return null;
		}
		/// <summary> Erstellt eine vollständige Kopie der instanzierten Klasse.<br/>
		/// Keine Überführung in den Server ! </summary>
		/// <returns>The copy of the instance.</returns>
		Options Clone ()
		{
			var o					= new Options();

			o.IgnoreCase			= IgnoreCase;
			o.IgnoreInputWhitespace	= IgnoreInputWhitespace;
			o.IgnoreDictionaryWhitespace = IgnoreDictionaryWhitespace;
			o.ExpandUmlauts			= ExpandUmlauts;
			// The array reference is shared with the source, not copied element by element.
			o.MultiCharReplacements	= MultiCharReplacements;
			o.WithinLine			= WithinLine;
			o.WithinPage			= WithinPage;
			o.EnableBlockMatch		= EnableBlockMatch;

			o.IgnoreInputCharacters	= CharSet.Copy(IgnoreInputCharacters);
			o.IgnoreDictionaryCharacters = CharSet.Copy(IgnoreDictionaryCharacters);
			o.AdditionalWordCharacters = CharSet.Copy(AdditionalWordCharacters);
			o.AdditionalNonWordCharacters = CharSet.Copy(AdditionalNonWordCharacters);
			o.DictionaryStopCharacters = CharSet.Copy(DictionaryStopCharacters);

			o.MinimalStopLength		= MinimalStopLength;
			o.MinimalMatchLength		= MinimalMatchLength;
			o.TrimLeft				= CharSet.Copy(TrimLeft);
			o.TrimRight				= CharSet.Copy(TrimRight);

			o.Replacements			= BRAROZO.X4D.CAT.Replacements.Copy(Replacements);
			o.IgnoreLeadingCharacter = Char.Copy(IgnoreLeadingCharacter);

			o.MinimalKeyLength		= MinimalKeyLength;
			o.MaxDeviation			= MaxDeviation.Copy(MaxDeviation);
			o.MaxGapSize			= MaxGapSize;
			o.PreferDistOverLength	= PreferDistOverLength;

			o.Boundaries			= BRAROZO.X4D.CAT.FreeText.Boundaries.Copy(Boundaries);
			o.Region				= BRAROZO.X4D.CAT.FreeText.Region.Copy(Region);
			o.TargetConfig			= TargetConfig;

			o.FilterRegex			= FilterRegex;
			o.FilterOptions			= FilterOptions;
			// The filter list is shared, so changes to it show in both instances.
			o.FilterColumns			= FilterColumns;
			
			o.DebugCfg				= DebugCfg;
			o.DebugTxt				= DebugTxt;
			o.DebugFlags			= DebugFlags;

			o._iRexpMode			= _iRexpMode;
			// TextBeg and TextLength are not copied, so a clone always starts with both at 0.
			o._iMaxMatchCnt			= _iMaxMatchCnt;

			return o;
		}
		#endregion
		
		internal int				_iRexpMode;
		internal long				_iMaxMatchCnt;
		internal Replacements		_oRepl = new Replacements();
		
		/// <summary> Initialisiert die Instanz mit einer Menge ColumnOptions </summary>
		/// <param name="iOptions"></param>
		internal void	Init(ColumnOptions iOptions)
		{
			Boundaries				= new BRAROZO.X4D.CAT.FreeText.Boundaries();
			MaxDeviation			= new MaxDeviation();
			Region					= new BRAROZO.X4D.CAT.FreeText.Region();

			MinimalKeyLength		= 1;

			// Each flag is set only when all of its bits are present in the mask.
			IgnoreCase				= Test(iOptions, ColumnOptions.IgnoreCase);
			IgnoreInputWhitespace	= Test(iOptions, ColumnOptions.IgnoreInputWhitespace);
			WithinLine				= Test(iOptions, ColumnOptions.WithinLine);
			WithinPage				= Test(iOptions, ColumnOptions.WithinPage);
			ExpandUmlauts			= Test(iOptions, ColumnOptions.ExpandUmlauts);
			IgnoreDictionaryWhitespace = Test(iOptions, ColumnOptions.IgnoreDictionaryWhitespace);

			_iRexpMode				= 0;
		}
		static bool Test(ColumnOptions iOptions, ColumnOptions iOpt) { return (iOptions & iOpt) == iOpt; }
		static string GetTargetName(string sFmt)
		{
			string s				= DataSet.DecodeConfig(sFmt);

			// A missing or empty decoded configuration gives a null target name.
			if (String.IsNullOrEmpty(s))
				return null;

			using (Data oData = new Data(s))
				return oData.GetAttVal("Name");
		}

		internal bool		HasReplacements
		{
			get
			{
			return Replacements != null && !Replacements.Empty;
			}
		}

		#region Debug-Optionen. Nur von Experte zu verwenden.
		/// <summary> Gibt Auskunft darüber, ob der letzte Aufruf mit gesetzter Debug-Option konfiguriert wurde. </summary>
		internal bool		DebugCfg { get; set; }
		/// <summary> For debugging only: Text = Beginn der anzuzeigenden FreeText-Buchstaben. </summary>
		internal int		DebugTxt { get; set; }
		/// <summary> For debugging only: Bit-Verordnete Auflistung der gewünschten Debug-Informationen. </summary>
		internal uint		DebugFlags { get; set; }
		/// <summary> Entfernt alle unzulässigen internen Optionen aus der Instanz. </summary>
		internal void		ClearInternalOptions()
		{
			// Resets the internal text window and the debug flag; DebugTxt and DebugFlags are left
			// as they are.
			TextBeg				= 0;
			TextLength			= 0;
			DebugCfg			= false;
		}

		#endregion
	}
}
