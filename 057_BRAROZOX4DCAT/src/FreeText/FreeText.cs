/*
 * Wraps a page store (_oPages) and a text model (_oFtxt) and exposes their pages, lines, segments
 * and text, loaded from a file, buffer, stream, string, abstract, another instance or a per-page
 * blob delegate. Greedy loads fill _oPages, recompute comm lines and call SetReco(null), which
 * picks the first reco and runs ReInitFtxt and then ReInitPages to rebuild the Page list. Lazy
 * loads through a GetPageBlobDelegate start with placeholder Page objects and load page 0 into
 * this instance. Later pages get their own child FreeText until FillPageRange merges them into one
 * instance. Derived instances, reco sisters and page children are owned here and disposed on
 * Clear, on ReInitPages (derived and sisters only) and on disposal. Static helpers check whether
 * images already have a complete recognition result in a sibling .dft file.
 */
using System;
using System.IO;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Drawing;

using BRAROZO.X4D.CAT.Internal;
using BRAROZO.X4D.CAT.FreeTextBuilder;

namespace BRAROZO.X4D.CAT.FreeText
{
    public class FreeText : Hndl
    {
        // --------------------- static members --------------------- 
        
        #region static members

        //---------------------------------
        // Properties
        //---------------------------------

        public static string RejectSymbol
        {
            // The symbol lives in a static on Ftxt, so it is shared by every instance; Dbg and Fmt
            // convert it with Aux.StringToInt on each call, so a change affects all later
            // formatting.
            get { return Ftxt.RejectSymbol; }
            set { Ftxt.RejectSymbol = value; }
        }

        //-----------------------
        // Methods ...
        //-----------------------

        //---------------------------------
        // ... Working with Recoengines
        //---------------------------------

        public static bool RecoIsComplete(string sImage, RecoSetting[] oSettings)
        {
            // A temporary Pages is created and disposed for this one image; GetTifFilesForReco
            // reuses a single Pages across many images.
            using ( Internal.Pages oPages = new Internal.Pages() )
            {
                return RecoComplete(oPages, sImage, oSettings);
            }
        }

        public static string[] GetTifFilesForReco(string sPath, SearchOption oSearchOption, RecoSetting[] oSettings)
        {
            // Only files matching *.tif are listed; oSearchOption decides whether subdirectories
            // are searched too. The result keeps only images whose recognition is not complete.
            string[] oImages = Directory.GetFiles(sPath, "*.tif", oSearchOption);
            return UncompleteImages(oImages, oSettings);
        }

        //-----------------------
        // Helpers ...
        //-----------------------

        //---------------------------------
        // ... Computing Fingerprints
        //---------------------------------

        private static void CompCommLines(Internal.Pages oPages)
        {
            oPages.RecomputeCommLines(); 
        }

        //---------------------------------
        // ... Working with Recoengines
        //---------------------------------

        private static string DftFromImage(string sImage)
        {
            // Both the image and its companion file must exist, e.g. scans/a.tif maps to
            // scans/a.dft; a null return makes RecoComplete report the image as incomplete.
            if ( !File.Exists(sImage) ) return null;

            string sDft = Path.ChangeExtension(sImage, ".dft");
            if ( !File.Exists(sDft) ) return null;

            return sDft;
        }

        private static bool RecoComplete(Internal.Pages oPages, string sImage, RecoSetting[] oSettings)
        {
            string sDft = DftFromImage(sImage);
            if ( sDft == null ) return false;
            try
            {
                // A .dft that fails to load counts as incomplete instead of letting the exception
                // reach the caller.
                oPages.LoadFromFile(sDft);
            }
            catch
            {
                return false;
            }

            // With null settings, an existing and loadable .dft is enough. Null entries are
            // skipped, and the first setting whose reco is not complete ends the check with false,
            // e.g. {A, null, B} fails as soon as A or B is incomplete.
            if ( oSettings == null ) return true;
            foreach (RecoSetting rs in oSettings)
            {
                if ( rs != null && !oPages.RecoComplete(rs.Id, rs.DisplayName, rs.Barcode) ) return false;
            }

            return true;
        }

        private static bool RecoComplete(string sImage, RecoSetting[] oSettings)
        {
            // The same check as RecoIsComplete, also with its own short-lived Pages.
            using ( Internal.Pages oPages = new Internal.Pages() )
            {
                return RecoComplete(oPages, sImage, oSettings);
            }
        }

        private static string[] UncompleteImages(string[] oImages, RecoSetting[] oSettings)
        {
            List<string> oResult = new List<string>();

            // One Pages instance serves every image in the loop rather than one per file; the
            // result keeps the input order.
            using ( Internal.Pages oPages = new Internal.Pages() )
            {
                foreach (string sImage in oImages)
                {
                    if ( !RecoComplete(oPages, sImage, oSettings) ) oResult.Add(sImage);
                }
            }

            return oResult.ToArray();
        }

