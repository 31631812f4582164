using System;
using System.Collections.Generic;
using System.Drawing;
using BRAROZO.X4D.CAT.Internal;
using FTB = BRAROZO.X4D.CAT.FreeTextBuilder;

namespace BRAROZO.X4D.CAT.FreeText
{
    /// <summary>
    /// Object-oriented representation of a page of text in the <see cref="FreeText"/> object.
    /// The <see cref="Page"/> holds all information relevant to the page it represents.
    /// </summary>
    public class Page : SubText
    {
        /// <summary>
        /// Zero-based index into the owning FreeText; PageIndex adds the FreeText page offset to
        /// it, Index returns it unchanged.
        /// </summary>
        internal int _iPage;

        /// <summary>
        /// Keeps info about whether the page structure has been initialized.
        /// Used by lazy initialization procedure.
        /// </summary>
        internal bool _bInitialzed;

        /// <summary>
        /// Creates and initializes a <see cref="Page"/> instance.
        /// Must not be called from user code!
        /// </summary>
        internal Page(FreeText oFreeText, int iPage)
            : base(oFreeText)
        {
            // The index is only stored here; Beg and End stay unset until Init runs, either now
            // under AutoFill or lazily on first access.
            _iPage = iPage;

            // With AutoFill off, construction stays cheap and the page range is read only when
            // GetLines or another caller forces Init.
            if (oFreeText.AutoFill == true)
            {
                Init();
            }
        }

        /// <summary>
        /// Initializes internal components of the <see cref="FreeText.Page"/>.
        /// </summary>
        /// <remarks>
        /// This method is called by the constructor. It exists separately so that
        /// some copy operations can be done without it to gain speed.
        /// </remarks>
        internal  void Init()
        {
            // Init is idempotent, so GetLines can call it on every access without refilling the
            // page or reading its range again.
            if (_bInitialzed == true)
			{
                return;
			}

            // The disposed check comes before any Ftxt access, so a page kept after its FreeText
            // is disposed fails here and not inside the text store.
            _oFreeText.CheckDisposed("Page.Init()");

            // A page whose index is at or beyond the current page count has not been filled yet,
            // so it is filled on demand before its range is read.
            if (_iPage >= _oFtxt.PageCount())
            {
                // FillPage must run before PageBeg and PageEnd, otherwise they would be asked for
                // a page the store does not yet hold.
                _oFreeText.FillPage(_iPage);
            }

            // Beg and End are character positions that bound the whole page in the FreeText
            // character stream.
            Beg = _oFtxt.PageBeg(_iPage);
            End = _oFtxt.PageEnd(_iPage);
   
            _bInitialzed = true;
        }
                
        /// <summary>
        /// Returns a reference to a <see cref="FreeText.Line"/> object that 
        /// represents a line at a given position. 
        /// </summary>
        /// <remarks>
        /// Returns null if the requested Line is out of range.
        /// The total number of lines belonging to a page can be found from:
        /// <![CDATA[
        /// PageObject.Lines.Count
        /// ]]>
        /// </remarks>
        /// <param name="iLocLine">
        /// Local (page) position of the line.
        /// </param>
        internal Line GetLine(int iLocLine)
        {           
			// The result is discarded; the call only forces Init and brings the cached line list
			// in step with the current line count.
			GetLines ();

            // A negative index or one at or past the line count gives null rather than throwing.
            if (iLocLine < 0 || iLocLine >= _oLineList.Count)
            {
                return null;
            }
            else
            {
                return _oLineList[iLocLine];
            }
        }
        /// <summary>
        /// Line objects are cached and reused across calls, so a Line already handed out keeps its
        /// identity while the page's line count stays at or above its index.
        /// </summary>
        private List<Line> _oLineList = new List<Line>();
        
