/*
 * Hosts a WPF-based X4DViewer inside a WinForms user control through an ElementHost and shows
 * document pages as the image itself or as text rebuilt from OCR results, universe words or
 * XTokens, with optional bounding boxes and custom regions on top. Callers use it through
 * IDocumentImageView, and calls that may come from worker threads are sent to the UI thread with
 * BeginInvoke. Loading a document runs innerShowDocument, then showPage, then preparePageData,
 * which asks the presenter for free text, token lists and custom regions and pushes them into the
 * viewer. Toolbar handlers change zoom, text source and bounding-box mode, and rebuild page data
 * only when a mode really changes. _document, _currentPage, _totalPages and _showOriginalImage
 * hold the state these paths share, and GlobalX4DViewerList lets a view restore its own viewer
 * while saving and unloading the others.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Zendelor.DRecoResult.Interop;
using Microsoft.Practices.CompositeUI;
using Microsoft.Practices.CompositeUI.SmartParts;
using Microsoft.Practices.ObjectBuilder;
using Zendelor.XClassify.Configurator.Infrastructure.Interface.BusinessEntities;
using Zendelor.XClassify.Configurator.Infrastructure.Interface.Services;
using Zendelor.XClassify.Configurator.Infrastructure.CommonViews.DocumentImage2;
using Zendelor.XClassify.Configurator.Infrastructure.CommonViews.BusinessEntities.DocImageViewEventArgs;
using Zendelor.XClassify.Configurator.XClassifyProject.BusinessEntities;
using System.Windows.Forms.Integration;
using BRAROZO.X4D.Controls;
using System.IO;

namespace Zendelor.XClassify.Configurator.Infrastructure.CommonViews
{
	/// <summary>
	/// This View is gathered by a WindowsFormsHost, which uses a .NET wrapper to a WPF control.
	/// </summary>
	[SmartPart()]
	public partial class DocumentImage2View : UserControl, IDocumentImageView
	{
		#region DocumentImageView delegates
		/// <summary>action without arguments</summary>
		private delegate void VoidDelegate();
		/// <summary>action ShowDocument()</summary>
		private delegate void ShowDocumentDelegate(IViewableDocument document, Int32 pageIndex);
		#endregion

		#region private variables

		// The tracing service for this control
		ITraceService _t = null;

		/// <summary>The currently displayed page. This must be visible for the AssortmentProjectView, because its the same X4DViewer.</summary>
		public Int32 _currentPage = 0;
		/// <summary>Number of total pages in the document</summary>
		public Int32 _totalPages = 0;

		/// <summary>The current displayed document. This must be visible for the AssortmentProjectView, because its the same X4DViewer.</summary>
		public IViewableDocument _document = null;
		/// <summary>the X4DViewer control.</summary>
		public X4DViewer X4D_Viewer = new X4DViewer();

		/// <summary>
		/// Set true as the last step of the constructor; the SizeChanged handler ignores resize
		/// events until then, including any raised while InitializeComponent sets the designer
		/// size.
		/// </summary>
		private Boolean _init_completed = false;
		/// <summary>
		/// True while "Original image" is chosen. In that mode the synthesised text sources and
		/// bounding boxes are disabled, the rotate button is enabled, and the flag is passed to the
		/// viewer when free text is set and when the image is reset or rotated.
		/// </summary>
		private Boolean _showOriginalImage = false;
		#endregion

		/// <summary>
		/// Bridges the WPF viewer into this WinForms control. Its child and context menu are set
		/// and it is added to Controls in the Load handler, and it is resized to the parent's size
		/// minus the 28-pixel toolbar strip on every SizeChanged.
		/// </summary>
		private ElementHost _host = new ElementHost();

		#region TraceService
		/// <summary>
		/// Switch name and object prefix passed to CreateChild when the trace service is injected.
		/// </summary>
		private string TraceSwitchName
		{ get { return "CommonViews"; } }
		private string TraceObjectName
		{ get { return "DocumentImage2View::"; } }

		/// <summary>Dependencies of trace service</summary>
		[ServiceDependency()]
		public ITraceService TraceService
		{
			// _t stays null until this setter runs, yet every catch block and the Presenter setter
			// call _t, so the trace service has to be injected before anything else on this view
			// is used.
			set { _t = value.CreateChild(this.TraceSwitchName, this.TraceObjectName); }
		}
		#endregion

		#region Constructor
		/// <summary>ctor</summary>
		public DocumentImage2View()
		{

			// Controls must exist before the zoom handler can be attached, because that handler
			// writes to the toolbar buttons.
			InitializeComponent();

			// Viewer.ZoomModeChanged is subscribed through the type name, so it is a static event;
			// the handler runs for a zoom change on any Viewer and then reads this view's own
			// viewer to set the buttons.
			BRAROZO.X4D.Controls.Viewer.ZoomModeChanged += new EventHandler<ZoomModeChangedEventArgs>(DocumentImage2View_ZoomModeChanged);
			// Starts in page-fit zoom with image and annotation layers shown and the free-text
			// layer hidden; the three arguments follow the image, free-text, annotation order used
			// in ReloadViewerState.
			X4D_Viewer.x4dViewer.ZoomMode = Viewer.ZoomModes.Pagefit;
			X4D_Viewer.setLayerVisibility(true, false, true);

			//for the zendelor-filter-function: better performance
			this.SetStyle(ControlStyles.OptimizedDoubleBuffer, true);
			_init_completed = true;
		}
		#endregion

		#region CAT::presenter
		/// <summary>presenter for this view</summary>
		DocumentImage2Presenter _presenter = null;
		/// <summary>Setter to set the _presenter variable</summary>
		[CreateNew()]
		public DocumentImage2Presenter Presenter
		{
			// Injected by CompositeUI because of [CreateNew]; the setter also gives the presenter
			// its back-reference to this view, which every later presenter callback relies on.
			set
			{
				_t.trace("Presenter:set");
				_presenter = value;
				_presenter.View = this;
			}
		}
		#endregion

		#region IDocumentImageView interface methods

		/// <summary>interface method</summary>
		ContextMenuStrip IDocumentImageView.ImageContextMenu
		{
			get
			{
				// The same menu is attached to the ElementHost in the Load handler, so a right
				// click on the WPF viewer opens it and the presenter can fill it.
				return docImageContextMenu;
			}
		}

		/// <summary>interface method</summary>
		void IDocumentImageView.FitToWindow()
		{
			try
			{
				// BeginInvoke returns at once, so on a worker thread the zoom has not happened yet
				// when this method returns; exceptions thrown later inside scapePage are caught
				// and traced there, not here.
				if (InvokeRequired)
					// This is a worker thread so delegate the task.
					this.BeginInvoke(new VoidDelegate(scapePage));
				else
					// This is the UI thread so perform the task.
					scapePage();
			}
			catch (Exception ex)
			{
				_t.trace("IDocumentImageView.FitToWindow", "exception occurs\r\n" + ex.ToString());
			}
		}

		/// <summary>interface method</summary>
		List<DocumentRegion> IDocumentImageView.GetSelectedDocumentRegions(Point pt)
		{
			// Returns the viewer's regions under the point, or null when the viewer throws, so
			// callers must allow for null.
			try
			{
				return X4D_Viewer.GetSelectedDocumentRegions(pt);
			}
			catch (Exception ex)
			{
				_t.trace("IDocumentImageView.GetSelectedDocumentRegions", "exception occurs\r\n" + ex.ToString());
			}
			return null;
		}

		/// <summary>interface method</summary>
		void IDocumentImageView.NavigatePages(Boolean toNext)
		{
			try
			{
				// Moves one page at a time and never past either end. With 3 pages and
				// _currentPage = 2, toNext = true changes nothing; with _currentPage = 0, toNext =
				// false changes nothing.
				if (_document == null)
					return;

				if (toNext && _currentPage < _totalPages - 1)
					showPage(_currentPage + 1);

				if (!toNext && _currentPage > 0)
					showPage(_currentPage - 1);
			}
			catch (Exception ex)
			{
				_t.trace("IDocumentImageView.NavigatePages", "exception occurs\r\n" + ex.ToString());
			}
		}

		/// <summary>interface method</summary>
		void IDocumentImageView.NavigateToPage(Int32 pageIndex)
		{
			try
			{
				if (_document == null)
					return;

				// An index outside 0.._totalPages-1 is ignored here, whereas innerShowDocument
				// falls back to page 0.
				if (pageIndex >= 0 && pageIndex < _totalPages)
					showPage(pageIndex);
			}
			catch (Exception ex)
			{
				_t.trace("IDocumentImageView.NavigateToPage", "exception occurs\r\n" + ex.ToString());
			}
		}

		/// <summary>interface method</summary>
		void IDocumentImageView.RegisterVisualizationContext(String contextName, Action<DocVizContextActionData> refreshContextActionData)
		{
			try
			{
				// Pure forwarding; a failure in the presenter is only traced.
				_presenter.OnRegisterVisualizationContext(contextName, refreshContextActionData);
			}
			catch (Exception ex)
			{
				_t.trace("IDocumentImageView.RegisterVisualizationContext", "exception occurs\r\n" + ex.ToString());
			}
		}

		/// <summary>interface method</summary>
		void IDocumentImageView.ResetViewToEmpty()
		{
			try
			{
				if (InvokeRequired)
					// This is a worker thread so delegate the task.
					this.BeginInvoke(new VoidDelegate(innerResetViewToEmpty));
				else
					// This is the UI thread so perform the task.
					innerResetViewToEmpty();
			}
			catch (Exception ex)
			{
				_t.trace("IDocumentImageView.ResetViewToEmpty", "exception occurs\r\n" + ex.ToString());
			}
		}

		/// <summary>interface method</summary>
		void IDocumentImageView.ScaleWidth()
		{
			try
			{
				if (InvokeRequired)
					// This is a worker thread so delegate the task.
					this.BeginInvoke(new VoidDelegate(scaleWidth));
				else
					// This is the UI thread so perform the task.
					scaleWidth();
			}
			catch (Exception ex)
			{
				_t.trace("IDocumentImageView.ScaleWidth", "exception occurs\r\n" + ex.ToString());
			}
		}

		/// <summary>Restores the state of this viewer and saves and clears all other viewers.</summary>
		void IDocumentImageView.SetViewerFocus()
		{
			// Walks every registered viewer. This view's own viewer gets its saved state back
			// (ReloadViewerState also clears that state); every other viewer that has no saved
			// state yet is saved and then unloaded, and viewers that already hold a saved state
			// are skipped so the earlier state is kept. No try block is needed here because the
			// three called methods trap their own exceptions.
			for (int i = 0; i < GlobalX4DViewerList.X4DViewerList.Count; i++)
			{
				if (GlobalX4DViewerList.X4DViewerList[i] == this.X4D_Viewer)
				{
					ReloadViewerState(X4D_Viewer);
					continue;
				}
				if (GlobalX4DViewerList.X4DViewerList[i].X4DViewerStateComplete == null)
				{
					SaveViewerState(GlobalX4DViewerList.X4DViewerList[i]);
					ClearViewer(GlobalX4DViewerList.X4DViewerList[i]);
				}
			}
		}

		/// <summary>interface method</summary>
		void IDocumentImageView.ShowDocument(IViewableDocument document, Int32 pageIndex)
		{
			try
			{
				if (InvokeRequired)
				{
					// The arguments are packed into an object array so BeginInvoke can pass them
					// to innerShowDocument on the UI thread.
					ShowDocumentDelegate action = new ShowDocumentDelegate(innerShowDocument);
					base.BeginInvoke(action, new object[] { document, pageIndex });
				}
				else
					innerShowDocument(document, pageIndex);
			}
			catch (Exception ex)
			{
				_t.trace("IDocumentImageView.ShowDocument", "exception occurs\r\n" + ex.ToString());
			}
		}

		/// <summary>interface method</summary>
		void IDocumentImageView.UnregisterVisualizationContext()
		{
			try
			{
				_presenter.OnUnregisterVisualizationContext();
			}
			catch (Exception ex)
			{
				_t.trace("IDocumentImageView.UnregisterVisualizationContext", "exception occurs\r\n" + ex.ToString());
			}
		}

		/// <summary>interface method</summary>
		void IDocumentImageView.ViewHideCustomRegions(CustomRegions regions)
		{

			try
			{
				// Only the CustomRegion annotation list is hidden; the null checks guard each step
				// of the chain to the page catalog before SetListVisibility is called.
				if (_document == null)
					return;

				// hide the custom region annotations
				if (X4D_Viewer != null && X4D_Viewer.x4dViewer != null && X4D_Viewer.x4dViewer.AnnotationLayer != null && X4D_Viewer.x4dViewer.AnnotationLayer.PageCatalog != null)
					X4D_Viewer.x4dViewer.AnnotationLayer.PageCatalog.SetListVisibility(X4DViewer.AnnotationKinds[FreetextObjects.CustomRegion], false);

			}
			catch (Exception ex)
			{
				_t.trace("IDocumentImageView.ViewHideCustomRegions", "exception occurs\r\n" + ex.ToString());
			}
		}

		/// <summary>interface method</summary>
		void IDocumentImageView.ViewHighlightCustomRegions(CustomRegions regions, bool refresh)
		{
			try
			{
				if (_document == null)
					return;

				// The viewer's stored regions are cleared first in every case. Empty regions:
				// preparePageData then draws whatever regions the presenter still holds, or clears
				// them when it holds none. Non-empty with refresh false: the regions are drawn at
				// once and the method returns without storing them in the presenter or changing
				// page. Non-empty with refresh true: they are stored in the presenter and the
				// viewer, and showPage jumps to the page of the first region, where
				// preparePageData loads them from the presenter.
				X4D_Viewer.customregions = null;

				if (regions.IsEmpty)
				{
					// clear highlighting
					preparePageData();
				}
				else
				{
					if (!refresh)
					{
						// draw annotations
						X4D_Viewer.LoadCustomRegions(regions);
						X4D_Viewer.Refresh(); // whole screen
						return;
					}
				}

				if (!regions.IsEmpty)
				{
					// store custom regions in presenter
					_presenter.SetCustomRegions(regions);

					// draw annotations
					X4D_Viewer.customregions = regions;

					// show first customregion
					showPage(regions.Regions[0].PageIndex);
				}
			}
			catch (Exception ex)
			{
				_t.trace("IDocumentImageView.ViewHighlightCustomRegions", "exception occurs\r\n" + ex.ToString());
			}
		}

		/// <summary>interface method</summary>
		void IDocumentImageView.VScrollTo(Rectangle rect)
		{
			try
			{
				// 200 is handed to ZoomToRectangle as the margin around the rectangle.
				int margin = 200;
				X4D_Viewer.ZoomToRectangle(rect, margin);
			}
			catch (Exception ex)
			{
				_t.trace("IDocumentImageView.VScrollTo", "exception occurs\r\n" + ex.ToString());
			}
		}
		#endregion

		#region private methods
		/// <summary>See IResettableView</summary>
		private void innerResetViewToEmpty()
		{
			try
			{
				// Only the document reference is dropped; afterwards every navigation and region
				// method returns early because they test _document for null.
				_document = null;
				this.Invalidate();
			}
			catch (Exception ex)
			{
				_t.trace("innerResetViewToEmpty", "exception occurs\r\n" + ex.ToString());
			}
		}

		/// <summary>See IResettable View</summary>
		private void innerShowDocument(IViewableDocument document, Int32 pageIndex)
		{
			try
			{
				// Order matters: the viewer gets the image path and requested page, the presenter
				// is told about the document, and only then is the image loaded. A failed load
				// shows the error image, which sets _totalPages to 0, so later showPage calls do
				// nothing.
				_document = document;

				X4D_Viewer.x4dViewer.ImageFilePath = _document.AbsoluteImagePath;
				X4D_Viewer.x4dViewer.PageIndex = pageIndex;

				_presenter.OnShowDocument(document);

				Boolean retVal = X4D_Viewer.LoadDocument(document.AbsoluteImagePath);
				if (!retVal)
				{
					showErrorImage();
					return;
				}
				_totalPages = X4D_Viewer.PageCount;

				// OCR and XTokens text items are enabled again for the new document unless the
				// original-image mode is on, then narrowed below by what data the document really
				// has.
				if (!_showOriginalImage)
				{
					tsmiTextOCR.Enabled = true;
					tsmiTextXTokens.Enabled = true;
				}

				// Without free text every synthesised source is disabled and the display falls
				// back to the plain image; with free text but no token list of type -1 (the list
				// preparePageData loads as universe words) only XTokens is disabled, and an active
				// XTokens display falls back to the image.
				if (!_presenter.FreeTextAvailable(_document))
				{
					// when no OCR data is present in current document, disable all buttons which need data originating from the OCR
					tsmiTextOCR.Enabled = false;
					tsmiTextXTokens.Enabled = false;
					tsmiTextWords.Enabled = false;
					setTextSourceMode(X4DViewer.TextSource.Image);
				}
				else
				{
					if (!_presenter.XTokenListAvailable(_document, -1))
					{
						tsmiTextXTokens.Enabled = false;
						if (X4D_Viewer.TextSourceMode == X4DViewer.TextSource.XTokens)
						{
							setTextSourceMode(X4DViewer.TextSource.Image);
						}
					}
				}

				lblCountItem.Text = string.Format("of {0}", _totalPages);

				// A bad index is traced as an error and replaced by 0. For example, pageIndex = 5
				// on a 3-page document shows page 1 of 3; the invalid index set on the viewer
				// earlier is overwritten by showPage.
				if (pageIndex < 0 || pageIndex >= _totalPages)
				{
					// reset to first page
					_t.trace(
						"innerShowDocument",
						System.Diagnostics.TraceEventType.Error,
						"invalid pageIndex=" + pageIndex);
					pageIndex = 0;
				}
				showPage(pageIndex);

				_t.trace("innerShowDocument", "done");
			}
			catch (Exception ex)
			{
				// The presenter is told about the failure before the error image replaces the
				// page.
				_presenter.OnDocumentViewError(document, ex);
				showErrorImage();
				_t.trace("innerShowDocument", "exception occurs\r\n" + ex.ToString());
			}
		}

		/// <summary>
		/// Loads the available XTokens of the current document into the viewer.
		/// </summary>
		private void internalLoadXTokens()
		{
			try
			{
				// Without a document there are no token lists to ask for.
				if (_document == null)
				{
					// nothing to do
					return;
				}

				// Skipped when the viewer already holds XTokens. Otherwise each token type the
				// presenter wants shown is loaded if a list exists for it, with the wait cursor
				// shown during each load. If a load throws, the catch below ends the loop and
				// preparePageData still resets the cursor at its end.
				if (!X4D_Viewer.XTokensLoaded)
				{
					// load available XTokens and internal tokentypes on the selected page:
					foreach (int tokenType in _presenter.GetXTokenTypesForVizOnDocImage())
					{
						if (_presenter.XTokenListAvailable(_document, tokenType))
						{
							this.Cursor = Cursors.WaitCursor;
							_t.trace("internalLoadXTokens", "load " + (Universe.XTokenInternalType)tokenType);
							X4D_Viewer.LoadXTokens(_presenter.GetTokenList(_document, tokenType), tokenType);
							this.Cursor = Cursors.Default;
						}
					}
				}
			}
			catch (Exception ex)
			{
				_t.trace("internalLoadXTokens", "exception occurs\r\n" + ex.ToString());
			}
		}

		/// <summary>Applies the free text file of a current document to the X4D viewer.</summary>
		private void preparePageData()
		{
			try
			{
				// The free-text path is always handed to the viewer, even when each loading stage
				// below is skipped.
				String FreeTextPath = _presenter.GetFreeTextPath(_document);
				X4D_Viewer.x4dViewer.FreeTextFilePath = FreeTextPath;

				// Stage one, OCR free text. Each of the three stages is skipped when the viewer
				// reports its data loaded and the viewer's page equals _currentPage. showPage sets
				// the viewer's page before calling this and updates _currentPage only afterwards,
				// so on a page change (viewer page 1, _currentPage 0) all stages reload, while on
				// a mode change for the same page the loaded data is reused.
				if (!_presenter.FreeTextAvailable(_document) || (X4D_Viewer.FreetextLoaded && X4D_Viewer.PageIndex == _currentPage))
				{
					// do nothing
				}
				else
				{
					Pages pg = null;
					String ltp = null;

					// load OCR.fre data
					_presenter.GetFreeText(_document, out pg, out ltp);
					// The reject character given by this literal is set on the pages before they
					// go to the viewer.
					pg.SetRejectChar(Convert.ToInt32('�'));
					// SetFreetext is called once with false and once with true as its last
					// argument, both with the same pages and the same original-image flag.
					X4D_Viewer.SetFreetext(pg, ltp, _showOriginalImage, false);
					X4D_Viewer.SetFreetext(pg, ltp, _showOriginalImage, true);

					// The OCR words are only read from the free-text file when that file exists;
					// the OCR bounding boxes are built afterwards in either case.
					if (FreeTextPath != null && File.Exists(FreeTextPath))
					{
						// preload free text for ALL pages
						X4D_Viewer.loadFreeText_OCR_words(FreeTextPath);
					}
					X4D_Viewer.LoadBoundingBoxes_OCR();
				}

				if (X4D_Viewer.WordsLoaded && X4D_Viewer.PageIndex == _currentPage)
				{
					// do nothing
				}
				else
				{
					// Stage two, universe words, needs the token list of type -1; without it
					// nothing is loaded and the stage is retried on the next call.
					if (_presenter.XTokenListAvailable(_document, -1))
					{
						this.Cursor = Cursors.WaitCursor;
						X4D_Viewer.LoadXTokenUniverseWords(_presenter.GetTokenList(_document, -1));
						// Page 0 is passed; the existing comment says the free text for all pages
						// is preloaded.
						Int32 page = 0;
						if (FreeTextPath != null && File.Exists(FreeTextPath))
						{
							// preload free text for ALL pages
							X4D_Viewer.loadFreeText_Universe_words(FreeTextPath, page);
						}
						X4D_Viewer.LoadBoundingBoxes_UniverseWords();
					}
				}
				// Stage three, XTokens, loaded through internalLoadXTokens and then given free
				// text and bounding boxes in the same way as the other stages.
				if (X4D_Viewer.XTokensLoaded && X4D_Viewer.PageIndex == _currentPage)
				{
					// do nothing
				}
				else
				{
					internalLoadXTokens();
					Int32 page = 0;
					if (FreeTextPath != null && File.Exists(FreeTextPath))
					{
						// preload free text for ALL pages
						X4D_Viewer.loadFreeText_XTokens(FreeTextPath, page);
					}
					X4D_Viewer.LoadBoundingBoxes_XTokens();
				}

				// Custom regions always come from the presenter, so regions stored there survive
				// page changes; when none are stored the viewer's regions are cleared with the
				// argument 999.
				CustomRegions regions = _presenter.GetCustomRegions();
				if (regions != null && !regions.IsEmpty)
					X4D_Viewer.LoadCustomRegions(regions);
				else
					X4D_Viewer.ClearCustomRegions(999);

				// Resets the wait cursor set by any loading step above.
				this.Cursor = Cursors.Default;
			}
			catch (Exception ex)
			{
				_t.trace("preparePageData", "exception occurs\r\n" + ex.ToString());
			}
		}

		/// <summary>Toggle the scale mode.</summary>
		private void scaleHeight()
		{
			try
			{
				// After the zoom the toolbar check marks are synced from the viewer's resulting
				// image mode.
				X4D_Viewer.ZoomHeight();
				updateImageModeState();
			}
			catch (Exception ex)
			{
				_t.trace("scaleHeight", "exception occurs\r\n" + ex.ToString());
			}
		}

		/// <summary>Toggle the scale mode.</summary>
		private void scaleWidth()
		{
			try
			{
				X4D_Viewer.ZoomWidth();
				updateImageModeState();
			}
			catch (Exception ex)
			{
				_t.trace("scaleWidth", "exception occurs\r\n" + ex.ToString());
			}
		}

		/// <summary>Toggle the scale mode.</summary>
		private void scapePage()
		{
			try
			{
				X4D_Viewer.ZoomPage();
				updateImageModeState();
			}
			catch (Exception ex)
			{
				_t.trace("scapePage", "exception occurs\r\n" + ex.ToString());
			}
		}

		/// <summary>Set the current page to the absolute visible page index in the page toolbar.</summary>
		private void setAbsPage()
		{
			try
			{
				// The toolbar text is 1-based while pages are 0-based. Input is accepted only when
				// it parses and lies in 1.._totalPages; the text is then always rewritten from
				// _currentPage, so bad input reverts. For example, with 4 pages on page 2, typing
				// "7" leaves the page unchanged and the box shows "2" again.
				if (_document == null)
					return;
				Int32 pageIndex;
				if (Int32.TryParse(txtPositionItem.Text, out pageIndex) && pageIndex > 0 && pageIndex <= _totalPages)
					showPage(pageIndex - 1);
				txtPositionItem.Text = (_currentPage + 1).ToString();
			}
			catch (Exception ex)
			{
				_t.trace("setAbsPage", "exception occurs\r\n" + ex.ToString());
			}
		}

		/// <summary>
		/// Treats BoundingBoxSource as bit flags: value true ORs bbMode into the viewer's mode and
		/// false clears it, so with OCR and Words set, (Words, false) leaves OCR alone. None resets
		/// all flags and ignores value; the menu check marks are left to the caller.
		/// </summary>
		private void setBoundingBoxMode(X4DViewer.BoundingBoxSource bbMode, Boolean value)
		{
			try
			{
				X4DViewer.BoundingBoxSource mode = X4DViewer.BoundingBoxSource.None;
				if (bbMode == X4DViewer.BoundingBoxSource.None)
					// just reset mode and do not change tsmi(s)!
					mode = X4DViewer.BoundingBoxSource.None;
				else
					mode = (X4DViewer.BoundingBoxSource)((value) ? (int)X4D_Viewer.BoundingBoxMode | (int)bbMode : (int)X4D_Viewer.BoundingBoxMode & ~(int)bbMode);

				// Page data is rebuilt only when the mode really changes, so repeated clicks do
				// not reload data.
				if (X4D_Viewer.BoundingBoxMode != mode)
				{
					// change image ad/or freetext display
					_t.trace("setBoundingBoxMode", "to " + mode);
					X4D_Viewer.BoundingBoxMode = mode;
					preparePageData();
				}
			}
			catch (Exception ex)
			{
				_t.trace("setBoundingBoxMode", "exception occurs\r\n" + ex.ToString());
			}
		}

		/// <summary>
		/// Updates only the menu check marks and the viewer's mode. It returns true only when the
		/// viewer's mode changed, and false when it did not or when an exception occurred, which
		/// lets switchTextSourceMode skip needless reloads.
		/// </summary>
		private Boolean setTextSourceMode(X4DViewer.TextSource textSource)
		{
			try
			{
				switch (textSource)
				{
					case X4DViewer.TextSource.Image:
						// For Image, the check goes to "Image" or "Original image" depending on
						// _showOriginalImage; the other cases leave the "Original image" check as
						// it is.
						tsmiTextImage.Checked = !_showOriginalImage;
						tsmiTextOriginalImage.Checked = _showOriginalImage;
						tsmiTextOCR.Checked = false;
						tsmiTextWords.Checked = false;
						tsmiTextXTokens.Checked = false;
						break;
					case X4DViewer.TextSource.OCR:
						tsmiTextImage.Checked = false;
						tsmiTextOCR.Checked = true;
						tsmiTextWords.Checked = false;
						tsmiTextXTokens.Checked = false;
						break;
					case X4DViewer.TextSource.Words:
						tsmiTextImage.Checked = false;
						tsmiTextOCR.Checked = false;
						tsmiTextWords.Checked = true;
						tsmiTextXTokens.Checked = false;
						break;
					case X4DViewer.TextSource.XTokens:
						tsmiTextImage.Checked = false;
						tsmiTextOCR.Checked = false;
						tsmiTextWords.Checked = false;
						tsmiTextXTokens.Checked = true;
						break;
				}
				if (X4D_Viewer.TextSourceMode != textSource)
				{ // change image or freetext display
					_t.trace("setTextSourceMode", "to " + textSource);
					X4D_Viewer.TextSourceMode = textSource;
					return true;
				}
			}
			catch (Exception ex)
			{
				_t.trace("setTextSourceMode", "exception occurs\r\n" + ex.ToString());
			}
			return false;
		}

		/// <summary>resets the page toolbar and shows the error image for an unavailable page</summary>
		private void showErrorImage()
		{
			try
			{
				// With _totalPages at 0, showPage rejects every index and NavigatePages does
				// nothing until a document loads again.
				_totalPages = 0;
				lblCountItem.Text = String.Empty;

				btnMoveNextItem.Enabled = false;
				btnMovePreviousItem.Enabled = false;
				txtPositionItem.Text = String.Empty;
				X4D_Viewer.ShowErrorImage();
			}
			catch (Exception ex)
			{
				_t.trace("showErrorImage", "exception occurs\r\n" + ex.ToString());
			}
		}

		/// <summary>Show the defined page of the current document.</summary>
		private void showPage(Int32 page)
		{
			// Out-of-range pages are ignored without a trace, which also covers calls from the
			// navigation buttons such as showPage(-1) on an empty document.
			if (page < 0 || page >= _totalPages)
				return;

			try
			{
				// BlockImage is held true while the page index changes and the page data is
				// prepared, and cleared before the rotation steps.
				X4D_Viewer.BlockImage = true;
				// The viewer's page must be set before preparePageData so its cache check compares
				// the new page with the old _currentPage.
				X4D_Viewer.PageIndex = page;
				X4D_Viewer.x4dViewer.PageIndex = page;

				_presenter.OnPageSelected(_document, page);

				preparePageData();

				X4D_Viewer.BlockImage = false;
				// This has to be set manual!!!
				X4D_Viewer.ImageRotMode = X4DViewer.ImageRotationMode.Rotation_0;
				X4D_Viewer.rotateImageToHorizontal(_showOriginalImage);

				// With 3 pages, page 2 disables Next and page 0 disables Previous.
				btnMoveNextItem.Enabled = (page < (_totalPages - 1)) ? true : false;
				btnMovePreviousItem.Enabled = (page > 0) ? true : false;
				txtPositionItem.Text = (page + 1).ToString();
				// Updated last, so if any step above throws, _currentPage still names the page
				// shown before.
				_currentPage = page;
				_t.trace("showPage", "done");

			}
			catch (Exception ex)
			{
				_presenter.OnDocumentViewError(_document, ex);
				// The catch reports the failure to the presenter, shows the error image and clears
				// the page count.
				showErrorImage();
				_t.trace("showPage", "exception occurs\r\n" + ex.ToString());
				return;
			}
		}

		private void showRotatedOrOriginalImage(Boolean showOriginalImage)
		{
			try
			{
				// Switches between the original image and the normal image. The text source is
				// reset to the image; the original mode turns off all bounding boxes and the
				// synthesised text items, while the normal mode re-enables them and switches back
				// to the image source.
				_showOriginalImage = showOriginalImage;

				setTextSourceMode(X4DViewer.TextSource.Image);

				if (_showOriginalImage)
				{
					setBoundingBoxMode(X4DViewer.BoundingBoxSource.None, false);
					tsmiBBoxOCR.Checked = tsmiBBoxWords.Checked = tsmiBBoxXTokens.Checked = false;
					tsddBoundingBoxMode.Enabled = false;

					tsmiTextOCR.Enabled = tsmiTextWords.Enabled = tsmiTextXTokens.Enabled = false;
				}
				else
				{
					//reset menu items
					tsmiTextImage.Checked = true;
					tsmiTextOCR.Enabled = tsmiTextWords.Enabled = tsmiTextXTokens.Enabled = true;
					tsddBoundingBoxMode.Enabled = true;
					switchTextSourceMode(X4DViewer.TextSource.Image);
				}

				// Whatever the mode, a document without free text keeps every synthesised text
				// source disabled.
				if (!_presenter.FreeTextAvailable(_document))
				{
					// when no OCR data is present in current document, disable all buttons which need data originating from the OCR
					tsmiTextOCR.Enabled = false;
					tsmiTextXTokens.Enabled = false;
					tsmiTextWords.Enabled = false;
				}

				X4D_Viewer.BlockImage = true;
				// Page data is rebuilt only in the normal mode, since the original mode shows no
				// free text or bounding boxes.
				if (!_showOriginalImage)
				{
					preparePageData();
				}

				X4D_Viewer.ResetImage(_showOriginalImage);
				X4D_Viewer.BlockImage = false;

				// This has to be set manual!!!
				X4D_Viewer.ImageRotMode = X4DViewer.ImageRotationMode.Rotation_0;
				X4D_Viewer.rotateImageToHorizontal(_showOriginalImage);

				// Manual rotation is offered only while the original image is shown.
				btnRotateImage.Enabled = _showOriginalImage;
			}
			catch (Exception ex)
			{
				_t.trace("showRotatedOrOriginalImage", "exception occurs\r\n" + ex.ToString());
			}
		}

		/// <summary>Switch the display mode.</summary>
		private void switchTextSourceMode(X4DViewer.TextSource textSource)
		{
			try
			{
				// Page data is reloaded only when setTextSourceMode reports a real mode change.
				if (setTextSourceMode(textSource))
					preparePageData();
			}
			catch (Exception ex)
			{
				_t.trace("switchTextSourceMode", "exception occurs\r\n" + ex.ToString());
			}
		}

		private void updateImageModeState()
		{
			try
			{
				// All three fit buttons are cleared first, so any image mode other than the three
				// below leaves none checked.
				btnScaleHeight.Checked = false;
				btnScaleWidth.Checked = false;
				btnScapeOpt.Checked = false;
				switch (X4D_Viewer.ImageMode)
				{
					case X4DViewer.ImageViewMode.HorizontalFit:
						btnScaleWidth.Checked = true;
						break;

					case X4DViewer.ImageViewMode.VerticalFit:
						btnScaleHeight.Checked = true;
						break;

					case X4DViewer.ImageViewMode.PageFit:
						btnScapeOpt.Checked = true;
						break;
				}
			}
			catch (Exception ex)
			{
				_t.trace("updateImageModeState", "exception occurs\r\n" + ex.ToString());
			}
		}
		#endregion

		#region Protected overrided methods
		/// <summary>overrided method</summary>
		protected override void OnLoad(EventArgs e)
		{
			try
			{
				_t.trace("OnLoad");
				// base.OnLoad raises the Load event, so DocumentImage2View_Load has already added
				// the host before the presenter is told the view is ready.
				base.OnLoad(e);

				_presenter.OnViewReady();

				//update menus
				setTextSourceMode(X4D_Viewer.TextSourceMode);
				updateImageModeState();
			}
			catch (Exception ex)
			{
				_t.trace("OnLoad", "exception occurs\r\n" + ex.ToString());
			}
		}
		#endregion

		#region Menu handling

		#region Toolbar
		/// <summary>Show the first document element.</summary>
		private void btnMoveFirstItem_Click(object sender, EventArgs e)
		{
			try
			{
				if (_document != null)
					showPage(0);
			}
			catch (Exception ex)
			{
				_t.trace("btnMoveFirstItem_Click", "exception occurs\r\n" + ex.ToString());
			}
		}

		/// <summary>Show the last element.</summary>
		private void btnMoveLastItem_Click(object sender, EventArgs e)
		{
			try
			{
				// With no pages this asks for page -1, which showPage ignores.
				if (_document != null)
					showPage(_totalPages - 1);
			}
			catch (Exception ex)
			{
				_t.trace("btnMoveLastItem_Click", "exception occurs\r\n" + ex.ToString());
			}
		}

		/// <summary>Show the next element.</summary>
		private void btnMoveNextItem_Click(object sender, EventArgs e)
		{
			try
			{
				if (_document != null)
					showPage(_currentPage + 1);
			}
			catch (Exception ex)
			{
				_t.trace("btnMoveNextItem_Click", "exception occurs\r\n" + ex.ToString());
			}
		}

		/// <summary>Show the previous element.</summary>
		private void btnMovePreviousItem_Click(object sender, EventArgs e)
		{
			try
			{
				if (_document != null)
					showPage(_currentPage - 1);
			}
			catch (Exception ex)
			{
				_t.trace("btnMovePreviousItem_Click", "exception occurs\r\n" + ex.ToString());
			}
		}

		/// <summary>Rotate the current image manually.</summary>
		private void btnRotateImage_Click(object sender, EventArgs e)
		{
			try
			{
				// Rotation, zoom and every other viewer handler below do nothing until a bitmap is
				// loaded.
				if (X4D_Viewer.x4dViewer.IsBitmapLoaded)
					X4D_Viewer.RotateImageManually();
			}
			catch (Exception ex)
			{
				_t.trace("btnRotateImage_Click", "exception occurs\r\n" + ex.ToString());
			}
		}

		/// <summary>Show the image in height.</summary>
		private void btnScaleHeight_Click(object sender, EventArgs e)
		{
			try
			{
				if (X4D_Viewer.x4dViewer.IsBitmapLoaded)
					scaleHeight();
			}
			catch (Exception ex)
			{
				_t.trace("btnScaleHeight_Click", "exception occurs\r\n" + ex.ToString());
			}
		}

		/// <summary>Zoom into the document.</summary>
		private void btnScaleIn_Click(object sender, EventArgs e)
		{
			try
			{
				if (X4D_Viewer.x4dViewer.IsBitmapLoaded)
					X4D_Viewer.ZoomIn();
			}
			catch (Exception ex)
			{
				_t.trace("btnScaleIn_Click", "exception occurs\r\n" + ex.ToString());
			}
		}

		/// <summary>Zoom out of the document.</summary>
		private void btnScaleOut_Click(object sender, EventArgs e)
		{
			try
			{
				if (X4D_Viewer.x4dViewer.IsBitmapLoaded)
					X4D_Viewer.ZoomOut();
			}
			catch (Exception ex)
			{
				_t.trace("btnScaleOut_Click", "exception occurs\r\n" + ex.ToString());
			}
		}

		/// <summary>Show the image in width.</summary>
		private void btnScaleWidth_Click(object sender, EventArgs e)
		{
			try
			{
				if (X4D_Viewer.x4dViewer.IsBitmapLoaded)
					scaleWidth();
			}
			catch (Exception ex)
			{
				_t.trace("btnScaleWidth_Click", "exception occurs\r\n" + ex.ToString());
			}
		}

		/// <summary>Show the image in the height or width – whatever fits.</summary>
		private void btnScapeOpt_Click(object sender, EventArgs e)
		{
			try
			{
				if (X4D_Viewer.x4dViewer.IsBitmapLoaded)
					scapePage();
			}
			catch (Exception ex)
			{
				_t.trace("btnScapeOpt_Click", "exception occurs\r\n" + ex.ToString());
			}
		}

		/// <summary>Show original image (no rotation).</summary>
		private void btnShowOriginalImage_Click(object sender, EventArgs e)
		{
			try
			{
				if (X4D_Viewer.x4dViewer.IsBitmapLoaded)
				{
					showRotatedOrOriginalImage(true);
					X4D_Viewer.setLayerVisibility(true, false, false);
				}
			}
			catch (Exception ex)
			{
				_t.trace("btnShowOriginalImage_Click", "exception occurs\r\n" + ex.ToString());
			}
		}

		/// <summary>Invoked when the context menu is closed.</summary>
		private void docImageContextMenu_Closed(object sender, ToolStripDropDownClosedEventArgs e)
		{
			try
			{
				// Lets the presenter undo whatever it set up when the menu opened.
				_presenter.OnContextMenuClosed();
			}
			catch (Exception ex)
			{
				_t.trace("docImageContextMenu_Closed", "exception occurs\r\n" + ex.ToString());
			}
		}

		/// <summary>Called, when the context menu in the DocumentImage control is clicked of opened.</summary>
		private void docImageContextMenu_Opening(object sender, CancelEventArgs e)
		{
			try
			{
				// The presenter decides, from the document, page count, current page and mouse
				// position, whether the menu may open; the menu is cancelled when it returns
				// false.
				e.Cancel = !_presenter.OnContextMenuOpening(_document, _totalPages, _currentPage, X4D_Viewer.getMouseCursorPosition());
			}
			catch (Exception ex)
			{
				_t.trace("docImageContextMenu_Opening", "exception occurs\r\n" + ex.ToString());
			}
		}
		#endregion

		private void DocumentImage2View_Load(object sender, EventArgs e)
		{
			try
			{
				// The host is placed just below the 25-pixel toolbar, at 300 x 300 until the first
				// SizeChanged gives it the parent's size.
				_host.Dock = DockStyle.None;
				_host.Location = new System.Drawing.Point(-1, 28);
				_host.Width = 300;
				_host.Height = 300;
				_host.Child = X4D_Viewer.x4dViewer;
				_host.ContextMenuStrip = docImageContextMenu;

				this.Controls.Add(_host);
			}
			catch (Exception ex)
			{
				_t.trace("DocumentImageView_Load", "exception occurs\r\n" + ex.ToString());
			}
		}

		private void DocumentImage2View_SizeChanged(object sender, EventArgs e)
		{
			try
			{
				// The host takes the parent's full width and its height minus 28 pixels for the
				// toolbar.
				if (_init_completed)
				{
					//viewer resizing
					_host.Size = new Size(this.Parent.Width, this.Parent.Height - 28);
				}
			}
			catch (Exception ex)
			{
				_t.trace("DocumentImageView_SizeChanged", "exception occurs\r\n" + ex.ToString());
			}
		}

		/// <summary>Sets the scalemode checkboxes.</summary>
		void DocumentImage2View_ZoomModeChanged(object sender, ZoomModeChangedEventArgs e)
		{
			// sanity check
			if (X4D_Viewer == null || X4D_Viewer.x4dViewer == null)
				return;

			// Mirrors the viewer's zoom mode into the three fit buttons; Autozoom, set for example
			// by free zooming, unchecks all of them.
			switch (X4D_Viewer.x4dViewer.ZoomMode)
			{
				case Viewer.ZoomModes.Autozoom:
					btnScaleHeight.Checked = btnScapeOpt.Checked = btnScaleWidth.Checked = false;
					break;
				case Viewer.ZoomModes.FitToWidth:
					btnScaleHeight.Checked = btnScapeOpt.Checked = false;
					btnScaleWidth.Checked = true;
					break;
				case Viewer.ZoomModes.FitToHeight:
					btnScaleHeight.Checked = true;
					btnScapeOpt.Checked = btnScaleWidth.Checked = false;
					break;
				case Viewer.ZoomModes.Pagefit:
					btnScaleHeight.Checked = btnScaleWidth.Checked = false;
					btnScapeOpt.Checked = true;
					break;
			}
		}

		/// <summary>display OriginalImage with untouched Pixels</summary>
		private void tsmiTextOriginalImage_Click(object sender, EventArgs e)
		{
			try
			{
				if (X4D_Viewer.x4dViewer.IsBitmapLoaded)
				{
					// After the switch to the original image only the image layer stays visible.
					showRotatedOrOriginalImage(true);
					X4D_Viewer.setLayerVisibility(true, false, false);
				}
			}
			catch (Exception ex)
			{
				_t.trace("showOriginalImageToolStripMenuItem_Click", "exception occurs\r\n" + ex.ToString());
			}
		}

		/// <summary>Show all OCR words as bounding boxes on the image page.</summary>
		private void tsmiBBoxOCR_Click(object sender, EventArgs e)
		{
			try
			{
				// With CheckOnClick, the check mark has already toggled when this runs, so
				// tsmiBBoxOCR.Checked is the new wanted state. The annotation layer is forced
				// visible while the image and text layers keep their state; with no bitmap the
				// check is taken back.
				if (X4D_Viewer.x4dViewer.IsBitmapLoaded)
				{
					X4D_Viewer.setLayerVisibility(X4D_Viewer.x4dViewer.ViewImage, X4D_Viewer.x4dViewer.ViewFreeText, true);
					setBoundingBoxMode(X4DViewer.BoundingBoxSource.OCR, tsmiBBoxOCR.Checked);
					X4D_Viewer.visibility_BBox_OCR_words = tsmiBBoxOCR.Checked;
					X4D_Viewer.setAnnotationVisibility(FreetextObjects.OCR_words);
				}
				else
				{
					tsmiBBoxOCR.Checked = false;
				}
			}
			catch (Exception ex)
			{
				_t.trace("tsmiBBoxOCR_Click", "exception occurs\r\n" + ex.ToString());
			}
		}

		/// <summary>Show all Universe words (a subset of all OCR words) as bounding boxes on the image page.</summary>
		private void tsmiBBoxWords_Click(object sender, EventArgs e)
		{
			try
			{
				if (X4D_Viewer.x4dViewer.IsBitmapLoaded)
				{
					X4D_Viewer.setLayerVisibility(X4D_Viewer.x4dViewer.ViewImage, X4D_Viewer.x4dViewer.ViewFreeText, true);
					setBoundingBoxMode(X4DViewer.BoundingBoxSource.Words, tsmiBBoxWords.Checked);
					X4D_Viewer.visibility_BBox_Universe_words = tsmiBBoxWords.Checked;
					X4D_Viewer.setAnnotationVisibility(FreetextObjects.Universe_words);
				}
				else
				{
					tsmiBBoxWords.Checked = false;
				}
			}
			catch (Exception ex)
			{
				_t.trace("tsmiBBoxWords_Click", "exception occurs\r\n" + ex.ToString());
			}
		}

		/// <summary>Show XToken words (a subset of Universe words) as bounding boxes on the image page.</summary>
		private void tsmiBBoxXTokens_Click(object sender, EventArgs e)
		{
			try
			{
				if (X4D_Viewer.x4dViewer.IsBitmapLoaded)
				{
					X4D_Viewer.setLayerVisibility(X4D_Viewer.x4dViewer.ViewImage, X4D_Viewer.x4dViewer.ViewFreeText, true);
					setBoundingBoxMode(X4DViewer.BoundingBoxSource.XTokens, tsmiBBoxXTokens.Checked);
					X4D_Viewer.visibility_BBox_XToken = tsmiBBoxXTokens.Checked;
					X4D_Viewer.setAnnotationVisibility(FreetextObjects.XTokens);
				}
				else
				{
					tsmiBBoxXTokens.Checked = false;
				}
			}
			catch (Exception ex)
			{
				_t.trace("tsmiBBoxXTokens_Click", "exception occurs\r\n" + ex.ToString());
			}
		}

		/// <summary>display Image with binarization applied, filtering only modifies free text display</summary>
		private void tsmiTextImage_Click(object sender, EventArgs e)
		{
			try
			{
				if (X4D_Viewer.x4dViewer.IsBitmapLoaded)
				{
					// Returns to the normal image and shows the image and annotation layers,
					// hiding free text.
					showRotatedOrOriginalImage(false);
					X4D_Viewer.setLayerVisibility(true, false, true);
				}
			}
			catch (Exception ex)
			{
				_t.trace("tsmiTextImage_Click", "exception occurs\r\n" + ex.ToString());
			}
		}

		/// <summary>display  virtual document consisting of OCR words (no longer filtering binary pixels)</summary>
		private void tsmiTextOCR_Click(object sender, EventArgs e)
		{
			try
			{
				if (X4D_Viewer.x4dViewer.IsBitmapLoaded)
				{
					// The image layer is hidden and the free-text layer shown, then free text for
					// the current page is loaded into the viewer.
					switchTextSourceMode(X4DViewer.TextSource.OCR);
					X4D_Viewer.setLayerVisibility(false, true, true);
					X4D_Viewer.loadFreeTextInViewer(_currentPage, 0);
				}
			}
			catch (Exception ex)
			{
				_t.trace("tsmiTextOCR_Click", "exception occurs\r\n" + ex.ToString());
			}
		}

		/// <summary>display virtual document consisting of words from Universe. if a word from Universe is not found in OCR.fre we use unknown symbol from character blacklist instead.</summary>
		private void tsmiTextWords_Click(object sender, EventArgs e)
		{
			try
			{
				if (X4D_Viewer.x4dViewer.IsBitmapLoaded)
				{
					switchTextSourceMode(X4DViewer.TextSource.Words);
					X4D_Viewer.setLayerVisibility(false, true, true);
					X4D_Viewer.loadFreeTextInViewer(_currentPage, 0);
				}
			}
			catch (Exception ex)
			{
				_t.trace("tsmiTextWords_Click", "exception occurs\r\n" + ex.ToString());
			}
		}

		/// <summary>Display virtual document consisting of words from XTokenList.
		/// If a word from XTokenList is not found in OCR.fre we use unknown symbol from character blacklist instead.</summary>
		private void tsmiTextXTokens_Click(object sender, EventArgs e)
		{
			try
			{
				if (X4D_Viewer.x4dViewer.IsBitmapLoaded)
				{
					switchTextSourceMode(X4DViewer.TextSource.XTokens);
					X4D_Viewer.setLayerVisibility(false, true, true);
					X4D_Viewer.loadFreeTextInViewer(_currentPage, 0);
				}
			}
			catch (Exception ex)
			{
				_t.trace("tsmiTextXTokens_Click", "exception occurs\r\n" + ex.ToString());
			}
		}

		private void txtPositionItem_KeyDown(object sender, KeyEventArgs e)
		{
			try
			{
				// Only Enter triggers the jump; other keys just edit the text.
				if (X4D_Viewer.x4dViewer.IsBitmapLoaded)
					if (e.KeyCode == Keys.Enter)
						setAbsPage();
			}
			catch (Exception ex)
			{
				_t.trace("txtPositionItem_KeyDown", "exception occurs\r\n" + ex.ToString());
			}
		}

		private void txtPositionItem_Leave(object sender, EventArgs e)
		{
			try
			{
				// Leaving the box applies or reverts the typed page, so the box never keeps an
				// unapplied value.
				if (X4D_Viewer.x4dViewer.IsBitmapLoaded)
					setAbsPage();
			}
			catch (Exception ex)
			{
				_t.trace("txtPositionItem_Leave", "exception occurs\r\n" + ex.ToString());
			}
		}
		#endregion

		/// <summary>
		/// Clears the image data of the given viewer
		/// </summary>
		/// <param name="viewer">the viewer</param>
		public void ClearViewer(X4DViewer viewer)
		{
			try
			{
				_t.trace("ClearViewer", "start");
				// Unloads the bitmap and resets the viewer, then runs two collect and finalizer
				// passes so objects released by finalizers in the first pass are collected in the
				// second.
				viewer.x4dViewer.UnloadBitmap();
				viewer.x4dViewer.Reset();
				GC.Collect();
				GC.WaitForPendingFinalizers();
				GC.Collect();
				GC.WaitForPendingFinalizers();
				_t.trace("ClearViewer", "done");
			}
			catch (Exception ex)
			{
				_t.trace("ClearViewer", "exception occurs\r\n" + ex.ToString());
			}
		}

		/// <summary>
		/// Reloads the saved state of the given viewer
		/// </summary>
		/// <param name="viewer">the viewer</param>
		public void ReloadViewerState(X4DViewer viewer)
		{
			try
			{
				// Restores only when a saved state and a document exist. The document is shown
				// again at the saved page, then layers, zoom factor and zoom are restored before
				// the zoom mode, which either scrolls to the saved visible area (Autozoom) or
				// refits, and the fit buttons are set to match.
				if (viewer.X4DViewerStateComplete != null && _document != null)
				{
					// Load the document: 
					int index = viewer.X4DViewerStateComplete.ViewerState._PageIndex;
					this.innerShowDocument(_document, index);

					viewer.setLayerVisibility(viewer.X4DViewerStateComplete.ViewerState._ViewImage, viewer.X4DViewerStateComplete.ViewerState._ViewFreeText, viewer.X4DViewerStateComplete.ViewerState._ViewAnnotations);

					viewer.x4dViewer.ZoomFactor = viewer.X4DViewerStateComplete.ViewerState._ZoomFactor;
					viewer.x4dViewer.Zoom = viewer.X4DViewerStateComplete.ViewerState._Zoom;
					switch (viewer.X4DViewerStateComplete.ViewerState._Zoommode)
					{
						case BRAROZO.X4D.Controls.Viewer.ZoomModes.Autozoom:
							int x = viewer.X4DViewerStateComplete.ViewerState._VisibleViewArea.X;
							int y = viewer.X4DViewerStateComplete.ViewerState._VisibleViewArea.Y;
							viewer.x4dViewer.ScrollTo(x, y);
							btnScaleHeight.Checked = false;
							btnScapeOpt.Checked = false;
							btnScaleWidth.Checked = false;
							break;
						case BRAROZO.X4D.Controls.Viewer.ZoomModes.FitToWidth:
							viewer.x4dViewer.FitToWidth();
							btnScaleHeight.Checked = false;
							btnScapeOpt.Checked = false;
							btnScaleWidth.Checked = true;
							break;
						case BRAROZO.X4D.Controls.Viewer.ZoomModes.FitToHeight:
							viewer.x4dViewer.FitToHeight();
							btnScaleHeight.Checked = true;
							btnScapeOpt.Checked = false;
							btnScaleWidth.Checked = false;
							break;
						case BRAROZO.X4D.Controls.Viewer.ZoomModes.Pagefit:
							viewer.x4dViewer.FitToPage();
							btnScaleHeight.Checked = false;
							btnScapeOpt.Checked = true;
							btnScaleWidth.Checked = false;
							break;
					}

					viewer.ImageRotMode = viewer.X4DViewerStateComplete.ImageRotationMode;
					// The saved rotation mode is applied, and the image is only turned to that
					// angle in the original-image mode.
					if (_showOriginalImage)
						viewer.RotateImageManuallyToAngle();


					CustomRegions customregions = viewer.X4DViewerStateComplete.CustomRegions;
					// The saved regions replace the presenter's regions even when null, so later
					// page changes draw what was saved; the viewer draws them only when non-empty.
					_presenter.SetCustomRegions(customregions);
					if (customregions != null && !customregions.IsEmpty)
						viewer.LoadCustomRegions(customregions);

					// Bounding-box checks are cleared and every annotation list is hidden, then
					// each list named in the saved state gets its saved visibility, and the menu
					// check follows the first annotation's Visible flag (false for an empty list).
					tsmiBBoxOCR.Checked = false;
					tsmiBBoxWords.Checked = false;
					tsmiBBoxXTokens.Checked = false;

					List<BRAROZO.X4D.Controls.ViewerState.AnnotationTypeInPageCatalog> annotationtypelist = viewer.X4DViewerStateComplete.ViewerState.AnnotationTypeList;
					foreach (var kvp in viewer.x4dViewer.AnnotationLayer.PageCatalog)
					{
						viewer.x4dViewer.AnnotationLayer.PageCatalog.SetListVisibility(kvp.Key, false);
						for (int i = 0; i < annotationtypelist.Count; i++)
						{
							if (kvp.Key == annotationtypelist[i].Name)
							{
								viewer.x4dViewer.AnnotationLayer.PageCatalog.SetListVisibility(kvp.Key, annotationtypelist[i].Visibility);
								// sanity check
								BRAROZO.X4D.Controls.AnnotationList list = kvp.Value;
								Boolean vis = false;
								if (list.Count > 0)
									vis = list.Get(0).Visible;

								if (kvp.Key == X4DViewer.AnnotationKinds[FreetextObjects.OCR_words])
									tsmiBBoxOCR.Checked = vis;
								else if (kvp.Key == X4DViewer.AnnotationKinds[FreetextObjects.Universe_words])
									tsmiBBoxWords.Checked = vis;
								else if (kvp.Key == X4DViewer.AnnotationKinds[FreetextObjects.XTokens])
									tsmiBBoxXTokens.Checked = vis;

								break;
							}
						}
					}

				}

				// The saved state is cleared in every case, so SetViewerFocus will save this
				// viewer again the next time another view takes focus.
				viewer.X4DViewerStateComplete = null;

			}
			catch (Exception ex)
			{
				_t.trace("ReloadViewerState", "exception occurs\r\n" + ex.ToString());
			}
		}

		/// <summary>
		/// Stores the current state of the given viewer
		/// </summary>
		/// <param name="viewer">the viewer</param>
		public void SaveViewerState(X4DViewer viewer)
		{
			try
			{
				if (viewer != null)
				{
					// Snapshots the viewer's zoom, scroll and layer state, its rotation mode and
					// its custom regions into one object stored on the viewer; a null viewer is
					// ignored.
					BRAROZO.X4D.Controls.ViewerState viewerstate = new BRAROZO.X4D.Controls.ViewerState(viewer.x4dViewer);
					X4DViewer.ImageRotationMode imagerotationMode = viewer.ImageRotMode;
					// The custom regions are read from the viewer passed in, so the saved state
					// holds the regions of the viewer being saved.
					CustomRegions customregions = viewer.customregions;

					viewer.X4DViewerStateComplete = new ViewerStateComplete(viewerstate, imagerotationMode, customregions);
					_t.trace("SaveViewerState", "Viewer State saved\r\n");
				}
			}
			catch (Exception ex)
			{
				_t.trace("SaveViewerState", "exception occurs\r\n" + ex.ToString());
			}
		}

		/// <summary>standard clean up method</summary>
		protected override void Dispose(bool disposing)
		{
			// The presenter is disposed with the view, followed by the designer components.
			if (disposing)
			{
				// presenter must be invalidated when validation container is destructed
				if (_presenter != null)
					_presenter.Dispose();

				if (components != null)
					components.Dispose();
			}
			base.Dispose(disposing);
		}
	}
}
