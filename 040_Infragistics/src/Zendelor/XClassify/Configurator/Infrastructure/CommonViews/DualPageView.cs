/*
 * Shows two document pages side by side in a pair of DTXViewer controls, with a toolbar for
 * paging, zooming, choosing a text overlay and setting image quality. CompositeUI injects a trace
 * service and a DualPageViewPresenter; the presenter gets a back-reference to this view, is told
 * when the view has loaded, supplies free text and token lists, and receives page selections and
 * errors. Zoom, fit and interpolation settings are applied to both viewers, and each viewer's
 * scroll position is mirrored onto the other. Paging, text source and bounding boxes act on the
 * left viewer only. The navigation buttons and position box do nothing while _document is null.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Microsoft.Practices.CompositeUI;
using Microsoft.Practices.CompositeUI.SmartParts;   /* [SmartPart] */
using Microsoft.Practices.ObjectBuilder;            /* [CreateNew] */
using Zendelor.XClassify.Configurator.Infrastructure.Interface.Services;  /* ITraceService */
using Zendelor.XClassify.Configurator.Infrastructure.Interface.BusinessEntities;
using Zendelor.DRecoResult.Interop;                  /* Pages */
using Zendelor.XClassify.Configurator.Infrastructure.CommonViews.Properties;

namespace Zendelor.XClassify.Configurator.Infrastructure.CommonViews
{
	[SmartPart]
	public partial class DualPageView:UserControl, IDualPageView
	{
		#region My Private Fields

		private ITraceService _t;
        private DualPageViewPresenter _presenter;
		private IViewableDocument _document;
		/// <summary>
		/// Upper bound for showPage; showErrorImage sets it to 0, after which showPage rejects
		/// every page.
		/// </summary>
		private int _totalPages;                                    // total number of pages
		/// <summary>
		/// Zero-based index of the page last shown successfully; the position box displays it plus
		/// one.
		/// </summary>
		private int _currentPage;                                   // current page

		#endregion

		#region TraceService properties

		/// <summary>
		/// Passed with TraceObjectName to CreateChild when the trace service is injected.
		/// </summary>
		private string TraceSwitchName
		{
			get
			{
				return "CommonViews";
			}
		}
		private string TraceObjectName
		{
			get
			{
				return "DocumentImageView::";
			}
		}
		#endregion
        [ServiceDependency]
        public ITraceService TraceService
        {
            set
            {
                // The Presenter setter and OnLoad call _t, so this injection must happen before
                // either of them.
                _t = value.CreateChild(TraceSwitchName, TraceObjectName);
            }
        }
        /// <summary>
        /// CompositeUI service property
        /// </summary>
        [CreateNew]
		public DualPageViewPresenter Presenter
		{
			set
			{
                _t.trace("Presenter:set");
				_presenter = value;
			    // Gives the presenter its view reference before OnLoad calls OnViewReady.
			    _presenter.View = this;
			}
		}
		/// <summary>
		/// Only read when free text is handed to the left viewer, so toggling it affects later
		/// free-text loads, not text already loaded.
		/// </summary>
		private bool _showOriginalImage = false;  // show plain image, no text

		/// <summary>
        /// Default Constructor
        /// </summary>
        public DualPageView()
		{
			InitializeComponent();
		}

		protected override void OnLoad(EventArgs e)
		{
            _t.trace("OnLoad"); 
			base.OnLoad(e);

			// The presenter is notified before the toolbar state is synced and the viewers are
			// fitted.
			_presenter.OnViewReady();

		    //---------------------------------------------

			setTextSourceMode( dtxViewerLeft.TextSourceMode );

			// Both viewers start fitted to the window, matching the fit-to-window button.
			dtxViewerLeft.ZoomFit();
			dtxViewerRight.ZoomFit();

			// Each viewer's scroll change is copied to the other, so both panes scroll together.
			dtxViewerLeft.ScrollPositionChanged += new MouseEventHandler(dtxViewerLeft_ScrollPositionChanged);
			dtxViewerRight.ScrollPositionChanged += new MouseEventHandler(dtxViewerRight_ScrollPositionChanged);

			// Syncs the check marks on the fit buttons and the quality menu with the left viewer's
			// current settings.
			updateImageModeState();
			updateFreeTextToolbarState();
		}