        /// <summary>
        /// Internal representation of the collection of lines composing a page. 
        /// </summary>
        private LineCollection GetLines()
        {
            // Line positions depend on the page range, so the page must be initialised before
            // lines are counted.
            if (_bInitialzed == false)
			{
                Init();
			}

            // The count is re-read on every call because AddSegment and AddRegion can change the
            // page's lines after the cache was built.
            int c = _oFtxt.PageLineCnt(_iPage);
            // When the page now has fewer lines, cached Line objects past the new count are
            // dropped. For example, a cache of 5 with c = 3 removes entries 3 and 4.
            if ( c < _oLineList.Count)
			{
                _oLineList.RemoveRange(c, _oLineList.Count - c);
            }
            else
            {
                // When the page has more lines, only the missing tail is created. Existing Line
                // objects keep the Beg and End they were given when they were built.
                for (int iLocLine = _oLineList.Count; iLocLine < c; iLocLine++)
			    {
                    _oLineList.Add(new Line(this, iLocLine));
                }
            }
            // Each call wraps the same cached list in a new collection.
            return new LineCollection(_oLineList);
          
        }

        /// <summary>
        /// Replaces existing page contents in the region defined by the argument with new
        /// recognition results. The substituted recognition results are copied from
        /// the provided <see cref="BRAROZO.X4D.CAT.Pages"/> object. 
        /// </summary>
        /// <exclude/>
        /// <param name="oPages">
        /// A <see cref="BRAROZO.X4D.CAT.Pages"/> instance from which the recognition results
        /// will be copied.
        /// </param>
        /// <param name="iPage">
        /// Index of the existing reco in the provided <see cref="BRAROZO.X4D.CAT.Pages"/> object. 
        /// Reco is inserted at the page indicated by this object.
        /// </param>
        /// <param name="sReco">
        /// Reco identifier of the recognition sesstion to which the text is substituted.
        /// A <see cref="FreeText"/> object has only one reco session. Pass the result of: FreeText.RecoId
        /// </param>
        /// <param name="oRegion">
        /// Array of bounding rectangles defining the region for the operation.
        /// </param>
        private void AddToPage(Internal.Pages oPages, int iPage, string sReco, Box[] oRegion,
            Box[] oInvRegion, int iRespectWordMode, int iMoveX, int iMoveY)
        {
            // The whole FreeText is filled before the store is changed, so no page is later filled
            // lazily on top of an edited text.
            _oFreeText.FillAll();
            // The boolean argument is always false on this path.
            _oFtxt.AddToPage(_iPage, oPages, iPage, sReco, false, oRegion, oInvRegion, iRespectWordMode, iMoveX, iMoveY);
            // Only End is refreshed; Beg is kept, so inserted text is treated as extending the
            // page at its end.
            End = _oFtxt.PageEnd(_iPage);
            // The segment cache is cleared because the page contents have changed.
            _oSegList = null;
        }

        /// <summary>
        /// The text is first built as a single reco in a temporary Pages object and then merged in
        /// through the regular AddToPage path. The temporary object is disposed on exit.
        /// </summary>
        private Segment AddSegment(string sText, Box oBox)
        {
            _oFreeText.FillAll();
            using (Internal.Pages oPages = new Internal.Pages())
            {
                string sReco = _oFreeText._sReco;
                // The temporary reco uses the FreeText's own reco id, so AddToPage merges the text
                // into that same session.
                oPages.CreateReco(0, sReco);
                oPages.AddArtificalText(0, sText, oBox);
                // Empty include and exclude regions, word mode 0 and no shift are passed, so
                // nothing is clipped or moved.
                this.AddToPage(oPages, 0, sReco, new Box[]{}, new Box[]{}, 0, 0, 0);

                // The Segment returned spans the full current page range from Beg to End, with
                // local index 0, not just the inserted text.
                return new Segment(_oFreeText, Beg, End, 0);
            }
        }