        #endregion static members

        // --------------------- private members: non-static --------------------- 

        #region private members

        //-----------------------
        // Properties 
        //-----------------------

        private ReadOnlyCollection<string> _GetRecoNames()
        {
            CheckDisposed("GetRecoNames()");
            
            // Names are read by index 0..RecoCount-1 and returned read-only; index 0 is the reco
            // that SetReco falls back to when given null or an empty string.
            int iCnt = _oPages.RecoCount();
            List<string> oResult = new List<string>(iCnt);
            for (int i = 0; i < iCnt; ++i) oResult.Add(_oPages.RecoName(i));
            return new ReadOnlyCollection<string>(oResult);
        }

        private ReadOnlyCollection<string> _AllDispNames()
        {
            CheckDisposed("AllDispNames()");

            // Backs GetRecoAliases, the names that alias mode in SetReco accepts.
            return new ReadOnlyCollection<string>(_oPages.AllDispNames());
        }

        //-----------------------
        // Methods
        //-----------------------

        internal void ReInitFtxt()
        {
            // The children are created between SetToNewSucc("TxtPar") and SetToPred(), and the
            // resulting parameters go to _oFtxt.Init together with _oPages and the current reco.
            // This must run again after every change of _sReco or _bUseRecoAlias, or the text
            // stays built for the old reco.
            using ( Data oParm = new Data() )
            {
                oParm.SetToNewSucc("TxtPar");
                oParm.CreateChildInt("ExpandSpaces", 1); // No tab support no matter what the setting is
                if ( _bUseRecoAlias )
                {
                    // UseRecoAlias is written only when true, so alias mode is off unless the flag
                    // is present.
                    oParm.CreateChildBool("UseRecoAlias", true);
                }

                oParm.SetToPred();
                _oFtxt.Init(_oPages, _sReco, oParm);
            }
        }

        internal void SetReco(string sReco, bool bUseRecoAlias)
        {
            // There are three cases. Null or empty selects the first stored reco, or null if there
            // is none, and forces name mode. A name not found by RecoIndex while bUseRecoAlias is
            // false switches to alias mode, e.g. an unknown "X" is then treated as an alias. Any
            // other value keeps the requested mode.
            CheckDisposed("SetReco(string)");
            if ( sReco == "" ) sReco = null; // Empty reco means default RECO  

            try
            {
                if ( String.IsNullOrEmpty(sReco) )
                {
                    sReco = _oPages.RecoCount() > 0 ? _oPages.RecoName(0) : null;
                    _bUseRecoAlias = false;
                }

                else if ( !bUseRecoAlias && _oPages.RecoIndex(sReco) < 0 )
                {
                    _bUseRecoAlias = true;
                }

                else
                {
                    // Only this branch returns early when nothing changes; the first two always
                    // rebuild, even if the result equals the current state.
                    if ( sReco == _sReco && bUseRecoAlias == _bUseRecoAlias ) return;
                    _bUseRecoAlias = bUseRecoAlias;
                }

                _sReco = sReco;
                // ReInitFtxt must come before ReInitPages, because ReInitPages counts pages from
                // _oFtxt when AutoFill is true. Lazy page children then receive the same reco and
                // mode, so all pages agree.
                ReInitFtxt();
                ReInitPages();

                if ( _oPageFreeTexts == null ) return;
                foreach (FreeText ft in _oPageFreeTexts)
                {
                    if ( ft != null ) ft.SetReco(_sReco, _bUseRecoAlias);
                }
            }
            catch (Exception oExc)
            {
                // Any failure, including one in a child page text, is rethrown as an
                // ApplicationException with the original as inner exception.
                string sMsg = Msg.ExTxt("FreeText.SetReco(string,bool)", null, null);
                throw new ApplicationException(sMsg, oExc);
            }
        }

        internal void SetReco(string sReco)
        {
            // Keeps the current mode, although the unknown-name rule in SetReco can still switch
            // it to alias mode.
            SetReco(sReco, _bUseRecoAlias);
        }

        private PageCollection GetPages()
        {
            CheckDisposed("GetPages()");

            // A new PageCollection is built over the live list on each call.
            return new PageCollection(_oPageList);
        }

        private Page AddEmptyPage()
        {
            string sCallFrom = CheckDisposed("AddEmptyPage()");

            int iPageIdx = _oPageList.Count;
            // The text model and the Page list must agree on the page count before a page is
            // appended.
            Msg.Assert(_oFtxt.PageCount() == iPageIdx, "CheckPageCount", sCallFrom);
            
            // The new empty page takes the size and resolution of page 0 of _oPages. For the very
            // first page, SetReco then reapplies the reco and rebuilds the text.
            _oFtxt.AddPage(_oPages.Width(0), _oPages.Height(0), _oPages.ResX(0), _oPages.ResY(0), 
                           _sReco);
            if ( iPageIdx == 0 ) SetReco(_sReco);

            Page oPage = new Page(this, iPageIdx);
            _oPageList.Add(oPage);
            return oPage;
        }

