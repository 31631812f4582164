/*
 * Wraps a loaded free-text document in a tree of Page, Line and Segment objects and adds
 * page-level date, number and text-completion searches on top of it. FreeText owns the library
 * FreeTextLib.FreeText, which is filled by one of the three load calls, and every wrapper reaches
 * that object through its parent chain. Wrappers are built lazily and cached together with the
 * recognition alias (RecoName) current when they were created. Page reloads itself when the alias
 * changes, while Line and Segment throw from their checked members instead. SearchResults pairs
 * each library capture with a formatted string, and Completions turns matches or captures into
 * Snippet objects plus the prefix they all share.
 */
using BRAROZO.X4D.CAT.FreeText;
using BRAROZO.X4D.CAT.Internal.Xml;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Drawing;
using FreeTextLib = BRAROZO.X4D.CAT.FreeText;

namespace BRAROZO.X4D.CAT.Iface {
	public class FreeText : IDisposable {
		/// <summary>
		/// Built on the first access to Pages and reused after that; each Page in it keeps its own
		/// per-page caches.
		/// </summary>
		private ReadOnlyCollection<Page>	_oPageList;
		/// <summary>
		/// Internal so that Page can reach it through _oParent; it is created eagerly, so the load
		/// methods only fill an existing instance.
		/// </summary>
		internal FreeTextLib.FreeText		_oFreeText = new FreeTextLib.FreeText();

		/// <summary>
		/// Runs the library Dispose once and then nulls the field, so a repeated call does nothing.
		/// </summary>
		public void Dispose ()
		{
			if( _oFreeText != null )
			{
				_oFreeText.Dispose(); _oFreeText = null;
			}
		}
		/// <summary>
		/// Each public loader forwards to the matching private Load overload, which hands the
		/// source straight to the library object.
		/// </summary>
		public void	InitWithDelegate (GetPageBlobDelegate fGetPageBlob, int iPageCount)
		{
			Load( fGetPageBlob, iPageCount );
		}
		public void ReadFromFile (string sFile)
		{
			Load( sFile );
		}
		public void ReadFromBuffer (byte[] oBuffer)
		{
			Load( oBuffer );
		}
		public string WriteAsXmlString ()
		{
			return _ToXml();
		}

		private void Load (FreeTextLib.GetPageBlobDelegate fGetPageBlob, int iPageCount)
		{
			_oFreeText.InitWithDelegate( fGetPageBlob, iPageCount );
		}
		private void Load (string sFile)
		{
			_oFreeText.ReadFromFile( sFile );
		}
		private void Load (byte[] oBuf)
		{
			_oFreeText.ReadFromBuffer( oBuf );
		}
		/// <summary>
		/// Returns null for any index outside 0..PageCount-1, which is how Previous and Next give
		/// null at the first and last page; otherwise it returns a new Page on each call, not the
		/// instance cached for Pages.
		/// </summary>
		internal Page GetPage (int iPage)
		{
			return iPage < 0 || iPage >= _oFreeText.PageCount ? null : new Page( this, iPage );
		}
		/// <summary>
		/// Throws ApplicationException when the alias a wrapper recorded differs from the current
		/// one; two nulls compare equal and pass. Nulls are printed as "default" only after the
		/// comparison, so the message text never affects the check.
		/// </summary>
		internal void CheckSegmentation (string sObject, string sExpected, string sIs)
		{
			if( sExpected != sIs )
			{
				string		sFmt = "Object {0} is invalid because the segmentation has changed by switching the current reco from '{1}' to '{2}'.";
				if( sIs == null ) sIs = "default";
				if( sExpected == null ) sExpected = "default";
				string		sMsg = string.Format( sFmt, sObject, sExpected, sIs );
				throw new ApplicationException( sMsg );
			}
		}
		/// <summary>
		/// Builds one Page per library page on the first call; every call then returns a new
		/// read-only wrapper around the same cached list, so callers see the same Page instances.
		/// </summary>
		private ReadOnlyCollection<Page> _GetPages ()
		{
			if( _oPageList == null )
			{
				Page[]			oPages;
				
				oPages = new Page[_oFreeText.PageCount];
				for( int i = 0; i < oPages.Length; i++ )
				{
					oPages[i] = new Page( this, i );
				}
				_oPageList = new ReadOnlyCollection<Page>( oPages );
			}
			return new ReadOnlyCollection<Page>( _oPageList );
		}
		/// <summary>
		/// Emits one PAGE element per page, carrying Index and, when an alias is set, RecoName.
		/// Under it goes one VALUE element per segment of each line in line order, holding the
		/// segment box as LEFT, TOP, WIDTH and HEIGHT plus TEXT. Walking Pages and Lines loads
		/// every page and fills their caches.
		/// </summary>
		private string _ToXml ()
		{
			Root		oRoot = new Root();
			Node		oNode = new Node( oRoot );

			Node		oPageNode;
			Rectangle	oBox;
			Node		oValueNode;
			foreach( Page oPage in Pages )
			{
				oPageNode = oNode.CreateNewChild( "PAGE" );
				oPageNode.SetAttribute( "Index", oPage.Index.ToString() );

				if( RecoName != null ) oPageNode.SetAttribute( "RecoName", RecoName );

				foreach( Line oLine in oPage.Lines )
				{
					foreach( Segment oSegment in oLine.Segments )
					{
						oValueNode = oPageNode.CreateNewChild( "VALUE" );
						oBox = oSegment.BoundingBox;
						oValueNode.CreateNewChild( "LEFT", oBox.Left );
						oValueNode.CreateNewChild( "TOP", oBox.Top );
						oValueNode.CreateNewChild( "WIDTH", oBox.Width );
						oValueNode.CreateNewChild( "HEIGHT", oBox.Height );
						oValueNode.CreateNewChild( "TEXT", oSegment.Value );
					}
				}
			}
			oRoot.Print();
			return oRoot.SaveToString();
		}

