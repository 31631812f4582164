/*
 * A WinForms user control that shows a document's pages in a DTXViewer, with toolbar paging, zoom,
 * a choice of drawing the image, the original image or text synthesised from OCR, Universe words
 * or XTokens, and bounding-box overlays. Calls through IDocumentImageView are posted to the UI
 * thread with BeginInvoke when made from another thread. ShowDocument loads the file, enables the
 * menu items the presenter says have data, then calls showPage, which runs preparePageData to load
 * free text, word lists, XTokens and custom regions into the viewer. The handlers share _document,
 * _totalPages, _currentPage and _showOriginalImage. The trace service must be injected before the
 * Presenter setter and OnLoad run, since both trace through _t.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Zendelor.XClassify.Configurator.Infrastructure.Interface.BusinessEntities;
using Zendelor.XClassify.Configurator.Infrastructure.Interface.Services;
using Microsoft.Practices.CompositeUI.SmartParts;
using Microsoft.Practices.ObjectBuilder;
using Zendelor.XClassify.Configurator.Infrastructure.Interface;
using Microsoft.Practices.CompositeUI;
using Zendelor.XClassify.Configurator.Infrastructure.CommonViews.Properties;
using Zendelor.XClassify.Configurator.XClassifyProject.BusinessEntities;
using Zendelor.XClassify.Configurator.Infrastructure.CommonViews.BusinessEntities;

namespace Zendelor.XClassify.Configurator.Infrastructure.CommonViews
{
    [SmartPart]
    public partial class DocumentImageView : UserControl, IDocumentImageView
    {
        /// <summary>
        /// Parameterless delegate used to post calls to the UI thread through BeginInvoke.
        /// </summary>
        private delegate void VoidDelegate();
        #region private fields

        /// <summary>
        /// Child trace object built from the injected service; it stays null until TraceService is
        /// set, and every method that traces dereferences it.
        /// </summary>
        private ITraceService _t;
        private string TraceSwitchName { get { return "CommonViews"; } }
        private string TraceObjectName { get { return "DocumentImageView::"; } }
        [ServiceDependency]
        public ITraceService TraceService
        {
            set
            {
                // Stores a child scoped to the "CommonViews" switch and this object's prefix, not
                // the service itself.
                _t = value.CreateChild(TraceSwitchName, TraceObjectName);
            }
        }
        /// <summary>
        /// Null means nothing is shown; the navigation handlers and interface methods test it
        /// before paging.
        /// </summary>
        private IViewableDocument _document = null;
        /// <summary>
        /// Taken from the viewer after a successful load; showErrorImage sets it back to 0 so
        /// showPage then rejects every index.
        /// </summary>
        private int _totalPages = 0;
        /// <summary>
        /// Zero-based page last shown; assigned only at the end of a successful showPage, so a
        /// failure keeps the previous value.
        /// </summary>
        private int _currentPage;
        private DocumentImagePresenter _presenter;
        #endregion

        public DocumentImageView()
        {
            // _init_completed is set only after InitializeComponent, so the SizeChanged raised
            // while the designer code assigns Size is ignored.
            this.InitializeComponent();
            this.SetStyle(ControlStyles.OptimizedDoubleBuffer, true);
            _init_completed = true;
        }

        #region IDocumentImageView implementation
        void IDocumentImageView.ResetViewToEmpty()
        {
            // BeginInvoke is asynchronous, so a caller on a worker thread returns before the view
            // has been reset.
            if (this.InvokeRequired)
                this.BeginInvoke(new VoidDelegate(
                    delegate
                    {
                        innerResetViewToEmpty();
                    }));
            else
                innerResetViewToEmpty();
        }

        /// <summary>
        /// Hides the viewer and toolbar instead of unloading them; innerShowDocument makes both
        /// visible again.
        /// </summary>
        private void innerResetViewToEmpty()
        {
            _document = null;
            dtxViewer.Visible = false;
            toolStrip1.Visible = false;
            Invalidate();
        }

        void IDocumentImageView.ShowDocument(IViewableDocument document, int pageIndex)
        {
            if (this.InvokeRequired)
                this.BeginInvoke(new ShowDocumentDelegate(innerShowDocument), document, pageIndex);
            else
                innerShowDocument(document, pageIndex);
        }
        private delegate void ShowDocumentDelegate(IViewableDocument document, int pageIndex);
        /// <summary>
        /// The presenter is notified before the file is loaded; a failed load shows the error image
        /// and returns before any page is set, and any exception goes to the presenter and ends in
        /// the error image as well.
        /// </summary>
        private void innerShowDocument(IViewableDocument document, int pageIndex)
        {
            _document = document;
            try
            {
                _presenter.OnShowDocument(document);
                if (!dtxViewer.LoadDocument(document.AbsoluteImagePath))
                {
                    showErrorImage();
                    return;
                }
                _totalPages = dtxViewer.PageCount;
                // All six text and bounding-box items are enabled first so a previous document's
                // disabled state does not carry over.
                tsmiTextOCR.Enabled = true;
                tsmiTextWords.Enabled = true;
                tsmiTextXTokens.Enabled = true;
                tsmiBBoxOCR.Enabled = true;
                tsmiBBoxWords.Enabled = true;
                tsmiBBoxXTokens.Enabled = true;
                // Without free text every synthesised mode is unavailable, so all six items are
                // disabled and the viewer is forced back to the image.
                if (!_presenter.FreeTextAvailable(_document))
                {
                    tsmiTextOCR.Enabled = false;
                    tsmiTextWords.Enabled = false;
                    tsmiTextXTokens.Enabled = false;
                    tsmiBBoxOCR.Enabled = false;
                    tsmiBBoxWords.Enabled = false;
                    tsmiBBoxXTokens.Enabled = false;
                    setTextSourceMode(DTXViewer.TextSource.Image);
                }
                else
                {
                    // Only the words and XTokens items depend on this list; of the active modes
                    // only XTokens is switched back to the image here.
                    if (!_presenter.XTokenListAvailable(_document, -1))
                    {
                        tsmiTextWords.Enabled = false;
                        tsmiBBoxWords.Enabled = false;
                        tsmiTextXTokens.Enabled = false;
                        tsmiBBoxXTokens.Enabled = false;
                        if (dtxViewer.TextSourceMode == DTXViewer.TextSource.XTokens)
                            setTextSourceMode(DTXViewer.TextSource.Image);
                    }
                }
                // For a 5-page document the label reads "of 5".
                lblCountItem.Text = string.Format("of {0}", _totalPages);
                // An out-of-range index is logged and replaced by 0, so pageIndex 7 on a 5-page
                // document shows the first page.
                if (pageIndex < 0 || pageIndex >= _totalPages)
                {
                    _t.trace("innerShowDocument", System.Diagnostics.TraceEventType.Error, "invalid pageIndex=" + pageIndex);
                    pageIndex = 0;
                }
                // Needed after ResetViewToEmpty, which hid both controls.
                if (!dtxViewer.Visible)
                {
                    dtxViewer.Visible = true;
                    toolStrip1.Visible = true;
                }
                showPage(pageIndex);
                _t.trace("innerShowDocument", "done");
            }
            catch (Exception ex)
            {
                _presenter.OnDocumentViewError(document, ex);
                showErrorImage();
            }
        }

        /// <summary>
        /// The bounds checks make this a no-op at either end, e.g. next on the last page does
        /// nothing.
        /// </summary>
        void IDocumentImageView.NavigatePages(bool toNext)
        {
            if (_document != null)
            {
                if (toNext && _currentPage < _totalPages - 1)
                    showPage(_currentPage + 1);
                if (!toNext && _currentPage > 0)
                    showPage(_currentPage - 1);
            }
        }
        void IDocumentImageView.NavigateToPage(int pageIndex)
        {
            if (_document != null)
            {
                // Out-of-range indexes are ignored silently, unlike innerShowDocument, which falls
                // back to page 0.
                if (pageIndex >= 0 && pageIndex < _totalPages)
                    showPage(pageIndex);
            }
        }
        void IDocumentImageView.ViewHideCustomRegions(CustomRegions regions)
        {
            if (_document == null)
                return;
        }
        /// <summary>
        /// Three cases: empty regions make preparePageData reload regions from the presenter,
        /// clearing them if it has none; non-empty regions without refresh are drawn directly and
        /// the method returns; non-empty regions with refresh recalculate the picture and jump to
        /// the page of the first region.
        /// </summary>
        void IDocumentImageView.ViewHighlightCustomRegions(CustomRegions regions, bool refresh)
        {
            if (_document == null)
                return;
            if (regions.IsEmpty)
            {
                preparePageData();
            }
            else
            {
                if (!refresh)
                {
                    dtxViewer.LoadCustomRegions(regions, DocImageViewEventArgs.EventSources.CustomRegionHighlight);
                    dtxViewer.Refresh();
                    return;
                }
            }
            dtxViewer.RecalculatePictureBox();
            if (!regions.IsEmpty)
                showPage(regions.Regions[0].PageIndex);
        }

        /// <summary>
        /// Posts to the UI thread when called from another thread, as ScaleWidth does below.
        /// </summary>
        void IDocumentImageView.FitToWindow()
        {
            if (this.InvokeRequired)
                this.BeginInvoke(new VoidDelegate(scapeOpt));
            else
                scapeOpt();
        }
        void IDocumentImageView.ScaleWidth()
        {
            if (this.InvokeRequired)
                this.BeginInvoke(new VoidDelegate(scaleWidth));
            else
                scaleWidth();
        }
        /// <summary>
        /// The rectangle top is in image coordinates and is scaled by the zoom, so top 400 at zoom
        /// 0.5 scrolls to 200; the horizontal position always goes to 0.
        /// </summary>
        void IDocumentImageView.VScrollTo(Rectangle rect)
        {
            Point pt = new Point(0, (int)(rect.Top * dtxViewer.Zoom));
            dtxViewer.SetScrollPosition(pt);
        }

        void IDocumentImageView.SetViewerFocus()
        {
        }

        /// <summary>
        /// Forwarded to the presenter, which holds the context and its callback.
        /// </summary>
        void IDocumentImageView.RegisterVisualizationContext(string contextName, Action<DocVizContextActionData> refreshContextActionData)
        {
            _presenter.OnRegisterVisualizationContext(contextName, refreshContextActionData);
        }

        void IDocumentImageView.UnregisterVisualizationContext()
        {
            _presenter.OnUnregisterVisualizationContext();
        }

        /// <summary>
        /// Exposes the designer's context menu so callers can fill it; its Opening and Closed
        /// events are routed to the presenter below.
        /// </summary>
        ContextMenuStrip IDocumentImageView.ImageContextMenu
        {
            get { return docImageContextMenu; }
        }

        List<DocImageViewEventArgs.DocumentRegion> IDocumentImageView.GetSelectedDocumentRegions(Point pt)
        {
            return dtxViewer.GetSelectedDocumentRegions(pt);
        }

        #endregion
        #region helper methodes
        /// <summary>
        /// Also clears the position text and disables next and previous; the first and last buttons
        /// stay enabled but showPage rejects every index once the count is 0.
        /// </summary>
        private void showErrorImage()
        {
            _totalPages = 0;
            lblCountItem.Text = string.Empty;
            btnMoveNextItem.Enabled = false;
            btnMovePreviousItem.Enabled = false;
            txtPositionItem.Text = string.Empty;
            dtxViewer.ShowErrorImage();
        }

        /// <summary>
        /// BlockImage is held true while the page index changes and page data is prepared, then
        /// released before rotation and layout. For page 0 of 3, next is enabled, previous disabled
        /// and the position box shows "1".
        /// </summary>
        private void showPage(int page)
        {
            if (page < 0 || page >= _totalPages)
                return;
            try
            {
                dtxViewer.BlockImage = true;
                dtxViewer.PageIndex = page;
                _presenter.OnPageSelected(_document, page);
                preparePageData();
                dtxViewer.BlockImage = false;
                dtxViewer.RotateCurrentImageIfNeeded();
                dtxViewer.RecalculatePictureBox();
                btnMoveNextItem.Enabled = (page < _totalPages - 1);
                btnMovePreviousItem.Enabled = (page > 0);
                txtPositionItem.Text = (page + 1).ToString();
                _currentPage = page;
                _t.trace("showPage", "done");
            }
            catch (Exception ex)
            {
                // On failure the presenter is told and the error image replaces the page;
                // _currentPage keeps its old value.
                _presenter.OnDocumentViewError(_document, ex);
                showErrorImage();
                return;
            }
        }

        /// <summary>
        /// Works in stages: free text for the image, free text for synthesised text or boxes,
        /// Universe words and XTokens for box overlays, then custom regions; each load runs only
        /// when the viewer reports it not yet loaded.
        /// </summary>
        private void preparePageData()
        {
            // The last argument false marks this load as the one for the plain image; it is
            // skipped while the original image is shown.
            if (!dtxViewer.FreetextLoaded && _presenter.FreeTextAvailable(_document) && !_showOriginalImage)
            {
                string xmlContent;
                Zendelor.DRecoResult.Interop.Pages FreeTextPages;
                _presenter.GetFreeText(_document, out FreeTextPages, out xmlContent);
                dtxViewer.SetFreetext(FreeTextPages, xmlContent, _showOriginalImage, false);
            }

            // Reaches GetFreeText only while FreetextLoaded is still false, which is the case the
            // first block leaves open when the original image is shown.
            if (dtxViewer.TextSourceMode != DTXViewer.TextSource.Image
                || dtxViewer.BoundingBoxMode != DTXViewer.BoundingBoxSource.None)
            {
                if (!dtxViewer.FreetextLoaded && _presenter.FreeTextAvailable(_document))
                {
                    string xmlContent;
                    Zendelor.DRecoResult.Interop.Pages FreeTextPages;
                    _presenter.GetFreeText(_document, out FreeTextPages, out xmlContent);
                    dtxViewer.SetFreetext(FreeTextPages, xmlContent, _showOriginalImage, true);
                }
            }

            // BoundingBoxMode is a flag set, so the Words bit is tested with a mask; the wait
            // cursor set here is restored at the end of the method.
            if (dtxViewer.TextSourceMode != DTXViewer.TextSource.Words
                && (dtxViewer.BoundingBoxMode & DTXViewer.BoundingBoxSource.Words) != 0)
            {
                if (!dtxViewer.WordsLoaded && _presenter.XTokenListAvailable(_document, -1))
                {
                    this.Cursor = System.Windows.Forms.Cursors.WaitCursor;
                    dtxViewer.LoadXTokenUniverseWords(_presenter.GetTokenList(_document, -1));
                }
            }

            // Same rule for the XTokens bit; the per-type loading is in internalLoadXTokens.
            if (dtxViewer.TextSourceMode != DTXViewer.TextSource.XTokens
                && (dtxViewer.BoundingBoxMode & DTXViewer.BoundingBoxSource.XTokens) != 0)
            {
                internalLoadXTokens();
            }

            // Regions are loaded or explicitly cleared on each call, so no highlight from an
            // earlier call remains when the presenter has none.
            CustomRegions regions = _presenter.GetCustomRegions();
            if (regions != null && !regions.IsEmpty)
            {
                dtxViewer.LoadCustomRegions(regions, DocImageViewEventArgs.EventSources.CustomRegionHighlight);
            }
            else
            {
                dtxViewer.ClearCustomRegions(DocImageViewEventArgs.EventSources.CustomRegionHighlight);
            }
            // Restored unconditionally, covering the wait cursor set in the words branch.
            this.Cursor = System.Windows.Forms.Cursors.Default;
            _t.trace("preparePageData", "done");
        }

        /// <summary>
        /// Returns early without a document and skips all loading once the viewer reports XTokens
        /// loaded; otherwise each type the presenter lists is loaded if available, with its int
        /// value as the identifier and dark blue fill and a 2-pixel outline.
        /// </summary>
        private void internalLoadXTokens()
        {
            if (_document == null)
                return;
            if (!dtxViewer.XTokensLoaded)
            {
                foreach (XClassifyProject.BusinessEntities.Universe.XTokenInternalType xtt in _presenter.GetXTokenTypesForVizOnDocImage())
                {
                    if (_presenter.XTokenListAvailable(_document, (int)xtt))
                    {
                        this.Cursor = System.Windows.Forms.Cursors.WaitCursor;
                        _t.trace("internalLoadXTokens", "load " + xtt);
                        dtxViewer.LoadXTokens(
                            _presenter.GetTokenList(_document, (int)xtt),
                            (int)xtt, Brushes.DarkBlue, new Pen(Brushes.DarkBlue, 2)
                        );
                        this.Cursor = System.Windows.Forms.Cursors.Default;
                    }
                }
            }
        }


        #endregion

        #region toolStrip1 menue item event handling
        /// <summary>
        /// These handlers rely on showPage's range check, e.g. previous on page 0 asks for -1 and
        /// is rejected, as is last with a count of 0.
        /// </summary>
        private void btnMoveFirstItem_Click(object sender, EventArgs e)
        {
            if (_document != null)
                showPage(0);
        }

        private void btnMoveLastItem_Click(object sender, EventArgs e)
        {
            if (_document != null)
                showPage(_totalPages - 1);
        }

        private void btnMoveNextItem_Click(object sender, EventArgs e)
        {
            if (_document != null)
                showPage(_currentPage + 1);
        }

        private void btnMovePreviousItem_Click(object sender, EventArgs e)
        {
            if (_document != null)
                showPage(_currentPage - 1);
        }

        /// <summary>
        /// Only Return commits the typed page; leaving the box commits it too.
        /// </summary>
        private void txtPositionItem_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Return)
            {
                setAbsPage();
            }
        }

        private void txtPositionItem_Leave(object sender, EventArgs e)
        {
            setAbsPage();
        }

        /// <summary>
        /// The box is one-based: "3" on a 5-page document shows index 2, while "0", "9" or
        /// non-numeric text is rejected. The text is always rewritten from _currentPage, so a
        /// rejected entry reverts to the current page.
        /// </summary>
        private void setAbsPage()
        {
            if (_document != null) // no doc loaded, don't care
            {
                int page;
                if (int.TryParse(txtPositionItem.Text, out page))
                {
                    if (page > 0 && page <= _totalPages)
                        showPage(page - 1);
                }
                txtPositionItem.Text = (_currentPage + 1).ToString();
            }
        }

        private void btnScapeOpt_Click(object sender, EventArgs e)
        {
            scapeOpt();
        }

        /// <summary>
        /// updateImageModeState runs after the zoom so the fit toggles match the viewer's new
        /// ImageMode.
        /// </summary>
        private void scapeOpt()
        {
            dtxViewer.ZoomFit();
            updateImageModeState();
        }

        /// <summary>
        /// The check comes before the division, so from 0.1001 one more step reaches about 0.075;
        /// from 1.0 one step gives 0.75.
        /// </summary>
        private void btnScaleOut_Click(object sender, EventArgs e)
        {
            if (dtxViewer.Zoom > 0.1f)
            {
                dtxViewer.Zoom /= 1.3333f;
                updateImageModeState();
            }
        }

        /// <summary>
        /// Likewise the upper end can pass 10 by one step, to about 13.3; from 1.0 one step gives
        /// 1.3333.
        /// </summary>
        private void btnScaleIn_Click(object sender, EventArgs e)
        {
            if (dtxViewer.Zoom < 10.0f)
            {
                dtxViewer.Zoom *= 1.3333f;
                updateImageModeState();
            }
        }

        private void btnScaleWidth_Click(object sender, EventArgs e)
        {
            scaleWidth();
        }

        private void scaleWidth()
        {
            dtxViewer.ZoomHorizontal();
            updateImageModeState();
        }

        private void btnScaleHeight_Click(object sender, EventArgs e)
        {
            dtxViewer.ZoomVertikal();
            updateImageModeState();

        }

        /// <summary>
        /// Each quality item sets the viewer mode directly; setImageInterpolationMode then
        /// refreshes the check marks.
        /// </summary>
        private void lowInterpalationToolStripMenuItem_Click(object sender, EventArgs e)
        {
            setImageInterpolationMode(DTXViewer.InterpalationMode.Low);
        }

        private void hightInterpalationToolStripMenuItem_Click(object sender, EventArgs e)
        {
            setImageInterpolationMode(DTXViewer.InterpalationMode.High);
        }

        private void autoToolStripMenuItem_Click(object sender, EventArgs e)
        {
            setImageInterpolationMode(DTXViewer.InterpalationMode.Auto);
        }


        /// <summary>
        /// Goes through showRotatedOrOriginalImage rather than switchTextSourceMode so leaving
        /// original-image mode re-enables the text items and the bounding-box menu.
        /// </summary>
        private void tsmiTextImage_Click(object sender, EventArgs e)
        {
            showRotatedOrOriginalImage(false);
        }

        private void tsmiTextOCR_Click(object sender, EventArgs e)
        {
            switchTextSourceMode(DTXViewer.TextSource.OCR);
        }

        private void tsmiTextWords_Click(object sender, EventArgs e)
        {
            switchTextSourceMode(DTXViewer.TextSource.Words);
        }

        private void tsmiTextXTokens_Click(object sender, EventArgs e)
        {
            switchTextSourceMode(DTXViewer.TextSource.XTokens);
        }

        /// <summary>
        /// These items use CheckOnClick, so Checked is already toggled when Click fires and the
        /// handler passes the new state.
        /// </summary>
        private void tsmiBBoxOCR_Click(object sender, EventArgs e)
        {
            setBoundingBoxMode(DTXViewer.BoundingBoxSource.OCR, tsmiBBoxOCR.Checked);
        }

        private void tsmiBBoxWords_Click(object sender, EventArgs e)
        {
            setBoundingBoxMode(DTXViewer.BoundingBoxSource.Words, tsmiBBoxWords.Checked);
        }

        private void tsmiBBoxXTokens_Click(object sender, EventArgs e)
        {
            setBoundingBoxMode(DTXViewer.BoundingBoxSource.XTokens, tsmiBBoxXTokens.Checked);
        }

        #endregion

        #region toolStrip1 menue item helper methodes
        /// <summary>
        /// Reloads page data, refreshes check marks and relays out only when setTextSourceMode
        /// reports an actual change.
        /// </summary>
        private void switchTextSourceMode(DTXViewer.TextSource textSource)
        {
            if (setTextSourceMode(textSource))
            {
                preparePageData();
                updateFreeTextToolbarState();
                dtxViewer.RecalculatePictureBox();
            }
        }

        /// <summary>
        /// True while "Original image" is chosen; it suppresses the first free-text load in
        /// preparePageData and is passed to SetFreetext and ResetImage.
        /// </summary>
        private bool _showOriginalImage = false;
        /// <summary>
        /// The menu checks are updated on every call, even when the mode is unchanged; only a real
        /// change is traced, applied to the viewer and reported by returning true. In the Image
        /// case the check goes to either the image or the original-image item.
        /// </summary>
        private bool setTextSourceMode(DTXViewer.TextSource textSource)
        {
            switch (textSource)
            {
                case DTXViewer.TextSource.Image:
                    tsmiTextImage.Checked = !_showOriginalImage;
                    tsmiTextOriginalImage.Checked = _showOriginalImage;
                    tsmiTextOCR.Checked = false;
                    tsmiTextWords.Checked = false;
                    tsmiTextXTokens.Checked = false;
                    break;
                case DTXViewer.TextSource.OCR:
                    tsmiTextImage.Checked = false;
                    tsmiTextOCR.Checked = true;
                    tsmiTextWords.Checked = false;
                    tsmiTextXTokens.Checked = false;
                    break;
                case DTXViewer.TextSource.Words:
                    tsmiTextImage.Checked = false;
                    tsmiTextOCR.Checked = false;
                    tsmiTextWords.Checked = true;
                    tsmiTextXTokens.Checked = false;
                    break;
                case DTXViewer.TextSource.XTokens:
                    tsmiTextImage.Checked = false;
                    tsmiTextOCR.Checked = false;
                    tsmiTextWords.Checked = false;
                    tsmiTextXTokens.Checked = true;
                    break;
            }

            if (dtxViewer.TextSourceMode != textSource)
            {
                _t.trace("setTextSourceMode", "to " + textSource);
                dtxViewer.TextSourceMode = textSource;
                return true;
            }
            else
                return false;
        }

        /// <summary>
        /// None clears every flag; any other value sets or clears just that bit, e.g. OCR|Words
        /// with Words cleared gives OCR. Nothing is reloaded when the result equals the current
        /// mode.
        /// </summary>
        private void setBoundingBoxMode(DTXViewer.BoundingBoxSource bbMode, bool value)
        {
            DTXViewer.BoundingBoxSource newBBox;
            if (bbMode == DTXViewer.BoundingBoxSource.None)
                newBBox = DTXViewer.BoundingBoxSource.None;
            else
            {
                if (value)
                    newBBox = dtxViewer.BoundingBoxMode | bbMode;
                else
                    newBBox = dtxViewer.BoundingBoxMode & ~bbMode;
            }
            if (dtxViewer.BoundingBoxMode != newBBox)
            {
                _t.trace("setBoundingBoxMode", "to " + newBBox);
                dtxViewer.BoundingBoxMode = newBBox;
                preparePageData();
                updateFreeTextToolbarState();
                dtxViewer.RecalculatePictureBox();
            }
        }

        /// <summary>
        /// Mirrors the viewer's interpolation mode in the three quality items, checking at most one
        /// of them.
        /// </summary>
        private void updateFreeTextToolbarState()
        {
            tsmiImageQualityLow.Checked = (dtxViewer.ImageInterpolationMode == DTXViewer.InterpalationMode.Low);
            tsmiImageQualityHigh.Checked = (dtxViewer.ImageInterpolationMode == DTXViewer.InterpalationMode.High);
            tsmiImageQualityAuto.Checked = (dtxViewer.ImageInterpolationMode == DTXViewer.InterpalationMode.Auto);
        }

        /// <summary>
        /// All three fit toggles are cleared first, then the one matching ImageMode is checked;
        /// CutOut leaves all three unchecked.
        /// </summary>
        private void updateImageModeState()
        {
            btnScaleHeight.Checked = false;
            btnScaleWidth.Checked = false;
            btnScapeOpt.Checked = false;
            switch (dtxViewer.ImageMode)
            {
                case DTXViewer.ImageViewMode.CutOut: break;
                case DTXViewer.ImageViewMode.HorizontalFit:
                    btnScaleWidth.Checked = true; break;
                case DTXViewer.ImageViewMode.VertikalFit:
                    btnScaleHeight.Checked = true; break;
                case DTXViewer.ImageViewMode.WindowFit:
                    btnScapeOpt.Checked = true; break;
            }
        }
        #endregion

        /// <summary>
        /// The whole control is repainted so the new mode shows at once, before the check marks are
        /// synced.
        /// </summary>
        private void setImageInterpolationMode(DTXViewer.InterpalationMode mode)
        {
            dtxViewer.ImageInterpolationMode = mode;
            this.Refresh();
            updateFreeTextToolbarState();
        }

        /// <summary>
        /// Alt, Shift and Ctrl alone are ignored; Right moves one page forward and Left one back,
        /// with showPage rejecting moves past either end.
        /// </summary>
        private void dtxViewer_PreviewKeyDown(object sender, PreviewKeyDownEventArgs e)
        {
            if (e.KeyCode == Keys.Menu || e.KeyCode == Keys.ShiftKey || e.KeyCode == Keys.ControlKey)
                return;
            if (e.KeyCode == Keys.Right || e.KeyCode == Keys.Left)
                showPage(_currentPage + (e.KeyCode == Keys.Right ? 1 : -1));
        }

        private void dtxViewer_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Right)
                showPage(_currentPage + 1);
            if (e.KeyCode == Keys.Left)
                showPage(_currentPage - 1);
        }

        /// <summary>
        /// This button is enabled only while the original image is shown, as set at the end of
        /// showRotatedOrOriginalImage.
        /// </summary>
        private void btnRotateImage_Click(object sender, EventArgs e)
        {
            dtxViewer.RotateImageManually();
            dtxViewer.RecalculatePictureBox();
        }

        /// <summary>
        /// In original-image mode all boxes are cleared and their checks removed, and the
        /// bounding-box menu and synthesised-text items are disabled; otherwise they are re-enabled
        /// and the mode is switched back to the image. Text items are then disabled again if the
        /// document has no free text. BlockImage is held around page preparation and ResetImage.
        /// </summary>
        private void showRotatedOrOriginalImage(bool showOriginalImage)
        {
            _showOriginalImage = showOriginalImage;
            setTextSourceMode(DTXViewer.TextSource.Image);
            if (_showOriginalImage)
            {
                setBoundingBoxMode(DTXViewer.BoundingBoxSource.None, false);
                tsmiBBoxOCR.Checked = tsmiBBoxWords.Checked = tsmiBBoxXTokens.Checked = false;
                tsddBoundingBoxMode.Enabled = false;
                tsmiTextOCR.Enabled = tsmiTextWords.Enabled = tsmiTextXTokens.Enabled = false;
            }
            else
            {
                tsmiTextImage.Checked = true;
                tsmiTextOCR.Enabled = tsmiTextWords.Enabled = tsmiTextXTokens.Enabled = true;
                tsddBoundingBoxMode.Enabled = true;
                switchTextSourceMode(DTXViewer.TextSource.Image);
            }
            if (!_presenter.FreeTextAvailable(_document))
            {
                tsmiTextOCR.Enabled = tsmiTextXTokens.Enabled = tsmiTextWords.Enabled = false;
            }

            dtxViewer.BlockImage = true;
            if (!_showOriginalImage)
                preparePageData();
            dtxViewer.ResetImage(_showOriginalImage);
            dtxViewer.BlockImage = false;
            dtxViewer.RecalculatePictureBox();
            btnRotateImage.Enabled = _showOriginalImage;
        }

        private void tsmiTextOriginalImage_Click(object sender, EventArgs e)
        {
            showRotatedOrOriginalImage(true);
        }

        private void btnShowOriginalImage_Click(object sender, EventArgs e)
        {
            showRotatedOrOriginalImage(true);
        }

        /// <summary>
        /// Reloads XTokens after the viewer reloads its high-quality image, under the same
        /// condition preparePageData uses for the XTokens overlay.
        /// </summary>
        private void dtxViewer_OnHqImageReloaded(object sender, EventArgs e)
        {
            if (dtxViewer.TextSourceMode != DTXViewer.TextSource.XTokens
                && (dtxViewer.BoundingBoxMode & DTXViewer.BoundingBoxSource.XTokens) != 0)
            {
                internalLoadXTokens();
            }
        }

        /// <summary>
        /// The cursor's screen position is converted to image coordinates; the menu opens only when
        /// the presenter returns true.
        /// </summary>
        private void docImageContextMenu_Opening(object sender, System.ComponentModel.CancelEventArgs e)
        {
            Point cursPos = dtxViewer.PointToImage(Cursor.Position);
            e.Cancel = !_presenter.OnContextMenuOpening(_document, _totalPages, _currentPage, cursPos);
        }

        private void docImageContextMenu_Closed(object sender, ToolStripDropDownClosedEventArgs e)
        {
            _presenter.OnContextMenuClosed();
        }

        /// <summary>
        /// False until the constructor finishes; guards the SizeChanged handler.
        /// </summary>
        bool _init_completed = false;

        private void DocumentImageView_SizeChanged(object sender, EventArgs e)
        {
            if (!_init_completed || this.Parent == null)
                return;
            // The viewer takes the parent's size, not this control's, less 28 pixels for the
            // toolbar strip, matching its top of 28.
            this.dtxViewer.Size = new System.Drawing.Size(this.Parent.Width, this.Parent.Height - 28);
        }

        /// <summary>
        /// The container creates a new presenter for each view; the setter links it back through
        /// View and traces, so TraceService must already be injected.
        /// </summary>
        [CreateNew]
        public DocumentImagePresenter Presenter
        {
            set
            {
                _t.trace("Presenter:set");
                _presenter = value;
                _presenter.View = this;
            }
        }

        protected override void OnLoad(EventArgs e)
        {
            _t.trace("OnLoad");
            base.OnLoad(e);
            // The presenter is told the view is ready after base loading; re-applying the current
            // text source only syncs the menu checks, since no change is reported.
            this._presenter.OnViewReady();
            setTextSourceMode(dtxViewer.TextSourceMode);
            dtxViewer.ZoomFit();
            updateImageModeState();
            updateFreeTextToolbarState();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                // The presenter is disposed with the view, before the designer's component
                // container.
                if (this._presenter != null) this._presenter.Dispose();
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }
    }
}