        /// <summary>
        /// The file, buffer and stream loads share one sequence. Clear(true) drops reco and lazy
        /// state, the raw pages are loaded and comm lines recomputed, and SetReco(null) selects the
        /// first reco in the loaded data and rebuilds text and pages.
        /// </summary>
        private void Load(string sFile)
        {
            CheckDisposed("Load(string)");
            Clear(true);
            _oPages.LoadFromFile(sFile);
            CompCommLines(_oPages);
            SetReco(null);
        }

        private void Load(byte[] oBuf) 
        {
            CheckDisposed("Load(byte[])");
            Clear(true);
            _oPages.LoadFromBuffer(oBuf);
            CompCommLines(_oPages);
            SetReco(null);
        }

        private void Load(Stream oStream) 
        {
            CheckDisposed("Load(Stream)");
            Clear(true);
            _oPages.Load(oStream);
            CompCommLines(_oPages);
            SetReco(null);
        }

        private void LoadFromString(string sText)
        {
            CheckDisposed("LoadFromString(string)");
            Clear(true);
            // Only the text model is filled from the string; _oPages stays empty and no reco is
            // set. ReInitPages then takes the page count from _oFtxt, and ToString uses mode 0
            // because IsFromString is set.
            _oFtxt.Init(sText);
            ReInitPages();
        }

        private void Load(GetPageBlobDelegate fGetPageBlob, int iPageCnt, string sReco, 
                          bool bUseRecoAlias)
        {
            const string sFuncName = "Load(GetPageBlobDelegate,int,string)"; // For diagnostics
            if ( sReco == "" ) sReco = null;  // To be well defined

            CheckDisposed(sFuncName);
            Clear(true);

            // A count of zero or less leaves the instance empty and greedy, since Clear already
            // reset the delegate. This test runs before the null check, so a null delegate with
            // count 0 does not throw.
            if ( iPageCnt <= 0 ) return;
            if ( fGetPageBlob == null ) throw new ArgumentNullException("fGetPageBlob");

            _fGetPageBlob = fGetPageBlob;
            _sReco = sReco;
            _bUseRecoAlias = bUseRecoAlias;
            // One slot per page for child texts, and one placeholder Page per page. FillPage(0)
            // then loads page 0 into this instance; e.g. iPageCnt 3 gives three placeholders,
            // slots [null, null, null], and page 0 loaded.
            _oPageFreeTexts = new FreeText[iPageCnt];

            for (int i = 0; i < iPageCnt; ++i) _oPageList.Add(new Page(this, i));
            FillPage(0);
        }

        internal void Load(FreeText oFreeText)
        {
            string sCallFrom = CheckDisposed("Load(FreeText)");
            oFreeText.CheckDisposed(sCallFrom);
            Clear(true);

            // A lazy source hands over only its delegate, page count, reco and mode, so this
            // instance fetches pages again itself; pages the source already filled are not copied.
            if ( oFreeText._fGetPageBlob != null ) // Case: Lazy load
            {
                Load(oFreeText._fGetPageBlob, oFreeText.PageCount, oFreeText._sReco, 
                     oFreeText._bUseRecoAlias);
                return;
            }

            // Case: Explicit load
            _oPages.CopyFrom(oFreeText._oPages);
            _oFtxt.CopyFrom(oFreeText._oFtxt);
            _sReco = oFreeText._sReco;
            _bUseRecoAlias = oFreeText._bUseRecoAlias;
            ReInitPages();
        }

        // Sloppy kopiert eine Page komplett mit Dft-Inhalt, macht aber das ReInitialize nicht
        private void _CopyPage(Page oSrcPage, int iDstIdx, bool bSloppy)
        {
            string sCallFrom = CheckDisposed("_CopyPage(oSrcPage,int)");
            oSrcPage._oFreeText.CheckDisposed(sCallFrom);

            // The copy may enlarge _oPages; the Page list is then padded with Page objects up to
            // the new count. In sloppy mode the text model is not rebuilt, so ReInitialize must
            // follow, e.g. after a batch of copies.
            _oPages.CopyPage(iDstIdx, oSrcPage._oFreeText._oPages, oSrcPage._iPage);

            int iCnt = _oPages.PageCount();
            while ( _oPageList.Count < iCnt ) _oPageList.Add(new Page(this, _oPageList.Count));

            if ( !bSloppy ) ReInitFtxt();
        }