		public ReadOnlyCollection<Page> Pages {
			get { return _GetPages(); }
		}
		public string Value {
			get { return _oFreeText.Value; }
		}
		/// <summary>
		/// Changing the alias changes which recognition result the wrappers see: each Page reloads
		/// on its next use, and existing Line and Segment wrappers throw from their checked
		/// members.
		/// </summary>
		public string RecoName {
			get { return _oFreeText.CurrentRecoAlias; }
			set { _oFreeText.CurrentRecoAlias = value; }
		}
	}
	/// <summary>
	/// Bound to library page Index but loads nothing until a member calls Init.
	/// </summary>
	public class Page {
		internal FreeText					_oParent;
		private ReadOnlyCollection<Line>	_oLines;
		private string						_sReco;
		private FreeTextLib.Page			_oPage;
		private int							_iIndex = -1;

		/// <summary>
		/// Records the alias current at construction; _oPage stays null until Init, so members that
		/// reach _oFreeText or _oFtxt need Init first.
		/// </summary>
		internal Page (FreeText oParent, int iIndex)
		{
			_oParent = oParent;
			_iIndex = iIndex;
			_sReco = Reco;
		}
		/// <summary>
		/// Loads the page on first use and again whenever the alias differs from the recorded one;
		/// clearing _oLines then forces Lines to rebuild against the reloaded page.
		/// </summary>
		private void Init ()
		{
			if( _oPage == null || _sReco != Reco )
			{
				_oGlbFreeText.LoadPage( Index );
				_oPage = _oGlbFreeText.Pages[Index];
				_sReco = Reco;
				_oLines = null;
			}
		}
		internal string Reco {
			get { return _oGlbFreeText.CurrentRecoAlias; }
		}
		/// <summary>
		/// Puts each library line at its LocalLineIndex, so the array follows that index rather
		/// than the enumeration order; a page that did not load yields an empty list.
		/// </summary>
		private ReadOnlyCollection<Line> _GetLines ()
		{
			Init();
			if( _oLines == null )
			{
				LineCollection		oLines;
				Line[]				oMyLines;

				if( _oPage == null )
				{
					oMyLines = new Line[0];
				}
				else
				{
					oLines = _oPage.Lines;
					oMyLines = new Line[oLines.Count];
					foreach( FreeTextLib.Line oLine in oLines )
					{
						oMyLines[oLine.LocalLineIndex] = new Line( this, oLine );
					}
				}
				_oLines = new ReadOnlyCollection<Line>( oMyLines );
				_sReco = Reco;
			}
			return _oLines;
		}
		/// <summary>
		/// Maps the library segments a region matches back to wrapper segments. For each hit it
		/// wraps the hit's line in a new Line and takes the segment of that line with the same Beg,
		/// so results hang off fresh Line objects, not the ones cached in Lines. A hit with no Beg
		/// match is dropped.
		/// </summary>
		private ReadOnlyCollection<Segment> _GetSegments (FreeTextLib.Region oRegion)
		{
			Init();
			if( _oPage == null ) return new ReadOnlyCollection<Segment>( new Segment[0] );

			ReadOnlyCollection<FreeTextLib.Segment>	oCaps = _oPage.GetSegments( oRegion );
			List<Segment>		oNewCaps = new List<Segment>();
			FreeTextLib.Line	oLine;
			Line				oLine2;
			foreach( FreeTextLib.Segment oSegment in oCaps )
			{
				oLine = _oPage.Lines[oSegment.LocalLineIndex];
				oLine2 = new Line( this, oLine );
				foreach( Segment oSeg2 in oLine2.Segments )
				{
					if( oSeg2._oSegment.Beg == oSegment.Beg )
					{
						oNewCaps.Add( oSeg2 );
						break;
					}
				}
			}
			return new ReadOnlyCollection<Segment>( oNewCaps );
		}

