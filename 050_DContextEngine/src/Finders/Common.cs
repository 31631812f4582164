using System;
using System.Linq;
using System.Runtime.InteropServices;
using Zendelor.DCat.Interop;
using Zendelor.DRecoResult.Interop;
using Zendelor.DRID.Interop;
using Zendelor.LibDGraph2.Interop;

namespace DContextEngine.Finders
{
    [ComVisible(false)]
    public abstract class Common {
        /// <summary>
        /// used to access configuration
        /// </summary>
        protected DGraph gCfgInp = null;

        /// <summary>
        /// interprets R to provide access to integrated results
        /// </summary>
        protected RID gRidInp = null;

        /// <summary>
        /// interprets D to provide access to sheet/sheetside-specific results
        /// not needed in the library test framework
        /// </summary>
        protected Pages gDft = null;

        // helper variables used internally
        protected bool IsInitialized = false;
        protected RID ResultRID = null;

        // pool of freetext information for the current document
        internal CFreeText gFreeText;

        /// <summary>
        /// Called to initialize the regular expressions while not yet initialized
        /// </summary>
        protected abstract void InitRegEx();

        /// <summary>
        /// Called to create a result RID.  The object name is used simply
        /// to name the Result RID and has no function.
        /// </summary>
        /// <returns></returns>
        protected abstract RID PrepareResult();


        /// <summary>
        /// This routine hits the database and is called once per processed document
        /// </summary>
        /// <param name="Cfg"></param>
        protected abstract void PrepareDatabase(DGraph Cfg);

        /// <summary>
        /// This is the interface available to TCL code - ProcessFreetext
        /// allows you to pass invoicing freetext (converted to binary) which is 
        /// optionally missing.
        /// </summary>
        /// <param name="tcl"></param>
        /// <param name="rid"></param>
        /// <param name="cfg"></param>
        /// <param name="Dft"></param>
        /// <returns></returns>
        public RID ProcessFreetext(object tcl, object rid, object cfg, object Dft) {
            return ProcessFreetext((Interp)tcl, (RID)rid, (DGraph)cfg, (Pages)Dft);
        }
        public RID ProcessFreetext(Interp tcl, RID rid, DGraph cfg, Pages Dft) {
            return ProcessDocument(rid, cfg, Dft);
        }

        /// <summary>
        /// Finder Interface: /ProcessFreetext
        /// </summary>
        public RID ProcessFreetext(Interp tcl, RID rid, DGraph cfg, CFreeText Cft) {
            return ProcessDocument(rid, cfg, Cft);
        }

        /// <summary>
        /// Finder Interface: /ProcessRid
        /// </summary>
        public RID ProcessRid(object tcl, object rid, object cfg) {
            return ProcessRid((Interp)tcl, (RID)rid, (DGraph)cfg);
        }
        public RID ProcessRid(Interp tcl, RID rid, DGraph cfg) {
            // The RID-only entry point passes no freetext, so it goes through the CFreeText
            // overload with null.
            return ProcessFreetext(tcl, rid, cfg, (CFreeText)null);
        }

        //must define this function to be consistent with general design of
        // Finder Interface, but in this case no longer require database ptr
        public object Terminate(object tcl) {
            return new object();
        }

        public object Terminate(Interp tcl) {
            return new object();
        }

        // routine supports finders which extract typed information
        // andIndex and store that to the RID
        internal int StoreItem(IRow Row, TypedItem Item, string RawIdValue, string Region, string RawIdField) {
            // Returns 0 for a missing item before writing anything, so the raw id field is left
            // untouched too.
            if (Item == null) return 0;

            // store the raw id if raw id region is given (not true in all contexts)
            StoreValue(Row, RawIdValue, RawIdField);
            return StoreItem(Row, Item, Region);
        }
        internal int StoreItem(IRow Row, TypedItem Item, string Region) {
            try {
                if (Item == null) return 0;

                IField Field = (IField)Row.Regions[Region];
                // Surrounding whitespace is trimmed here, but StoreValue writes its value
                // unchanged.
                Field.Value.Text = Item.Text.Trim();
                Field.SheetIndex = Item.PageNum;
                // Side is always stored as 0; only the page number identifies where the value was
                // found.
                Field.SheetSide = 0;
                Item.Box.AssignTo(Field.BoundingBox);
                // The caller gets the item's index so it can tell which match was stored; 0 also
                // means nothing was stored.
                return Item.Index;
            } catch (Exception ex) {
                string cause = ex.StackTrace;
                throw;
            }
        }

        // stores a value directly into the result RId
        protected void StoreValue(IRow Row, string Value, string Region) {
            try {
                IField Field = (IField)Row.Regions[Region];
                Field.Value.Text = Value;
            } catch (Exception ex) {
                string cause = ex.StackTrace;
                throw;
            }
        }