        private void Dump(string sFile)
        {
            CheckDisposed("Dump(string)");

            string sDir = Path.GetDirectoryName(sFile);
            // A missing target directory is created first; a bare file name has an empty directory
            // part and is written relative to the current directory.
            if ( !String.IsNullOrEmpty(sDir) && !Directory.Exists(sDir) ) Directory.CreateDirectory(sDir);

            _oPages.DumpToFile(sFile);
        }

        private byte[] Dump()
        {
            CheckDisposed("Dump()");
            return _oPages.DumpToBuffer();
        }

        private void Dump(Stream oStream)
        {
            CheckDisposed("Dump(Stream)");
            _oPages.Dump(oStream);
        }

        internal void CleanupDerived()
        {
            // Owned derived instances are disposed here, so references that callers still hold
            // point to disposed objects afterwards.
            if ( _oDerived == null ) return;
            foreach (FreeText oFreeText in _oDerived)
            {
                if ( oFreeText != null ) oFreeText.Dispose();
            }

            _oDerived = null;
        }

        internal void CleanupRecoSisters()
        {
            if ( _oRecoSisters == null ) return;

            foreach (FreeText oFreeText in _oRecoSisters)
            {
                if ( oFreeText != null ) oFreeText.Dispose();
            }

            _oRecoSisters = null;
        }

        private void CleanupPageFreeTexts()
        {
            if ( _oPageFreeTexts == null ) return;

            foreach (FreeText oPageFreeText in _oPageFreeTexts)
            {
                if ( oPageFreeText != null ) oPageFreeText.Dispose();
            }

            _oPageFreeTexts = null;
        }

        private void ReInitPages()
        {
            // Derived texts and reco sisters were built from the old state, so they are dropped;
            // page children are not touched here.
            CleanupDerived();
            CleanupRecoSisters();
            _oPageList.Clear();

            // In lazy mode the count is the planned page count from the slot array, not the number
            // of pages loaded so far.
            int iCnt = AutoFill 
                     ? _oFtxt.PageCount() 
                     : _oPageFreeTexts.Length;

            for (int i = 0; i < iCnt; ++i) _oPageList.Add(new Page(this, i));
        }

        private void BuildFrom(AbstractFreeText oSrc)
        {
            CheckDisposed("BuildFrom(AbstractFreeText.Document)");

            // No Clear is done here. The abstract writes its pages into _oPages, lines are
            // computed, and SetReco(_sReco) rebuilds text and pages.
            _oPageList.Clear();
            oSrc.BuildPages(_oPages);
            _oPages.ComputeLines();
            SetReco(_sReco);
        }

        private AbstractFreeText MakeAbstract(Internal.Pages oPages)
        {
            CheckDisposed("MakeAbstract(Pages)");

            AbstractFreeText oResult = new AbstractFreeText();
            oResult.BuildDocument(oPages);
            return oResult;
        }

        private string Dbg(bool bAsList)
        {
            int iRejectSymbol = Aux.StringToInt(RejectSymbol);
            // bAsList selects -1, otherwise 0 is passed to Prt.
            return _oFtxt.Prt(bAsList ? -1 : 0, iRejectSymbol);
        }

        private string Fmt(int iPageBeg, int iPageCnt)
        {
            CheckDisposed("Fmt(int, int)");

            // A positive count gives an exclusive end, e.g. (2, 3) gives 5; otherwise the count
            // itself (0 or negative) is passed as the end, so Format() passes (0, 0).
            int iPageEnd = iPageCnt > 0 ? iPageBeg + iPageCnt : iPageCnt;
            int iReject = Aux.StringToInt(RejectSymbol);
            return _oFtxt.Fmt(iPageBeg, iPageEnd, iReject);
        }

        private string ToString(bool bBest)
        {
            return ToString(bBest, 0, -1);
        }

        internal string ToString(bool bBest, int iBeg, int iEnd)
        {
            // Disposal sets _oFtxt to null, so a disposed instance returns an empty string here
            // before CheckDisposed is reached.
            if ( _oFtxt == null ) return "";
            CheckDisposed("ToString(bool,int,int)");

            // The mode is 0 for string-built text and 2 otherwise, and bit 1 is added when bBest
            // is false; e.g. .dft-based text read through Value uses mode 3.
            int iMode = _oFtxt.IsFromString ? 0 : 2;
            if ( !bBest ) iMode |= 1;
            return _oFtxt.ToString(iBeg, iEnd, iMode);
        }

        internal Box GetBox(int iBeg, int iEnd)
        {
            if ( _oFtxt == null ) return new Box();
            CheckDisposed("GetBox(int,int)");
            return _oFtxt.GetBox(iBeg, iEnd);
        }

        //-----------------------
        // Helpers 
        //-----------------------