		/// <summary>
		/// A point is treated as a 1x1 rectangle at that position, so it matches segments touching
		/// that pixel.
		/// </summary>
		private ReadOnlyCollection<Segment> _TouchingSegments (Point oPoint)
		{
			Rectangle			oRect = new Rectangle( oPoint, new Size(1, 1) );
			FreeTextLib.Region	oRegion = new FreeTextLib.Region( oRect );
			oRegion.Capturing = CapturingMode.AllTouchingSegments;
			return _GetSegments( oRegion );
		}
		private ReadOnlyCollection<Segment> _TouchingSegments (Rectangle oRect)
		{
			FreeTextLib.Region	oRegion = new FreeTextLib.Region( oRect );
			oRegion.Capturing = CapturingMode.AllTouchingSegments;
			return _GetSegments( oRegion );
		}
		/// <summary>
		/// Unlike the touching variants, AllContainedSegments keeps only segments that lie wholly
		/// inside the rectangle.
		/// </summary>
		private ReadOnlyCollection<Segment> _RegionSegments (Rectangle oRect)
		{
			FreeTextLib.Region	oRegion = new FreeTextLib.Region( oRect );
			oRegion.Capturing = CapturingMode.AllContainedSegments;
			return _GetSegments( oRegion );
		}
		/// <summary>
		/// Walks lines and segments in order; a negative position yields null at once, and so does
		/// a position that no segment satisfies.
		/// </summary>
		internal Segment _FirstSegment (int iBeg)
		{
			if( iBeg < 0 ) return null;
			foreach( Line oLine in this.Lines )
			foreach( Segment oSegment in oLine.Segments )
			{
				// Returns the first segment on the page that starts at or after iBeg, or the first
				// that ends after it, whichever comes first.
				if( oSegment.Beg >= iBeg || iBeg < oSegment.End )
				{
					return oSegment;
				}
			}
			return null;
		}
		/// <summary>
		/// FindNearestSeg gives a character position for the point, and _FirstSegment turns it into
		/// the wrapper segment that covers or follows it.
		/// </summary>
		private Segment _NearestSegment (Point oPoint)
		{
			Init();
			int				iBeg = _oFtxt.FindNearestSeg( Index, oPoint.X, oPoint.Y );
			return _FirstSegment( iBeg );
		}
		/// <summary>
		/// Reads sFormat only for the order of the letters Y, M and D: each letter is kept once in
		/// aFmt, and each Y that follows the year slot raises iYLen. Every other character,
		/// lowercase letters included, is ignored.
		/// </summary>
		private SearchResults _SearchDates (string sFormat, char cSep)
		{
			Init();
			// The separators inside the format are ignored; results are joined by cSep, or by '-'
			// when cSep is '\0'.
			string			sSep = cSep == 0 ? "-" : cSep.ToString();
			int				iYLen = 0;
			char[]			aFmt = new char[4];
			int				iFmtLen = 0;

			if( !string.IsNullOrEmpty( sFormat ) )
			{
				char			c;
				int				iPtr;

				iFmtLen = 0;
				foreach( char cLetter in sFormat )
				{
					c = cLetter;
					if( "YMD".Contains( c.ToString() ) )
					{
						if( c == 'Y' && iFmtLen > 0 && c == aFmt[iFmtLen-1] )
						{
							iYLen ++;
						}
						else
						{
							iPtr = iFmtLen;
							while( iPtr-- > 0 ) if( aFmt[iPtr] == c ) break;

							if( iPtr < 0 ) aFmt[iFmtLen++] = c;
						}
					}
				}
				// A two-digit year needs exactly two Y's with all three letters present; any other
				// Y count gives four digits, and a format missing a letter falls back to year,
				// month, day with four digits. Example: "DD.MM.YY" gives aFmt D, M, Y and iYLen 2.
				if( iFmtLen != 3 )
				{
					iYLen = 0;
				}
				else if( ++iYLen != 2 )
				{
					iYLen = 4;
				}
			}
			if( iYLen == 0 )
			{
				iYLen = 4;  aFmt[0] = 'Y';  aFmt[1] = 'M';  aFmt[2] = 'D';
			}

			Extended.DateSearch					oDateSearch;
			Extended.CaptureCollection			oRes;

			oDateSearch = new Extended.DateSearch();
			// The region limits the date search to this page alone.
			oDateSearch.Region = new FreeTextLib.Region();
			oDateSearch.Region.FirstPage = Index;
			oDateSearch.Region.PageCount = 1;

			oRes = oDateSearch.Match( _oFreeText );

			List<string>		oFormats = new List<string>( oRes.Count );
			string				sVal;

			// Each capture's Result is read at fixed offsets: year from 0..3 (or 2..3 for a
			// two-digit year), month from 5..6 and day from 8..9, then reordered per aFmt. With
			// aFmt D, M, Y, iYLen 2 and cSep '/', each entry reads day/month/two-digit year.
			foreach( Extended.Capture oCap in oRes )
			{
				sVal = "";
				for( int i = 0; i < 3; i++ )
				{
					switch( aFmt[i] )
					{
						case 'Y':	sVal += iYLen == 4 ? oCap.Result.Substring( 0, 4 ) : oCap.Result.Substring( 2, 2 );  break;
						case 'M':	sVal += oCap.Result.Substring( 5, 2 );  break;
						case 'D':	sVal += oCap.Result.Substring( 8, 2 );  break;
					}
					if( i < 2 ) sVal += sSep;
				}
				oFormats.Add( sVal );
			}
			return new SearchResults( this, oRes, oFormats );
		}
		private SearchResults _SearchDecimals (char cDecimal, char cThousand)
		{
			Init();
			// A zero cDecimal means '.'. A thousands separator that is zero or equal to the
			// decimal character is dropped, so no grouping is done.
			char			cDec = cDecimal != 0 ? cDecimal : '.';
			string			sThou = (cThousand != 0 && cThousand != cDecimal) ? cThousand.ToString() : null;
			Extended.NumberSearch				oNrs;
			Extended.CaptureCollection			oRes;

			oNrs = new Extended.NumberSearch();
			oNrs.Region = new FreeTextLib.Region();
			oNrs.Region.FirstPage = Index;
			oNrs.Region.PageCount = 1;

			oRes = oNrs.Match( _oFreeText );

			List<string>		oFormats = new List<string>( oRes.Count );
			string				sVal;
			int					iBegL;

			foreach( Extended.Capture oCap in oRes )
			{
				// Results use '.' as the decimal point. iBegL marks where the integer part ends
				// (at the last '.', or at the end of the string), and every '.' is then replaced
				// by cDec.
				sVal = oCap.Result;
				iBegL = sVal.LastIndexOf( '.' );
				if( iBegL < 0 )
				{
					iBegL = sVal.Length;
				}
				else if( cDec != '.' )
				{
					sVal = sVal.Replace( '.', cDec );
				}
				if( sThou != null )
				{
					// Inserts the separator every three digits leftwards from iBegL. It stops when
					// the group would reach the string start or a non-digit precedes the group;
					// inserting at iBegL leaves the positions to its left unchanged. Example:
					// "1234567.89" with ',' and '.' becomes "1234567,89", then "1234.567,89", then
					// "1.234.567,89". "-123" stays as it is because '-' precedes the group.
					while( iBegL > 3 )
					{
						iBegL -= 3;
						if( !char.IsDigit( sVal[iBegL-1] ) ) break;
						sVal = sVal.Insert( iBegL, sThou );
					}
				}
				oFormats.Add( sVal );
			}
			return new SearchResults( this, oRes, oFormats );
		}
		private Completions _Completions (string sInput, int iMaxCount, bool bUnique, Rectangle oBox)
		{
			// A null or empty input returns an empty result without loading the page, and that
			// Completions constructor never touches the page's library objects.
			if( string.IsNullOrEmpty( sInput ) )
			{
				return new Completions( this, null, 0, false, new Internal.MatchInfo[0] );
			}
			// Init must come first because _oFtxt, and the _oFreeText used below, come from the
			// loaded page.
			Init();
			using( Internal.Data oCfg = new Internal.Data() )
			{
				FreeTextLib.Region	oRegion = null;
				// Spaces are expanded, and case is ignored when lowering the input changes
				// nothing.
				oCfg.SetToNewSucc( "TxtPar" );
				oCfg.CreateChildInt( "ExpandSpaces", 1 );
				if( sInput == sInput.ToLower() ) oCfg.CreateChildBool( "ExpandNoCase", true );
				oCfg.SetToPred();

				oCfg.SetToNewSucc( "MatchPar" );
				oCfg.CreateChildInt( "MinLenDict", 1 );

				// A region is built only when a box with positive width and height is given or the
				// document has more than one page. It is then limited to this page and set to
				// capture all touching words, and its settings and StartBound are written after
				// MinLenDict and before the closing SetToPred.
				if( oBox.Height > 0 && oBox.Width > 0 )
				{
					oRegion = new FreeTextLib.Region();
					oRegion.AddIncludingRectangle( oBox );
				}
				if( _oFreeText.PageCount > 1 )
				{
					if( oRegion == null ) oRegion = new FreeTextLib.Region();
					oRegion.FirstPage = Index;
					oRegion.PageCount = 1;
				}
				if( oRegion != null )
				{
					oRegion.Capturing = CapturingMode.AllTouchingWords;
					oRegion.DumpCfg( oCfg );
				}
				// Inputs that start with a digit or are shorter than four characters must match
				// from a word boundary, such as "ab" or "12 x".
				if( char.IsDigit( sInput[0] ) || sInput.Length < 4 )
				{
					oCfg.CreateChildStr( "StartBound", "AtWordBound" );
				}

				oCfg.SetToPred();

				Internal.MatchInfo[]	aMi = _oFtxt.SearchText( sInput, oCfg );

				return new Completions( this, sInput, iMaxCount, bUnique, aMi );
			}
		}
		/// <summary>
		/// The document owned by FreeText, usable before Init; _oFreeText below comes from the
		/// loaded page and needs Init.
		/// </summary>
		internal FreeTextLib.FreeText	_oGlbFreeText {
			get { return _oParent._oFreeText; }
		}
		internal FreeTextLib.FreeText _oFreeText {
			get { return _oPage._oFreeText; }
		}
		internal Internal.Ftxt	_oFtxt {
			get { return _oFreeText._oFtxt; }
		}

