namespace BRAROZO.X4D.CAT.Internal
{
	using System;
	using System.Collections.Generic;
	using System.Collections.Specialized;
	/// <summary>
	/// Some hidden methods.
	/// </summary>
	public class Hidden
	{
		/// <summary>
		/// Debug function.
		/// </summary>
		/// <param name="oCompletions">The object.</param>
		public static void Debug( Iface.Completions oCompletions )
		{
			// Sippets is the member name as declared on Completions.
			Console.WriteLine( "{0} Matches, CompletionString = '{1}'", oCompletions.Sippets.Count, oCompletions.CompletionString );
			int iIdx = 0;
			foreach( Iface.Snippet o in oCompletions.Sippets )
			{
				Console.WriteLine( "{0}: '{1}' {2} '{3}'", iIdx++, o.Value, o.BoundingBox, o.RecoValue );
			}
		}

		/// <summary>
		/// Enable debug output for evaluation.
		/// </summary>
		/// <param name="oConfig">The object.</param>
		/// <param name="bTrue">True to activate debug.</param>
		public static void SetDebugMatch( Search.Configuration oConfig, bool bTrue )
		{
			oConfig.DebugMatch = bTrue;
		}

		/// <summary>
		/// Enable debug output for configuration.
		/// </summary>
		/// <param name="oConfig">The object.</param>
		/// <param name="bTrue">True to activate debug.</param>
		public static void SetDebugCfg( Search.Configuration oConfig, bool bTrue )
		{
			oConfig.DebugCfg = bTrue;
		}

		/// <summary>
		/// Enable debug mode text extraction.
		/// </summary>
		/// <param name="oConfig">The object.</param>
		/// <param name="iMode">The debug mode.</param>
		public static void SetDebugTxt( Search.Configuration oConfig, int iMode )
		{
			oConfig.DebugTxt = iMode;
		}

		/// <summary>
		/// Set the special configuration.
		/// </summary>
		/// <param name="oConfig">The object.</param>
		/// <param name="oCfg">The special configuration.</param>
		public static void SetGalsaVelCfg( Search.Configuration oConfig, GalsaVelCfg oCfg )
		{
			oConfig._oGalsaVelCfg = oCfg;
		}

		/// <summary>
		/// Retrieve the special configuration.
		/// </summary>
		/// <param name="oConfig">The object.</param>
		/// <returns>The special configuration.</returns>
		public static GalsaVelCfg GetGalsaVelCfg( Search.Configuration oConfig )
		{
			return oConfig._oGalsaVelCfg;
		}

		/// <summary>
		/// Set the UseThreads flag.
		/// </summary>
		/// <param name="oTableSearch">The object.</param>
		/// <param name="bTrue">True to use threads.</param>
		public static void SetUseThreadsFlag( Search.TableSearch oTableSearch, bool bTrue )
		{
			oTableSearch._bUseThreads = bTrue;
		}

		/// <summary>
		/// Calculate the line flags.
		/// </summary>
		/// <param name="oPage">The image text.</param>
		/// <param name="oSearchArea">The search area.</param>
		/// <param name="iPositions">The number of positions.</param>
		/// <param name="uMissing">The missing columns.</param>
		/// <returns>The line flags.</returns>
		public static Dictionary<int,BitVector32> GetLineFlags( FreeText.Page oPage, FreeText.Region oSearchArea, out int iPositions, out BitVector32 uMissing )
		{
			// The final argument is always null here.
			return Search.Configuration.GetLineFlags( oPage, oSearchArea, out iPositions, out uMissing, null );
		}

		/// <summary>
		/// Check whether it is a simple text.
		/// </summary>
		/// <param name="oFreeText">The object.</param>
		public static bool IsSimple( FreeText.FreeText oFreeText )
		{
			return oFreeText._oFtxt.IsSimpleString;
		}

		/// <summary>
		/// Do a regular substitution.
		/// </summary>
		/// <param name="oSrc">The source FreeText.</param>
		/// <param name="oDst">The dest FreeText.</param>
		/// <param name="sXML">The XML configuration.</param>
		public static void RegSub( FreeText.FreeText oSrc, FreeText.FreeText oDst, string sXML )
		{
			// oDst always receives a copy of oSrc, even when there is no XML and so no
			// substitution.
			oDst.Load( oSrc );
			if( String.IsNullOrEmpty( sXML ) )
				return;
			using( Data oD = new Data( sXML ) )
				oSrc._oFtxt.RegSub( oDst._oFtxt, oD );
		}