		private void dtxViewerRight_ScrollPositionChanged(object sender, MouseEventArgs e)
		{
			dtxViewerLeft.SetScrollPosition(e.Location);
		}

		private void dtxViewerLeft_ScrollPositionChanged(object sender, MouseEventArgs e)
		{
			dtxViewerRight.SetScrollPosition(e.Location);
		}

		/// <summary>
        /// Free text related menu item state update.
		/// </summary>
		private void updateFreeTextToolbarState()
		{
			// Exactly one of the three quality items ends up checked, matching the left viewer's
			// interpolation mode.
			tsmiImageQualityLow.Checked = (dtxViewerLeft.ImageInterpolationMode == DTXViewer.InterpalationMode.Low);
			tsmiImageQualityHigh.Checked = (dtxViewerLeft.ImageInterpolationMode == DTXViewer.InterpalationMode.High);
			tsmiImageQualityAuto.Checked = (dtxViewerLeft.ImageInterpolationMode == DTXViewer.InterpalationMode.Auto);
		}


        /// <summary>
        /// Update states and attributes related to freetext representations (image, OCR results, etc.)
        /// </summary>
        /// <param name="textSource">Text source as <see cref="DTXViewer.TextSource"/></param>
        private void switchTextSourceMode(DTXViewer.TextSource textSource)
		{
            // Reloading and repainting are skipped when the mode did not change.
            if (true != setTextSourceMode(textSource))
				return;
            
            preparePageData();  // initialise viewer; request and store freetext, tokens, etc.

			updateFreeTextToolbarState();

			// Only the left viewer shows a text source, so only it is repainted.
			dtxViewerLeft.Refresh();
						
		}