		public int Index {
			get { return _iIndex; }
		}
		public FreeText FreeText {
			get { return _oParent; }
		}
		public string Value {
			get { Init();  return _oPage.Value; }
		}
		public ReadOnlyCollection<Line> Lines {
			get { return _GetLines(); }
		}

		public Page Previous {
			get { return _oParent.GetPage( Index - 1 ); }
		}
		public Page Next {
			get { return _oParent.GetPage( Index + 1 ); }
		}

		public Segment NearestSegment (Point oPoint) {
			return _NearestSegment( oPoint );
		}
		public ReadOnlyCollection<Segment> TouchingSegments (Point oPoint) {
			return _TouchingSegments( oPoint );
		}
		public ReadOnlyCollection<Segment> TouchingSegments (Rectangle oRect) {
			return _TouchingSegments( oRect );
		}
		public ReadOnlyCollection<Segment> ContainedSegments (Rectangle oRect) {
			return _RegionSegments( oRect );
		}
		public SearchResults SearchDates (string sFormat, char cSep) {
			return _SearchDates( sFormat, cSep );
		}
		public SearchResults SearchDecimals (char cDecimal, char cThousand) {
			return _SearchDecimals( cDecimal, cThousand );
		}
		public Completions Completions (string sInput, int iMaxCount, bool bUnique, Rectangle oBoundingBox) {
			return _Completions( sInput, iMaxCount, bUnique, oBoundingBox );
		}
		public Completions Completions (string sInput, int iMaxCount, bool bUnique) {
			return _Completions( sInput, iMaxCount, bUnique, new Rectangle() );
		}
	}

