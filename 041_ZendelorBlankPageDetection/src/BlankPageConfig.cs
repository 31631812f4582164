/*
 * A WinForms user control for editing blank-page detection definitions. Each definition
 * (BlankPagePar) is paired by id with an example image (BlankPageImage) and holds a threshold, a
 * detection mode, a geometry rule and a painted mask. The host hands over both collections through
 * the IBlankPageConfig members, and ShowView then fills the page combo. Selecting an entry first
 * saves the outgoing page through OnSave, then DoInitializeNew and DoInitialize load the new page
 * into a DetectionParameterView shown in a lazily created DraneLioViewer. Toolbar clicks are
 * dispatched by item Name; mouse drags paint or erase the mask in image coordinates, and
 * SetStatusInfo recomputes the pixel counts and the state LED after each change.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.IO;
using Zendelor.DraneLioUserControl.View;
using Zendelor.BlankPageDetection;
using System.Diagnostics;
using System.Drawing.Imaging;
using Zendelor.BlankPageDetection.Resources;
using Zendelor.BlankPageDetection.Properties;
using System.Runtime.InteropServices;

namespace Zendelor.BlankPageDetection
{
	/// <summary>
	/// Summary description for Dialog.
	/// </summary>
	[ComVisible (false)]
	public partial class BlankPageConfig : UserControl, IBlankPageConfig
	{
		#region IBlankPageConfig

		/// <summary>
		/// Holds the two collections the host passes in; every page operation below reads
		/// blankPagesPar and blankPageImages from here.
		/// </summary>
		BlankPageConfigPresenter _blankPageConfigPresenter = new BlankPageConfigPresenter();
		private BlankPageConfigPresenter blankPageConfigPresenter
		{
			get { return _blankPageConfigPresenter; }
			set { _blankPageConfigPresenter = value; }
		}

		/// <summary>
		/// Explicit implementation that stores subscribers in _onExitRequest, which OnExit invokes
		/// after saving the active page.
		/// </summary>
		event ExitRequestHandler IBlankPageConfig.OnExitRequest
		{
			add { this._onExitRequest += value; }
			remove { this._onExitRequest -= value; }
		}
		
		/// <summary>
		/// Replacing a collection clears modifiedNew, so IsModified reports only changes made after
		/// this hand-over.
		/// </summary>
		void IBlankPageConfig.SetBlankPageImages(BlankPageImages blankPageImages_)
		{
			_blankPageConfigPresenter.blankPageImages = blankPageImages_;
			this.modifiedNew = false;
		}

		void IBlankPageConfig.SetBlankPagesPar(BlankPagesPar blankPagesPar_)
		{
			_blankPageConfigPresenter.blankPagesPar = blankPagesPar_;
			this.modifiedNew = false;
		}
	
		/// <summary>
		/// Both collections must already have been set through SetBlankPageImages and
		/// SetBlankPagesPar; each check throws before FillPageList touches the UI. blankPageId
		/// selects the entry to show, and 0 or an unknown id shows the first entry.
		/// </summary>
		void IBlankPageConfig.ShowView(int blankPageId)
		{
			if (_blankPageConfigPresenter == null)
			{
				throw new Exception("Invalid blank page configuration presenter.");
			}

			if (_blankPageConfigPresenter.blankPageImages == null)
			{
				throw new Exception("Invalid blank page images.");
			}

			if (_blankPageConfigPresenter.blankPagesPar == null)
			{
				throw new Exception("Invalid blank pages parameters.");
			}
			
			FillPageList(blankPageId);
		}

		/// <summary>
		/// Writes pending mask and threshold edits of the shown page back into its BlankPagePar;
		/// OnSave does nothing when there are no edits.
		/// </summary>
		void IBlankPageConfig.OnClose()
		{
			if (this._activeBlankPagePar != null)
			{
				this.OnSave(this._activeBlankPagePar);
			}
		}

		/// <summary>
		/// Reports collection-level changes: a page was added or deleted, its image was replaced,
		/// or OnSave wrote a page back.
		/// </summary>
		bool IBlankPageConfig.IsModified()
		{
			return modifiedNew;
		}

		/// <summary>
		/// Saves before raising the exit event, so handlers of OnExitRequest already see the final
		/// BlankPagePar values.
		/// </summary>
		private void OnExit()
		{
			if(this._activeBlankPagePar != null)
			{
				this.OnSave(this._activeBlankPagePar);
			}

			if (this._onExitRequest != null)
			{
				this._onExitRequest(this, new EventArgs());
			}
		}

		private void TSBNewPage_Click(object sender, System.EventArgs e)
		{
			this.OnNewPage();
		}

		private void TSBDeletePage_Click(object sender, System.EventArgs e)
		{
			this.OnDeletePage();
		}

		private void TSBNewImage_Click(object sender, System.EventArgs e)
		{
			this.OnNewImage();
		}

		private void TSBPageList_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			this.OnPageSelectionChanged();
		}

		/// <summary>
		/// Rebuilds the combo from blankPageParList in list order and selects the entry whose id
		/// equals activateId. Setting SelectedIndex raises SelectedIndexChanged, which loads that
		/// page through OnPageSelectionChanged.
		/// </summary>
		private void FillPageList(int activateId)
		{
			BlankPagesPar blankPagesPar_ = this._blankPageConfigPresenter.blankPagesPar;

			if (blankPagesPar_ == null)
			{
				throw new Exception("Invalid blank pages parameters.");
			}
		
			// Stays 0 when activateId is 0 or matches no id, so the first entry is shown.
			int activePageIndex = 0;
			int i = 0;

			this.TSBPageList.Items.Clear();
			foreach(BlankPagePar blankPagePar in blankPagesPar_.blankPageParList)
			{
				PageListEntry ent = new PageListEntry(blankPagePar.GetDisplayName(), blankPagePar);
				this.TSBPageList.Items.Add(ent);
				if (activateId > 0 && blankPagePar.id == activateId)
				{
					activePageIndex = i;
				}
				++i;
			}

			// With no definitions the threshold panel, the mode panel and the paint strip are
			// disabled, since they would have no page to act on.
			if(this.TSBPageList.Items.Count > 0)
			{
				this.TSBPageList.SelectedIndex = activePageIndex;
				this.panel1.Enabled = true;
				this.panel2.Enabled = true;
				this.ToolStripPaint.Enabled = true;  
			}
			else
			{
				this.panel1.Enabled = false;
				this.panel2.Enabled = false;
				this.ToolStripPaint.Enabled = false;
			}
		}

		/// <summary>
		/// Asks for an example image, copies it into rootFolder under a free name, and creates a
		/// matching image entry and page definition with the same new id. The shared id is how
		/// DoInitializeNew later finds the image of a page.
		/// </summary>
		private void OnNewPage()
		{
			BlankPagesPar blankPagesPar_ = this._blankPageConfigPresenter.blankPagesPar;
			
			if (blankPagesPar_ == null)
			{
				throw new Exception("Invalid blank pages parameters.");
			}

			BlankPageImages blankPageImages_ = this._blankPageConfigPresenter.blankPageImages;
			
			if (blankPageImages_ == null)
			{
				throw new Exception("Invalid blank page images.");
			}

			string rootFolder = blankPageImages_.rootFolder;
			
			// Only the empty string is rejected here; a null rootFolder passes this check.
			if (rootFolder == "")
			{
				throw new Exception("Invalid root folder for images.");
			}

			this.openFileDialog1.Title = "Select example page image.";
			this.openFileDialog1.Filter = "Binary TIFF image|*.tif;*.tiff|All files|*.*";
			this.openFileDialog1.FilterIndex = 0;
			this.openFileDialog1.FileName = "";

			if (this.openFileDialog1.ShowDialog() != DialogResult.OK)
			{
				return;
			}

			string sFileName = this.openFileDialog1.FileName;
			System.IO.FileInfo fi = new FileInfo(sFileName);
			string sFileNameOnly = fi.Name;
			string sExtensionOnly = fi.Extension;
			// Strips the extension from the file name, e.g. "scan.tif" gives base "scan" and
			// extension ".tif".
			string sBaseNameOnly = sFileNameOnly.Remove(sFileNameOnly.Length - sExtensionOnly.Length);

			// The new id starts one above the id of the last definition, or at 1 for an empty
			// list, and then skips any id already used by an image entry. Example: last page id 4
			// and an image with id 5 give newId 6.
			int newId = 1;
			List<BlankPagePar> blankPageParList = blankPagesPar_.blankPageParList;
			int nu = blankPageParList.Count;
			
			if (nu > 0)
			{
				BlankPagePar blankPagePar_ = blankPageParList[nu - 1];
				newId = blankPagePar_.id;
				++newId;
			}
			
			while (blankPageImages_.IndexOf(newId) >= 0)
			{
				++newId;
			}

			// If "scan.tif" already exists in rootFolder, the copy becomes "scan2.tif", then
			// "scan3.tif", and so on; number stays 1 when the plain name is free.
			int number = 1;
			string sDestFileName = rootFolder + "\\" + sFileNameOnly;
			
			while (System.IO.File.Exists(sDestFileName))
			{
				++number;
				sDestFileName = rootFolder + "\\" + sBaseNameOnly + number.ToString() + sExtensionOnly;
			}
			
			// The copy happens before any list is changed, so if File.Copy throws, both
			// collections stay as they were.
			File.Copy(sFileName, sDestFileName);

			BlankPageImage newImage = new BlankPageImage();
			newImage.id = newId;
			
			if (number == 1)
			{
				newImage.fileName = sFileNameOnly;
			}
			else
			{
				newImage.fileName = sBaseNameOnly + number.ToString() + sExtensionOnly;
			}

			// Image entry and page definition are added as a pair; DoInitializeNew throws "Image
			// is missing in list." for a page without an image of the same id.
			blankPageImages_.blankImageList.Add(newImage);
			
			BlankPagePar newBlankPagePar = new BlankPagePar();
			newBlankPagePar.id = newId;
			blankPageParList.Add(newBlankPagePar);
			
			PageListEntry newEntry = new PageListEntry(newBlankPagePar.GetDisplayName(), newBlankPagePar);
			TSBPageList.Items.Add(newEntry);
			// Selecting the new last entry raises SelectedIndexChanged, which saves the previously
			// shown page and then loads the new one.
			this.TSBPageList.SelectedIndex = this.TSBPageList.Items.Count - 1;
			this.panel1.Enabled = true;
			this.panel2.Enabled = true;
			this.ToolStripPaint.Enabled = true;
			this.modifiedNew = true;
		}

		/// <summary>
		/// Replaces the example image of the selected page while keeping its id, so the page
		/// definition and its mask stay attached.
		/// </summary>
		private void OnNewImage()
		{
			PageListEntry entry = this.TSBPageList.SelectedItem as PageListEntry;
			
			if (entry == null)
			{
				return;
			}

			BlankPageImages blankPageImages_ = this._blankPageConfigPresenter.blankPageImages;
			
			if (blankPageImages_ == null)
			{
				throw new Exception("Invalid blank page images.");
			}

			string rootFolder = blankPageImages_.rootFolder;
			
			if (rootFolder == "")
			{
				throw new Exception("Invalid root folder for images.");
			}

			this.openFileDialog1.Title = "Select example page image.";
			this.openFileDialog1.Filter = "Binary TIFF image|*.tif;*.tiff|All files|*.*";
			this.openFileDialog1.FilterIndex = 0;
			this.openFileDialog1.FileName = "";

			if (this.openFileDialog1.ShowDialog() != DialogResult.OK)
			{
				return;
			}

			string sFileName = this.openFileDialog1.FileName;
			System.IO.FileInfo fi = new FileInfo(sFileName);
			string sFileNameOnly = fi.Name;
			string sExtensionOnly = fi.Extension;
			// Same unique-name scheme as OnNewPage: an existing "scan.tif" leads to "scan2.tif",
			// "scan3.tif", and so on.
			string sBaseNameOnly = sFileNameOnly.Remove(sFileNameOnly.Length - sExtensionOnly.Length);

			int number = 1;
			string sDestFileName = rootFolder + "\\" + sFileNameOnly;
			
			while (System.IO.File.Exists(sDestFileName))
			{
				++number;
				sDestFileName = rootFolder + "\\" + sBaseNameOnly + number.ToString() + sExtensionOnly;
			}
			
			File.Copy(sFileName, sDestFileName);

			int nu = _blankPageConfigPresenter.blankPageImages.IndexOf(entry.blankPagePar.id);
			
			if (nu < 0)
			{
				throw new Exception("Image is missing in list.");
			}

			BlankPageImage currentImage = blankPageImages_.blankImageList[nu];
			
			// The old file name is kept in an extra image entry whose id is the first unused value
			// from 1000 upward, marked deleted.
			int imageListItemId = 1000;
			
			while (blankPageImages_.IndexOf(imageListItemId) >= 0)
			{
				++imageListItemId;
			}
			
			BlankPageImage blankImage = new BlankPageImage();
			blankPageImages_.blankImageList.Add(blankImage);
			blankImage.id = imageListItemId;
			// The old file name is taken before currentImage.fileName is overwritten below.
			blankImage.fileName = currentImage.fileName;
			blankImage.deleted = true;

			if (number == 1)
			{
				currentImage.fileName = sFileNameOnly;
			}
			else
			{
				currentImage.fileName = sBaseNameOnly + number.ToString() + sExtensionOnly;
			}

			this.modifiedNew = true;
			// Reloads the page so the viewer shows the new file; pending edits are saved first
			// because _activeBlankPagePar is still set.
			this.OnPageSelectionChanged();
		}

		/// <summary>
		/// Removes the selected definition and marks its image entry deleted; the image entry stays
		/// in blankImageList.
		/// </summary>
		private void OnDeletePage()
		{
			PageListEntry entry = this.TSBPageList.SelectedItem as PageListEntry;
			
			if (entry == null)
			{
				return;
			}

			// Cleared first so that the selection change raised by removing the combo entry does
			// not save into the removed definition.
			this._activeBlankPagePar = null;
			int nu = this._blankPageConfigPresenter.blankPagesPar.IndexOf(entry.blankPagePar.id);
			
			if (nu < 0)
			{
				throw new Exception("Page is missing in list.");
			}

			// Removing the definition before looking up the image means a throw below leaves the
			// definition already gone.
			this._blankPageConfigPresenter.blankPagesPar.blankPageParList.RemoveAt(nu);

			nu = this._blankPageConfigPresenter.blankPageImages.IndexOf(entry.blankPagePar.id);
			
			if (nu < 0)
			{
				throw new Exception("Image is missing in list.");
			}

			BlankPageImage blankImage = this._blankPageConfigPresenter.blankPageImages.blankImageList[nu];
			blankImage.deleted = true;

			// After removal the same index is kept, or clamped to the new last entry. Example:
			// three entries, deleting index 2 leaves two entries and selects index 1.
			int activePageIndex = this.TSBPageList.SelectedIndex;
			this.TSBPageList.Items.RemoveAt(activePageIndex);
			int count = this.TSBPageList.Items.Count;
			
			if (count > 0)
			{
				if (activePageIndex >= count)
				{
					activePageIndex = count - 1;
				}

				this.TSBPageList.SelectedIndex = activePageIndex;
			}
			else
			{
				this.panel1.Enabled = false;
				this.panel2.Enabled = false;
				this.ToolStripPaint.Enabled = false;
				// With no pages left the viewer is reset, so no image of the deleted page stays
				// visible.
				DraneLioViewer viewer = this.GetDraneLioViewer();
				viewer.Reset(true);
			}

			this.modifiedNew = true;
		}

		/// <summary>
		/// Switches the shown page. A null selection only clears the active page; DoInitializeNew
		/// returns at once for null.
		/// </summary>
		private void OnPageSelectionChanged()
		{
			PageListEntry entry = this.TSBPageList.SelectedItem as PageListEntry;
			
			if (entry == null)
			{
				this._activeBlankPagePar = null;
				this.DoInitializeNew(null);
				return;
			}

			// The outgoing page is saved before _activeBlankPagePar is replaced, because OnSave
			// writes the view's current state into the definition passed in.
			if (this._activeBlankPagePar != null)
			{
				this.OnSave(this._activeBlankPagePar);
			}

			this._activeBlankPagePar = entry.blankPagePar;
			this.DoInitializeNew(this._activeBlankPagePar);
		}

		/// <summary>
		/// Created on first use and then reused; it is added to this control's Controls at that
		/// point.
		/// </summary>
		DraneLioViewer _viewer = null;
		private DraneLioViewer GetDraneLioViewer()
		{
			if (_viewer != null)
			{
				return _viewer;
			}

			_viewer = new DraneLioViewer();
			// Places the viewer below the main tool strip and the threshold panel and fills the
			// space left of the paint strip and above the status strip. With the designer sizes
			// (control 753 by 514, main strip 25, panel 30, paint strip 24, status strip 29) it
			// sits at y 55 and is 729 by 430.
			_viewer.Location = new Point(0, this.ToolStripMain.Height + this.panel1.Size.Height);
			_viewer.Size = new Size(this.ClientRectangle.Width - this.ToolStripPaint.Width, this.ClientRectangle.Height - this.ToolStripMain.Height - this.StatusStrip.Size.Height - this.panel1.Size.Height);
			_viewer.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
			_viewer.BackColor = SystemColors.ButtonShadow;

			this.Controls.Add(_viewer);
			return _viewer;
		}

		/// <summary>
		/// The four menu handlers write the choice into the active definition and then let
		/// OnModeChanged or OnGeometryChanged apply it to the view and the parameters.
		/// </summary>
		private void miModeAll_Click(object sender, EventArgs e)
		{
			this._activeBlankPagePar.method = DetectionMethod.CountAllPixel;
			this.OnModeChanged();
		}

		private void miModeMask_Click(object sender, EventArgs e)
		{
			this._activeBlankPagePar.method = DetectionMethod.IgnoreMaskedPixel;
			this.OnModeChanged();
		}

		private void miGeometryScale_Click(object sender, EventArgs e)
		{
			this._activeBlankPagePar.detectionGeometry = DetectionGeometry.ScaleToFit;
			this.OnGeometryChanged();
		}

		private void miGeometryOnSame_Click(object sender, EventArgs e)
		{
			this._activeBlankPagePar.detectionGeometry = DetectionGeometry.ApplyOnlyOnSameGeometry;
			this.OnGeometryChanged();
		}

		/// <summary>
		/// Applies the active definition's detection method to the menu checks, the view and
		/// _parameter, then adapts the paint tools to it.
		/// </summary>
		private void OnModeChanged()
		{
			if (_activeBlankPagePar == null)
			{
				return;
			}
			switch (this._activeBlankPagePar.method)
			{
			case DetectionMethod.CountAllPixel:
				miModeAll.Checked = true;
				miModeMask.Checked = false;
				this._detectionParameterView.Method = DetectionMethod.CountAllPixel;
				this._parameter.Method = DetectionMethod.CountAllPixel;
				break;
			case DetectionMethod.IgnoreMaskedPixel:
				miModeAll.Checked = false;
				miModeMask.Checked = true;
				this._detectionParameterView.Method = DetectionMethod.IgnoreMaskedPixel;
				this._parameter.Method = DetectionMethod.IgnoreMaskedPixel;
				break;
			}

			// Mask painting is offered only in IgnoreMaskedPixel mode; in CountAllPixel mode the
			// mask takes no part in the count.
			this.ToolStripPaint.Enabled = this._detectionParameterView.Method == DetectionMethod.IgnoreMaskedPixel;

			this.SetStatusInfo();

			// When painting is switched off while pen or rubber is active, the viewer falls back
			// to image moving so mouse drags no longer edit the mask.
			if (!ToolStripPaint.Enabled)
			{ 
				if (this._tool.ToolType == ToolType.Pen || this._tool.ToolType == ToolType.Rubber)
				{
					if (this._viewer != null)
					{
						changeImageMode("TSBImageMove");
					}
				}
			}
			else
			{
				// When painting is switched on, the checked paint tool is reapplied, with the pen
				// as default when neither is checked.
				if (TSBMaskPen.Checked)
				{
					changePaintMode("TSBMaskPen");
				}
				else if (TSBMaskRubber.Checked)
				{
					changePaintMode("TSBMaskRubber");
				}
				else if (!TSBMaskPen.Checked && !TSBMaskRubber.Checked)
				{
					changePaintMode("TSBMaskPen");
				}
			}

			// DoInitialize calls this after setting _isLoading, so loading a page also sets the
			// modified flag, and the next OnSave for that page writes its mask.
			this.setModifyFlag();
		}

		/// <summary>
		/// Keeps the geometry menu checks, the view and _parameter in step with the active
		/// definition; unknown values leave all three untouched.
		/// </summary>
		private void OnGeometryChanged()
		{
			if (_activeBlankPagePar == null)
			{
				return;
			}
			switch (this._activeBlankPagePar.detectionGeometry)
			{
			case DetectionGeometry.ScaleToFit:
				miGeometryScale.Checked = true;
				miGeometryOnSame.Checked = false;
				this._detectionParameterView.detectionGeometry = DetectionGeometry.ScaleToFit;
				this._parameter.detectionGeometry = DetectionGeometry.ScaleToFit;
				break;
			case DetectionGeometry.ApplyOnlyOnSameGeometry:
				miGeometryScale.Checked = false;
				miGeometryOnSame.Checked = true;
				this._detectionParameterView.detectionGeometry = DetectionGeometry.ApplyOnlyOnSameGeometry;
				this._parameter.detectionGeometry = DetectionGeometry.ApplyOnlyOnSameGeometry;
				break;
			}
		}

		#endregion IBlankPageConfig

			#region PaintImage
		/// <summary>
		/// Current mouse tool. Pen and Rubber edit the mask; MoveImage and CutImage hand the mouse
		/// to the viewer, and all mouse handlers skip those two.
		/// </summary>
		private enum ToolType
		{
			Invalid = -1,
			MagicWand = 0,
			Clear = 1,
			Pen = 2,
			Rubber = 3,
			MoveImage = 4,
			CutImage = 5
		}

		/// <summary>
		/// Brush edge length in image pixels, passed as the size to PixelRectangle and PixelLine
		/// and doubled for the cursor.
		/// </summary>
		private enum ToolSize
		{
			VerySmall = 3,
			Small = 20,
			Medium = 50,
			Large = 100
		}

		/// <summary>
		/// Holds the tool choice and the drag state shared by the mouse handlers: MouseLastPosition
		/// is the end of the previous stroke segment in image coordinates.
		/// </summary>
		private class Tool
		{
			public bool _mouseDown = false;
			public Point _mouseLastPosition;
			public Point _mouseCurrentPosition;

			public BlankPageConfig.ToolType ToolType
			{
				get
				{
					return this._toolType;
				}
				set
				{
					this._toolType = value;
				}
			}

			public BlankPageConfig.ToolSize ToolSize
			{
				get
				{
					return this._toolSize;
				}
				set
				{
					this._toolSize = value;
				}
			}

			public bool MouseDown
			{
				get
				{
					return this._mouseDown;
				}
				set
				{
					this._mouseDown = value;
				}
			}

			public Point MouseLastPosition
			{
				get
				{
					return this._mouseLastPosition;
				}
				set
				{
					this._mouseLastPosition = value;
				}
			}

			public Point MouseCurrentPosition
			{
				get
				{
					return this._mouseCurrentPosition;
				}
				set
				{
					this._mouseCurrentPosition = value;
				}
			}

			/// <summary>
			/// Defaults are pen and medium size; InitializeCustom switches the type to CutImage
			/// right after construction.
			/// </summary>
			public ToolType _toolType = ToolType.Pen;
			public ToolSize _toolSize = ToolSize.Medium;
		}

		#endregion PaintImage

		#region Events

		/// <summary>
		/// Raised by saveSettingsLocale when it is asked to raise the event; the arguments carry
		/// the updated _parameter.
		/// </summary>
		[ComVisible (false)]
		public delegate void SaveSettings(object sender, SaveSettingsEventArgs e);

		public event SaveSettings OnSaveSettings;

		/// <summary>
		/// Combo item that pairs a display name with its definition; ToString supplies the text the
		/// combo shows.
		/// </summary>
		[ComVisible (false)]
		public class PageListEntry
		{
			public string name;
			public BlankPagePar blankPagePar;

			public PageListEntry (string name_, BlankPagePar bPP_)
			{
				this.name = name_;
				this.blankPagePar = bPP_;
			}
			public override string ToString()
			{
				return this.name;
			}
		}
        #endregion Events

#region Private and public stuff
		private Tool _tool = new Tool();
		/// <summary>
		/// ModifyNotSaved is set by setModifyFlag and makes the closing handler ask whether to
		/// save; Saved is set after OnSaveSettings is raised.
		/// </summary>
		private enum SaveState
		{
			Default = 0,
			ModifyNotSaved,
			Saved
		}

		/// <summary>
		/// True shows the image through the detection view with mask and counts; false shows the
		/// plain file in the viewer and blanks the status counts.
		/// </summary>
		private bool _isTestImageOn = true;
		private string _lastTestPage = string.Empty;
		/// <summary>
		/// Size of the current brush cursor bitmap, used by the mouse-move handler to decide
		/// whether the cursor fits inside the viewer.
		/// </summary>
		private Size _lastCursorSize = new Size(0,0);

		/// <summary>
		/// Passed as both extra arguments of InvalidateRect after each paint step.
		/// </summary>
		const float offsetMouseUpdate = 250;

		#region "NON-GENERATED"
		//checker of any modification in form
		private bool _isModified;

		//holds the form infos
		private BlankPagePar _activeBlankPagePar;
		/// <summary>
		/// Collection-level flag returned by IsModified; unlike _isModified, which tracks unsaved
		/// edits of the shown page, it stays set after OnSave.
		/// </summary>
		private bool modifiedNew;
		private ExitRequestHandler _onExitRequest;

		//the current image displayed
		private Image _testImage;

		private SaveState _saveState;

		//prevent modification detection while loading
		private bool _isLoading;
		#endregion "NON-GENERATED"

		//handels only the Maskbitmap visualisation 
		private DetectionParameterView _detectionParameterView;

		//the Object to be modified by these dialog
		public DetectionParameter _parameter = null;

		//the current cursor.
		private Cursor cur = null;

		#endregion

		#region Constructor and Init
		public BlankPageConfig()
		{
			InitializeComponent();
			InitializeCustom();
		}

		/// <summary>
		/// Creates the viewer, wires its mouse and zoom events and fills the zoom combo. The
		/// designer controls must exist first because the viewer layout reads their sizes.
		/// </summary>
		private void InitializeCustom()
		{
			// ToolStrip items settings
			this.TSBToolWidthMedium.Checked = true;

			DraneLioViewer viewer = this.GetDraneLioViewer();
			viewer.ImageMode = DraneLioViewer.ImageViewMode.FitPage;

			viewer.MouseAction = DraneLioViewer.MouseActionMode.None;

			// Viewer settings and events and images
			viewer.OnMouseDown += new DraneLioViewer.ClientMouseActionHandler(viewer_OnMouseDown);
			viewer.OnMouseUp += new DraneLioViewer.ClientMouseActionHandler(viewer_OnMouseUp);
			viewer.OnMouseMove += new DraneLioViewer.ClientMouseActionHandler(viewer_OnMouseMove);
			viewer.MouseLeave += new EventHandler(viewer_MouseLeave);
			viewer.InterpolationMode = DraneLioViewer.ImageInterpolationMode.High;

			viewer.OnZoomChanged += new DraneLioViewer.ZommChanged(viewer_OnZoomChanged);
			viewer.Refresh();

			//** default cursor values init

			this.changeDynamicCursor();
			// The cursor is built while the tool type is still Pen, then the tool is switched to
			// CutImage, so the mouse starts in viewer mode.
			_tool.ToolType = ToolType.CutImage;
			viewer.MouseAction = DraneLioViewer.MouseActionMode.CutImage;

			// Offers 10 to 490 percent in steps of 10, which is 49 entries.
			for (int zVal = 10; zVal < 500; zVal = zVal + 10)
			{
				this.TSBImageZoom.Items.Add(zVal.ToString());
			}
			// Shows the viewer zoom as a percentage, e.g. 0.75 becomes "75 %".
			this.TSBImageZoom.Text = ((int)(viewer.Zoom * 100)).ToString() + " %";
			this.TSBImageZoom.SelectAll();
		}
		#endregion
		#region Public Methods

		/// <summary>
		/// Linear search over the installed GDI+ encoders by MIME type; returns null when none
		/// matches.
		/// </summary>
		private static ImageCodecInfo GetEncoderInfo(string mimeType)
		{
			ImageCodecInfo[] encoders = ImageCodecInfo.GetImageEncoders();

			for (int i = 0; i < encoders.Length; i++)
			{
				if (encoders[i].MimeType == mimeType)
				{
					return encoders[i];
				}
			}

			return null;
		}

		/// <summary>
		/// Writes the view's mask, thresholds, method and geometry into the given definition, but
		/// only when the view exists and has unsaved edits.
		/// </summary>
		public void OnSave(BlankPagePar blankPagePar)
		{
			if (_detectionParameterView == null)
			{
				return;
			}

			if (!this._isModified)
			{
				return;
			}

			// save the mask image as tiff
			Bitmap bm = this._detectionParameterView.CreateMaskBitmask1bpp();
			ImageCodecInfo encoderInfo = GetEncoderInfo("image/tiff");
			System.Drawing.Imaging.Encoder enc = System.Drawing.Imaging.Encoder.Compression;
			EncoderParameters encParam = new EncoderParameters(1);
			// Requests CCITT Group 4 compression; the resulting bytes are stored in maskTiffG4,
			// which DoInitializeNew reads back through new Bitmap.
			EncoderParameter prm = new EncoderParameter(enc, (long) EncoderValue.CompressionCCITT4);
			encParam.Param[0] = prm;
			System.IO.MemoryStream ms = new MemoryStream();
			try { bm.Save(ms, encoderInfo, encParam); }
			catch (NotImplementedException) { ms.SetLength(0); bm.Save(ms, ImageFormat.Png); } // libgdiplus writes no 1 bpp TIFF; PNG loads alike and keeps a resolution
			blankPagePar.maskTiffG4 = ms.ToArray();
			blankPagePar.luminanceThreshold = this._detectionParameterView.LuminanceThreshold;
			blankPagePar.threshold = this._detectionParameterView.Threshold;
			blankPagePar.method = this._detectionParameterView.Method;
			blankPagePar.detectionGeometry = this._detectionParameterView.detectionGeometry;

			// The edit flag is cleared here, but modifiedNew is set so the host learns that a
			// definition changed.
			this._isModified = false;
			this.modifiedNew = true;
		}

		/// <summary>
		/// Main initializing function
		/// </summary>
		/// <param name="blankPagePar">the blank page definition which will be used for demo</param>
		public void DoInitializeNew(BlankPagePar blankPagePar)
		{
			// Loads a definition: opens its example image, copies its settings into a new
			// DetectionParameter and rebuilds the mask from the stored bytes.
			if (blankPagePar == null)
			{
				return;
			}

			// make new form content
			DetectionParameter parameter_ = null;

			// The image is found by the page id, so every definition needs an image entry with the
			// same id.
			int no = this._blankPageConfigPresenter.blankPageImages.IndexOf(blankPagePar.id);
		
			if (no < 0)
			{
				throw new Exception("Image is missing in list.");
			}

			BlankPageImage blankImage = this._blankPageConfigPresenter.blankPageImages.blankImageList[no];
			string rootFolder = this._blankPageConfigPresenter.blankPageImages.rootFolder;
			// Leading backslashes are removed so that Path.Combine joins the name to rootFolder
			// instead of treating it as rooted.
			string path = Path.Combine(rootFolder, blankImage.fileName.TrimStart('\\').Replace('\\', Path.DirectorySeparatorChar)); // also off Windows

			parameter_ = new Zendelor.BlankPageDetection.DetectionParameter();
			parameter_.Document = new Bitmap(path);
			parameter_.Method = blankPagePar.method;
			parameter_.LuminanceThreshold = blankPagePar.luminanceThreshold;
			parameter_.Threshold = blankPagePar.threshold;

			// A definition without stored mask bytes starts with no mask bitmap and no mask array.
			if (blankPagePar.maskTiffG4 == null)
			{
				parameter_.LastMaskBitmap = null;
				parameter_.MaskDataArray = null;
			}
			else
			{
				System.IO.MemoryStream ms = new MemoryStream(blankPagePar.maskTiffG4);
				Bitmap bmAux = new Bitmap(ms);
				// The decoded mask is converted to 8-bit grey first, because CreateMaskDataArray
				// reads one byte per pixel.
				parameter_.LastMaskBitmap = ObdaRia.DraneLio.BitmapTo8BitGrayBitmap(bmAux);
				parameter_.MaskDataArray = this.CreateMaskDataArray(parameter_.LastMaskBitmap);
			}

			this.DoInitialize(parameter_);
		}

		/// <summary>
		/// Turns an 8-bit mask bitmap into a byte array laid out like the bitmap rows: 1 where the
		/// pixel value is 70 or lower, 0 elsewhere and in the row padding.
		/// </summary>
		public unsafe byte[] CreateMaskDataArray(Bitmap maskBitmask8bpp)
		{
			byte[] maskDataArray = null;
			int h = maskBitmask8bpp.Height;
			int w = maskBitmask8bpp.Width;

			BitmapData dat = maskBitmask8bpp.LockBits(new Rectangle(0, 0, w, h),
				ImageLockMode.ReadOnly,
				maskBitmask8bpp.PixelFormat);

			byte* src = (byte*) dat.Scan0.ToPointer();
			byte* srcL;
			int stride = dat.Stride;

			// The array has stride times height entries so indices match the locked bitmap memory.
			// Example: width 10, stride 12, height 2 gives 24 bytes, and row 1 starts at index 12.
			int dataCount = stride * h;
			maskDataArray = new byte[dataCount];

			// Skips the padding bytes at the end of each row so indexArr lines up with the next
			// row start.
			int strideRest = stride - w;
			int indexArr = 0;

			for (int j = 0; j < h; j ++)
			{
				srcL = src;

				for (int i = 0; i < w; i ++)
				{
				
					if (*srcL++ <= 70)
					{
						maskDataArray[indexArr] = 1;
					}
				
					indexArr ++;
				}
				indexArr += strideRest;

				src += stride;
			}

			maskBitmask8bpp.UnlockBits(dat);

			return maskDataArray;
		}

		/// <summary>
		/// Makes the given parameter the one being edited and builds a new view over it. The view
		/// is created before the spinners are set because their ValueChanged handlers write into
		/// the view.
		/// </summary>
		public void DoInitialize(DetectionParameter parameter)
		{
			this._parameter = parameter;
			this._detectionParameterView = new DetectionParameterView(parameter);
			// NumericUpDown rejects values outside its range, so stored thresholds must lie in 0
			// to 100 and luminance thresholds in 0 to 254.
			this.nudThreshold.Value = this._detectionParameterView.Threshold;
			this.nudLuminanceThreshold.Value = this._detectionParameterView.LuminanceThreshold;
			this.SetStatusInfo();
			// Set only after the spinners are loaded, so the ValueChanged events raised above do
			// not count as edits on the first load.
			this._isLoading = true;
	
			DraneLioViewer viewer = this.GetDraneLioViewer();
			
			if (this._detectionParameterView.View != null)
			{
				viewer.LoadDocument(this._detectionParameterView.View);
			}

			// Mode and geometry are applied last, after the view and the viewer are ready, since
			// both methods write into the view.
			this.OnModeChanged();
			this.OnGeometryChanged();
		}

		/// <summary>
		/// Appends the profile name in brackets, e.g. a Text of "Config" and name "A" give "Config
		/// (A)".
		/// </summary>
		public void setProfile (string name)
		{
			this.Text = this.Text + " (" + name + ")";
		}

		/// <summary>
		/// Shows an image file as the test page. In test mode it becomes the document of _parameter
		/// and gets a new detection view; otherwise the viewer loads the file directly.
		/// </summary>
		public void LoadTestImage(string path)
		{
			// Pending edits are written to the parameters first, without raising OnSaveSettings.
			if (_isModified)
			{
				saveSettingsLocale(false, false);
			}

			if (!System.IO.File.Exists(path))
			{
				return;
			}
			if (string.IsNullOrEmpty(path))
			{
				return;
			}

			DraneLioViewer viewer = this.GetDraneLioViewer();
			
			if (_isTestImageOn)
			{
				this.TSSPosition.Text = StringResources.PictureLoading;
				// The file is read into memory and decoded from a MemoryStream, so the Bitmap is
				// not bound to the file on disk.
				Image newImage = Bitmap.FromStream(new MemoryStream(File.ReadAllBytes(path)));
				Image previousImage = this._parameter.Document;

				if (this._testImage != null)
				{
					this._testImage.Dispose();
				}

				// The new image replaces the document; the previous one is disposed only after the
				// new view has been built.
				this._parameter.Document = (Bitmap) newImage;

				if (! this._parameter.Document.Equals((Bitmap) newImage))
				{
					newImage.Dispose();
				}
			
				viewer.LoadDocument(this._parameter.Document);

				if (this._detectionParameterView != null)
				{
					this._detectionParameterView.Dispose();
					this._detectionParameterView = null;
				}
				// The old view is disposed and replaced, because a view is built over one
				// document.
				this._detectionParameterView = new DetectionParameterView(this._parameter);
				viewer.LoadDocument(this._detectionParameterView.View);

				if (previousImage != null)
				{
					previousImage.Dispose();
				}

				this.TSSPosition.Text = StringResources.Done;
			}
			else
			{
				viewer.LoadDocument(path);
			}

			// Remembered so changeTestMode can reload the same page when the test mode is toggled.
			this._lastTestPage = path;
			this.SetStatusInfo();
		}
		#endregion
		#region Internal functions

		/// <summary>
		/// Set a modify flag for updating the informations
		/// </summary>
		private void setModifyFlag()
		{
			// Edits count only once _isLoading is set; then the page is marked for OnSave and for
			// the closing prompt.
			if (this._isLoading)
			{
				this._isModified = true;
				this._saveState = SaveState.ModifyNotSaved;
			}
		}

		/// <summary>
		/// Toggles between with mask and pure picture
		/// </summary>
		private void changeTestMode()
		{
			// Toggles test mode; the threshold panel and the paint strip follow it, and the last
			// test page is reloaded in the new mode.
			this.Cursor = Cursors.WaitCursor;
			this._isTestImageOn = ! _isTestImageOn;
			TSBAutoTest.Checked = _isTestImageOn;
			this.panel1.Enabled = _isTestImageOn;
			this.ToolStripPaint.Enabled = _isTestImageOn;

			if (! string.IsNullOrEmpty(this._lastTestPage))
			{
				this.LoadTestImage(_lastTestPage);
			}
			else
			{
				SetStatusInfo();
			}

			this.Cursor = Cursors.Default;
		}

		/// <summary>
		/// Dispatches main tool strip clicks by item Name, so renaming a designer item breaks its
		/// case. synchonizeToolbarState runs first to clear the checks the chosen case then sets.
		/// </summary>
		void changeImageMode(string imageMode)
		{
			synchonizeToolbarState(imageMode);

			switch (imageMode)
			{
				case "TSBAutoTest":
					changeTestMode();
					break;
				case "TSBSave":
					this.saveSettingsLocale(true, true);
					break;
				case "TSBFitPage":
					this.TSBFitPage.Checked = true;
					this._viewer.ImageMode = DraneLioViewer.ImageViewMode.FitPage;
					break;
				case "TSBFitHeight":
					this.TSBFitHeight.Checked = true;
					this._viewer.ImageMode = DraneLioViewer.ImageViewMode.FitHeight;
					break;
				case "TSBFitWidth":
					this.TSBFitWidth.Checked = true;
					this._viewer.ImageMode = DraneLioViewer.ImageViewMode.FitWidth;
					break;
				// Each click scales the zoom by a factor, e.g. 1.0 becomes 1.1 on zoom in, and 1.1
				// becomes 0.99 on zoom out.
				case "TSBZoomIn":
					this._viewer.ZoomCentred(this._viewer.Zoom * 1.1f);
					break;
				case "TSBZoomOut":
					this._viewer.ZoomCentred(this._viewer.Zoom * 0.9f);
					break;
				case "TSBClose":
					this.OnExit();
					break;
				case "TSBImageMove":
					this.TSBImageMove.Checked = true;
					this._viewer.MouseAction = DraneLioViewer.MouseActionMode.MoveImage;
					this._tool.ToolType = ToolType.MoveImage;
					break;
				case "TSBImageCut":
					this.TSBImageCut.Checked = true;
					this._viewer.MouseAction = DraneLioViewer.MouseActionMode.CutImage;
					this._tool.ToolType = ToolType.CutImage;
					break;
			}
		}

		/// <summary>
		/// Sets all detectionparameter to settings
		/// </summary>
		private void saveSettingsLocale(bool raiseSaveEvent, bool forceSave)
		{
			// Copies the view's thresholds and method into _parameter and, when edits exist or
			// forceSave is true, the mask as well.
			this._parameter.LuminanceThreshold = this._detectionParameterView.LuminanceThreshold;
			this._parameter.Method = this._detectionParameterView.Method;
			this._parameter.Threshold = this._detectionParameterView.Threshold;

			if (this._isModified || forceSave)
			{
				// take over a copy of the mask data array, not the view's own array,
				// so that later changes in the view do not alter the saved parameters

				if (this._detectionParameterView.MaskDataArray != null)
				{
					this._parameter.MaskDataArray = (byte[]) this._detectionParameterView.MaskDataArray.Clone();
				}

				// The old mask bitmap is disposed only after the new one has been created, then
				// replaced.
				Bitmap aux = this._detectionParameterView.CreateMaskBitmask8bpp();

				if (this._parameter.LastMaskBitmap != null)
				{
					this._parameter.LastMaskBitmap.Dispose();
				}

				this._parameter.LastMaskBitmap = aux;
			}
			
			// The event is raised only when a handler is attached and raiseSaveEvent is true; only
			// then does the save state become Saved.
			if (OnSaveSettings != null)
			{
				if (raiseSaveEvent)
				{
					OnSaveSettings(this, new SaveSettingsEventArgs(this._parameter));
					this._saveState = SaveState.Saved;
				}
			}
			// OnSave runs before _isModified is cleared, because it returns early when the flag is
			// false.
			if (this._activeBlankPagePar != null)
			{
				this.OnSave(this._activeBlankPagePar);
			}
			this._isModified = false;
		}

		private void ToolStripMain_ItemClicked(object sender, ToolStripItemClickedEventArgs e)
		{
			changeImageMode(e.ClickedItem.Name);
		}

		/// <summary>
		/// Clears the check marks the next action will set. View items uncheck the fit, move and
		/// cut buttons; paint items are handled only while the paint strip is enabled.
		/// </summary>
		void synchonizeToolbarState(string item)
		{
			switch (item)
			{
				case "TSBFitHeight":
				case "TSBFitPage":
				case "TSBFitWidth":
				case "TSBZoomIn":
				case "TSBZoomOut":
				case "TSBImageCut":
					this.TSBFitPage.Checked = this.TSBFitWidth.Checked = this.TSBFitHeight.Checked = this.TSBImageMove.Checked = this.TSBImageCut.Checked = false;
					break;
				case "TSBImageMove":
					this.TSBImageCut.Checked = false;
					break;
			}
			if (this.ToolStripPaint.Enabled)
			{
				switch (item)
				{
					case "TSBMaskPen":
					case "TSBMaskRubber":
					case "TSBImageMove":
					case "TSBImageCut":
						this.TSBMaskPen.Checked = this.TSBMaskRubber.Checked = this.TSBImageMove.Checked = this.TSBImageCut.Checked = false;
					
						if (this._viewer != null)
						{
							this._viewer.MouseAction = DraneLioViewer.MouseActionMode.None;
						}

						changeDynamicCursor();

						break;
					// Choosing a brush size also activates the pen unless pen or rubber is already
					// active, and unchecks all size buttons so changePaintMode checks just the
					// chosen one.
					case "TSBToolWidthVerySmall":
					case "TSBToolWidthSmall":
					case "TSBToolWidthMedium":
					case "TSBToolWidthLarge":
						this._viewer.MouseAction = DraneLioViewer.MouseActionMode.None;
						if (this._tool.ToolType != ToolType.Pen && this._tool.ToolType != ToolType.Rubber)
						{
							this._tool.ToolType = ToolType.Pen;
							this.TSBMaskPen.Checked = true;
						}
						this.changeDynamicCursor();
						this.TSBToolWidthVerySmall.Checked = this.TSBToolWidthSmall.Checked =
							this.TSBToolWidthMedium.Checked = this.TSBToolWidthLarge.Checked = false;
						break;
				}
			}
		}

		/// <summary>
		/// change drawing mode of mouse down
		/// </summary>
		private void changePaintMode(string newMode)
		{
			// Dispatches paint strip clicks by item Name after clearing the checks through
			// synchonizeToolbarState.
			synchonizeToolbarState(newMode);
			switch (newMode)
			{
				case "TSBMaskPen":
					this.TSBMaskPen.Checked = true;
					this._tool.ToolType = ToolType.Pen;
					break;

				case "TSBMaskRubber":
					this.TSBMaskRubber.Checked = true;
					this._tool.ToolType = ToolType.Rubber;
					break;

				// After confirmation the mask is cleared in the view and in _parameter, and the
				// old mask bitmap is disposed before it is dropped.
				case "TSBMaskClear":
					if (MessageBox.Show(StringResources.ClearMask,
						"XScanClient",
						MessageBoxButtons.OKCancel, MessageBoxIcon.Question) == DialogResult.OK)
					{
						this._detectionParameterView.ClearMask();
						this._parameter.MaskDataArray = null;
						if (this._parameter.LastMaskBitmap != null)
						{
							this._parameter.LastMaskBitmap.Dispose();
							this._parameter.LastMaskBitmap = null;
						}
						this.setModifyFlag();
						this._viewer.Refresh();
						this.SetStatusInfo();
					}
					break;

				case "TSBToolWidthVerySmall":
					this._tool.ToolSize = ToolSize.VerySmall;
					this.TSBToolWidthVerySmall.Checked = true;
					this.changeDynamicCursor();
					break;

				case "TSBToolWidthSmall":
					this._tool.ToolSize = ToolSize.Small;
					this.TSBToolWidthSmall.Checked = true;
					this.changeDynamicCursor();
					break;

				case "TSBToolWidthMedium":
					this._tool.ToolSize = ToolSize.Medium;
					this.TSBToolWidthMedium.Checked = true;
					this.changeDynamicCursor();
					break;

				case "TSBToolWidthLarge":
					this._tool.ToolSize = ToolSize.Large;
					this.TSBToolWidthLarge.Checked = true;
					this.changeDynamicCursor();
					break;
			}
		}
		#endregion
		#region Events
		/// <summary>
		/// Event-Handled Method. Toolstrip item clicked.
		/// </summary>
		private void ToolStripPaint_ItemClicked(object sender, ToolStripItemClickedEventArgs e)
		{
			changePaintMode(e.ClickedItem.Name);
		}

		/// <summary>
		/// change the cursor depending of the current ToolWidth
		/// </summary>
		private void changeDynamicCursor()
		{
			// Rebuilds the square brush cursor from the tool size and the current zoom; the
			// previous cursor is disposed first.
			if (this.cur != null)
			{
				this.cur.Dispose();
				this.cur = null;
			}
			
			// Edge length is twice the tool size scaled by zoom, at least 3, at most the smaller
			// viewer side minus 50, and never above 600. Example: Medium (50) at zoom 0.5 gives
			// 50; Large (100) at zoom 4 gives 800, cut down by the viewer size and then to 600.
			int nu = (int) this._tool.ToolSize * 2;
			nu = (int) (nu * this._viewer.Zoom);

			if (nu < 3)
			{
				nu = 3;
			}

			int dimu = Math.Min(this._viewer.Height - 50, this._viewer.Width - 50);
			
			if (nu > dimu)
			{
				nu = dimu;
			}

			if (nu > 600)
			{
				nu = 600;
			}

			// In a viewer smaller than about 50 pixels the limit becomes 0 or negative; then no
			// cursor is built and cur stays null.
			if (nu > 0)
			{
				Bitmap bm = new Bitmap(nu, nu);
				
				using (Graphics g = Graphics.FromImage(bm))
				{
					using (Pen pen = new Pen(Color.Gray, 1))
					{ 
						g.DrawRectangle(pen, 0, 0, bm.Width - 1, bm.Height - 1);
					}
				}

				bm.MakeTransparent(Color.White);
				// Stored for the fit check in viewer_OnMouseMove.
				this._lastCursorSize = bm.Size;
				IntPtr dat = bm.GetHicon();
				this.cur = new Cursor(dat);
				bm.Dispose();
			}
		}

		/// <summary>
		/// Letter keys A to Z are swallowed so only digits and editing keys reach the spinner.
		/// </summary>
		private void NUDThreshold_KeyDown(object sender, KeyEventArgs e)
		{
			if (e.KeyCode >= Keys.A && e.KeyCode <= Keys.Z)
			{
				e.SuppressKeyPress = true;
			}
		}

		/// <summary>
		/// Pushes the new percentage into the view and refreshes the counts and the state LED.
		/// </summary>
		private void NUDThreshold_ValueChanged(object sender, EventArgs e)
		{
			this._detectionParameterView.Threshold = this.nudThreshold.Value;
			this.setModifyFlag();
			this.SetStatusInfo();
		}

		private void NUDLuminanceThreshold_KeyDown(object sender, KeyEventArgs e)
		{
			if (e.KeyCode >= Keys.A && e.KeyCode <= Keys.Z)
			{
				e.SuppressKeyPress = true;
			}
		}

		/// <summary>
		/// The luminance change is pushed into the view and the viewer is repainted so the shown
		/// image reflects the new threshold.
		/// </summary>
		private void NUDLuminanceThreshold_ValueChanged(object sender, EventArgs e)
		{
			this._detectionParameterView.LuminanceThreshold = (byte) this.nudLuminanceThreshold.Value;
			this.setModifyFlag();
			this.SetStatusInfo();

			if (this._viewer != null)
				this._viewer.Refresh();
		}

		private void DUDMethod_KeyDown(object sender, KeyEventArgs e)
		{
			e.SuppressKeyPress = true;
		}

		/// <summary>
		/// Updates both pixel counts and the LED. The LED is green when the share counted by the
		/// active method is at or below the threshold percentage, and grey otherwise.
		/// </summary>
		private void SetStatusInfo()
		{
			long timeAfterMouseUp = Environment.TickCount;

			// status display
	
			if (_isTestImageOn && this._detectionParameterView.View != null)
			{
				int allPixel = this._detectionParameterView.CurrentPixelCount(DetectionMethod.CountAllPixel);
				int ignoreMaskedPixel = this._detectionParameterView.CurrentPixelCount(DetectionMethod.IgnoreMaskedPixel);
				// Decimal division gives the share in percent. Example: 5000 counted pixels in a
				// 1000 by 1000 image give 0.50%, which is green at a threshold of 1.00.
				decimal maxPixel = this._detectionParameterView.Width * this._detectionParameterView.Height;
				decimal allPixelP = (allPixel / maxPixel) * 100;
				decimal ignoreMaskedPixelP = (ignoreMaskedPixel / maxPixel) * 100;

                this.TSSLCountAllPixel.Text = allPixel.ToString() + " (" + allPixelP.ToString("0.00") + "%)";
                this.TSSLIngnoreMaskedPixel.Text = ignoreMaskedPixel.ToString() + " (" + ignoreMaskedPixelP.ToString("0.00") + "%)";
				
                int state = 1;
				if (this._detectionParameterView.Method == DetectionMethod.CountAllPixel)
				{
					state = allPixelP <= this._detectionParameterView.Threshold ? 0 : 1;
				}
				else
				{
					state = ignoreMaskedPixelP <= this._detectionParameterView.Threshold ? 0 : 1;
				}

				this.lblState2.Image = state == 0 ? Properties.Resources.ledgreen_16_16 : Properties.Resources.ledgrey_16_16;
			}
			else
			{
				this.TSSLCountAllPixel.Text = string.Empty;
				this.TSSLIngnoreMaskedPixel.Text = string.Empty;
				this.lblState2.Image = null;
			}

			// Logs the elapsed milliseconds of this update to the trace output.
			Trace.WriteLine("XTime: SetStatusInfo " + (Environment.TickCount - timeAfterMouseUp));
		}
		#endregion
		#region "NON-GENERATED_EVENTS"

		private void Dialog_Load(object sender, EventArgs e)
		{
		}

		/// <summary>
		/// Only the brush cursor depends on zoom, so it is rebuilt only for pen and rubber; the
		/// combo text always shows the new zoom, e.g. 1.5 as "150 %".
		/// </summary>
		private void viewer_OnZoomChanged(object sender, ZommChangeEventsArgs e)
		{
			// don't make cursor for unsupported modes
			if (_tool.ToolType == ToolType.Pen || _tool.ToolType == ToolType.Rubber)
			{
				changeDynamicCursor();
			}

			this.TSBImageZoom.Text = ((int)(e.NewZoomValue * 100f)).ToString() + " %";
			this.TSBImageZoom.SelectAll();
		}

		private void viewer_MouseLeave(object sender, EventArgs e)
		{
			this.Cursor = Cursors.Default;
		}

		/// <summary>
		/// Starts a stroke for pen or rubber and stamps one brush square at the clicked point.
		/// </summary>
		private void viewer_OnMouseDown(object sender, MouseClickEventArgs e)
		{
			if (_tool.ToolType != ToolType.CutImage && _tool.ToolType != ToolType.MoveImage)
			{
				if (this.cur != null)
				{
					this.Cursor = cur;
				}
				
				this._tool.MouseDown = true;
				// Control coordinates are divided by zoom to get image pixels, e.g. (300, 150) at
				// zoom 1.5 gives (200, 100).
				this._tool.MouseLastPosition = new Point((int)Math.Round(e.ControlLocation.X / this._viewer.Zoom), (int)Math.Round(e.ControlLocation.Y / this._viewer.Zoom));
				// The flag passed on is true for the pen with any button but the right one, and
				// false for the rubber or a right click.
				bool ok = (_tool.ToolType == ToolType.Pen) ? true : false;
				ok = (e.MouseButton == MouseButtons.Right) ? false : true;
				if (_tool.ToolType == ToolType.Rubber)
					ok = false;
				this._detectionParameterView.PixelRectangle(this._tool.MouseLastPosition, (int) this._tool.ToolSize, ok);
				RectangleF rect = new RectangleF(e.ControlLocation.X  / _viewer.Zoom,
					e.ControlLocation.Y  / _viewer.Zoom, (int)_tool.ToolSize ,(int)_tool.ToolSize);
				// Repaints only the area around the brush square instead of the whole viewer.
				this._viewer.InvalidateRect(rect, offsetMouseUpdate, offsetMouseUpdate);
				this.setModifyFlag();
			}
		}

		/// <summary>
		/// Mouse up handler. It enables the drawing by the user
		/// </summary>
		private void viewer_OnMouseUp(object sender, MouseClickEventArgs e)
		{
			// For paint tools the stroke ends here and the whole viewer is repainted.
			if (_tool.ToolType != ToolType.CutImage && _tool.ToolType != ToolType.MoveImage)
			{
				this._tool.MouseDown = false;
				this.SetStatusInfo();
				this._viewer.Refresh();
			}

			this.SetStatusInfo();
		}

		private void viewer_OnMouseMove(object sender, MouseClickEventArgs e)
		{
			// The image position and the view's pixel value there are shown in the status strip
			// for every move, in any tool mode.
			Point imPoint = new Point((int)Math.Round(e.ControlLocation.X / _viewer.Zoom), (int)Math.Round(e.ControlLocation.Y / _viewer.Zoom));
			if (this._detectionParameterView == null)
			{
				return;
			}
			this.TSSPosition.Text = "(" + imPoint.X.ToString() + "," + imPoint.Y.ToString() + ") [" + this._detectionParameterView.ViewGetPixel(imPoint) + "]";

		
			if (_tool.ToolType != ToolType.CutImage && _tool.ToolType != ToolType.MoveImage)
			{
				if (this.cur != null)
				{
					// The brush cursor is shown only while the whole square fits inside the
					// visible viewer area, measured from the scroll offsets; elsewhere the default
					// cursor is used.
					if (e.ControlLocation.X - this._viewer.HScrollPos > this._lastCursorSize.Width/2 &&
						e.ControlLocation.Y - this._viewer.VScrollPos > this._lastCursorSize.Height/2 &&
						e.ControlLocation.X - this._viewer.HScrollPos + this._lastCursorSize.Width/2 < this._viewer.Width &&
						e.ControlLocation.Y - this._viewer.VScrollPos + this._lastCursorSize.Height/2 < this._viewer.Height)
					{
						this.Cursor = cur;
					}
					else
					{
						this.Cursor = Cursors.Default;
					}
				}

				// While the button is held, a line is drawn from the last to the current image
				// point, then the current point becomes the start of the next segment so the
				// stroke has no gaps.
				if (this._tool.MouseDown && (e.MouseButton != MouseButtons.None))
				{
					this._tool.MouseCurrentPosition = imPoint;

						bool ok = (_tool.ToolType == ToolType.Pen) ? true : false;
						ok = (e.MouseButton == MouseButtons.Right) ? false : true;   
						if (_tool.ToolType == ToolType.Rubber)
							ok = false;

						this._detectionParameterView.PixelLine(this._tool.MouseLastPosition, this._tool.MouseCurrentPosition, (int) this._tool.ToolSize, ok);
						RectangleF rect = new RectangleF(e.ControlLocation.X  / _viewer.Zoom,
							e.ControlLocation.Y  / _viewer.Zoom, (int)_tool.ToolSize ,(int)_tool.ToolSize);
						this._viewer.InvalidateRect(rect, offsetMouseUpdate, offsetMouseUpdate);

						this._tool.MouseLastPosition = this._tool.MouseCurrentPosition;

						if (this._isLoading && !this._isModified)
						{
							this.setModifyFlag();
						}
				}
			}
		}
		#endregion
		#region "NON-GENERATED"
		// needed for zoom
		private void TSBImageZoom_KeyDown(object sender, KeyEventArgs e)
		{
			if (e.KeyCode >= Keys.A && e.KeyCode <= Keys.Z)
			{
				e.SuppressKeyPress = true;
			}

			// Return applies the typed zoom; picking a list entry applies it through
			// SelectedIndexChanged.
			if (e.KeyCode == Keys.Return)
			{
				this.zoomFromComboBox();
			}
		}

		private void TSBImageZoom_SelectedIndexChanged(object sender, EventArgs e)
		{
			this.zoomFromComboBox();
		}

		private void zoomFromComboBox()
		{
			int intVal;
			// Strips the percent sign and spaces, so "75 %" becomes 75 and a zoom of 0.75. Text
			// that does not parse, or values above 500, leave the zoom as it is.
			string newVal = this.TSBImageZoom.Text.Replace("%", string.Empty).Trim();
			bool parsed = int.TryParse(newVal, out intVal);

			if (parsed && intVal <= 500)
			{
				this._viewer.ZoomCentred(intVal / 100f);
			}
		}

		/// <summary>
		/// Asks only when edits are unsaved. Cancel keeps the form open, Yes saves and raises
		/// OnSaveSettings, and No closes without saving.
		/// </summary>
		private void ReverseSideDetectionForm_FormClosing(object sender, FormClosingEventArgs e)
		{
			if (this._saveState == SaveState.ModifyNotSaved)
			{
				DialogResult result = MessageBox.Show(
					StringResources.SettingsChanged,
					"XScanClient",
					MessageBoxButtons.YesNoCancel,
					MessageBoxIcon.Question);
				
				if(result == DialogResult.Cancel)
				{
					e.Cancel = true;
					return;
				}
				
				if(result == DialogResult.Yes)
				{
					this.saveSettingsLocale(true, false);
				}
			}
		}

		private void toolStrip1_ItemClicked(object sender, ToolStripItemClickedEventArgs e)
		{

		}
	#endregion	
	}
}
