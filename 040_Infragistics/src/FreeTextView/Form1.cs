/*
 * Shows a document image with its OCR results ("freetext") from .dft or .pft files, lets the user
 * page through it, choose which recognition result to show, zoom, and copy text, image or details
 * to the clipboard. Files come in through the open dialog, drag and drop or Program.Args and go to
 * loadDocument, which resets state, loads the TIFF into the DTXViewer and calls loadFreeText to
 * fill the COM Pages object _ftResult, the list _ftlist and the combo. Paging goes through
 * navigateToPage, which rebuilds the list for the new page and tries to keep the chosen result,
 * then showPage, which sends the freetext to the viewer and builds the status line plus the
 * _freeTextBody and _freeTextInfo strings used by the copy commands. _allowRecoChanges is cleared
 * while the code itself fills or selects the combo, so tscbReco_SelectedIndexChanged ignores those
 * selections. Barcode data is read separately from the freetext file, and only when the startup
 * check found the barcode API.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Runtime.InteropServices;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using Zendelor.DRecoResult.Interop;
using Zendelor.XClassify.Configurator.Infrastructure.CommonViews;
using Zendelor.XClassify.Configurator.Infrastructure.CommonViews.BusinessEntities;

namespace FreeTextView
{
    /// <summary>
    ///     GUI for freetext viewing and creation
    /// </summary>
    public partial class Form1 : Form
    {
        #region member variables

        /// <summary>
        ///     logging
        /// </summary>
        /// <param name="message"></param>
        private void trace(string message) { System.Diagnostics.Trace.WriteLine("FreeTextViewer: " + message); }

        /// <summary>
        /// the form's title
        /// </summary>
        string _caption;
        /// <summary>
        /// path to TIFF file
        /// </summary>
        string _tiffFile = string.Empty;
        /// <summary>
        /// path to freetext file
        /// </summary>
        string _freetextFile = string.Empty;

        /// <summary>
        /// flag: show original image instead of freetext
        /// </summary>
        bool _showOriginalImage = false;

        /// <summary>
        /// flag: recoresult provides GetRecoDispNames
        /// </summary>
        private bool _RecoResultProvidesNames;
        /// <summary>
        /// flag: barcode API available
        /// </summary>
        private bool _barCodeApiAvailable;

        /// <summary>
        /// the loaded document 
        /// </summary>
        object _document;
        /// <summary>
        /// stores the OCR info
        /// </summary>
        Pages _ftResult;

        /// <summary>
        /// the number of pages in document
        /// </summary>
        int _totalPages = 0;
        /// <summary>
        /// the selected page
        /// </summary>
        int _currentPage = -1;

        /// <summary>
        /// block user selection event in name selector
        /// </summary>
        bool _allowRecoChanges = true;

        /// <summary>
        /// available freetexts on this page
        /// </summary>
        List<FreetextItem> _ftlist;
        /// <summary>
        /// One recognition result on a page: Id comes from GetRecoName, Names holds the joined
        /// display names (empty when there are none or on the old API path), and Index is the
        /// position passed to the per-reco calls on _ftResult. Items are added to the combo as they
        /// are, so the combo shows ToString.
        /// </summary>
        class FreetextItem
        {
            /// <summary>
            /// The combo shows the display names when present and otherwise the id; e.g. Names
            /// "Invoice" with Id "ft1" shows "Invoice".
            /// </summary>
            public override string ToString()
            {
                return String.IsNullOrEmpty(Names) ? Id : Names;
            }

            /// <summary>
            /// is empty
            /// </summary>
            public bool IsEmpty
            {
                get
                {
                    // True only when both strings are empty; a fresh FreetextItem() is used
                    // elsewhere as the "nothing selected" value, and selectFreetextInCombo skips
                    // such an item.
                    return String.IsNullOrEmpty(Names) && String.IsNullOrEmpty(Id);
                }
            }

            /// <summary>
            /// full name, used for serch
            /// </summary>
            public string FullName
            {
                get
                {
                    // Combines both parts, e.g. "Invoice [ft1]", or just "ft1" without names; used
                    // for the list fingerprint, for matching in selectFreetextInCombo, in the info
                    // text and in traces.
                    return String.IsNullOrEmpty(Names) ? Id : string.Format("{0} [{1}]", Names, Id);
                }
            }

            public string Names = String.Empty;
            public string Id = String.Empty;
            /// <summary>
            /// Position of the reco in the page's list, counted from 0 up to GetRecoCount(page) - 1
            /// by the collect methods.
            /// </summary>
            public int Index = 0;
        }
        /// <summary>
        /// the selected freetext
        /// </summary>
        FreetextItem _currentFreetext;
        /// <summary>
        /// tracks changes in _ftlist
        /// </summary>
        private string _ftListFingerprint;
        /// <summary>
        /// freetext ready
        /// </summary>
        private bool _ftReady = false;

        /// <summary>
        /// page tooltip
        /// </summary>
        string _freeTextInfo;
        /// <summary>
        /// page contents
        /// </summary>
        string _freeTextBody;



        #endregion member variables



        #region c-tor, form load

        /// <summary>
        /// Any failure while building the controls is traced and shown, and the viewer switches to
        /// its error image, so the form still opens.
        /// </summary>
        public Form1()
        {
            try
            {
                trace("Form1::ctor");
                InitializeComponent();
                dtxViewer.ZoomFit();
                trace("Form1::ctor done");
            }
            catch (System.Exception x)
            {
                trace("Form1::ctor: exception" + x.ToString());
                MessageBox.Show(x.ToString(), "Form1::ctor", MessageBoxButtons.OK, MessageBoxIcon.Error);
                showErrorImage();
            }
        }

        protected override void OnLoad(EventArgs e)
        {
            try
            {
                trace("OnLoad");
                // The saved size is used only when both sides are strictly between 100 and 2000;
                // e.g. 1200x800 is applied, while 80x800 or 2400x800 keeps the designer size.
                if (Properties.Settings.Default.FormSize.Height <= 100 || Properties.Settings.Default.FormSize.Width <= 100 ||
                     Properties.Settings.Default.FormSize.Height >= 2000 || Properties.Settings.Default.FormSize.Width >= 2000)
                {
                }
                else
                {
                    this.Size = Properties.Settings.Default.FormSize;
                }

                // A saved location outside 0..2000 on either axis is reset to (50, 50) in the
                // settings first and then applied, so the settings and the window agree.
                if (Properties.Settings.Default.FormLocation.X < 0 || Properties.Settings.Default.FormLocation.X > 2000 ||
                     Properties.Settings.Default.FormLocation.Y < 0 || Properties.Settings.Default.FormLocation.Y > 2000)
                {
                    Properties.Settings.Default.FormLocation = new Point(50, 50);
                    this.Location = Properties.Settings.Default.FormLocation;
                }

                base.OnLoad(e);
                // Read after base.OnLoad and before any file opens, so _caption is the plain form
                // title that loadDocument and loadFreeText later prefix to the file name.
                _caption = this.Text;

                // Must run before files open, because the two flags it sets decide how freetext
                // names are collected and whether barcode data is read.
                someInits();

                if (Program.Args.Length > 0)
                {
                    // Program.Args is handled like a drop: only the first usable file is opened.
                    openFileList(Program.Args);
                }
                trace("OnLoad done");
            }
            catch (System.Exception x)
            {
                trace("OnLoad: exception" + x.ToString());
                MessageBox.Show(x.ToString(), "OnLoad", MessageBoxButtons.OK, MessageBoxIcon.Error);
                showErrorImage();
            }
        }

        /// <summary>
        ///     things to do on start
        /// </summary>
        private void someInits()
        {
            try
            {
                // A Pages COM object created only to ask for its version string.
                Pages ftResult = new PagesClass();
                string version = ftResult.GetCatVersion();

                trace("DRecoResult version " + version);
                Regex r = new Regex(@"^(\d+)(\.\d+)(\.\d+)\.(\d+)( .+)");
                Match m = r.Match(version);
                if (m.Success && m.Groups.Count > 4)
                {
                    Group g2 = m.Groups[4];
                    string bv = g2.Value;
                    trace(bv);
                    int bi = 0;
                    if (Int32.TryParse(bv, out bi))
                    {
                        if (bi > 96)
                        {
                            _RecoResultProvidesNames = true;
                        }
                    }
                }
            }
            catch (System.Exception x)
            {
                // On any failure the flag stays false and the old collection path without display
                // names is used.
                trace("Init: exception" + x.ToString());
            }
            // Separate try so the barcode check still runs when the version check failed.
            try
            {
                _barCodeApiAvailable = checkBarCodeApi();
            }
            catch (System.Exception x)
            {
                trace("Init: checkBarCodeApi " + x.ToString());
            }
        }

        /// <summary>
        /// check for bacode API availability
        /// </summary>
        /// <returns></returns>
        private bool checkBarCodeApi()
        {
            try
            {
                trace("checkBarCodeApi");

                trace("checkBarCodeApi: CAT version " + BRAROZO.X4D.CAT.Version.ToString());
                // True only when the Build part of the reader's version is at least 105; any
                // exception while reading it gives false.
                return BRAROZO.X4D.CAT.Version.Build >= 105;
            }
            catch (System.Exception x)
            {
                trace("checkBarCodeApi: exception" + x.ToString());
                return false;
            }
        }

        #endregion c-tor, form load



        #region GUI events

        private void tsMenuFileExit_Click(object sender, EventArgs e)
        {
            // Application.Exit raises FormClosing, so the COM release and settings save in
            // Form1_FormClosing still run.
            Application.Exit();
        }

        private void tsMenuFileOpen_Click(object sender, EventArgs e)
        {
            OpenFileDialog of = new OpenFileDialog();

            of.DefaultExt = "tif";

            // The first filter entry combines all three extensions so the dialog starts by showing
            // every supported file.
            of.Filter = "Document files (*.tif,*.dft,*.pft)|*.tif;*.dft;*.pft";
            of.Filter += "|Freetext files (*.dft)|*.dft";
            of.Filter += "|Page freetext files (*.pft)|*.pft";
            of.Filter += "|Document image files (*.tif)|*.tif";

            if (!String.IsNullOrEmpty(Properties.Settings.Default.LastDir))
            {
                of.InitialDirectory = Properties.Settings.Default.LastDir;
            }

            of.CheckFileExists = true;

            DialogResult res = of.ShowDialog();

            if (res == DialogResult.OK)
            {
                // loadDocument catches and reports its own errors, so LastDir is updated after OK
                // even when loading fails.
                loadDocument(of.FileName);

                Properties.Settings.Default.LastDir = Path.GetDirectoryName(of.FileName);
            }
        }

        private void dragAndDropFileComponent1_FileDropped(object sender, DragAndDropFileControlLibrary.FileDroppedEventArgs e)
        {
            openFileList(e.Filenames);
        }

        /// <summary>
        /// open first file from the list
        /// </summary>
        /// <param name="files"></param>
        private void openFileList(string[] files)
        {
            // Loads only the first path that exists and has a .tif, .dft or .pft extension (any
            // case), then stops; the rest are ignored, and an empty list or no match keeps the
            // current document.
            foreach (string path in files)
            {
                trace("openFileList: " + path);
                var ext = Path.GetExtension(path);
                if (File.Exists(path) &&
                    (ext.Equals(".tif", StringComparison.InvariantCultureIgnoreCase) ||
                     ext.Equals(".dft", StringComparison.InvariantCultureIgnoreCase) ||
                     ext.Equals(".pft", StringComparison.InvariantCultureIgnoreCase)))
                {
                    loadDocument(path);
                    break;
                }
            }
        }

        /// <summary>
        /// initial document loading
        /// </summary>
        /// <param name="fileName"></param>
        private void loadDocument(string fileName)
        {
            try
            {
                // Clears the previous document before anything else: both view toggles are
                // unchecked and disabled until freetext is ready, and freeFreetext releases the
                // old COM object and empties the combo.
                _tiffFile = string.Empty;
                _totalPages = 0;
                btnBoundingBoxes.Checked = false;
                btnShowImage.Checked = false;
                btnShowImage.Enabled = false;
                btnBoundingBoxes.Enabled = false;
                _showOriginalImage = false;
                btnRotateImage.Enabled = true;
                _ftReady = false;
                freeFreetext();

                setStatusText("loadDocument: " + fileName);

                // Keeps the name as supplied, because a .pft must still be read after fileName is
                // switched to the matching .tif.
                string suppliedPath = fileName;
                // E.g. "scan.dft" with "scan.tif" beside it becomes "scan.tif"; _tiffFile is set
                // only on this path and is later used by tscbReco_SelectedIndexChanged to reload
                // the image.
                if ((Path.GetExtension(fileName).Equals(".dft", StringComparison.InvariantCultureIgnoreCase) ||
                    Path.GetExtension(fileName).Equals(".pft", StringComparison.InvariantCultureIgnoreCase)) && File.Exists(Path.ChangeExtension(fileName, ".tif")))
                {
                    // patch: if we're handed a freetext file and a tiff with the same file name and the tiff file exists
                    // then assume that the user actually wants to see the tif file (and there's an accompanying dft too).
                    trace("loadDocument: patch file name to tif");
                    fileName = Path.ChangeExtension(fileName, ".tif");
                    _tiffFile = fileName;
                }

                // reset
                dtxViewer.Reset();
                // Starts in image mode; OCR mode is switched on below only once freetext has
                // loaded.
                dtxViewer.TextSourceMode = DTXViewer.TextSource.Image;

                // With a TIFF the page count comes from the viewer; the freetext tried is the
                // supplied .pft when that was opened, otherwise the .dft beside the TIFF and, only
                // if that is missing, the .pft. E.g. "scan.tif" with both "scan.dft" and
                // "scan.pft" loads only the .dft.
                if (Path.GetExtension(fileName).Equals(".tif", StringComparison.InvariantCultureIgnoreCase))
                {
                    // load TIFF in viewer
                    dtxViewer.LoadDocument(fileName);
                    _totalPages = dtxViewer.PageCount;

                    Text = _caption + ": " + fileName;

                    if (Path.GetExtension(suppliedPath).Equals(".pft", StringComparison.InvariantCultureIgnoreCase))
                    {
                        // load corresponding page freetext
                        if (File.Exists(suppliedPath))
                        {
                            loadFreeText(suppliedPath);
                        }
                    }
                    else
                    {
                        // try load corresponding document freetext
                        string dftPath = Path.ChangeExtension(fileName, ".dft");
                        if (File.Exists(dftPath))
                        {
                            loadFreeText(dftPath);
                        }
                        else
                        {
                            // try load corresponding page freetext
                            string pftPath = Path.ChangeExtension(fileName, ".pft");
                            if (File.Exists(pftPath))
                            {
                                loadFreeText(pftPath);
                            }
                        }
                    }
                }
                else if (loadFreeText(fileName) && _ftReady)
                {
                    // Without a TIFF the freetext file is the whole document and the page count
                    // comes from _ftResult; if loading fails _totalPages stays 0 and showPage(0)
                    // returns without drawing.
                    _totalPages = _ftResult.GetPageCount();
                }

                lblCountItem.Text = String.Format("of {0}", _totalPages);
                // Set even when no freetext loaded, so the navigation handlers, which only test
                // _document for null, also work for a bare TIFF.
                _document = new FileInfo(fileName);

                if (_ftReady)
                {
                    btnShowImage.Enabled = true;
                    btnBoundingBoxes.Enabled = true;
                    dtxViewer.TextSourceMode = DTXViewer.TextSource.OCR;
                }

                // showPage and not navigateToPage, because loadFreeText already built the list for
                // page 0.
                showPage(0);
            }
            catch (System.Exception x)
            {
                trace("loadDocument: " + x.ToString());
                MessageBox.Show(x.ToString(), "Error loading " + fileName, MessageBoxButtons.OK, MessageBoxIcon.Error);
                showErrorImage();
            }
        }

        /// <summary>
        /// clear all freetext infro
        /// </summary>
        private void freeFreetext()
        {
            try
            {
                // Used by loadDocument, by loadFreeText when a file has no pages, and on closing;
                // _ftlist and _currentFreetext are not touched here.
                _ftReady = false;
                tscbReco.Items.Clear();
                tscbReco.Enabled = false;
                if (_ftResult != null)
                {
                    // ReleaseComObject only when the object is a COM wrapper, then the reference
                    // is dropped so later checks for null see no freetext.
                    if (Marshal.IsComObject(_ftResult)) Marshal.ReleaseComObject(_ftResult);
                    _ftResult = null;
                }
            }
            catch (System.Exception x)
            {
                trace("freeFreetext: " + x.ToString());
            }
        }

        /// <summary>
        ///     load freetext from disk
        /// </summary>
        /// <param name="fileName">path to the freetext file</param>
        private bool loadFreeText(string fileName)
        {
            try
            {
                trace("loadFreeText: " + fileName);
                // Clears the status first so a stale message does not stay on screen while the
                // file is read.
                setStatusText(string.Empty);
                tscbReco.Items.Clear();

                _ftResult = new PagesClass();
                // An empty current item and empty fingerprint make fillFreetextList rebuild the
                // combo for the new file.
                _currentFreetext = new FreetextItem();
                _ftListFingerprint = string.Empty;

                // .pft files are read as page files in freetext mode; any other extension (in
                // practice .dft) goes through ReadBinaryFile.
                if (Path.GetExtension(fileName).Equals(".pft", StringComparison.InvariantCultureIgnoreCase))
                {
                    _ftResult.ReadPageFile(fileName, EReadPageMode.rpmFreeText);
                }
                else
                {
                    _ftResult.ReadBinaryFile(fileName);
                }

                // A file with no pages is reported and released, and false keeps _ftReady false.
                if (_ftResult.GetPageCount() < 1)
                {
                    setStatusText("No pages in " + fileName);
                    MessageBox.Show("File " + fileName + " contains no pages");
                    freeFreetext();
                    return false;
                }

                // Blocks the combo handler while SelectedIndex is set below, so it does not show a
                // page before loading has finished; the finally block restores the flag on every
                // exit.
                _allowRecoChanges = false;
                collectFreetextNames(0);
                fillFreetextList(_ftlist);
                if (_ftlist.Count > 0)
                {
                    tscbReco.SelectedIndex = 0;
                }
                else
                {
                    // Only page 0 is checked: with no recos there, the load returns false and
                    // _ftReady stays false even if later pages have freetext.
                    setStatusText(fileName + " doesn't contain freetext (at least the first page)!");
                    MessageBox.Show(fileName + " doesn't contain freetext (at least the first page)!");
                    return false;
                }

                Text = _caption + ": " + fileName;
                // The first reco becomes current, matching the combo's SelectedIndex 0, and
                // _freetextFile is kept for the barcode readers and the info text.
                _currentFreetext = _ftlist[0];
                _freetextFile = fileName;
                _ftReady = true;
                return true;
            }
            catch (System.Exception x)
            {
                trace("loadFreeText: " + x.ToString());
                MessageBox.Show(x.ToString(), "Error loading " + fileName, MessageBoxButtons.OK, MessageBoxIcon.Error);
                return false;
            }
            finally
            {
                _allowRecoChanges = true;
            }
        }

        /// <summary>
        /// collect freetexts from the current page
        /// </summary>
        /// <param name="page">page index</param>
        private void collectFreetextNames(int page)
        {
            // page is zero-based; the traces show it one-based.
            _ftlist = _RecoResultProvidesNames ? collectFreetexts_new(page) : collectFreetexts_old(page);

            if (_ftlist.Count == 0)
            {
                trace("page " + (page + 1) + " doesn't contain freetext");
            }
            else
            {
                trace("freetext for page " + (page + 1) + ":");
                _ftlist.ForEach(traceFreetextItem);
            }
        }

        private void traceFreetextItem(FreetextItem ft)
        {
            trace("  freetext " + ft.FullName);
        }


        /// <summary>
        /// create a fingerprint of a freetext list
        /// </summary>
        /// <param name="list"></param>
        /// <returns></returns>
        string buildFtListFingerprint(List<FreetextItem> list)
        {
            // Joins the FullName of every item with spaces, e.g. items "A [1]" and "2" give "A [1]
            // 2"; pages whose lists have the same names in the same order give the same
            // fingerprint.
            string s = String.Empty;
            list.ForEach((ft) => { s += " " + ft.FullName; });
            return s.Trim();
        }

        /// <summary>
        /// update the freetext combobox
        /// </summary>
        /// <param name="list"></param>
        /// <returns></returns>
        bool fillFreetextList(List<FreetextItem> list)
        {
            string fingerprint = buildFtListFingerprint(list);

            // The combo is rebuilt only when the fingerprint changed, so paging between pages with
            // the same recos keeps the combo and its selection; returns true when rebuilt.
            if (fingerprint != _ftListFingerprint)
            {
                // Clearing the items drops the selection, which is why navigateToPage calls
                // selectFreetextInCombo afterwards.
                tscbReco.Items.Clear();
                list.ForEach(addFreetextItemToCombo);
                if (list.Count > 0)
                {
                    tscbReco.Enabled = true;
                }
                else
                {
                    tscbReco.Enabled = true;
                }

                _ftListFingerprint = fingerprint;
                return true;
            }
            else
            {
                return false;
            }
        }

        private void addFreetextItemToCombo(FreetextItem ft)
        {
            tscbReco.Items.Add(ft);
        }

        private List<FreetextItem> collectFreetexts_new(int page)
        {
            List<FreetextItem> list = new List<FreetextItem>();
            // One item per reco index from 0 to GetRecoCount(page) - 1.
            for (int i = 0; i < _ftResult.GetRecoCount(page); i++)
            {
                object[] names = _ftResult.GetRecoDispNames(page, i);
                if (names != null && names.Length > 0)
                {
                    string aname = string.Empty;
                    // Display names are joined with spaces, e.g. {"Cost", "Center"} becomes "Cost
                    // Center".
                    new List<object>(names).ForEach((name) => { aname += " " + name.ToString(); });
                    string rid = _ftResult.GetRecoName(page, i);
                    list.Add(new FreetextItem()
                    {
                        Index = i,
                        Id = rid,
                        Names = aname.Trim()
                    });
                }
                else
                {
                    // Recos without display names get only the Id, so the combo shows the id.
                    string rid = _ftResult.GetRecoName(page, i);
                    list.Add(new FreetextItem()
                    {
                        Index = i,
                        Id = rid,
                    });
                }
            }

            return list;
        }

        /// <summary>
        /// Used when the version check did not set _RecoResultProvidesNames; items carry only Index
        /// and Id.
        /// </summary>
        private List<FreetextItem> collectFreetexts_old(int page)
        {
            List<FreetextItem> list = new List<FreetextItem>();
            for (int i = 0; i < _ftResult.GetRecoCount(page); i++)
            {
                string rid = _ftResult.GetRecoName(page, i);
                list.Add(new FreetextItem()
                {
                    Index = i,
                    Id = rid,
                });
            }

            return list;
        }

        /// <summary>
        /// no data
        /// </summary>
        private void showErrorImage()
        {
            // With _totalPages at 0 later showPage calls return early until a document loads
            // again.
            _totalPages = 0;
            lblCountItem.Text = string.Empty;
            btnMoveNextItem.Enabled = false;
            btnMovePreviousItem.Enabled = false;
            txtPositionItem.Text = string.Empty;
            dtxViewer.ShowErrorImage();
        }

        /// <summary>
        /// display ocr info 
        /// </summary>
        /// <param name="page"></param>
        private void showPage(int page)
        {
            // Out-of-range pages are ignored silently, including every page while _totalPages is
            // 0.
            if (page < 0 || page >= _totalPages)
            {
                return;
            }

            try
            {
                // Cleared first; they are only assigned again at the end, so after an exception
                // the copy commands find nothing.
                _freeTextInfo = String.Empty;
                _freeTextBody = String.Empty;
                string statustext = string.Empty;

                trace("showPage: page=" + page);

                StringBuilder sbInfo = new StringBuilder();
                sbInfo.AppendFormat("page {0} of {1}", page + 1, _totalPages);

                StringBuilder sbBody = new StringBuilder();

                if (_ftReady)
                {
                    // Two checks for the chosen reco on this page: if its Index is beyond the
                    // page's reco count only a warning is given and the item is kept; otherwise it
                    // is looked up by Id, and if missing the first item of _ftlist, or an empty
                    // item, takes its place.
                    if (!string.IsNullOrEmpty(_currentFreetext.Id))
                    {
                        if (_ftResult.GetRecoCount(page) <= _currentFreetext.Index)
                        {
                            MessageBox.Show("Page " + (page + 1) + " doesn't contain results for the selected freetext " + _currentFreetext.ToString() + " (random results may be shown)");
                            sbInfo.AppendFormat(" reco {0} missing", _currentFreetext.FullName);
                        }
                        else
                        {
                            // new test for locating reco by name
                            int ri = _ftResult.GetRecoIndex(page, _currentFreetext.Id);
                            if (ri < 0)
                            {
                                MessageBox.Show("Page " + (page + 1) + " doesn't contain results for the selected freetext " + _currentFreetext.ToString() + " (first available freetext be shown)");
                                sbInfo.AppendFormat(" reco {0} missing", _currentFreetext.FullName);
                                _currentFreetext = _ftlist.Count > 0 ? _ftlist[0] : new FreetextItem();
                            }
                        }
                    }

                    // Sent after the check above, so the viewer gets the fallback reco when one
                    // was chosen.
                    sendFreetext2Viewer();
                }

                // modify page, in case we're sending deny page notification for _showOriginalImage functionality
                dtxViewer.PageIndex = page;

                // send bitmap to control
                dtxViewer.BlockImage = false;
                // Recalculated and repainted after BlockImage is cleared so the new page is drawn.
                dtxViewer.RecalculatePictureBox();
                dtxViewer.Refresh();

                // update status for toolbar
                btnMoveNextItem.Enabled = page < (_totalPages - 1);
                // Previous is enabled for every page after the first; e.g. page index 4 of 5
                // enables previous and disables next.
                btnMovePreviousItem.Enabled = page > 0;
                txtPositionItem.Text = (page + 1).ToString();

                // Stored only after the page was displayed; the detail section below and the next
                // and previous buttons use it.
                _currentPage = page;

                // Details only when freetext is ready, the freetext has this page and a reco is
                // chosen; e.g. "page 2 of 5: 3 reco(s), current reco 1: Invoice [ft1], size ...,
                // res ...".
                if (_ftReady && _ftResult.GetPageCount() > _currentPage && !string.IsNullOrEmpty(_currentFreetext.Id))
                {
                    sbInfo.AppendFormat(": {0} reco(s), current reco {1}: {2}", _ftResult.GetRecoCount(_currentPage), _currentFreetext.Index, _currentFreetext.FullName);
                    sbInfo.AppendFormat(", size {0}x{1}", _ftResult.GetPageWidth(_currentPage), _ftResult.GetPageHeight(_currentPage));
                    sbInfo.AppendFormat(", res {0}x{1}", _ftResult.GetPageResolutionX(_currentPage), _ftResult.GetPageResolutionY(_currentPage));

                    if (_ftResult.GetPageRotation(_currentPage) != 0)
                        sbInfo.AppendFormat(", rotation {0}", _ftResult.GetPageRotation(_currentPage));

                    int LineCount = _ftResult.GetLineCount(_currentPage, _currentFreetext.Index);
                    int wordCount = 0;
                    for (int l = 0; l < LineCount; l++)
                    {
                        // GetLine gives the word indices of one text line, which GetWordText turns
                        // into text.
                        System.Array words = (Array)_ftResult.GetLine(_currentPage, _currentFreetext.Index, l);
                        if (words != null)
                        {
                            wordCount += words.Length;
                            foreach (int wi in words)
                            {
                                // Each word goes on its own line and each text line ends with an
                                // extra blank line; e.g. words "Total" and "12.50" give "Total",
                                // "12.50" and an empty line.
                                sbBody.Append(_ftResult.GetWordText(_currentPage, _currentFreetext.Index, wi, 1));
                                sbBody.Append(Environment.NewLine);
                            }
                        }

                        sbBody.Append(Environment.NewLine);
                    }

                    sbInfo.AppendFormat(", {0} line(s), {1} words", LineCount, wordCount);

                    if (_barCodeApiAvailable)
                    {
                        collectBarcodeTexts(sbInfo, sbBody);
                    }
                }

                // Taken before the freetext list and custom attributes are appended, so the status
                // bar gets one line while _freeTextInfo gets the longer text.
                statustext = sbInfo.ToString();

                if (_ftReady && _ftResult.GetPageCount() > _currentPage)
                {
                    try
                    {
                        if (_ftlist != null && _ftlist.Count > 0)
                        {
                            sbInfo.AppendLine("\r\nAvailable freetexts:");
                            foreach (var ft in _ftlist)
                            {
                                sbInfo.AppendFormat("    {0}={1}\r\n", ft.Index, ft.FullName);
                            }
                        }
                    }
                    catch (System.Exception x)
                    {
                        trace("showPage: " + x.Message);
                    }

                    // Custom attributes are read only on the display-name API path and only for a
                    // chosen reco; errors here are traced and do not stop the page.
                    if (!string.IsNullOrEmpty(_currentFreetext.Id) && _RecoResultProvidesNames)
                    {
                        try
                        {
                            int ct = _ftResult.RecoUsrTagCount(_currentPage, _currentFreetext.Index);
                            if (ct > 0)
                            {
                                sbInfo.AppendLine("Custom attributes:");
                                for (int i = 0; i < ct; i++)
                                {
                                    string tn = _ftResult.RecoUsrTagName(_currentPage, _currentFreetext.Index, i);
                                    sbInfo.AppendFormat("    {0}={1}\r\n", tn, _ftResult.RecoUsrTagValue(_currentPage, _currentFreetext.Index, tn));
                                }
                            }
                        }
                        catch (System.Exception x)
                        {
                            trace("showPage: " + x.Message);
                        }
                    }
                }

                _freeTextBody = sbBody.ToString();
                // Prefixed with the freetext path, which is empty for a document without freetext.
                _freeTextInfo = _freetextFile + ":\r\n" + sbInfo.ToString();
                trace("showPage: " + _freeTextInfo);
                setStatusText(statustext);
            }
            catch (System.Exception x)
            {
                trace("showPage: " + x.ToString());
                MessageBox.Show(x.ToString(), "Error displaying page", MessageBoxButtons.OK, MessageBoxIcon.Error);
                showErrorImage();
            }
        }

        /// <summary>
        /// show a status bar message
        /// </summary>
        /// <param name="msg"></param>
        private void setStatusText(string msg)
        {
            // Only non-empty messages are traced, but the label is always set, so an empty string
            // clears it.
            if (msg.Length > 0)
            {
                trace("setStatusText: " + msg);
            }
            toolStripStatusLabel1.Text = msg;
        }

        private void updateImageModeState()
        {
            // All three fit buttons are cleared first and at most one is checked again; CutOut, as
            // after zooming in or out, leaves all unchecked.
            btnScaleHeight.Checked = false;
            btnScaleWidth.Checked = false;
            btnScapeOpt.Checked = false;

            switch (dtxViewer.ImageMode)
            {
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
        /// navigate to a given page
        /// </summary>
        /// <param name="page"></param>
        private void navigateToPage(int page)
        {
            try
            {
                // Blocks the combo handler for the whole call, since the combo is refilled and
                // reselected here; the finally block restores it.
                _allowRecoChanges = false;
                collectFreetextNames(page);
                if (_ftlist.Count > 0)
                {
                    // The combo still shows the previous page's choice, which is matched by
                    // ToString, Names or Id; the first item meeting any test becomes current,
                    // otherwise nothing is selected.
                    if (tscbReco.Enabled && !string.IsNullOrEmpty(tscbReco.Text))
                    {
                        FreetextItem selectedFreetext = tscbReco.SelectedItem as FreetextItem;
                        FreetextItem nFt = _ftlist.Find(ft => (ft.ToString() == selectedFreetext.ToString() || ft.Names == selectedFreetext.Names || ft.Id == selectedFreetext.Id));
                        if (nFt != null)
                        {
                            _currentFreetext = nFt;
                        }
                        else
                        {
                            _currentFreetext = new FreetextItem();
                        }
                    }
                }
                else
                {
                    // A page without recos clears the choice and disables the combo.
                    _currentFreetext = new FreetextItem();
                    tscbReco.Enabled = false;
                }

                fillFreetextList(_ftlist);

                // Needed because a rebuilt combo has lost its selection; with an unchanged list
                // this reselects the same item.
                selectFreetextInCombo();

                if (dtxViewer.FreetextLoaded && dtxViewer.FreetextId != _currentFreetext.Id)
                {
                    // don't reload in order to save time
                    dtxViewer.Reset();
                }

                // The viewer reset above, when needed, happens before showPage so the new reco is
                // loaded there.
                showPage(page);
            }
            catch (System.Exception x)
            {
                trace("navigateToPage: " + x.ToString());
                MessageBox.Show(x.ToString(), "Error displaying page", MessageBoxButtons.OK, MessageBoxIcon.Error);
                showErrorImage();
            }
            finally
            {
                _allowRecoChanges = true;
            }
        }

        /// <summary>
        /// select freetext in combo
        /// </summary>
        private void selectFreetextInCombo()
        {
            // Matches by FullName; every match is selected in turn, so the last match stays
            // selected.
            if (!_currentFreetext.IsEmpty && tscbReco.Enabled)
            {
                foreach (object ft in tscbReco.Items)
                {
                    if ((ft as FreetextItem).FullName == _currentFreetext.FullName)
                    {
                        tscbReco.SelectedItem = ft;
                    }
                }
            }
        }

        private void btnMoveFirstItem_Click(object sender, EventArgs e)
        {
            // All four move buttons do nothing before a document is loaded; out-of-range targets
            // are dropped by showPage.
            if (_document != null)
            {
                navigateToPage(0);
            }
        }

        private void btnMoveLastItem_Click(object sender, EventArgs e)
        {
            if (_document != null)
            {
                // Goes to the last zero-based page index.
                navigateToPage(_totalPages - 1);
            }
        }

        private void btnMoveNextItem_Click(object sender, EventArgs e)
        {
            if (_document != null)
            {
                navigateToPage(_currentPage + 1);
            }
        }

        private void btnMovePreviousItem_Click(object sender, EventArgs e)
        {
            if (_document != null)
            {
                navigateToPage(_currentPage - 1);
            }
        }

        private void txtPositionItem_KeyDown(object sender, KeyEventArgs e)
        {
            // Enter commits the typed page number.
            if (e.KeyCode == Keys.Enter)
            {
                setAbsPage();
            }
        }

        private void txtPositionItem_Leave(object sender, EventArgs e)
        {
            // Wired in the designer to the text box's Click event.
            setAbsPage();
        }

        /// <summary>
        /// display page from the address bar
        /// </summary>
        private void setAbsPage()
        {
            if (_document != null)
            {
                int p = 0;
                // Input is one-based; e.g. "3" with 5 pages opens index 2, while "0", "9" or "abc"
                // are ignored.
                if (Int32.TryParse(txtPositionItem.Text, out p))
                {
                    if (p > 0 && p <= _totalPages)
                    {
                        navigateToPage(p - 1);
                    }
                }

                // Always written back, so invalid input is replaced by the current page number.
                txtPositionItem.Text = (_currentPage + 1).ToString();
            }
        }

        private void btnScapeOpt_Click(object sender, EventArgs e)
        {
            dtxViewer.ZoomFit();
            updateImageModeState();
        }

        private void btnScaleOut_Click(object sender, EventArgs e)
        {
            // Zoom out divides by 1.3333 only while the zoom is above 0.1; e.g. 1.0 gives 0.75 and
            // then 0.5625.
            if (dtxViewer.Zoom > 0.1f)
            {
                dtxViewer.Zoom = dtxViewer.Zoom / 1.3333f;
                updateImageModeState();
            }
        }

        private void btnScaleIn_Click(object sender, EventArgs e)
        {
            // Zoom in multiplies by the same factor with no upper bound here; e.g. 1.0 gives
            // 1.3333.
            dtxViewer.Zoom = dtxViewer.Zoom * 1.3333f;
            updateImageModeState();
        }

        private void btnScaleWidth_Click(object sender, EventArgs e)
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
        /// shut down
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void Form1_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Releases the COM object before the form goes away.
            freeFreetext();

            // The size is saved only in the normal state, so a maximized or minimized size is
            // never stored; Save also writes LastDir and the bound FormLocation.
            if (WindowState == FormWindowState.Normal)
            {
                Properties.Settings.Default.FormSize = this.Size;
                Properties.Settings.Default.Save();
            }
        }

        private void btnShowImage_Click(object sender, EventArgs e)
        {
            // CheckOnClick has already toggled the button, so Checked is the new state: checked
            // shows the image, unchecked the OCR text.
            dtxViewer.TextSourceMode = btnShowImage.Checked ? DTXViewer.TextSource.Image : DTXViewer.TextSource.OCR;
            showPage(_currentPage);
        }

        private void btnBoundingBoxes_Click(object sender, EventArgs e)
        {
            // Checked shows the OCR bounding boxes, unchecked none; the page is redrawn with the
            // new mode.
            dtxViewer.BoundingBoxMode = btnBoundingBoxes.Checked ? DTXViewer.BoundingBoxSource.OCR : DTXViewer.BoundingBoxSource.None;
            showPage(_currentPage);
        }

        /// <summary>
        /// toggle _showOriginalImage flag const
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnShowOriginalImage_Click(object sender, EventArgs e)
        {
            // Flag and button state flip together; switching on forces image source and no boxes,
            // switching off leaves the viewer modes as they are.
            btnShowOriginalImage.Checked = _showOriginalImage = !_showOriginalImage;
            if (_showOriginalImage)
            {
                dtxViewer.TextSourceMode = DTXViewer.TextSource.Image;
                dtxViewer.BoundingBoxMode = DTXViewer.BoundingBoxSource.None;
            }

            // Image updates are blocked while the viewer is reset, then unblocked and repainted.
            dtxViewer.BlockImage = true;

            // load image if OCR_text mode = text only
            if (!_showOriginalImage)
            {
                // Only when going back from the original image is the freetext sent again.
                sendFreetext2Viewer();
            }

            // send blocking notification and original image, if requested
            dtxViewer.ResetImage(_showOriginalImage);

            // send bitmap to control
            dtxViewer.BlockImage = false;
            dtxViewer.RecalculatePictureBox();
            dtxViewer.Refresh();

            // off for orig. image
            btnRotateImage.Enabled = _showOriginalImage;
        }

        /// <summary>
        /// sends the freetext info to the DTXViewer control
        /// </summary>
        private void sendFreetext2Viewer()
        {
            // Does nothing until a freetext file has loaded successfully.
            if (!_ftReady)
            {
                return;
            }

            // disable text values (blocks)
            try
            {
                // Each step has its own try, so barcode regions are still sent when SetFreetext
                // throws.
                dtxViewer.SetFreetext(_ftResult, _currentFreetext.Id, _showOriginalImage, true);
            }
            catch (System.Exception x)
            {
                trace("sendFreetext2Viewer: " + x.ToString());
            }

            try
            {
                if (_barCodeApiAvailable)
                {
                    sendBarcode2Viewer();
                }
            }
            catch (System.Exception x)
            {
                trace("sendFreetext2Viewer: " + x.ToString());
            }
        }

        private void sendBarcode2Viewer()
        {
            try
            {
                // Reads the freetext file again with the FreeText reader and turns every barcode
                // on every page into a region holding its page index, value, a label with the type
                // name and its bounding box.
                DocImageViewEventArgs.DocumentRegionCollection regions = new DocImageViewEventArgs.DocumentRegionCollection();

                BRAROZO.X4D.CAT.FreeText.FreeText ft = new BRAROZO.X4D.CAT.FreeText.FreeText();
                ft.ReadFromFile(_freetextFile);
                foreach (var page in ft.Pages)
                {
                    foreach (var brs in page.BarcodeResults)
                    {
                        foreach (var bc in brs.Barcodes)
                        {
                            regions.Add(new DocImageViewEventArgs.DocumentRegion(page.Index, bc.Value, "Barcode '" + bc.TypeName + "'", bc.BoundingBox));
                        }
                    }
                }

                // Regions are passed to the viewer only when at least one barcode was found.
                if (regions.Count > 0)
                {
                    dtxViewer.LoadCustomRegions(new CustomRegions() { Regions = regions }, -1);
                }
            }
            catch (System.Exception x)
            {
                trace("sendBarcode2Viewer: " + x.ToString());
            }
        }

        /// <summary>
        /// adds barcode info to the info strings
        /// </summary>
        /// <param name="sbInfo"></param>
        /// <param name="sbBody"></param>
        private void collectBarcodeTexts(StringBuilder sbInfo, StringBuilder sbBody)
        {
            try
            {
                // Reads the file again but uses only the current page, and only when the file has
                // that page.
                BRAROZO.X4D.CAT.FreeText.FreeText ft = new BRAROZO.X4D.CAT.FreeText.FreeText();
                ft.ReadFromFile(_freetextFile);
                if (ft.Pages.Count > _currentPage)
                {
                    var page = ft.Pages[_currentPage];
                    foreach (var brs in page.BarcodeResults)
                    {
                        // The info gets the engine id and display names of each barcode result,
                        // the body one line per barcode with value, type and bounding box.
                        sbInfo.Append("\r\nBarcode " + brs.EngineId);
                        if (brs.DisplayNames != null && brs.DisplayNames.Length > 0)
                        {
                            foreach (var dn in brs.DisplayNames)
                            {
                                sbInfo.Append(" " + dn);
                            }
                        }

                        foreach (var bc in brs.Barcodes)
                        {
                            sbBody.AppendFormat("\r\nBarcode {0} Type '{1}' BBox {2}", bc.Value, bc.TypeName, bc.BoundingBox);
                        }

                        // Adds a line break after a result only when it held barcodes.
                        if (brs.Barcodes.Count > 0)
                        {
                            sbBody.AppendLine("");
                        }
                    }
                }
            }
            catch (System.Exception x)
            {
                trace("collectBarcodeTexts: " + x.ToString());
            }
        }

        /// <summary>
        /// rotate displayed image (of last page) clockwise
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnRotateImage_Click(object sender, EventArgs e)
        {
            // Rotates and then recalculates and repaints so the new orientation shows.
            dtxViewer.RotateImageManually();
            dtxViewer.RecalculatePictureBox();
            dtxViewer.Refresh();
        }

        /// <summary>
        /// change recognition result (tester=freetext= Kostenrechnung, ...), but stay on the document page
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void tscbReco_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Traced even when the change is blocked, so programmatic selections still appear in
            // the log.
            trace("tscbReco_SelectedIndexChanged: " + tscbReco.Text);

            // Selections made by loadFreeText and navigateToPage are ignored here.
            if (!_allowRecoChanges)
            {
                return;
            }

            if (_ftResult != null)
            {
                FreetextItem ft = (tscbReco.SelectedItem as FreetextItem);
                int reco_idx = ft.Index;
                if (reco_idx >= 0)
                {
                    _currentFreetext = ft;
                    // The viewer is reset only when it holds a different reco than the one now
                    // chosen.
                    if (dtxViewer.FreetextLoaded && dtxViewer.FreetextId != _currentFreetext.Id)
                    {
                        // don't reload in order to save time
                        dtxViewer.Reset();
                    }

                    // Reloads the TIFF only when the document was opened through a freetext file
                    // with a TIFF beside it, the case where loadDocument set _tiffFile.
                    if (!string.IsNullOrEmpty(_tiffFile))
                    {
                        dtxViewer.LoadDocument(_tiffFile);
                    }

                    // Stays on the current page and redraws it with the new reco.
                    showPage(_currentPage);
                }
                else
                {
                    MessageBox.Show("Reco " + tscbReco.Text + " is not available");
                }
            }
        }

        /// <summary>
        /// copy result string to the clipboard
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void tsMenuCopyText_Click(object sender, EventArgs e)
        {
            // Copies the word list built by the last showPage; nothing happens when it is empty.
            if (!string.IsNullOrEmpty(_freeTextBody))
            {
                trace("tsMenuCopyText_Click: send to clipboard\n" + _freeTextBody);
                Clipboard.SetText(_freeTextBody, TextDataFormat.UnicodeText);
            }
        }

        /// <summary>
        /// copy displayed image to clipboard
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void tsMenuCopyImage_Click(object sender, EventArgs e)
        {
            try
            {
                // The viewer decides which image to return; null copies nothing, and clipboard
                // errors are shown.
                Image img = dtxViewer.GetImageForClipboard();
                if (img != null)
                {
                    Clipboard.SetImage(img);
                }
            }
            catch (System.Exception x)
            {
                trace("tsMenuCopyImage_Click: exception" + x.ToString());
                MessageBox.Show(x.ToString(), "tsMenuCopyImage_Click", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        private void tsMenuCopyInfo_Click(object sender, EventArgs e)
        {
            // Copies the details built by the last showPage, including the freetext list and
            // custom attributes.
            if (!string.IsNullOrEmpty(_freeTextInfo))
            {
                trace("tsMenuCopyText_Click: send to clipboard\n" + _freeTextInfo);
                Clipboard.SetText(_freeTextInfo, TextDataFormat.UnicodeText);
            }
        }

        #endregion GUI events

        private void docImageContextMenu_Opening(object sender, System.ComponentModel.CancelEventArgs e)
        {
            try
            {
                // The word item is hidden by default and only shown when text is found under the
                // cursor; copy text is offered only with freetext loaded.
                tsCtxCopyWord.Visible = false;
                tsCtxCopyText.Visible = dtxViewer.FreetextLoaded;
                if (dtxViewer.FreetextLoaded)
                {
                    // Cursor.Position is in screen coordinates and is mapped to image coordinates;
                    // an empty point (0, 0) is treated as no hit.
                    Point p = dtxViewer.PointToImage(Cursor.Position);
                    if (!p.IsEmpty)
                    {
                        var drs = dtxViewer.GetSelectedDocumentRegions(p);
                        string s = string.Empty;
                        // Texts of all regions under the point are joined with spaces; e.g.
                        // "12.50" and "EUR" give the item "Copy word '12.50 EUR' to the
                        // clipboard".
                        foreach (var dr in drs)
                        {
                            if (!string.IsNullOrEmpty(dr.Text))
                            {
                                trace("docImageContextMenu_Opening: " + dr.Text);
                                s += dr.Text + " ";
                            }
                        }
                        s = s.Trim();
                        if (!string.IsNullOrEmpty(s))
                        {
                            tsCtxCopyWord.Text = "Copy word '" + s + "' to the clipboard";
                            // The text is kept in Tag for tsCtxCopyWord_Click.
                            tsCtxCopyWord.Tag = s;
                            tsCtxCopyWord.Visible = true;
                        }
                    }
                }
            }
            catch (System.Exception x)
            {
                trace("docImageContextMenu_Opening: exception" + x.ToString());
                // Any exception cancels the menu so it does not open half set up.
                e.Cancel = true;
            }
        }

        private void tsCtxCopyWord_Click(object sender, EventArgs e)
        {
            try
            {
                // Copies the text stored by the last menu opening; the item is visible only when
                // that opening found text.
                if (tsCtxCopyWord.Tag != null)
                {
                    Clipboard.SetText(tsCtxCopyWord.Tag.ToString(), TextDataFormat.UnicodeText);
                }
            }
            catch (System.Exception x)
            {
                trace("docImageContextMenu_Opening: exception" + x.ToString());
            }
        }
    }
}