	/// <summary>
	/// Wraps one library line under the alias current at creation; its checked members throw
	/// ApplicationException once that alias has changed.
	/// </summary>
	public class Line {
		private FreeTextLib.Line		_oLine;
		private ReadOnlyCollection<Segment>	_oSegments;
		private Page					_oParent;
		private string					_sReco;

		internal Line (Page oParent, FreeTextLib.Line oLine)
		{
			_oParent = oParent;
			_oLine = oLine;
			_sReco = Reco;
		}
		internal string Reco {
			get { return _oParent.Reco; }
		}
		/// <summary>
		/// Builds the segment wrappers once, each indexed by its position in the library line, and
		/// rebuilds them when the alias differs from _sReco.
		/// </summary>
		private ReadOnlyCollection<Segment>	_GetSegments ()
		{
			if( _oSegments == null || _sReco != Reco )
			{
				SegmentCollection	oSegments;
				oSegments = _oLine.Segments;

				Segment[]			oMySegments = new Segment[oSegments.Count];
				for( int i = 0; i < oSegments.Count; i++ )
				{
					oMySegments[i] = new Segment( this, i, oSegments[i] );
				}
				_oSegments = new ReadOnlyCollection<Segment>( oMySegments );
				_sReco = Reco;
			}
			return _oSegments;
		}
		private void CheckSegmentation ()
		{
			FreeText.CheckSegmentation( "Line", _sReco, Reco );
		}
		internal FreeTextLib.Line	FtxtLine {
			get { CheckSegmentation();  return _oLine; }
		}
		public int Index {
			get { return FtxtLine.LocalLineIndex; }
		}
		public int GlobalCharIndex {
			get { return FtxtLine.CharIndex; }
		}
		public int CommonLineIndex {
			get { return FtxtLine.CommonLineIndex; }
		}
		public Rectangle BoundingBox {
			get { return FtxtLine.BoundingBox; }
		}
		public string Value {
			get { return FtxtLine.Value; }
		}
		public Page Page {
			get { return _oParent; }
		}
		public FreeText FreeText {
			get { return _oParent.FreeText; }
		}
		public ReadOnlyCollection<Segment> Segments {
			get { return _GetSegments(); }
		}
		/// <summary>
		/// Looks the neighbour up in the page's cached Lines by LocalLineIndex; returns null before
		/// the first line and past the last one.
		/// </summary>
		public Line Previous {
			get {
				CheckSegmentation();
				int			iIndex = Index - 1;
				return iIndex < 0 ? null : _oParent.Lines[iIndex];  
			}
		}
		public Line Next {
			get {
				CheckSegmentation();
				int			iIndex = Index + 1;
				return iIndex >= _oParent.Lines.Count ? null : _oParent.Lines[iIndex];
			}
		}
	}