        internal static bool Valid(FreeText oFreeText)
        {
            // The checks cover both this instance and its page store, because either can be
            // disposed on its own.
            if ( oFreeText == null ) return false;
            if ( oFreeText.Disposed ) return false;
            if ( oFreeText._oPages == null ) return false;
            if ( oFreeText._oPages.Disposed ) return false;

            return true;
        }

        internal static void CheckValid(FreeText oFreeText)
        {
            if ( oFreeText == null ) 
                throw new NullReferenceException(oFreeText.GetType().Name);

            if ( oFreeText.Disposed )
                throw new ObjectDisposedException(oFreeText.GetType().Name);

            if ( oFreeText._oPages == null )
                throw new NullReferenceException(oFreeText._oPages.GetType().Name);

            if ( oFreeText._oPages.Disposed )
                throw new ObjectDisposedException(oFreeText._oPages.GetType().Name);
        }

        internal int GetPageIndex(int iChr)
        {
            if ( _oFtxt == null ) return 0;
            CheckDisposed("GetPageIndex(int)");
            // For a lazy page child, _iPageOffset is its page in the parent, e.g. a char on the
            // child's page 0 for parent page 4 reports 4; GetLocalPageIndex leaves the offset out.
            return _oFtxt.CharToPage(iChr) + _iPageOffset;
        }

        internal int GetLocalPageIndex(int iChr)
        {
            if ( _oFtxt == null ) return 0;
            CheckDisposed("GetLocalPageIndex(int)");
            return _oFtxt.CharToPage(iChr);
        }

        internal int GetLineIndex(int iChr)
        {
            if ( _oFtxt == null ) return 0;
            CheckDisposed("GetLineIndex(int)");

            return _oFtxt.CharToLine(iChr);
        }

        internal int GetColIndex(int iChr)
        {
            if ( _oFtxt == null ) return 0;
            CheckDisposed("GetColIndex(int)");

            // The column is the offset from the first char of the line, e.g. a line starting at 40
            // and iChr 47 give 7.
            return iChr - _oFtxt.LineCharBeg(_oFtxt.CharToLine(iChr));
        }

        internal int ResX(int iPage)
        {
            if ( _oPages == null ) return 0;
            CheckDisposed("ResX(int)");
            return _oPages.ResX(iPage);
        }

        internal int ResY(int iPage)
        {
            if ( _oPages == null ) return 0;
            CheckDisposed("ResY(int)");
            return _oPages.ResY(iPage);
        }

        internal int Width(int iPage)
        {
            if ( _oPages == null ) return 0;
            CheckDisposed("Width(int)");
            return _oPages.Width(iPage);
        }

        internal int Height(int iPage)
        {
            if ( _oPages == null ) return 0;
            CheckDisposed("Height(int)");
            return _oPages.Height(iPage);
        }

        internal double Rotation(int iPage)
        {
            if ( _oPages == null ) return 0.0;
            CheckDisposed("Rotation(int)");
            return _oPages.Rotation(iPage);
        }

        internal Page GetPage(int iPage)
        {
            // An index outside the Page list, including placeholders, yields null.
            if ( iPage < 0 || iPage >= _oPageList.Count ) return null;

            // In lazy mode a page not yet merged into _oFtxt is fetched through FillPage; greedy
            // pages come straight from the list.
            if ( iPage >= _oFtxt.PageCount() && !AutoFill ) return FillPage(iPage);
            return _oPageList[iPage];
        }

        internal Line GetLine(int iLine)
        {
            CheckDisposed("GetLine(int)");

            int iPage = _oFtxt.LineToPage(iLine);
            Page oPage = GetPage(iPage);
            if ( oPage == null ) return null;

            int iLocalLine = iLine - oPage.LineIndex;
            return oPage.GetLine(iLocalLine);
        }

        internal int GetSegBeg(int iChr)
        {
            // The segment search spans the whole text, 0 to Size().
            return _oFtxt.GetSegBeg(iChr, 0, _oFtxt.Size());
        }

        internal int GetSegEnd(int iChr)
        {
            return _oFtxt.GetSegEnd(iChr, 0, _oFtxt.Size());
        }

        internal Segment GetSegment(int iBeg, int iEnd, int iLocIdx)
        {
            return new Segment(this, iBeg, iEnd, iLocIdx);
        }

        internal SegmentCollection GetSegments(int iBeg, int iEnd)
        {
            SubText oSubText = new SubText(this, iBeg, iEnd);
            return oSubText.Segments;
        }

        internal FreeText AddDerived()
        {
            CheckDisposed("AddDerived()");
            
            // The new instance is owned by this one and disposed by CleanupDerived, which Clear
            // and ReInitPages call, so it does not outlive a reload.
            if ( _oDerived == null ) _oDerived = new List<FreeText>();
            FreeText oResult = new FreeText();
            _oDerived.Add(oResult);
            return oResult;
        }