        /// <summary>
        /// Copies text from a another page. Inserts copied text at the end of the current page,
        /// inside a specified region. The copy is possibly done with translation. 
        /// </summary>
        /// <param name="oPage">
        /// Reference to a page object from which the text is copied.
        /// </param>
        /// <param name="oRegion">
        /// A given region to which the operation is confined. Only the text inside this region
        /// is copied.
        /// </param>
        /// <param name="iMoveX">
        /// Horizontal (in pixels) shift of the copied text.
        /// </param>
        /// <param name="iMoveY">
        /// Vertical (in pixels) shift of the copied text.
        /// </param>
        private void MyAddRegion(Page oPage, Region oRegion, int iMoveX, int iMoveY)
        {
            _oFreeText.FillAll();
            // Both FreeText objects are checked: this one through FillAll, and the source one
            // explicitly, since its Pages object is read directly.
            oPage._oFreeText.CheckDisposed("Page.MyAddRegion(Page,Region,int,int)");
            // The region is split into the boxes to include and the boxes to exclude.
            this.AddToPage(oPage._oFreeText._oPages, oPage._iPage, oPage._oFreeText._sReco, 
                oRegion.GetInclBoxes(), oRegion.GetExclBoxes(), 0, iMoveX, iMoveY);
        }

        /// <summary>
        /// Values of <see cref="Segment"/> properties Rectangles.
        /// </summary>
        private Rectangle[] GetRectangles()
        {
            // Boxes are collected line by line, in segment order within each line, and an empty
            // page gives an empty array.
            List<Rectangle> oRectList = new List<Rectangle>();
            foreach (Line oLine in this.Lines)
            {
                foreach (Segment oSegment in oLine.Segments)
                {
                    oRectList.Add(oSegment.BoundingBox);
                }
            }
            Rectangle[] oRectArray = new Rectangle[oRectList.Count];
            oRectList.CopyTo(oRectArray);
            return oRectArray;
        }

        /// <summary>
        /// Instantiates an <see cref="FreeTextBuilder.Page"/> abstract page object.
        /// </summary>
        private FTB.Page MakeAbstract()
        {
            // A new abstract page is built on every access and is not cached.
            return FreeTextBuilder.AbstractFreeText.BuildPage(_oFreeText._oPages, _iPage);
        }

        /// <summary>
        /// Values of <see cref="Page"/> property TextStructures.
        /// </summary>
        private TextStructureSet GetTextStructs()
        {
            _oFreeText.CheckDisposed("Page.GetTextStructs()");
            BRAROZO.X4D.CAT.Internal.Pages oPages = _oFreeText._oPages;
            string sReco = _oFreeText._sReco;
            // Structures are read for this page and for the FreeText's own reco only.
            return (BRAROZO.X4D.CAT.Internal.Help.GetTextStructs(oPages, _iPage, sReco));
        }

        /// <summary>
        /// Set methods for <see cref="Page"/> property TextStructures.
        /// </summary>
        private void SetTextStructs(TextStructureSet oStructureSet)
        {
            _oFreeText.CheckDisposed("Page.SetTextStructs(TextStructureSet)");
            BRAROZO.X4D.CAT.Internal.Pages oPages = _oFreeText._oPages;
            string sReco = _oFreeText._sReco;
            // The written structures are tied to this page and to the FreeText's reco id.
            BRAROZO.X4D.CAT.Internal.Help.SetTextStructs(oStructureSet, oPages, _iPage, sReco);
        }

        /// <summary>
        /// Values of <see cref="Page"/> property Logos.
        /// </summary>
        private List<Logo> GetLogos()
        {
            _oFreeText.CheckDisposed("Page.GetLogos()");
            BRAROZO.X4D.CAT.Internal.Pages oPages = _oFreeText._oPages;
            string sReco = _oFreeText._sReco;
            // Logos are read for this page and for the FreeText's own reco only.
            return BRAROZO.X4D.CAT.Internal.Help.GetLogos(oPages, _iPage, sReco);
        }

        /// <summary>
        /// Set methods for <see cref="Page"/> property Logos.
        /// </summary>
        private void SetLogos(List<Logo> oLogos)
        {
            _oFreeText.CheckDisposed("Page.SetLogos(List<Logo>)");
            BRAROZO.X4D.CAT.Internal.Pages oPages = _oFreeText._oPages;
            string sReco = _oFreeText._sReco;
            // The given list is written for this page under the FreeText's reco id.
            BRAROZO.X4D.CAT.Internal.Help.SetLogos(oLogos, oPages, _iPage, sReco);
        }