	/// <summary>
	/// Index is the position in the parent Line's Segments. Beg and End skip the alias check, so
	/// they never throw from it.
	/// </summary>
	public class Segment {
		internal FreeTextLib.Segment	_oSegment;
		private Line					_oParent;
		private string					_sReco;
		private int						_iIndex = -1;

		internal Segment (Line oParent, int iIndex, FreeTextLib.Segment oSegment)
		{
			_oParent = oParent;
			_iIndex = iIndex;
			_oSegment = oSegment;
			_sReco = Reco;
		}
		internal string Reco {
			get { return _oParent.Reco; }
		}
		private void CheckSegmentation ()
		{
			FreeText.CheckSegmentation( "Segment", _sReco, Reco );
		}
		private FreeTextLib.Segment	FtxtSegment {
			get { CheckSegmentation();  return _oSegment; }
		}
		internal int Beg {
			get { return _oSegment.Beg; }
		}
		internal int End {
			get { return _oSegment.End; }
		}
		public int Index {
			get { return _iIndex; }
		}
		public int GlobalCharIndex {
			get { return FtxtSegment.CharIndex; }
		}
		public Rectangle BoundingBox {
			get { return FtxtSegment.BoundingBox; }
		}
		public string Value {
			get { return FtxtSegment.Value; }
		}
		public Line Line {
			get { return _oParent; }
		}
		public Page Page {
			get { return _oParent.Page; }
		}
		public FreeText FreeText {
			get { return _oParent.FreeText; }
		}
		/// <summary>
		/// Steps through the parent line's cached Segments; returns null at either end and never
		/// crosses into another line.
		/// </summary>
		public Segment Previous {
			get {
				CheckSegmentation();
				int			iIndex = Index - 1;
				return iIndex < 0 ? null : _oParent.Segments[iIndex];  
			}
		}
		public Segment Next {
			get {
				CheckSegmentation();
				int			iIndex = Index + 1;
				return iIndex >= _oParent.Segments.Count ? null : _oParent.Segments[iIndex];
			}
		}
	}
	/// <summary>
	/// Pairs a library text span with a display value: RecoValue is the span's own recognized text,
	/// and Value is the formatted or extended string.
	/// </summary>
	public class Snippet {
		private ReadOnlyCollection<Segment>		_oSegments;
		private Page							_oPage;
		private FreeTextLib.SubText				_oTxt;
		private string							_sValue;

		internal Snippet (Page oPage, FreeTextLib.SubText oTxt, string sValue)
		{
			_oPage = oPage;
			_oTxt = oTxt;
			_sValue = sValue;
		}
		/// <summary>
		/// Orders by Value with string.CompareTo, which is culture-sensitive; Completions uses it
		/// both to sort and to drop duplicates.
		/// </summary>
		internal static int Cmp (Snippet x, Snippet y)
		{
			return x._sValue.CompareTo( y._sValue );
		}
		/// <summary>
		/// Collects, once, every segment whose half-open [Beg, End) overlaps the span. Lines ending
		/// at or before the span start are skipped, and within a line the scan stops at the first
		/// segment that starts at or after the span end.
		/// </summary>
		private ReadOnlyCollection<Segment>	_Segments ()
		{
			if( _oSegments != null ) return _oSegments;

			List<Segment>	oSegs = new List<Segment>();

			foreach( Line oLine in _oPage.Lines )
			{
				if( oLine.FtxtLine.End > _oTxt.Beg )
				{
					foreach( Segment oSegment in oLine.Segments )
					{
						if( oSegment._oSegment.End > _oTxt.Beg )
						{
							if( oSegment._oSegment.Beg >= _oTxt.End ) break;

							oSegs.Add( oSegment );
						}
					}
				}
			}
			_oSegments = new ReadOnlyCollection<Segment>( oSegs );
			return _oSegments;
		}
		public string Value {
			get { return _sValue; }
		}
		public Rectangle BoundingBox {
			get { return _oTxt.BoundingBox; }
		}
		public string RecoValue {
			get { return _oTxt.Value; }
		}
		public ReadOnlyCollection<Segment>	Segments {
			get { return _Segments(); }
		}
	}
	public class Completions {
		private ReadOnlyCollection<Snippet>		_oSnippets;
		private string							_sInput, _sUniquePart;