        internal FreeText DeriveNewReco(string sReco, bool bUseRecoAlias)
        {
            CheckDisposed("DeriveNewReco(string,bool)");
            if ( sReco == "" ) sReco = null; // empty reco means default RECO  
            // Null, empty or the current reco and mode return this instance itself.
            if ( sReco == null ) return this;
            if ( sReco == _sReco && bUseRecoAlias == _bUseRecoAlias ) return this;

            if ( _oRecoSisters == null ) _oRecoSisters = new List<FreeText>();
            // A cached sister with the same reco and mode is reused; otherwise a full copy gets
            // the new reco and is cached. Sisters are disposed on reload and on ReInitPages.
            foreach (FreeText oOld in _oRecoSisters)
            {
                if ( oOld._sReco == sReco && oOld._bUseRecoAlias == bUseRecoAlias ) return oOld;
            }

            FreeText oNew = new FreeText();
            oNew.Load(this);
            oNew.SetReco(sReco, bUseRecoAlias);
            _oRecoSisters.Add(oNew);
            return oNew;
        }

        //------------------------
        // Kampfadler
        //------------------------

        private void Clear(bool bAll)
        {
            // Children are disposed first, then the lists and data are cleared; bAll false keeps
            // reco, mode and delegate.
            CleanupPageFreeTexts();
            CleanupDerived();
            CleanupRecoSisters();

            _oPageList.Clear();
            _oPages.Clear();
            _oFtxt.Clear();
            if ( !bAll ) return;

            _sReco = null;
            _bUseRecoAlias = false;
            _fGetPageBlob = null;
        }

        //------------------------

        private Page AddPage(Internal.Pages oPages, int iSrcPage)
        {
            // The new page is stored at the current text page count, so pages are always merged in
            // order.
            int iDstPage = _oFtxt.PageCount();
            _oPages.CopyPage(iDstPage, oPages, iSrcPage);

            _oFtxt.AddPage(_oPages, iDstPage, _sReco, _bUseRecoAlias);

            Page oPage = new Page(this, iDstPage);
            // In lazy mode the page is initialised right away, because it replaces a placeholder
            // that was never filled.
            if ( !AutoFill ) oPage.Init(); // Case: Lazy load

            // The Page list may already hold a placeholder at this index (lazy mode); otherwise
            // the page must be the next one in line.
            if ( iDstPage < _oPageList.Count ) _oPageList[iDstPage] = oPage;
            else
            {
                Msg.Assert(iDstPage == _oPageList.Count, "CheckPageCount", "FreeText.AddPage");
                _oPageList.Add(oPage);
            }

            return oPage;
        }

        //------------------------

        private FreeText CreatePageFreeText(int iPage)
        {
            FreeText oPageFreeText = new FreeText();
            // Load(byte[]) picks the blob's first reco, so the parent reco and mode are applied
            // afterwards. The offset makes page indexes of the child report the parent's page
            // number.
            oPageFreeText.Load(_fGetPageBlob(iPage));
            oPageFreeText.SetReco(_sReco, _bUseRecoAlias);
            oPageFreeText._iPageOffset = iPage;

            _oPageFreeTexts[iPage] = oPageFreeText;
            // The placeholder is replaced by a Page over the child's only page, index 0.
            _oPageList[iPage] = new Page(oPageFreeText, 0);
            return oPageFreeText;
        }

        //------------------------

        internal Page FillPage(int iPage)
        {
            Page oPage;

            // Greedy mode has every page loaded already, so the lookup is direct.
            if ( _fGetPageBlob == null ) // Case: Greedy load
            {
                return GetPage(iPage); 
            }

            // Case: Lazy load

            if ( _oPageFreeTexts == null ) return GetPage(iPage); // Ooops 
            // Pages beyond the planned count do not exist.
            if ( iPage >= _oPageFreeTexts.Length ) return null;
            // This page is already merged into this instance's text.
            if ( iPage < _oFtxt.PageCount() ) return GetPage(iPage);

            // Page 0 is loaded into this instance itself rather than into a child, so later pages
            // can be merged onto it by FillPageRange.
            if ( iPage == 0 )
            {
                _oPages.LoadFromBuffer(_fGetPageBlob(iPage));
                CompCommLines(_oPages);

                if ( String.IsNullOrEmpty(_sReco) ) // Join and Split create FreeTexts with non-null empty Reco
                {
                    // Without a reco, the first stored one is used; an empty name is stored as
                    // null.
                    _sReco = _oPages.RecoName(0);
                    if ( _sReco == "" ) _sReco = null;
                }

                ReInitFtxt();
                oPage = new Page(this, iPage);
                oPage.Init();
                _oPageList[iPage] = oPage;
                return oPage;
            }

            FreeText oPageFreeText = _oPageFreeTexts[iPage];
            // A child that already exists is reused instead of fetching its blob again.
            if ( oPageFreeText != null ) return oPageFreeText.GetPage(0);

            CreatePageFreeText(iPage);
            return _oPageList[iPage];
        }

