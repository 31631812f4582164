namespace BRAROZO.X4D.CAT.Iface
{
	using System;
	using System.Linq;
	using System.Collections.Generic;
	/// <summary>
	/// The master data.
	/// </summary>
	public class MasterData
	: IDisposable
	{
		/// <summary>
		/// The dataset.
		/// </summary>
		Database.DataSet _oDataSet = new Database.DataSet();

		/// <summary>
		/// Dispose the object.
		/// </summary>
		public void Dispose()
		{
			// Dispose may run more than once; the null check and the reset below make a second
			// call do nothing.
			if( _oDataSet != null )
				_oDataSet.Dispose();
			_oDataSet = null;
		}

		/// <summary>
		/// Initialize the object.
		/// </summary>
		/// <param name="oInterop">The interop object.</param>
		void _Init( Zendelor.DCat.Interop.IDatabase oInterop )
		{
			oInterop.Apply( "GetInterfaceName", null );
			if( oInterop.ErrorCode == 0 )
			{
				// Only this interface name lets the data set attach to the already loaded native
				// data through a pointer; any other name, or any failure on this path, falls
				// through to loading from the base directory.
				if( oInterop.Result == "BRAROZO.X4D.CAT.DCat2" ) // DCat version 2
				{
					oInterop.Apply( "GetInternalPointer", null );
					if( oInterop.ErrorCode == 0 )
					{
						long p;
						// The pointer arrives as decimal text; if it does not parse as a 64-bit
						// integer, the directory load below is used instead.
						if( Int64.TryParse( oInterop.Result, out p ) )
						{
							Internal.Hidden.SetInternalPointer( _oDataSet, (IntPtr)p );
							return;
						}
					}
				}
			}

			// If the base directory cannot be read either, the data set stays empty and no error
			// is raised, so later table lookups fail at the point of use.
			oInterop.Apply( "GetBaseDirectory", null ); // Masterdata directory
			if( oInterop.ErrorCode != 0 )
				return;
			string sDir = oInterop.Result;
			_oDataSet.LoadFromDirectory( sDir );
		}

		/// <summary>
		/// Retrieve tables.
		/// </summary>
		/// <returns>The tables.</returns>
		string[] _Tables()
		{
			List<string> ol = new List<string>();
			foreach( Database.Table o in _oDataSet.Tables )
				ol.Add( o.Name );
			return ol.ToArray();
		}

		/// <summary>
		/// Retrieve number of rows.
		/// </summary>
		/// <param name="sTable">The tablename.</param>
		/// <returns>The number of rows.</returns>
		int _Rows( string sTable )
		{
			// An unknown table name is not checked here; the outcome is whatever the data set
			// indexer does.
			Database.Table oT = _oDataSet[ sTable ];
			return oT.Rows.Count;
		}

		/// <summary>
		/// Retrieve columns.
		/// </summary>
		/// <param name="sTable">The tablename.</param>
		/// <returns>The columns.</returns>
		string[] _Columns( string sTable )
		{
			Database.Table oT = _oDataSet[ sTable ];
			List<string> ol = new List<string>();
			foreach( Database.Column o in oT.Columns )
				ol.Add( o.Name );
			return ol.ToArray();
		}

		/// <summary>
		/// Select a value.
		/// </summary>
		/// <param name="sTable">The tablename.</param>
		/// <param name="sColumn">The columnname.</param>
		/// <param name="iRowIdx">The row index.</param>
		/// <returns>The selected value.</returns>
		string _Select( string sTable, string sColumn, int iRowIdx )
		{
			Database.Table oT = _oDataSet[ sTable ];
			// The cell is cast straight to string, so a cell that is not a string makes the cast
			// fail.
			return (string)oT[ sColumn ][ iRowIdx ];
		}

		/// <summary>
		/// Convert column configuration to option object.
		/// </summary>
		/// <param name="oOptions">The configuration object.</param>
		/// <param name="oColCfg">The column configuration.</param>
		void _CvtColCfg( Database.Options oOptions, ColumnConfig oColCfg )
		{
			// Gaps are always switched off and distance always wins over length; only the settings
			// below come from the column configuration.
			oOptions.MaxGapSize = 0;
			oOptions.PreferDistOverLength = true;
			oOptions.IgnoreCase = !oColCfg.CaseSensitive;
			oOptions.ExpandUmlauts = oColCfg.GermanUmlauts;
			// A zero character means "no leading character to ignore", so the option keeps its
			// default.
			if( oColCfg.LeadingChar != 0 )
				oOptions.IgnoreLeadingCharacter = (Char)oColCfg.LeadingChar;
			// A minimal key length of one is skipped, as is a negative one; both leave the
			// option's default in place.
			if( ( oColCfg.MinimalKeyLength >= 0 )&&( oColCfg.MinimalKeyLength != 1 ) )
				oOptions.MinimalKeyLength = oColCfg.MinimalKeyLength;
			if( !String.IsNullOrEmpty( oColCfg.IgnoreInputCharacters ) )
				oOptions.IgnoreInputCharacters = new CharSet( oColCfg.IgnoreInputCharacters, false );
			if( !String.IsNullOrEmpty( oColCfg.IgnoreDictionaryCharacters ) )
				oOptions.IgnoreDictionaryCharacters = new CharSet( oColCfg.IgnoreDictionaryCharacters, false );
			if( ( oColCfg.SimpleReplacements != null )&&( oColCfg.SimpleReplacements.Length > 0 ) )
			{
				List<Replacement> o = new List<Replacement>();
				foreach( string s in oColCfg.SimpleReplacements )
				{
					// Each entry is one source character followed by its replacement text, e.g.
					// "ae" maps 'a' to "e". Shorter entries, and entries whose first element does
					// not come out as one UTF-16 unit, are dropped without notice.
					if( s.Length >= 2 )
					{
						CAT.Char c = new CAT.Char( s );
						if( c.ToString().Length == 1 )
						{
							string t = s.Substring( 1 );
							o.Add( new Replacement( c, t ) );
						}
					}
				}
				// Replacements are created only when at least one entry is valid, so a list made
				// only of invalid entries leaves the option untouched.
				if( o.Count > 0 )
				{
					if( oOptions.Replacements == null )
						oOptions.Replacements = new Replacements();
					oOptions.Replacements.SimpleReplacements = o;
				}
			}
			if( ( oColCfg.ReplacementClasses != null )&&( oColCfg.ReplacementClasses.Length > 0 ) )
			{
				if( oOptions.Replacements == null )
					oOptions.Replacements = new Replacements();
				List<string> ol = new List<string>( oColCfg.ReplacementClasses );
				oOptions.Replacements.ReplacementClasses = ol;
			}
			// Only Fuzzy and Sloppy set a local limit as well as a percentage; Risky sets a
			// percentage alone. Exact, and any mode not listed, keeps the defaults.
			switch( oColCfg.MatchMode )
			{
			case MatchMode.Safe:
				oOptions.MaxDeviation.Configuration = Deviation.OnePerFive;
				break;
			case MatchMode.Medium:
				oOptions.MaxDeviation.Configuration = Deviation.OnePerFour;
				break;
			case MatchMode.Fuzzy:
				oOptions.MaxDeviation.Local = LocalDeviation.TwoPerFive;
				oOptions.MaxDeviation.Percent = 20;
				break;
			case MatchMode.Sloppy:
				oOptions.MaxDeviation.Local = LocalDeviation.TwoPerFive;
				oOptions.MaxDeviation.Percent = 25;
				break;
			case MatchMode.Risky:
				oOptions.MaxDeviation.Percent = 33;
				break;
			case MatchMode.Regexp:
				oOptions.IsRegexp = true;
				break;
			case MatchMode.Exact:
				// same config
				break;
			}
			switch( oColCfg.SearchMode )
			{
			case SearchMode.WholeText:
				oOptions.Boundaries.Start = CAT.FreeText.Boundary.WithInput;
				oOptions.Boundaries.Stop = CAT.FreeText.Boundary.WithInput;
				break;
			case SearchMode.Completion:
				oOptions.Boundaries.Start = CAT.FreeText.Boundary.WithInput;
				oOptions.Boundaries.Stop = CAT.FreeText.Boundary.Completion;
				break;
			case SearchMode.WordWise:
				oOptions.Boundaries.Start = CAT.FreeText.Boundary.AtSeparator;
				oOptions.Boundaries.Stop = CAT.FreeText.Boundary.AtSeparator;
				break;
			// Unknown search modes are treated as whole text.
			default:
				oOptions.Boundaries.Start = CAT.FreeText.Boundary.WithInput;
				oOptions.Boundaries.Stop = CAT.FreeText.Boundary.WithInput;
				break;
			}
		}

		/// <summary>
		/// Match a column.
		/// </summary>
		/// <param name="sTable">The tablename.</param>
		/// <param name="oColCfg">The column configuration.</param>
		/// <param name="iMaxNumber">The maximum number of completions.</param>
		/// <returns>The selected values.</returns>
		string[] _ColumnMatch( string sTable, ColumnConfig oColCfg, int iMaxNumber )
		{
			List<string> ol = new List<string>();
			// Only the column named in the configuration is searched; its Value is the input text.
			Database.Column oCol = _oDataSet[ sTable ].Columns[ oColCfg.Column ];
			Database.Options oOptions = new Database.Options();
			_CvtColCfg( oOptions, oColCfg );
			List<ColMatch> ocm = new List<ColMatch>();
			string sInp = (string)oColCfg.Value;
			foreach( Database.Match o in oCol.Matches( sInp, oOptions ) )
			{
				ColMatch ocmt = new ColMatch();
				ocmt.Value = (string)o;
				// A match's deviation is the sum over all its captures, so lower means closer.
				foreach( Database.Capture oCap in o.Captures )
					ocmt.Deviation += oCap.Deviation;
				// The index records the order the engine found the match in, so the sort below
				// stays stable when two deviations are equal.
				ocmt.Index = ocm.Count;
				ocm.Add( ocmt );
			}
			ocm.Sort( ColMatch.Cmp );
			foreach( ColMatch ocmt in ocm )
			{
				ol.Add( ocmt.Value );
				// Zero or a negative limit returns every match.
				if( iMaxNumber > 0 )
					if( ol.Count >= iMaxNumber )
						break;
			}
			return ol.ToArray();
		}

		/// <summary>
		/// Do a lookup operation.
		/// </summary>
		/// <param name="oTabCfg">The table configuration.</param>
		/// <param name="oColCfgs">The configurations for column matching.</param>
		/// <returns>The matching row indices.</returns>
		int[] _Lookup( TableConfig oTabCfg, ColumnConfig[] oColCfgs )
		{
			Database.Table oTab = _oDataSet[ oTabCfg.Table ];
			using( Database.Lookup oLu = new Database.Lookup( oTab ) )
			{
				int iMax = oTabCfg.MaxMatchNumber;
				// A limit of zero or less returns every row in the engine's own order; a positive
				// limit also switches the engine to quality ordering and caps it there.
				if( iMax <= 0 )
					iMax = 0;
				else
				{
					oLu.SortingMode = Database.SortingMode.ByQuality;
					oLu.MaxMatchingRows = iMax;
				}
				foreach( ColumnConfig oC in oColCfgs )
				{
					// All column conditions go into one lookup; Excluding turns a column into a
					// condition that rows must not match.
					Database.LookupColumn o = oLu.AddMatchColumn( oC.Column, (string)oC.Value );
					_CvtColCfg( o.Options, oC );
					o.Excluding = oC.Excluding;
				}
				Database.RowMatchCollection oRMC = oLu.Matches();
				List<int> ol = new List<int>();
				foreach( Database.RowMatch oR in oRMC )
				{
					ol.Add( oR.Row.Index );
					// The cap is enforced here a second time, so the result never goes past iMax
					// even if the engine returns more rows.
					if( iMax > 0 )
						if( ol.Count >= iMax )
							break;
				}
				return ol.ToArray();
			}
		}

		/// <summary>
		/// Initialize a new instance.
		/// </summary>
		/// <param name="oInterop">The interop object.</param>
		public MasterData( Zendelor.DCat.Interop.IDatabase oInterop )
		{
			// Construction never throws on an unreachable source; see _Init for the fallback
			// order.
			_Init( oInterop );
		}

		/// <summary>
		/// Tables.
		/// </summary>
		public string[] Tables { get { return _Tables(); } }

		/// <summary>
		/// Retrieve number of rows.
		/// </summary>
		/// <param name="sTable">The tablename.</param>
		/// <returns>The number of rows.</returns>
		public int Rows( string sTable )
		{
			return _Rows( sTable );
		}

		/// <summary>
		/// Retrieve columns.
		/// </summary>
		/// <param name="sTable">The tablename.</param>
		/// <returns>The columns.</returns>
		public string[] Columns( string sTable )
		{
			return _Columns( sTable );
		}

		/// <summary>
		/// Select a value.
		/// </summary>
		/// <param name="sTable">The tablename.</param>
		/// <param name="sColumn">The columnname.</param>
		/// <param name="iRowIdx">The row index.</param>
		/// <returns>The selected value.</returns>
		public string Select( string sTable, string sColumn, int iRowIdx )
		{
			return _Select( sTable, sColumn, iRowIdx );
		}

		/// <summary>
		/// Match a column.
		/// </summary>
		/// <param name="sTable">The tablename.</param>
		/// <param name="oColConfig">The column configuration.</param>
		/// <param name="iMaxNumber">The maximum number of completions.</param>
		/// <returns>The column match.</returns>
		public string[] ColumnMatch( string sTable, ColumnConfig oColConfig, int iMaxNumber )
		{
			return _ColumnMatch( sTable, oColConfig, iMaxNumber );
		}

		/// <summary>
		/// Match a column.
		/// </summary>
		/// <param name="sTable">The tablename.</param>
		/// <param name="oColConfig">The column configuration.</param>
		/// <returns>The column match.</returns>
		public string[] ColumnMatch( string sTable, ColumnConfig oColConfig )
		{
			// Zero means no limit on the number of returned values.
			return _ColumnMatch( sTable, oColConfig, 0 );
		}

		/// <summary>
		/// Perform table lookup.
		/// </summary>
		/// <param name="oTableConfig">The table configuration.</param>
		/// <param name="oColConfigs">The configurations for column matching.</param>
		/// <returns>The matching rows.</returns>
		public int[] Lookup( TableConfig oTableConfig, ColumnConfig[] oColConfigs )
		{
			return _Lookup( oTableConfig, oColConfigs );
		}

		/// <summary>
		/// Perform table lookup.
		/// </summary>
		/// <param name="sTable">The tablename.</param>
		/// <param name="oColConfigs">The configurations for column matching.</param>
		/// <returns>The matching rows.</returns>
		public int[] Lookup( string sTable, ColumnConfig[] oColConfigs )
		{
			TableConfig oCfg = new TableConfig( sTable );
			return Lookup( oCfg, oColConfigs );
		}

		/// <summary>
		/// Perform table lookup.
		/// </summary>
		/// <param name="oTableConfig">The table configuration.</param>
		/// <param name="oColConfig">The configuration for column matching.</param>
		/// <returns>The matching rows.</returns>
		public int[] Lookup( TableConfig oTableConfig, ColumnConfig oColConfig )
		{
			return _Lookup( oTableConfig, new ColumnConfig[] { oColConfig } );
		}

		/// <summary>
		/// Perform table lookup.
		/// </summary>
		/// <param name="sTable">The tablename.</param>
		/// <param name="oColConfig">The configuration for column matching.</param>
		/// <returns>The matching rows.</returns>
		public int[] Lookup( string sTable, ColumnConfig oColConfig )
		{
			TableConfig oCfg = new TableConfig( sTable );
			return Lookup( oCfg, new ColumnConfig[] { oColConfig } );
		}
	}
}