        /// <summary>
        /// Values of <see cref="Page"/> methods GetRecoId.
        /// </summary>
        private string _RecoIdFromDispName(string sName)
        {
            _oFreeText.CheckDisposed("RecoIdFromDispName(string)");
            return _oFreeText._oPages.RecoIdFromDispName(_iPage, sName);
        }

        /// <summary>
        /// Values of <see cref="Page"/> methods GetRecoNames.
        /// </summary>
        private System.Collections.ObjectModel.ReadOnlyCollection<string> _DispNamesFromRecoId(string sName)
        {
            _oFreeText.CheckDisposed("DispNamesFromRecoId(string)");
            // Aliases are looked up per page, so the same reco can carry different names on
            // different pages.
            string[] oAliases = _oFreeText._oPages.DispNamesFromRecoId(_iPage, sName);
            return new System.Collections.ObjectModel.ReadOnlyCollection<string>(oAliases);
        }

        /// <summary>
        /// Values of <see cref="Page"/> methods GetRecoNames.
        /// </summary>
        private System.Collections.ObjectModel.ReadOnlyCollection<string> _DispNamesOnPage()
        {
            _oFreeText.CheckDisposed("DispNamesOnPage()");
            string[] oAliases = _oFreeText._oPages.DispNamesOnPage(_iPage);
            return new System.Collections.ObjectModel.ReadOnlyCollection<string>(oAliases);
        }

        /// <summary>
        /// Values of <see cref="Page"/> methods GetRecoNames.
        /// </summary>
        private string _DispNameListFromRecoId(string sName)
        {
            _oFreeText.CheckDisposed("DispNameListFromRecoId(string)");
            string[] oAliasArray = _oFreeText._oPages.DispNamesFromRecoId(_iPage, sName);
            // With no aliases the result is null, not an empty string.
            if (oAliasArray.Length == 0)
            {
                return null;
            }
            // The names are joined with commas and no spaces. For example, { "a", "b" } becomes
            // "a,b".
            string sAliasList = oAliasArray[0];
            for (int i = 1; i < oAliasArray.Length; i++)
			{
                sAliasList += "," + oAliasArray[i];
			}            
            return sAliasList;
        }

        /// <summary>
        /// Set methods for <see cref="Page"/> methods SetRecoDispName.
        /// </summary>
        private void _SetRecoDispName(string sReco, string sDispName)
        {
            _oFreeText.CheckDisposed("SetRecoDispName(string,string)");
            _oFreeText._oPages.SetRecoDispName(_iPage, sReco, sDispName);
        }

        /// <summary>
        /// Set methods for <see cref="Page"/> methods SetRecoDispNames.
        /// </summary>
        private void _SetRecoDispNames(string sReco, string[] oDispNames)
        {
            _oFreeText.CheckDisposed("SetRecoDispName(string,string)");
            _oFreeText._oPages.SetRecoDispNames(_iPage, sReco, oDispNames);
        }

        /// <summary>
        /// Values of <see cref="Page"/> property BarcodeResults.
        /// </summary>
        private System.Collections.ObjectModel.ReadOnlyCollection<BarcodeResult> GetBarcodes()
		{
            // Barcodes are fetched once and cached. The cache is never cleared here, so later
            // edits to the page do not refresh it.
            if (_oBarcodes == null)
            {
                // There is no disposed check on this path.
                _oBarcodes = BRAROZO.X4D.CAT.Internal.Help.GetBarRecos(_oFreeText._oPages, _iPage);
            }
            // A read-only wrapper around the cached list is returned each time.
            return new System.Collections.ObjectModel.ReadOnlyCollection<BarcodeResult>(_oBarcodes);
		}
        private List<BarcodeResult> _oBarcodes;


        /// <summary>
        /// Page index.
        /// </summary>
        public int Index { get { return _iPage; } }

        /// <summary>
        /// Page index.
        /// </summary>
        public int PageIndex { get { return _iPage +_oFreeText._iPageOffset; } }

        /// <summary>
        /// Horizontal resolution in DPI.
        /// </summary>
        public int ResolutionX { get { return _oFreeText.ResX(_iPage); } }
        
