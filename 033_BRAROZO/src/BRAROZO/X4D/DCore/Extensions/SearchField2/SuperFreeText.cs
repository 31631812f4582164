/*
 * Wraps a SuperDoc so that its page free-text data can be read through a FreeText instance. Load
 * picks the pages: the document itself for a level-0 document, otherwise its non-deleted children
 * up to the first attached child. It records a map from page index to child index and hands
 * FreeText a delegate with the page count. FreeText then calls loadFreeTextBlobHandler to pull
 * each page's "FFreeText" byte blob through that map. Dispose frees the FreeText and marks the
 * instance so that later Load or handler calls throw ObjectDisposedException.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using BRAROZO.X4D.CAT.FreeText;
using BRAROZO.X4D.CAT.Internal;
using Zendelor.DCore.Interop;

namespace BRAROZO.X4D.DCore.Extensions.SearchField2
{
    /// <remarks>
    /// - only DraftPages, not Originals 
    /// - only Documents with at least 1 DraftPage
    /// - provide free texts from SuperDoc class in parallel CAT/COBA libraries - no cross reference problems for free text data
    /// </remarks>
    internal class SuperFreeText : IDisposable
    {
        /// <summary>
        /// Assigned only after Load gets past its checks, so disposed-object messages show an empty
        /// id if Load threw first.
        /// </summary>
        private string _superdocId = string.Empty;
        /// <summary>
        /// The Id property of underlying SuperDoc
        /// </summary>
        public string SuperDocId { get { return _superdocId; } }

        /// <summary>
        /// Same as SuperDoc only with DDrafts
        /// </summary>
        private SuperDoc _sd;

        private FreeText _ft;
        /// <summary>
        /// Free text instance
        /// </summary>
        public FreeText FreeText { get { return _ft; } }
        
        /// <summary>
        /// page to sheetindex, counted on draftpages only
        /// </summary>
        internal Dictionary<int, int> PageIndex2SheetIndex = new Dictionary<int,int>();

        /// <summary>
        /// Number of counted draft pages: 1 for a level-0 document, otherwise the count of
        /// non-deleted children before the first attached child. The blob handler rejects indexes
        /// outside 0 to _pages-1.
        /// </summary>
        private int _pages;
        public int Pages { get { return _pages;  } }

        /// <summary>
        /// Set in Dispose's finally block, so the instance counts as disposed even if freeing _ft
        /// threw.
        /// </summary>
        private bool _disposed;

        public bool Load(SuperDoc sd)
        {
            if (_disposed) {
                throw new ObjectDisposedException("SuperFreeText of SuperDoc " + _superdocId);
            }

            _sd = sd;
            int propSize = 0;

            // Level 0 means the SuperDoc is itself a single page, so its own property is used.
            // Attachment and deleted pages are refused with an exception.
            if (sd.Level == 0)      // pass document with free text prop
            {
                if (sd.Kind == EDocKind.ddkAttached)
                {
                    throw new InvalidOperationException("FreeText::Load() on an attachment page");
                }
                else if (sd.State == EDocState.dssDeletedPage)
                    throw new InvalidOperationException("FreeText::Load() on a deleted page");
                if (propSize == 0)
                    propSize = sd.get_UserPropertySize("FFreeText");
                if (propSize > 0)
                {
                    _ft = new FreeText();
                    PageIndex2SheetIndex.Add(0, 0);
                    _pages = 1;
                }
            }
            else                // pass SuperDoc with free text props on subsequent DDrafts
            {
                int count = 0;
                // Children are scanned in order. Deleted pages are skipped but still keep their
                // child index, which is why the map stores child.Index rather than the loop
                // position.
                foreach (SuperDoc child in sd.Children)
                {
                    // Scanning stops at the first attached child, so any pages after it are never
                    // counted, even if they are drafts.
                    if (child.Kind == EDocKind.ddkAttached)
                        break;
                    if (child.State != EDocState.dssDeletedPage)
                    {
                        if (propSize == 0)
                            propSize = child.get_UserPropertySize("FFreeText");
                        // Example: children [A draft, B deleted, C draft, D attached, E draft]
                        // give the map 0→A.Index and 1→C.Index, with _pages = 2. E is never
                        // reached.
                        PageIndex2SheetIndex.Add(count, child.Index);
                        count++;
                    }
                }

                if (count > 0)
                {
                    _ft = new FreeText();
                    _pages = count;
                }
            }

            // propSize holds the first non-zero "FFreeText" size seen among the counted pages. It
            // stays zero only when none of them carries free text.
            if (propSize == 0)
                throw new Exception("No freetext found on the document/page " + sd.Id);

            _superdocId = sd.Id;

            // FreeText receives the page count and calls back into loadFreeTextBlobHandler for
            // each page index it needs.
            _ft.InitWithDelegate(loadFreeTextBlobHandler, _pages);

            return true;
        }
        /// <summary>
        /// Callback for FreeText. It returns the raw "FFreeText" blob of one page, or null when the
        /// property is not a byte array. Any failure is traced and then rethrown with `throw;`, so
        /// the original stack reaches FreeText.
        /// </summary>
        private byte[] loadFreeTextBlobHandler(int pageIndex)
        {
            try
            {
                if (_disposed) {
                    throw new ObjectDisposedException("SuperFreeText of SuperDoc " + _superdocId + ", page " + pageIndex);
                }

                if (pageIndex < 0 || pageIndex >= _pages)
                    throw new ArgumentOutOfRangeException("pageIndex");

                if (_sd.Level == 0)
                {
                    return _sd.get_UserProperty("FFreeText") as byte[];
                }
                else
                {
                    // The page index is first mapped to the child index recorded by Load, then
                    // used to index sd.Children.
                    SuperDoc sheet = _sd.Children[PageIndex2SheetIndex[pageIndex]];
                    if (sheet.get_UserPropertySize("FFreeText") <= 0)
                        throw new Exception("No freetext found on the sheet " + sheet.Id + " in document " + _sd.Id);
                    return sheet.get_UserProperty("FFreeText") as byte[];
                }
            }
            catch (Exception ex)
            {
                Extender.safeTraceException("SuperFreeText::loadFreeTextBlobHandler", ex);
                throw;
            }
        }
        /// <summary>
        /// Explicit interface implementation, so it runs only through an IDisposable reference, for
        /// example a using block. Exceptions from freeing _ft are traced and swallowed.
        /// </summary>
        void IDisposable.Dispose()
        {
            Extender.safeTrace("SuperFreeText::Dispose", "");
            try
            {
                if (_ft != null)
                {
                    Extender.safeTrace("Dispose", "dispose _ft");
                    _ft.Dispose();
                    _ft = null;
                }
            }
            catch (Exception ex)
            {
                Extender.safeTraceException("SFEngine::IDisposable.Dispose", ex);
            }
            finally
            {
                _disposed = true;
            }
        }
    }
}