		/// <summary>
		/// Do a regular substitution.
		/// </summary>
		/// <param name="oFtxt">The FreeText.</param>
		/// <param name="sXML">The XML configuration.</param>
		public static void RegSub( FreeText.FreeText oFtxt, string sXML )
		{
			if( String.IsNullOrEmpty( sXML ) )
				return;
			// Here source and destination are the same object, so the text is rewritten in place.
			using( Data oD = new Data( sXML ) )
				oFtxt._oFtxt.RegSub( oFtxt._oFtxt, oD );
		}

		/// <summary>
		/// Configure the max deviation.
		/// </summary>
		/// <param name="oDeviation">The deviation object.</param>
		/// <param name="iGlb">The global deviation mode.</param>
		/// <param name="iLoc">The local deviation mode.</param>
		/// <param name="iRescale">The rescale mode.</param>
		/// <param name="iPercent">The percent deviation.</param>
		public static void Configure( MaxDeviation oDeviation, int iGlb, int iLoc, int iRescale, int iPercent )
		{
			// The values are stored without any range check.
			oDeviation._iGlb = iGlb;
			oDeviation._iLoc = iLoc;
			oDeviation._iRescale = iRescale;
			oDeviation._iPercent = iPercent;
		}

		/// <summary>
		/// Set regular expression debug on/off.
		/// </summary>
		/// <param name="oOpt">The options.</param>
		/// <param name="bTrue">True to enalbe output.</param>
		public static void SetDebugRexp( RegularExpressions.Options oOpt, bool bTrue )
		{
			oOpt.DebugRexp = bTrue;
		}

		/// <summary>
		/// Enable debug output for configuration.
		/// </summary>
		/// <param name="oOpt">The options.</param>
		/// <param name="bTrue">True to activate debug.</param>
		public static void SetDebugCfg( RegularExpressions.Options oOpt, bool bTrue )
		{
			oOpt.DebugCfg = bTrue;
		}

		/// <summary>
		/// Set debug flags.
		/// </summary>
		/// <param name="oOpt">The options.</param>
		/// <param name="iFlags">The debug flags.</param>
		public static void SetDebugFlags( RegularExpressions.Options oOpt, int iFlags )
		{
			oOpt.DebugFlags = iFlags;
		}

		/// <summary>
		/// Print a capture collection.
		/// </summary>
		/// <param name="o">The capture collection.</param>
		public static void Prt( Extended.CaptureCollection o )
		{
			o.Prt();
		}

		/// <summary>
		/// Print a capture collection.
		/// </summary>
		/// <param name="o">The capture collection.</param>
		public static void Prt( Extended.BarcodeCaptureCollection o )
		{
			o.Prt();
		}

		/// <summary>
		/// Print the internal configuration.
		/// </summary>
		/// <param name="o">The search object.</param>
		public static void DebugCfg( Extended.NumberSearch o )
		{
			o.DebugCfg();
		}

		/// <summary>
		/// Print the internal configuration.
		/// </summary>
		/// <param name="o">The search object.</param>
		public static void DebugCfg( Extended.DateSearch o )
		{
			o.DebugCfg();
		}

		/// <summary>
		/// Print the internal configuration.
		/// </summary>
		/// <param name="o">The search object.</param>
		public static void DebugCfg( Extended.BarcodeSearch o )
		{
			o.DebugCfg();
		}

		/// <summary>
		/// Print a test configuration.
		/// </summary>
		/// <param name="o">The search object.</param>
		public static void MkTstCfg( Extended.NumberSearch o )
		{
			o.MkTstCfg();
		}

		/// <summary>
		/// Print a test configuration.
		/// </summary>
		/// <param name="o">The search object.</param>
		public static void MkTstCfg( Extended.DateSearch o )
		{
			o.MkTstCfg();
		}

		/// <summary>
		/// Print a test configuration.
		/// </summary>
		/// <param name="o">The search object.</param>
		public static void MkTstCfg( Extended.BarcodeSearch o )
		{
			o.MkTstCfg();
		}