        /// <summary>
        /// Set freetext presentation source and update menu state.
        /// </summary>
        /// <param name="textSource">Text source as <see cref="DTXViewer.TextSource"/></param>
        private bool setTextSourceMode(DTXViewer.TextSource textSource)
		{
			// set check state of menu items
			switch (textSource)
			{
				// Menu check marks are set whatever the current mode is; OnLoad relies on this to
				// sync the menu with the viewer's initial mode.
				case DTXViewer.TextSource.Image:
					tsmiTextImage.Checked = true;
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

			// do nothing if free text mode doesn't change
			if (dtxViewerLeft.TextSourceMode != textSource)
			{
                _t.trace("setTextSourceMode", "to " + textSource);

                // else ...
				dtxViewerLeft.TextSourceMode = textSource;
				
				// True tells switchTextSourceMode that page data must be prepared again for the
				// new mode.
				return true;
			}
			return false;
		}


        private void setBoundingBoxMode( DTXViewer.BoundingBoxSource bbMode, bool value)
		{ 
			// Adds or clears one flag and keeps the others. Example: with OCR and Words set,
			// unchecking Words leaves only OCR. The value comes from the menu item, which
			// CheckOnClick has already toggled.
			DTXViewer.BoundingBoxSource mode = (value==false) ? 
				(dtxViewerLeft.BoundingBoxMode & ~(bbMode)) :
				(dtxViewerLeft.BoundingBoxMode | (bbMode));

			// An unchanged flag set triggers no reload or repaint.
			if (dtxViewerLeft.BoundingBoxMode != mode)
			{
                _t.trace("setBoundingBoxMode", "to " + mode);
                
                // else ...
				dtxViewerLeft.BoundingBoxMode = mode;

				// A newly added flag may need word or token data that has not been loaded yet.
				preparePageData();  // initialise viewer; request and store freetext, tokens, etc.

				updateFreeTextToolbarState();

				dtxViewerLeft.Refresh();
			}
		}


		/// <summary>
        /// Image viewing mode related menue item state update.
		/// </summary>
		private void updateImageModeState()
		{
			// All three are cleared first, so at most one fit button stays checked.
			btnScaleHeight.Checked  = false;
			btnScaleWidth.Checked   = false;
			btnScapeOpt.Checked     = false;

			switch (dtxViewerLeft.ImageMode)
			{
                // CutOut leaves every fit button unchecked.
                case DTXViewer.ImageViewMode.CutOut:
					break;
				case DTXViewer.ImageViewMode.HorizontalFit:
					btnScaleWidth.Checked = true;
					break;
				case DTXViewer.ImageViewMode.VertikalFit:
					btnScaleHeight.Checked = true;
					break;
				case DTXViewer.ImageViewMode.WindowFit:
					btnScapeOpt.Checked = true;
					break;
			}
		}

		/// <summary>
        /// Intercepted child control (DTXViewer) key strokes.
		/// </summary>
		private void dtxViewer_PreviewKeyDown(object sender, PreviewKeyDownEventArgs e)
		{


			// Modifier keys on their own are ignored.
			if (e.KeyCode == Keys.Menu || e.KeyCode == Keys.ShiftKey || e.KeyCode == Keys.ControlKey)
				return;

			// Right moves one page forward and Left one page back; showPage ignores moves past
			// either end.
			if (e.KeyCode == Keys.Right || e.KeyCode == Keys.Left)
				showPage(_currentPage + ((e.KeyCode == Keys.Right) ? 1 : -1));
		}


		/// <summary>
        /// Intercepted child control (DTXViewer) key strokes.
		/// </summary>
		private void dtxViewer_KeyDown(object sender, KeyEventArgs e)
		{
			// Same one-page moves as the preview handler, through showPage's range check.
			if (e.KeyCode == Keys.Right)
				showPage(_currentPage + 1);
				
			if (e.KeyCode == Keys.Left)
				showPage(_currentPage - 1);
		}


		#region IDualPageView implementation

		private delegate void ResetViewToEmptyDelegate();

        void IDualPageView.ResetViewToEmpty()
		{
            if (this.InvokeRequired == true)
			{
			    // Called from another thread, the reset is queued on the UI thread with
			    // BeginInvoke, so it completes after this method returns.
			    BeginInvoke(new ResetViewToEmptyDelegate(innerResetViewToEmpty));
			}
			else
			{
                innerResetViewToEmpty();
			}
		}

		private void innerResetViewToEmpty()
		{
            // With no document, the navigation buttons and position box do nothing.
            _document = null;
			dtxViewerLeft.Visible = false;
			dtxViewerRight.Visible = false;
			toolStrip1.Visible = false;
            this.Invalidate();
		}

        void IDualPageView.SetFingerprintPages(string docPathLeft, int pageIndexLeft, string docPathRight, int pageIndexRight)
        {
            // An empty path hides that pane instead of loading it.
            if (string.IsNullOrEmpty(docPathLeft)  == true)
            {
                dtxViewerLeft.Visible = false;
            }
            else
            {
                if (dtxViewerLeft.LoadDocument(docPathLeft) == false)
                {
                    // When the left document fails to load, the right pane is not touched.
                    showErrorImage(dtxViewerLeft);
                    return;
                }
                else
                {
                    dtxViewerLeft.PageIndex = pageIndexLeft;
                    dtxViewerLeft.Visible = true;
                }
            }

            if (string.IsNullOrEmpty(docPathRight))
            {
                dtxViewerRight.Visible = false;
            }
            else
            {
                if (dtxViewerRight.LoadDocument(docPathRight) == false)
                {
                    // A right-side load failure shows the error image in that pane only.
                    showErrorImage(dtxViewerRight);
                }
                else
                {
                    dtxViewerRight.PageIndex = pageIndexRight;
                    dtxViewerRight.Visible = true;
                }
            }
        }

		#endregion


		private void showErrorImage(DTXViewer dtxViewer)
		{
			// With zero pages, showPage rejects every index and paging stops.
			_totalPages = 0;
			lblCountItem.Text       = String.Empty;
			btnMoveNextItem.Enabled     = false;
			btnMovePreviousItem.Enabled = false;
			txtPositionItem.Text    = String.Empty;

			dtxViewer.ShowErrorImage();
		}


		/// <summary>
		/// Page is zero-based. Example: with _totalPages 5, valid pages are 0 to 4, and a request
		/// for 5 or -1 returns without change.
		/// </summary>
		private void showPage(int page)
		{
			//---------------------------
			 
			if (page < 0 || page >= _totalPages)
				return;

			//---------------------------

			try
			{
				// Only the left viewer changes page; the right viewer keeps its own page index.
				dtxViewerLeft.PageIndex = page;  // set picture source to current page index and update display

				// The presenter is told of the selection before page data is loaded for it.
				_presenter.OnPageSelected(_document, page);

                preparePageData();  // initialise viewer; request and store freetext, tokens, etc.

				dtxViewerLeft.Refresh();
	
				//--------------------------------
		
				btnMoveNextItem.Enabled     = (page < _totalPages-1);
				// Example: on page 4 of 5, Next is disabled and Previous enabled.
				btnMovePreviousItem.Enabled = (page > 0);
				txtPositionItem.Text        = (page+1).ToString();
                
                // Updated last, so if any step above throws, the current page stays as it was.
                _currentPage = page;
			}
			catch (Exception ex)
			{
                // Errors go to the presenter instead of up to the click or key handler.
                _presenter.OnDocumentViewError(_document, ex);
			}
		}


		/// <summary>
        /// Initialise viewer; request and store freetext, tokens, etc.
		/// </summary>
		private void preparePageData()
		{
			//--------------------------

			const int XTOKEN_TYPE_LAYOUT_LIST_WITH_GEOMETRIC_OUTLINE = 2;

			//--------------------------

			if (dtxViewerLeft.TextSourceMode == DTXViewer.TextSource.Image && dtxViewerLeft.BoundingBoxMode == DTXViewer.BoundingBoxSource.None)
			{
				
			}
			else
			{
				//-----------------
				// show free text
			
				if (!dtxViewerLeft.FreetextLoaded && _presenter.FreeTextAvailable(_document))
				{
					// Free text is requested only once per viewer, guarded by FreetextLoaded, and
					// is loaded for every mode other than plain image with no boxes.
					Pages freeTextPages;
					string ocrProgName;
					// Fills the pages and the OCR program name from the presenter.
					_presenter.GetFreeText(_document, out freeTextPages, out ocrProgName);  // getting previously OCR'ed results
					dtxViewerLeft.SetFreetext(freeTextPages, ocrProgName, _showOriginalImage, true);  // bind pages collection to preparedText array
				}

				//-----------------
				// universe words

				if (dtxViewerLeft.TextSourceMode != DTXViewer.TextSource.Words && 
					(dtxViewerLeft.BoundingBoxMode & DTXViewer.BoundingBoxSource.Words) == 0)
				{}
				else
				if (!dtxViewerLeft.WordsLoaded)
				{
				    // Universe words are fetched with token type -1 when the Words text source or
				    // Words bounding box is active and they are not loaded yet.
				    if (_presenter.XTokenListAvailable(_document, -1))
				    {
                        var xtokenlst = _presenter.GetTokenList(_document, -1);
                        dtxViewerLeft.LoadXTokenUniverseWords(xtokenlst);
                    }
				}
				
				//-----------------
				// xtokens

				if (dtxViewerLeft.TextSourceMode != DTXViewer.TextSource.XTokens && 
					(dtxViewerLeft.BoundingBoxMode & DTXViewer.BoundingBoxSource.XTokens) == 0)
				{}
				else
				if (!dtxViewerLeft.XTokensLoaded)
                {
                    // XTokens use token type 2 and are drawn with a dark blue brush and a 2-pixel
                    // dark blue pen.
                    if (_presenter.XTokenListAvailable(_document, XTOKEN_TYPE_LAYOUT_LIST_WITH_GEOMETRIC_OUTLINE))
                    {
                        var xtokenlst = _presenter.GetTokenList(_document, XTOKEN_TYPE_LAYOUT_LIST_WITH_GEOMETRIC_OUTLINE);
                        dtxViewerLeft.LoadXTokens(xtokenlst, XTOKEN_TYPE_LAYOUT_LIST_WITH_GEOMETRIC_OUTLINE, Brushes.DarkBlue, new Pen(Color.DarkBlue, (float)2.0));
                    }
				}
			}
		}


		#region menu handlers

		/// <summary>
		/// Like the other paging buttons, this does nothing until a document is set.
		/// </summary>
		private void btnMoveFirstItem_Click(object sender, EventArgs e)
		{
			if (_document == null)
				return;

			showPage(0);
		}


		private void btnMoveLastItem_Click(object sender, EventArgs e)
		{
			if (_document == null)
				return;

			// With zero pages this asks for page -1, which showPage rejects.
			showPage(_totalPages-1);
		}


		private void btnMoveNextItem_Click(object sender, EventArgs e)
		{
			if (_document == null)
				return;

			showPage(_currentPage + 1);
		}


		private void btnMovePreviousItem_Click(object sender, EventArgs e)
		{
			if (_document == null)
				return;

			showPage(_currentPage - 1);
		}


		private void txtPositionItem_KeyDown(object sender, KeyEventArgs e)
		{
			// Enter applies the typed page number; leaving the box does the same.
			if (e.KeyCode == Keys.Enter)
				setAbsPage();
		}


		private void txtPositionItem_Leave(object sender, EventArgs e)
		{
			setAbsPage();
		}


		/// <summary>
		/// The box holds a one-based number. Example: "3" with 5 pages shows page index 2.
		/// </summary>
		private void setAbsPage()    // get new abslute page number
		{
			if (_document == null)
				return;

			//----------------------------
			// get new page number

			int intTextBlock;
			// Non-numeric, zero, negative or too-large entries are ignored.
			if (int.TryParse(txtPositionItem.Text, out intTextBlock)==true && intTextBlock>0 && intTextBlock <= _totalPages)
			{
				showPage(intTextBlock-1);
		    }

			// Always rewrites the box, so invalid input is replaced by the current one-based page.
			txtPositionItem.Text = (_currentPage+1).ToString();			
		}


		private void btnScapeOpt_Click(object sender, EventArgs e)
		{
			dtxViewerLeft.ZoomFit();
			dtxViewerRight.ZoomFit();
			updateImageModeState();
		}

		private void btnScaleOut_Click(object sender, EventArgs e)
		{
			// Zooming out stops once the zoom is 0.1 or less. Example: 1.0 becomes about 0.75.
			if (dtxViewerLeft.Zoom > 0.1f)
			{
				dtxViewerLeft.Zoom /= 1.3333f;
				// The right viewer copies the left viewer's zoom, so both panes keep the same
				// scale.
				dtxViewerRight.Zoom = dtxViewerLeft.Zoom;
				updateImageModeState();
			}
		}
		private void btnScaleIn_Click(object sender, EventArgs e)
		{
			// There is no upper limit here. Example: 1.0 becomes 1.3333.
			dtxViewerLeft.Zoom *= 1.3333f;
			dtxViewerRight.Zoom = dtxViewerLeft.Zoom;
			updateImageModeState();
		}

		private void btnScaleWidth_Click(object sender, EventArgs e)
		{
			// Both viewers are fitted to their own width separately, then the button state is
			// synced from the left viewer.
			dtxViewerLeft.ZoomHorizontal();
			dtxViewerRight.ZoomHorizontal();
			updateImageModeState();
		}

		private void btnScaleHeight_Click(object sender, EventArgs e)
		{
			dtxViewerLeft.ZoomVertikal();
			dtxViewerRight.ZoomVertikal();
			updateImageModeState();
		}

		private void lowInterpalationToolStripMenuItem_Click(object sender, EventArgs e)
		{
			// The left viewer's mode is copied to the right, and the whole control is repainted so
			// both panes use it.
			dtxViewerLeft.ImageInterpolationMode = DTXViewer.InterpalationMode.Low;
			dtxViewerRight.ImageInterpolationMode = dtxViewerLeft.ImageInterpolationMode;
			this.Refresh();
			updateFreeTextToolbarState();
		}

		private void hightInterpalationToolStripMenuItem_Click(object sender, EventArgs e)
		{
			dtxViewerLeft.ImageInterpolationMode = DTXViewer.InterpalationMode.High;
			dtxViewerRight.ImageInterpolationMode = dtxViewerLeft.ImageInterpolationMode;
			this.Refresh();
			updateFreeTextToolbarState();
		}

		private void autoToolStripMenuItem_Click(object sender, EventArgs e)
		{
			dtxViewerLeft.ImageInterpolationMode = DTXViewer.InterpalationMode.Auto;
			dtxViewerRight.ImageInterpolationMode = dtxViewerLeft.ImageInterpolationMode;
			this.Refresh();
			updateFreeTextToolbarState();
		}

		/// <summary>
		/// Each text-source item goes through switchTextSourceMode, which skips reloading if the
		/// mode is already selected.
		/// </summary>
		private void tsmiTextImage_Click(object sender, EventArgs e)
		{
			switchTextSourceMode(DTXViewer.TextSource.Image);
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
		/// Each bounding-box item passes its newly toggled check state as the flag's value.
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

		private void btnShowOriginalImage_Click(object sender, EventArgs e)
		{
			// Toggles the flag and the button's check mark together; the flag is used at the next
			// free-text load.
			btnShowOriginalImage.Checked = _showOriginalImage = !_showOriginalImage;
		}

		#endregion



	}

}