        internal FreeText FillPageRange(int iPage, int iPageCnt)
        {
            // Both tests treat a missing delegate or slot array as greedy, where every page is
            // present and this instance is returned.
            if ( _fGetPageBlob == null ) return this; // Case: Greedy load
            if ( _oPageFreeTexts == null ) return this; // Case: Greedy load

            // Case: Lazy load
            if ( iPage < 0 ) iPage = 0;
            // A count of 0 means up to the last page, e.g. PageCount 5 and iPage 2 give 3.
            if ( iPageCnt == 0 ) iPageCnt = PageCount - iPage;
            if ( iPageCnt <= 0 ) return this;

            int iEnd = iPage + iPageCnt;
            if ( iEnd > _oPageFreeTexts.Length )
                throw new ArgumentException("Argument to big", "iPageCnt");

            // Every requested page is already merged into this instance.
            if ( iEnd <= _oFtxt.PageCount() ) return this;

            if ( iPage < _oFtxt.PageCount() ) // Lazy case: Create up to maxpage
            {
                // Pages are merged into this instance in order until the range end, e.g. with 5
                // planned pages and only page 0 loaded, (0, 3) merges pages 1 and 2. Each child is
                // disposed after its page is copied, and its slot is cleared.
                while ( _oFtxt.PageCount() < iEnd )
                {
                    int iSrcPage = _oFtxt.PageCount();
                    FreeText oSrcText = _oPageFreeTexts[iSrcPage];
                    if ( oSrcText == null ) oSrcText = CreatePageFreeText(iSrcPage);
                    AddPage(oSrcText._oPages, 0);
                    oSrcText.Dispose();
                    _oPageFreeTexts[iSrcPage] = null;
                }

                return this;
            }

            // Lazy case: Create from requested page upto end of range
            for (int i = iPage; i < iEnd; ++ i)
            {
                if ( _oPageFreeTexts[i] == null ) CreatePageFreeText(i);
                // With the range starting past the merged pages, every page is merged into the
                // child of the first requested page instead. The count test keeps a page from
                // being added twice, e.g. for (3, 2) page 4 goes into child 3, which then covers
                // pages 3 and 4.
                if ( iPage < i && _oPageFreeTexts[iPage]._oFtxt.PageCount() <= i - iPage )
                {
                    _oPageFreeTexts[iPage].AddPage(_oPageFreeTexts[i]._oPages, 0);
                }
            }

            return _oPageFreeTexts[iPage];
        }

        internal void FillAll()
        {
            if ( _oPageFreeTexts == null ) return; // Case: Greedy load
            // When page 0 is already in this instance, this takes the ordered merge path and moves
            // every page here.
            FillPageRange(0, _oPageFreeTexts.Length);
        }
 
        //------------------------

        internal bool AutoFill { get { return _fGetPageBlob == null; } }

        #endregion private members

        // --------------------- public members --------------------- 

        public FreeText() {}

        /// <summary>
        /// Set to null once the instance is disposed; the null checks in ResX, Width, Height and
        /// similar members rely on that.
        /// </summary>
        internal Internal.Pages _oPages = new Internal.Pages();
        internal Ftxt  _oFtxt  = new Ftxt();
        internal bool _bInUse;
        internal int _iPageOffset; // needed for page specific free texts in the lazy greedy context
        internal string _sReco;
        internal bool _bUseRecoAlias;
        /// <summary>
        /// Non-null means lazy mode; AutoFill is its negation.
        /// </summary>
        internal GetPageBlobDelegate _fGetPageBlob;
        private List<FreeText> _oDerived;
        private List<FreeText> _oRecoSisters; // different RECOs 
        /// <summary>
        /// Lazy mode only: one slot per planned page, holding a child text or null when it is not
        /// yet created or already merged.
        /// </summary>
        private FreeText[] _oPageFreeTexts;
        /// <summary>
        /// One entry per page; in lazy mode some entries are placeholders until they are filled.
        /// </summary>
        private List<Page> _oPageList = new List<Page>();
        internal bool UsrFlag { get; set; }

        protected override void CleanupUnmanagedObjects()
        {
            // Owned child texts are disposed before the shared page store and text model.
            CleanupPageFreeTexts();
            CleanupDerived();
            CleanupRecoSisters();

            _oPages.Dispose();    
            _oPages = null;

            _oFtxt.Dispose();
            _oFtxt = null;
        }

        //-----------------------
        // Methods ...
        //-----------------------

        //---------------------------------
        // ... loading/saving
        //---------------------------------

        public void ReadFromFile(string sFile)
        {
            Load(sFile);
        }