		/// <summary>
		/// Check XML configuration by setting it twice.
		/// </summary>
		/// <param name="o">The object.</param>
		public static void ChkCfg( Extended.NumberSearch o )
		{
			// A round trip: the settings are written out, read into a new object and written out
			// again. Any difference means the read or the write loses or changes a setting, and
			// CmpCfg throws.
			string s0 = o.GetConfiguration();
			Extended.NumberSearch oS = new Extended.NumberSearch();
			oS.SetConfiguration( s0 );
			string s1 = oS.GetConfiguration();
			CmpCfg( s0, s1 );
		}

		/// <summary>
		/// Check XML configuration by setting it twice.
		/// </summary>
		/// <param name="o">The object.</param>
		public static void ChkCfg( Extended.DateSearch o )
		{
			string s0 = o.GetConfiguration();
			Extended.DateSearch oS = new Extended.DateSearch();
			oS.SetConfiguration( s0 );
			string s1 = oS.GetConfiguration();
			CmpCfg( s0, s1 );
		}

		/// <summary>
		/// Check XML configuration by setting it twice.
		/// </summary>
		/// <param name="o">The object.</param>
		public static void ChkCfg( Extended.BarcodeSearch o )
		{
			string s0 = o.GetConfiguration();
			Extended.BarcodeSearch oS = new Extended.BarcodeSearch();
			oS.SetConfiguration( s0 );
			string s1 = oS.GetConfiguration();
			CmpCfg( s0, s1 );
		}

		/// <summary>
		/// Compare object No. 2 against object No. 1.
		/// </summary>
		/// <param name="sXML_0">Object No. 1.</param>
		/// <param name="sXML_1">Object No. 2.</param>
		public static void CmpCfg( string sXML_0, string sXML_1 )
		{
			// The comparison is an exact ordinal string compare, so even a change in whitespace or
			// attribute order counts as a mismatch.
			if( sXML_0 != sXML_1 )
			{
				Console.WriteLine( "##################################################" );
				Console.WriteLine( "CONFIGURATION-TERROR!!!" );
				Console.WriteLine( "##################################################" );
				Console.WriteLine( sXML_0 );
				Console.WriteLine( "##################################################" );
				Console.WriteLine( sXML_1 );
				// Both texts are printed before throwing so the difference can be seen in the
				// console.
				throw new Exception( "CONFIGURATION-TERROR!!!" );
			}
		}

		/// <summary>
		/// Convert string to UTF-8.
		/// </summary>
		/// <param name="s">The string.</param>
		/// <returns>The utf-8 string.</returns>
		internal static byte[] ToUtf( string s )
		{
			// Null stays null rather than becoming an empty array.
			if( s == null )
				return null;
			// The buffer is sized exactly, so it carries no terminator or byte order mark.
			byte[] ab = new byte[ System.Text.Encoding.UTF8.GetByteCount( s ) ];
			System.Text.Encoding.UTF8.GetBytes( s, 0, s.Length, ab, 0 );
			return ab;
		}

		/// <summary>
		/// Retrieve configuration.
		/// </summary>
		/// <param name="oCfg">The search object.</param>
		/// <returns>The configuration.</returns>
		public static byte[] GetConfiguration( Extended.NumberSearch oCfg )
		{
			using( Data oD = new Data() )
			{
				oCfg.WriteData( oD );
				// The false flag is passed the same way in SetConfiguration, so a buffer written
				// here loads there.
				return oD.ToBuffer( false );
			}
		}

		/// <summary>
		/// Load configuration.
		/// </summary>
		/// <param name="oSearch">The search object.</param>
		/// <param name="oBuf">The configuration.</param>
		public static void SetConfiguration( Extended.NumberSearch oSearch, byte[] oBuf )
		{
			using( Data oD = new Data() )
			{
				oD.LoadFromBuffer( oBuf, false );
				oSearch.ReadData( oD );
			}
		}

		/// <summary>
		/// Retrieve configuration.
		/// </summary>
		/// <param name="oCfg">The search object.</param>
		/// <returns>The configuration.</returns>
		public static byte[] GetConfiguration( Extended.DateSearch oCfg )
		{
			using( Data oD = new Data() )
			{
				oCfg.WriteData( oD );
				return oD.ToBuffer( false );
			}
		}