        /// <summary>
        /// Vertical resolution in DPI.
        /// </summary>
        public int ResolutionY { get { return _oFreeText.ResY(_iPage); } }
        
        /// <summary>
        /// Image width in pixels.
        /// </summary>
        public int Width { get { return _oFreeText.Width(_iPage); } }
        
        /// <summary>
        /// Image height in pixels.
        /// </summary>
        public int Height { get { return _oFreeText.Height(_iPage); } }

        /// <summary>
        /// Rotation angle in degrees.
        /// </summary>
        public double Rotation { get { return _oFreeText.Rotation(_iPage); } }

        /// <summary>
        /// Enumerates lines on the current page.
        /// </summary>
        /// <seealso cref="LineCollection"/>
        public LineCollection Lines { get { return GetLines(); } }

        /// <summary>
        /// Adds a new text segment to the current page with the provided string
        /// and bounding rectangle.
        /// Returns a reference to a <see cref="Segment"/> object that represents the
        /// newly created segment.
        /// </summary>
        /// <param name="sText">
        /// String of characters to be inserted to the current page.
        /// </param>
        /// <param name="oBoundingBox">
        /// Bounding box used to insert the text.
        /// </param>
        public Segment AddSegment(string sText, Rectangle oBoundingBox)
        {
            // The rectangle is wrapped in a Box to go through the Box overload.
            Box oBox = new Box();
            oBox.Rectangle = oBoundingBox;
            return AddSegment(sText, oBox);
        }

        /// <summary>
        /// Adds text from another page to the current page. Affects
        /// only the text inside the defined <see cref="Region"/>. The whole
        /// text of the source page is added if <see cref="FreeText.Clip"/> and
        /// <see cref="FreeText.Region"/> are set to null.
        /// </summary>
        /// <param name="oPage">
        /// Source page.
        /// </param>
        /// <param name="oRegion">
        /// Clipping region.
        /// </param>
        public void AddRegion(Page oPage, Region oRegion)
        {
            AddRegion(oPage, oRegion, 0, 0);
        }

        /// <summary>
        /// Adds text from another page to the current page. Affects
        /// only the text inside the defined <see cref="Region"/>. The whole
        /// text of the source page is added if <see cref="FreeText.Clip"/> and
        /// <see cref="FreeText.Region"/> are set to null.
        /// </summary>
        /// <param name="oPage">
        /// The source page.
        /// </param>
        /// <param name="oRegion">
        /// Clipping region.
        /// </param>
        /// <param name="iMoveX">
        /// Horizontal shift of added text in pixels.
        /// </param>
        /// <param name="iMoveY">
        /// Vertical shift of added text in pixels.
        /// </param>
        public void AddRegion(Page oPage, Region oRegion, int iMoveX, int iMoveY)
        {
            // Shifts are in pixels and are applied to the copied text.
            MyAddRegion(oPage, oRegion, iMoveX, iMoveY);
        }
        
        /// <summary>
        /// Enumerates bounding rectangles of all text segments on the current page.
        /// </summary>
        public Rectangle[] Rectangles { get { return GetRectangles(); } }

        /// <summary>
        /// Returns the page fingerprint.
        /// </summary>
        public byte[] Fingerprint { get { return _oFreeText._oPages.GetLayout(_iPage, false); } }

        /// <summary>
        /// An <see cref="FreeTextBuilder.Page"/> instance reflecting all recognized
        /// fuzzy sets on the current page.
        /// </summary>
        public FTB.Page AbstractPage { get { return MakeAbstract(); } }

        /// <summary>
        /// A collection of <see cref="TextContentStructure"/>s on the page.
        /// </summary>
        public TextStructureSet TextStructures { get { return GetTextStructs(); } set { SetTextStructs(value); } }
        
        /// <summary>
        /// A collection of <see cref="Logo"/>s on the page.
        /// </summary>
        public List<Logo> Logos { get { return GetLogos(); } set { SetLogos(value); } }