        public void ReadFromBuffer(byte[] oBuf)
        {
            Load(oBuf);
        }

        public void ReadFromStream(Stream oStream)
        {
            Load(oStream);
        }

        public void WriteToFile(string sFile)
        {
            Dump(sFile);
        }

        public byte[] WriteToBuffer()
        {
            return Dump();
        }

        public void WriteToStream(Stream oStream)
        {
            Dump(oStream);
        }

        public void CopyFrom(FreeText oSrc)
        {
            Load(oSrc);
        }

        public void InitWithString(string sText)
        {
            LoadFromString(sText);
        }

        public void ReadFromAbstract(AbstractFreeText oSrc)
        {
            BuildFrom(oSrc);
        }

        public void InitWithDelegate(GetPageBlobDelegate fGetPageBlob, int iPageCnt)
        {
            Load(fGetPageBlob, iPageCnt, null, false);
        }

        public void CopyPage(Page oSrcPage, int iDstPageIdx)
        {
            // The text model is rebuilt right after the copy.
            _CopyPage(oSrcPage, iDstPageIdx, false);
        }

        public void CopyPageSloppy(Page oSrcPage, int iDstPageIdx)
        {
            // The text model is not rebuilt; ReInitialize must follow before text is read.
            _CopyPage(oSrcPage, iDstPageIdx, true);
        }

        public void ReInitialize()
        {
            // Rebuilds the text model only; the Page list is left as it is.
            ReInitFtxt(); 
        }

        //---------------------------------
        // ... Reco changing
        //---------------------------------

        public ReadOnlyCollection<string> RecoNames
        {
            get { return _GetRecoNames(); }
        }

        public string CurrentRecoName
        {
            // Name and alias share _sReco; the mode flag decides which getter returns it and which
            // one returns null.
            get { return !_bUseRecoAlias ? _sReco : null; }
            // Setting a name that RecoIndex does not find switches to alias mode, so
            // CurrentRecoAlias then returns the value.
            set { SetReco(value, false); }
        }

        public string CurrentRecoAlias
        {
            get { return _bUseRecoAlias ? _sReco : null; }
            set { SetReco(value, true); }
        }

        public ReadOnlyCollection<string> GetRecoAliases()
        {
            return _AllDispNames();
        }

        //---------------------------------
        // ... Text printing
        //---------------------------------

        public string Value
        {
            get { return ToString(false); } // Best result with rejects: bBest OR cleaned! 
        }

        public override string ToString()
        {
            return ToString(true);
        }

        public string Format()
        {
            // Passes (0, 0) to Fmt.
            return Fmt(0, 0);
        }

        public string Format(int iPage, int iPageCnt)
        {
            return Fmt(iPage, iPageCnt);
        }

        public string Format(bool bAsList)
        {
            // Goes through Dbg, which does not check for disposal.
            return Dbg(bAsList);
        }

        //---------------------------------
        // ... Pages handling
        //---------------------------------

        public int PageCount
        {
            // In lazy mode placeholders are counted too, so this is the planned page count, not
            // the number loaded.
            get { return _oPageList.Count; }
        }

        public PageCollection Pages
        {
            get { return GetPages(); }
        }

        public Page LoadPage(int iPage)
        {
            // In lazy mode this fetches the page through the delegate if it is not loaded yet.
            return FillPage(iPage);
        }

        public Page AppendEmptyPage()
        {
            return AddEmptyPage();
        }

        //---------------------------------
        // ... Doings
        //---------------------------------

        public int Length
        {
            // Returns 0 after disposal because _oFtxt is null then.
            get { return _oFtxt != null ? _oFtxt.Size() : 0; }
        }

        public SubText GetSubText(int iBeg, int iLength)
        {
            // A negative start is clamped to 0, and a length of zero or less means up to the end,
            // e.g. with Length 100, (10, 0) gives 10..100.
            if ( iBeg < 0 ) iBeg = 0;
            if ( iLength <= 0 ) iLength = Length - iBeg;

            return new SubText(this, iBeg, iBeg + iLength);
        }

        public FuzzyChar GetFuzzyChar(int iIdx)
        {
            return new FuzzyChar(this, iIdx);
        }

        //---------------------------------
        // ... Abstract
        //---------------------------------

        public AbstractFreeText AbstractFreeText
        {
            // A new abstract is built from _oPages on each get.
            get { return MakeAbstract(_oPages); }
        }

        //---------------------------------
        // ... Bleibend
        //---------------------------------

        public static int FingerprintMatch(byte[] oA, byte[] oB, out int iLinesA, out int iLinesB)
        {
            // Compares two layout blobs through Pages.CmpLayout with its flag set to false,
            // returning the line counts of both through the out parameters.
            return Internal.Pages.CmpLayout(oA, oB, out iLinesA, out iLinesB, false);
        }
    }
}