		/// <summary>
		/// Load configuration.
		/// </summary>
		/// <param name="oSearch">The search object.</param>
		/// <param name="oBuf">The configuration.</param>
		public static void SetConfiguration( Extended.DateSearch oSearch, byte[] oBuf )
		{
			using( Data oD = new Data() )
			{
				oD.LoadFromBuffer( oBuf, false );
				oSearch.ReadData( oD );
			}
		}

		/// <summary>
		/// Retrieve internal pointer.
		/// </summary>
		/// <param name="oDataSet">The DataSet.</param>
		/// <returns>The internal pointer.</returns>
		public static IntPtr GetInternalPointer( Database.DataSet oDataSet )
		{
			return oDataSet._oDbBase.GetInternalPtr();
		}

		/// <summary>
		/// Load the DataSet.
		/// </summary>
		/// <param name="oDataSet">The DataSet.</param>
		/// <param name="p">The internal pointer.</param>
		public static void SetInternalPointer( Database.DataSet oDataSet, IntPtr p )
		{
			// The data set loads from the native pointer it is given; it does not read a
			// directory.
			oDataSet.Load( p );
		}

		/// <summary>
		/// Clear the cached data.
		/// </summary>
		/// <param name="oDataSet">The DataSet.</param>
		public static void ClearCache( Database.DataSet oDataSet )
		{
			oDataSet._oDbBase.ClearAllTableCaches();
		}

		/// <summary>
		/// Cache all columns.
		/// </summary>
		/// <param name="oDataSet">The DataSet.</param>
		/// <param name="sMemSize">The memory size for the cache, default is 0.04 for 4%.</param>
		public static void CacheAllColumns( Database.DataSet oDataSet, string sMemSize )
		{
			// The size goes in as text, e.g. "0.04" for four percent; it must be set before
			// caching begins, since it applies to the caching that follows.
			oDataSet._oDbBase.SetCacheSize( sMemSize );
			oDataSet._oDbBase.CacheAllTables();
		}

		/// <summary>
		/// Cache single table.
		/// </summary>
		/// <param name="oTable">The table.</param>
		/// <param name="sMemSize">The memory size for the cache, default is 0.04 for 4%.</param>
		public static void CacheTable( Database.Table oTable, string sMemSize )
		{
			// The cache size is set on the whole data set, so it affects every table, not only
			// this one.
			oTable._oDataSet._oDbBase.SetCacheSize( sMemSize );
			oTable._oDataSet._oDbBase.CacheTable( oTable._iTab );
		}

		/// <summary>
		/// Set globbing search mode.
		/// </summary>
		/// <param name="oOpt">The options.</param>
		public static void SetGlobbingMode( Database.Options oOpt )
		{
			// Mode 2 is the value this code uses for globbing.
			oOpt._iRexpMode = 2;
		}

		/// <summary>
		/// Set debug text options.
		/// </summary>
		/// <param name="oOpt">The options.</param>
		/// <param name="bTrue">True to print the configuration.</param>
		public static void SetDebugCfg( Database.Options oOpt, bool bTrue )
		{
			oOpt.DebugCfg = bTrue;
		}

		/// <summary>
		/// Set debug text options.
		/// </summary>
		/// <param name="oOpt">The options.</param>
		/// <param name="bTrue">True to print the configuration.</param>
		public static void SetDebugCfg( Database.Lookup oOpt, bool bTrue )
		{
			oOpt.DebugCfg = bTrue;
		}

		/// <summary>
		/// Set debug text options.
		/// </summary>
		/// <param name="oOpt">The options.</param>
		/// <param name="iMode">The debug text mode.</param>
		public static void SetDebugTxt( Database.Options oOpt, int iMode )
		{
			oOpt.DebugTxt = iMode;
		}

		/// <summary>
		/// Set the internal debug flags.
		/// </summary>
		/// <param name="oOpt">The options.</param>
		/// <param name="uFlags">The new debug flags.</param>
		public static void SetDebugFlags( Database.Options oOpt, uint uFlags )
		{
			oOpt.DebugFlags = uFlags;
		}
	}
}