		/// <summary>
		/// Each match keeps its exact span as the snippet text, but Value runs from the match start
		/// to the position GetSegEnd gives for the match end, so it can reach past the typed text.
		/// </summary>
		internal Completions (Page oPage, string sInput, int iMaxCount, bool bUnique, Internal.MatchInfo[] oMatchArr)
		{
			List<Snippet>		oSnippets = new List<Snippet>();
			_sInput = sInput == null ? "" : sInput;

			foreach( Internal.MatchInfo oMi in oMatchArr )
			{
				FreeTextLib.SubText	oTxt = new FreeTextLib.SubText( oPage._oFreeText, oMi.Beg, oMi.End );
				int					iEnd;

				iEnd = oPage._oFreeText.GetSegEnd( oMi.End );
				string sValue = new FreeTextLib.SubText( oPage._oFreeText, oMi.Beg, iEnd ).Value;

				oSnippets.Add( new Snippet( oPage, oTxt, sValue ) );
			}
			Init( oSnippets, iMaxCount, bUnique );
		}
		/// <summary>
		/// Keeps capture i when its formatted string starts with the input and, if a box with
		/// positive size is given, that box fully contains the capture. Captures beyond the length
		/// of the formats array are ignored.
		/// </summary>
		internal Completions (Page oPage, string sInput, int iMaxCount, bool bUnique, Rectangle oBox, Extended.CaptureCollection oCaptures, string[] oFormats)
		{
			List<Snippet>		oSnippets = new List<Snippet>();
			bool				bUseBox = oBox.Height > 0 && oBox.Width > 0;

			_sInput = sInput == null ? "" : sInput;

			for( int i = 0; i < oCaptures.Count; i++ )
			{
				Extended.Capture	oCap;
				if( i >= oFormats.Length ) break;
				oCap = oCaptures[i];
				if( !bUseBox || oBox.Contains( oCap.BoundingBox ) )
				{
					if( oFormats[i].StartsWith( _sInput ) )
					{
						oSnippets.Add( new Snippet( oPage, oCap.SubText, oFormats[i] ) );
					}
				}
			}
			Init( oSnippets, iMaxCount, bUnique );
		}

		/// <summary>
		/// CompletionString is what every snippet shares after the input: the rest of the value
		/// when there is one snippet, otherwise the longest common run starting at the input's
		/// length. Example: input "12" with "12345" and "12367" gives "3", since the next position
		/// holds '4' in one and '6' in the other.
		/// </summary>
		private void Init (List<Snippet> oSnippets, int iMaxCount, bool bUnique)
		{
			_sUniquePart = "";
			if( oSnippets.Count > 0 )
			{
				if( oSnippets.Count == 1 )
				{
					_sUniquePart = oSnippets[0].Value.Substring( _sInput.Length );
				}
				else
				{
					int			iChar = _sInput.Length;
					string		sVal;
					char		c;

					while( true )
					{
						sVal = oSnippets[0].Value;
						if( iChar >= sVal.Length ) break;

						c = sVal[iChar];

						int			i;
						for( i = 1; i < oSnippets.Count; i++ )
						{
							sVal = oSnippets[i].Value;
							if( iChar >= sVal.Length || c != sVal[iChar] ) break;
						}
						if( i < oSnippets.Count ) break;

						_sUniquePart += c;  iChar++;
					}
					// The prefix is computed over all snippets before any are removed. With
					// bUnique, the sorted list is deduplicated in place by keeping each value
					// greater than the last one kept, stopping once iMaxCount are kept (no limit
					// when iMaxCount is zero or less). Example: A, A, B, C with a limit of 2 keeps
					// A and B.
					if( bUnique )
					{
						int				iCandidate;
						
						oSnippets.Sort( Snippet.Cmp );

						iCandidate = 0;

						for( int i = 1; i < oSnippets.Count; i++ )
						{
							if( iMaxCount > 0 && iCandidate + 1 >= iMaxCount ) break;

							if( Snippet.Cmp( oSnippets[iCandidate], oSnippets[i] ) < 0 )
							{
								oSnippets[++iCandidate] = oSnippets[i];
							}
						}
						iCandidate ++;
						oSnippets.RemoveRange( iCandidate, oSnippets.Count - iCandidate );
					}
					else if( iMaxCount > 0 && iMaxCount < oSnippets.Count )
					{
						// Without bUnique the list is only cut to iMaxCount; a single snippet is
						// never deduplicated or cut.
						oSnippets.RemoveRange( iMaxCount, oSnippets.Count - iMaxCount );
					}
				}
			}
			_oSnippets = new ReadOnlyCollection<Snippet>( oSnippets );
		}