        // helper function gets SearchField which appears on specified page
        internal PageItem GetPage(DGraph Cfg, int PageNum) {
            DNode RecoNameNode  = gCfgInp.GetDescendant("RECONAME");
            DNode RecoAliasNode = gCfgInp.GetDescendant("RECOALIAS");
            string Alias = null;
            string Targ  = null;
            if (RecoAliasNode != null) Alias = RecoAliasNode.GetValueString();
            if (RecoNameNode  != null) Targ  = RecoNameNode.GetValueString();

            // if there is only one Recognition Process, and it is not labelled, we should use that one
            int j = 0;
            // With no RECONAME node j stays 0, so the first recognition run is used; GetRecoIndex
            // may give a negative index, clamped below.
            if (Targ != null) j = gDft.GetRecoIndex(PageNum, Targ);

            // check to see if this specific recognition process is labelled as being of this type
            if (!string.IsNullOrEmpty(Alias)) {
                int i = -1;
                bool FoundAlias = false;
                while (true) {
                    i++;
                    // The count is re-read on every pass, so the loop ends as soon as i passes the
                    // last run on this page.
                    if (i >= gDft.GetRecoCount(PageNum)) break;
                    object[] DispNames = gDft.GetRecoDispNames(PageNum, i);

                    // ignore empty dispnames - they are not considered
                    if (DispNames.Count() == 0) continue;
                    string name = DispNames[0].ToString();

                    // now we check to see if this matches what we want
                    for (int k = 0; k < DispNames.Count(); k++) {
                        // StartsWith is a prefix test, so alias "A" also matches a display name
                        // "AB".
                        if (!DispNames[k].ToString().StartsWith(Alias)) continue;
                        j = i;
                        FoundAlias = true;
                        break;
                    }
                    if (FoundAlias) break;
                }
            }

            // mustn't get negative indexes...
            if (j < 0) j = 0;
            return new PageItem(gDft, j, Alias, PageNum);
        }

        // these two functions provide capabilities to initialize,
        // or initialize & specify, processing to work on particular pages in a doc
        protected virtual RID ProcessDocument(RID ResInp, DGraph CfgInp, Pages Dft) {
            CFreeText Cft = new CFreeText(ConvertTo.FreeText(Dft));
            return ProcessDocument(ResInp, CfgInp, Cft);
        }
        protected virtual RID ProcessDocument(RID ResInp, DGraph CfgInp, CFreeText CFt) {
            // Returns null, not an empty result, when the category database is not initialized;
            // callers must handle a null RID.
            if (!CatDB4Context.IsInitialized()) return null;
            // obtain information from input
            gCfgInp = CfgInp;
            gRidInp = ResInp;
            // gDft is rebuilt from the freetext, so the Pages argument to the other overload only
            // reaches here through that conversion.
            gDft = CFt == null ? null : ConvertTo.Pages(CFt.FreeText);
            gFreeText = CFt;
            // The result record is created before the page loop so every ProcessPage call writes
            // into the same RID.
            ResultRID = PrepareResult();

            // this call will hit the database once to load the regular expressions
            PrepareDatabase(gCfgInp);
            // Regular expressions are built only while IsInitialized is false; a subclass that
            // never sets it rebuilds them on every document.
            if (!IsInitialized)
                InitRegEx();

            // determine which pages to operate on
            int StartPage = 0;
            DNode StartPageNode = gCfgInp.GetDescendant("STARTPAGE");
            if (StartPageNode != null)
                if (StartPageNode.Value != null)
                    StartPage = Convert.ToInt32(StartPageNode.Value);
            // With no ENDPAGE node the range runs to the last sheet of the input RID; the bounds
            // are inclusive, so STARTPAGE 0 and 3 sheets process pages 0, 1 and 2.
            int EndPage = gRidInp.Sheets.Count - 1;
            DNode EndPageNode = gCfgInp.GetDescendant("ENDPAGE");
            if (EndPageNode != null)
                if (EndPageNode.Value != null)
                    EndPage = Convert.ToInt32(EndPageNode.Value);

            // search through the pages for the contexts of interest
            for (int i = StartPage; i <= EndPage; i++) {
                try {
                    // Any exception from a single page is swallowed, so one failing page never
                    // stops the others and the caller still gets the partial ResultRID.
                    ProcessPage(i);
                } catch (Exception ex) {
                    string test = ex.Message;
                }
            }

            return ResultRID;
        }

        // called to process each page - must be implemented by child
        protected abstract void ProcessPage(int PageNum);

        // counts rejects
        protected int CountRejects(string SearchString, char RejectChar) {
            int RejectCount = 0;
            // Counts every occurrence of RejectChar; an empty string gives 0.
            for (int i = SearchString.Length - 1; i >= 0; i--)
                if (SearchString[i] == RejectChar)
                    RejectCount++;
            return RejectCount;
        }
    }
}