        /// <summary>
        /// Returns the reco id for a provided display name reco.
        /// Reco ids are constants like <see cref="FreeText"/>.RecoId provided
        /// by the FreeText object at creation time. Display name reco ids
        /// are assigned to the FreeText object's original reco from the main CAT
        /// (reco001 is esually assumed to be the main reco).
        /// </summary>
        /// <param name="sDispName">
        /// Display name to be sought.
        /// </param>
        /// <returns>
        /// Reco id corresponding to the given name.
        /// </returns>
        public string GetRecoId(string sDispName)
        {
            return _RecoIdFromDispName(sDispName);
        }

        /// <summary>
        /// Given a reco id returns the list of display names with which that reco
        /// has been defined. Display name list is an old mechanism to use alias names.
        /// <see cref="GetRecoAliases(string)"/> should be used in new applications.
        /// </summary>
        /// <param name="sReco">
        /// Reco id for which the display name list will be retrieved.
        /// </param>
        /// <returns>
        /// List of display names.
        /// </returns>
        public System.Collections.ObjectModel.ReadOnlyCollection<string> GetRecoAliases(string sReco)
        {
            return _DispNamesFromRecoId(sReco);
        }

        /// <summary>
        /// Returns the list of display names for all recos on a page. Display name list
        /// is an old, discontinued, mechanism to use alias names. Only <see cref="GetRecoAliases(string)"/>
        /// should be used in new applications.
        /// </summary>
        /// <returns>
        /// List of all display names on a page
        /// </returns>
        public System.Collections.ObjectModel.ReadOnlyCollection<string> GetRecoAliases()
        {
            return _DispNamesOnPage();
        }

        /// <summary>
        /// Given a reco id returns the display name, where names are separated by commas,
        /// with which the reco has been defined. Display name mechanism is an old way to use
        /// alias names for recos. <see cref="GetRecoAliases(string)"/> should be used in new
        /// applications.
        /// </summary>
        /// <param name="sReco">
        /// Reco id for which display name string will be retrieved.
        /// </param>
        /// <returns>
        /// String containing comma separated display names.
        /// </returns>
        public string GetRecoAliasString(string sReco)
        {
            return _DispNameListFromRecoId(sReco);
        }

        /// <summary>
        /// Associates a display name with a reco id. Reco ids are constants like
        /// <see cref="FreeText"/>.RecoId provided by the FreeText object at creation time. Display name reco ids
        /// are assigned to the FreeText object's original reco from the main CAT
        /// (reco001 is esually assumed to be the main reco). Paswssing null for display name
        /// clears the display name settings for the reco id.
        /// </summary>
        /// <param name="sReco">
        /// Reco id with which the new display name will be associated. 
        /// </param>
        /// <param name="sDispName">
        /// Display name to be associated with the reco.
        /// </param>
        public void SetRecoAlias(string sReco, string sDispName)
        {
            _SetRecoDispName(sReco, sDispName);
        }

        /// <summary>
        /// Associates a list of display names with a reco id, overwritin previous associations.
        /// Reco ids are constants like <see cref="FreeText"/>.RecoId provided by the FreeText object at creation time. Display name reco ids
        /// are assigned to the FreeText object's original reco from the main CAT
        /// (reco001 is esually assumed to be the main reco). Paswssing null for display name
        /// clears the display name settings for the reco id.
        /// </summary>
        /// <param name="sReco">
        /// Reco id with which the new display name will be associated. 
        /// </param>
        /// <param name="oDispNames">
        /// Display name to be associated with the reco.
        /// </param>
        public void SetRecoAliases(string sReco, string[] oDispNames)
        {
            _SetRecoDispNames(sReco, oDispNames);
        }

        /// <summary>
        /// List of barcodes detected on the current <see cref="Page"/>.
        /// Barcode detection must be explicitly requested in the script 
        /// by passing the h_FOR_BAR_ALL_OR flag to the main search methods.
        /// </summary>
        /// <seealso cref="BarcodeResult"/>.
        public System.Collections.ObjectModel.ReadOnlyCollection<BarcodeResult> BarcodeResults { get { return GetBarcodes(); } }        
    }
}