		public string Input {
			get { return _sInput; }
		}
		public string CompletionString {
			get { return _sUniquePart; }
		}
		public ReadOnlyCollection<Snippet>	Sippets {
			get { return _oSnippets; }
		}
	}
	/// <summary>
	/// Holds one page's captures and their formatted strings, matched by index; every loop here
	/// stops at the shorter of the two.
	/// </summary>
	public class SearchResults {
		private Page							_oPage;
		private Extended.CaptureCollection		_oRes;
		private string[]						_oFormats;

		internal SearchResults (Page oPage, Extended.CaptureCollection oRes, List<string> oFormats)
		{
			_oPage = oPage;
			_oRes = oRes;
			_oFormats = oFormats.ToArray();
		}
		/// <summary>
		/// Completion here filters the formatted strings, not the recognized text, so the input
		/// must follow the format chosen for the search.
		/// </summary>
		private Completions _Completions (string sInput, int iMaxCount, bool bUnique, Rectangle oBoundingBox)
		{
			return new Completions( _oPage, sInput, iMaxCount, bUnique, oBoundingBox, _oRes, _oFormats );
		}

		/// <summary>
		/// A capture counts when its bounding box contains the point.
		/// </summary>
		private ReadOnlyCollection<Snippet> _TouchingSnippets (Point oPoint)
		{
			List<Snippet>		oCaptures = new List<Snippet>();
			Extended.Capture	oCap;

			for( int i = 0; i < _oRes.Count; i++ )
			{
				if( i >= this._oFormats.Length ) break;
				oCap = _oRes[i];

				if( oCap.BoundingBox.Contains( oPoint ) )
				{
					oCaptures.Add( new Snippet( _oPage, oCap.SubText, _oFormats[i] ) );
				}
			}
			return new ReadOnlyCollection<Snippet>( oCaptures );
		}
		/// <summary>
		/// Any overlap between a capture's box and the rectangle counts.
		/// </summary>
		private ReadOnlyCollection<Snippet> _TouchingSnippets (Rectangle oRect)
		{
			List<Snippet>		oCaptures = new List<Snippet>();
			Extended.Capture	oCap;

			for( int i = 0; i < _oRes.Count; i++ )
			{
				if( i >= this._oFormats.Length ) break;
				oCap = _oRes[i];

				if( oCap.BoundingBox.IntersectsWith( oRect ) )
				{
					oCaptures.Add( new Snippet( _oPage, oCap.SubText, _oFormats[i] ) );
				}
			}
			return new ReadOnlyCollection<Snippet>( oCaptures );
		}
		/// <summary>
		/// Only captures that lie entirely inside the rectangle count.
		/// </summary>
		private ReadOnlyCollection<Snippet> _RegionSnippets (Rectangle oRect)
		{
			List<Snippet>		oCaptures = new List<Snippet>();
			Extended.Capture	oCap;

			for( int i = 0; i < _oRes.Count; i++ )
			{
				if( i >= this._oFormats.Length ) break;
				oCap = _oRes[i];

				if( oRect.Contains( oCap.BoundingBox ) )
				{
					oCaptures.Add( new Snippet( _oPage, oCap.SubText, _oFormats[i] ) );
				}
			}
			return new ReadOnlyCollection<Snippet>( oCaptures );
		}

		public Completions Completions (string sInput, int iMaxCount, bool bUnique, Rectangle oBoundingBox) {
			return _Completions( sInput, iMaxCount, bUnique, oBoundingBox );
		}
		public Completions Completions (string sInput, int iMaxCount, bool bUnique) {
			return _Completions( sInput, iMaxCount, bUnique, new Rectangle() );
		}
		public ReadOnlyCollection<Snippet> TouchingSnippets (Point oPoint) {
			return _TouchingSnippets( oPoint );
		}
		public ReadOnlyCollection<Snippet> TouchingSnippets (Rectangle oRect) {
			return _TouchingSnippets( oRect );
		}
		public ReadOnlyCollection<Snippet> ContainedSnippets (Rectangle oRect) {
			return _RegionSnippets( oRect );
		}
	}
}
