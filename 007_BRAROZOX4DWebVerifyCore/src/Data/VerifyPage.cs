/*
 * Serves one scanned page of a verification document: its images, its recognized free text and the
 * mouse-driven "peek" operations that copy recognized words into the document's current field.
 * Requests arrive as public methods that take a Response; most run their work through
 * Platform.Invoke and write either an image blob or XML attributes into that response. Recognized
 * text is parsed lazily from the page's "FFreeText" user property into _pages, and word finders
 * built on it serve word lookups, rectangle lookups and completion matching. Loaded images are
 * kept in _imageCache, keyed by source name, guarded by a lock on the dictionary and disposed on
 * clear or rotation.
 */
using Zendelor.DCore.Interop;
using Zendelor.DCID.Interop;
using Zendelor.DraneLioUserControl.DGraphics;
using Zendelor.DRecoResult.Interop;
using Zendelor.Verify.Interop;
using DRID = Zendelor.DRID.Interop;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using Rectangle = System.Drawing.Rectangle;
using BRAROZO.X4D.WebVerify.Core.Controller;
using BRAROZO.X4D.WebVerify.Core.Scripting;
using BRAROZO.X4D.WebVerify.Core.InterfaceImpl;

namespace BRAROZO.X4D.WebVerify.Core.Data
{
    public class VerifyPage
    {

        #region "Constants"
        /// <summary>
        /// Source names a client can request; they also serve as keys of _imageCache.
        /// </summary>
        private const string ScanImage = "ScanImage";
        private const string ProcImage = "ProcImage";
        private const string ColorImage = "ColorImage";
        private const string FreeText = "FreeText";
        #endregion

        /// <summary>
        /// Parsed free-text recognition result, filled by loadFreeText; null until the page's
        /// "FFreeText" property has been read, or when it is absent.
        /// </summary>
        private Pages _pages = null;
        /// <summary>
        /// General finder over _pages, from which the date and amount finders are derived; created
        /// once by loadRecoResult.
        /// </summary>
        private Finder _finder = null;
        private Finder _dateFinder = null;
        private Finder _amountFinder = null;
        /// <summary>
        /// Date format and separator that _dateFinder was last built with; they start at the same
        /// DDMMYYYY and '.' values loadRecoResult uses, so a field with those settings reuses the
        /// initial finder.
        /// </summary>
        private EVerifyDateFieldFormat _lastDateFormat = EVerifyDateFieldFormat.vDateDDMMYYYY;
        private int _lastDateSeparator = '.';
        /// <summary>
        /// Amount separators that _amountFinder was last built with; 0 on both means the initial
        /// finder created with "." and an empty second separator.
        /// </summary>
        private int _decimalSeparator1 = 0;
        private int _decimalSeparator2 = 0;
        private VerifyController _verifyController = null;
        /// <summary>
        /// Images per source name; every read and write takes a lock on this dictionary, and a null
        /// entry is kept too, so a source that failed to load is not fetched again until its entry
        /// is removed.
        /// </summary>
        private Dictionary<string, System.Drawing.Image> _imageCache = new Dictionary<string, System.Drawing.Image>();
        /// <summary>
        /// Display rotation in degrees, kept by calculateRotationAngle within 0, 90, 180 and 270
        /// and reported by GetImageData.
        /// </summary>
        private int _manuallyRotationAngle = 0;

        /// <summary>
        /// The SuperDoc is looked up by page id and may be null, in which case loadRecoResult
        /// throws on first use.
        /// </summary>
        public VerifyPage(string pageId, VerifyController verifyController)
        {
            this._verifyController = verifyController;
            this.SuperDoc = this._verifyController.JobController.SearchSuperDoc(pageId);
        }

        /// <summary>
        /// Leaves _pages untouched when the property is missing, so callers must check _pages for
        /// null afterwards.
        /// </summary>
        void loadFreeText()
        {
            object objFreeTextBuffer = SuperDoc.get_UserProperty("FFreeText");

            if (objFreeTextBuffer != null)
            {
                _pages = new PagesClass();
                byte[] buffer = objFreeTextBuffer as byte[];
                // Only the array reference is copied; a separate local is needed because
                // ReadPageBuffer takes the buffer by ref.
                byte[] copy = buffer;
                _pages.ReadPageBuffer(ref copy);
            }
        }

        /// <summary>
        /// Prepares the finders lazily, at most once each; every lookup method calls this first and
        /// then checks _finder, which stays null when the page has no free text.
        /// </summary>
        void loadRecoResult()
        {
            if (SuperDoc == null)
                throw new Exception("Verify page without super doc");

            if (_pages == null)
                loadFreeText();

            if (_pages != null)
            {
                if (_finder == null)
                    _finder = _pages.GetFinderObj(0, 0);

                if (_dateFinder == null)
                    _dateFinder = _finder.CreateDateFinder("DDMMYYYY", ".");

                if (_amountFinder == null)
                    _amountFinder = _finder.CreateDecimalFinder(".", string.Empty);
            }
        }

        /// <summary>
        /// Document object backing this page; its Parent id locates the owning VerifyDocument and
        /// its ClassData is cast to a Sheet for image and result access.
        /// </summary>
        public SuperDoc SuperDoc { get; private set; }

        /// <summary>
        /// Renders the recognized words as text on a white page-sized bitmap, one annotation per
        /// word at its recognized box; returns null when the page has no free text. The caller owns
        /// the bitmap.
        /// </summary>
        public System.Drawing.Bitmap DrawFreeText()
        {
            // Re-reads the property on each call, so the drawing reflects the stored buffer rather
            // than an earlier parse.
            loadFreeText();

            if (_pages == null)
                return null;

            int pageWidth = _pages.GetPageWidth(0);
            int pageHeight = _pages.GetPageHeight(0);

            int lineCount = _pages.GetLineCount(0, 0);

            AnnotationList al = new AnnotationList(FreeText);
            al.Lock = true;
            al.Visible = true;
            al.ShowBoundingbox = false;
            al.ShowText = true;

            for (int line = 0; line < lineCount; line++)
            {
                object[] wordIDs = _pages.GetLine(0, 0, line);

                foreach (int wordID in wordIDs)
                {
                    IBox box = _pages.GetWordBox(0, 0, wordID);
                    string txt = _pages.GetWordText(0, 0, wordID, 0);

                    Annotation a = new Annotation();
                    a.BoundingBox = new RectangleF(box.GetLeft(), box.GetTop(), box.GetWidth(), box.GetHeight());
                    a.Text = txt;
                    a.Visible = true;
                    a.DrawUnscaled = false;
                    al.Add(a);
                }
            }

            Bitmap bmp = new Bitmap(pageWidth, pageHeight);

            System.Drawing.Drawing2D.GraphicsPath grPathSeperatedRegion = new System.Drawing.Drawing2D.GraphicsPath();
            // Clip bounds are twice the page size in each direction, e.g. 2480 by 3508 for a 1240
            // by 1754 page.
            RectangleF visibleClipBounds = new RectangleF(0, 0, pageWidth * 2, pageHeight * 2);
            PointF drawingOrigin = new PointF(0, 0);

            using (Graphics gr = Graphics.FromImage(bmp))
            {
                Brush brushWhiteFreeText = new SolidBrush(System.Drawing.Color.White);
                gr.FillRectangle(brushWhiteFreeText, 0, 0, pageWidth, pageHeight);
                brushWhiteFreeText.Dispose();

                al.Draw(gr, 1f, grPathSeperatedRegion, visibleClipBounds, drawingOrigin, RectangleF.Empty);
            }

            return bmp;
        }

        /// <summary>
        /// Returns completion matches for the field's current text, choosing an amount, date or
        /// general finder by the field's region type; null when no free text exists.
        /// </summary>
        public Match MatchFreeTextEntries(VerifyField field)
        {
            loadRecoResult();
            Match retval = null;

            if (_finder == null)
                return retval;

            if (field.RegionType == ERegionType.vAmountField)
            {
                // The amount finder is rebuilt only when the field's separators differ from the
                // ones it was built with; a zero second separator is replaced by '.' before
                // building.
                if (field.AmountSeparator1 != _decimalSeparator1 || field.AmountSeparator2 != _decimalSeparator2)
                {
                    _decimalSeparator1 = field.AmountSeparator1;
                    _decimalSeparator2 = field.AmountSeparator2;

                    if (_decimalSeparator2 == 0)
                        _decimalSeparator2 = '.';

                    // The second separator is passed first: for separators ',' and '.' the finder
                    // is created with "." then ",".
                    _amountFinder = _finder.CreateDecimalFinder(System.Convert.ToChar(_decimalSeparator2).ToString(), System.Convert.ToChar(_decimalSeparator1).ToString());
                }
                retval = _amountFinder.GetCompletions(field.Text, 20);
            }
            else if (field.RegionType == ERegionType.vDateField)
            {
                if (_lastDateFormat != field.DateFormat || _lastDateSeparator != field.DateSeparator)
                {
                    _lastDateFormat = field.DateFormat;
                    _lastDateSeparator = field.DateSeparator;

                    // Automatic format and any value not covered by the switch fall back to
                    // DDMMYYYY.
                    string format = "DDMMYYYY";
                    try
                    {
                        switch (_lastDateFormat)
                        {
                            case EVerifyDateFieldFormat.vDateMMDDYYYY: format = "MMDDYYYY"; break;
                            case EVerifyDateFieldFormat.vDateMMDDYY: format = "MMDDYY"; break;
                            case EVerifyDateFieldFormat.vDateDDMMYYYY: format = "DDMMYYYY"; break;
                            case EVerifyDateFieldFormat.vDateDDMMYY: format = "DDMMYY"; break;
                            case EVerifyDateFieldFormat.vDateYYYYMMDD: format = "YYYYMMDD"; break;
                            case EVerifyDateFieldFormat.vDateAutomatic: format = "DDMMYYYY"; break;
                        }
                    }
                    catch (Exception ex)
                    {
                        Logger.Instance.LogException(ex);
                        format = "MMDDYYYY";
                    }

                    // A zero separator means none was configured, so '.' is used, matching the
                    // initial date finder.
                    int seperator = _lastDateSeparator;
                    if (_lastDateSeparator == 0)
                        seperator = '.';

                    _dateFinder = _finder.CreateDateFinder(format, System.Convert.ToChar(seperator).ToString());
                }

                retval = _dateFinder.GetCompletions(field.Text, 20);
            }
            else if (_finder != null)
            {
                retval = _finder.GetCompletions(field.Text, 20);
            }

            return retval;
        }

        /// <summary>
        /// Returns the recognized word the finder reports as nearest to the point, or null when the
        /// page has no free text.
        /// </summary>
        ITxtBox _PeekField(int x, int y)
        {
            loadRecoResult();

            if (_finder != null)
            {
                return _finder.GetNearestWord(x, y);
            }
            return null;
        }

        /// <summary>
        /// Returns the recognized words inside the rectangle given by its two corners, or null
        /// without free text; the objects are ITxtBox instances, which callers cast.
        /// </summary>
        Object[] _PeekRect(int x1, int y1, int x2, int y2)
        {
            loadRecoResult();
            if (_finder != null)
            {
                Box box = new BoxClass();
                box.Init(x1, y1, x2, y2);
                Logger.Instance.LogDebug("_PeekRect x1=" + x1 + ", y1=" + y1 + ", x2=" + x2 + ", y2=" + y2);
                return _finder.GetWordsInBox(box);
            }
            return null;
        }

        /// <summary>
        /// Handles a rectangle drawn on the page image: unless in snippet mode and only for an
        /// editable current field, it offers the words to the OnPeekText script, applies them to
        /// the field, runs OnSelectImageRectEx, and writes the document result to the response.
        /// </summary>
        public void PeekRect(int x1, int y1, int x2, int y2, bool shiftKey, bool altKey, bool ctrlKey, Response CurrentResponse)
        {
            _verifyController.Platform.Invoke(() =>
            {
                VerifyDocument parentDocument = _verifyController.JobController.GetVerifyDocumentById(this.SuperDoc.Parent.Id);
                if (!_verifyController.VerifyCoreInst.SnippetMode)
                {
                    parentDocument.ResetShadowState();
                    if (parentDocument.CurrentField != null && !parentDocument.CurrentField.ReadOnly)
                    {
                        // Modifier keys become a bit mask: shift adds 4, ctrl adds 8 and alt adds
                        // 16, so shift with alt gives 20.
                        int keysPressed = 0;
                        if (shiftKey)
                            keysPressed = keysPressed | 4;
                        if (ctrlKey)
                            keysPressed = keysPressed | 8;
                        if (altKey)
                            keysPressed = keysPressed | 16;

                        bool onPeekEventFound = false;
                        EPeekTextReturnValue retValue = EPeekTextReturnValue.vulDefaultPeekOperation;

                        if (_verifyController.VerifyScripting.IsEventExists(VerifyScripting.Events.OnPeekText))
                        {
                            onPeekEventFound = true;
                            // The Rectangle built from two corners gives them back through Left,
                            // Top, Right and Bottom, so the script sees the words between (x1, y1)
                            // and (x2, y2).
                            object returnValue = _verifyController.VerifyScripting.OnPeekText(parentDocument.CurrentField.COMControl, new RectImpl(x1, x2, y1, y2),
                                                GetPeekRectWords(new Rectangle(x1, y1, x2 - x1, y2 - y1)), keysPressed);

                            // The script's return value, when not null, chooses how the words are
                            // applied; otherwise the default peek operation is used.
                            if (returnValue != null)
                                retValue = (EPeekTextReturnValue)returnValue;
                        }

                        if (_verifyController.VerifyScripting.IsEventExists(VerifyScripting.Events.OnSelectImageRectEx))
                        {
                            // When OnSelectImageRectEx is scripted, words are applied only if
                            // OnPeekText also ran and did not report the rectangle as already
                            // handled.
                            if (onPeekEventFound && retValue != EPeekTextReturnValue.vulPeekRectAlreadyHandled)
                                PeekRectAndApplyValues(x1, y1, x2, y2, ctrlKey, shiftKey, retValue, parentDocument);

                            object result = _verifyController.VerifyScripting.OnSelectImageRectEx(x1, y1, x2, y2, keysPressed);
                            if (result != null)
                            {
                                // The script's result, if any, is added to the response as the
                                // Value attribute of a Result element.
                                System.Xml.XmlElement command = CurrentResponse.CreateXMLElement("Result");
                                command.SetAttribute("Value", result.ToString());
                            }
                        }
                        else if (retValue != EPeekTextReturnValue.vulPeekRectAlreadyHandled)
                        {
                            PeekRectAndApplyValues(x1, y1, x2, y2, ctrlKey, shiftKey, retValue, parentDocument);
                        }
                    }
                    // The document result is written even when no field was edited, as long as
                    // snippet mode is off.
                    parentDocument.GetResult(CurrentResponse, false);
                }
            });
        }

        /// <summary>
        /// Handles a click on the page image: the nearest recognized word is offered to OnPeekText
        /// and applied to the editable current field, OnMouseClickEx runs if scripted, and the
        /// document result plus the super-doc state are written.
        /// </summary>
        public void PeekField(string px, string py, bool shiftKey, bool altKey, bool ctrlKey, Response CurrentResponse)
        {
            _verifyController.Platform.Invoke(() =>
            {
                if (!_verifyController.VerifyCoreInst.SnippetMode)
                {
                    VerifyDocument parentDocument = _verifyController.JobController.GetVerifyDocumentById(this.SuperDoc.Parent.Id);
                    if (parentDocument.CurrentField != null && !parentDocument.CurrentField.ReadOnly)
                    {
                        parentDocument.ResetShadowState();
                        EPeekTextReturnValue retValue = EPeekTextReturnValue.vulDefaultPeekOperation;
                        // Coordinates arrive as strings; int.Parse throws on non-numeric input,
                        // and the exception leaves the Invoke callback.
                        int x = int.Parse(px);
                        int y = int.Parse(py);

                        bool onPeekEventFound = false;

                        int keysPressed = 0;
                        if (shiftKey)
                            keysPressed = keysPressed | 4;
                        if (ctrlKey)
                            keysPressed = keysPressed | 8;
                        if (altKey)
                            keysPressed = keysPressed | 16;

                        if (_verifyController.VerifyScripting.IsEventExists(VerifyScripting.Events.OnPeekText))
                        {
                            onPeekEventFound = true;
                            // A click is passed to the script as a zero-size rectangle at the
                            // clicked point.
                            object returnValue = _verifyController.VerifyScripting.OnPeekText(parentDocument.CurrentField.COMControl, new RectImpl(x, x, y, y),
                                                                                            GetPeekFieldWords(x, y), keysPressed);

                            if (returnValue != null)
                                retValue = (EPeekTextReturnValue)returnValue;
                        }

                        if (_verifyController.VerifyScripting.IsEventExists(VerifyScripting.Events.OnMouseClickEx))
                        {
                            // Same rule as for rectangles: with OnMouseClickEx scripted, the word
                            // is applied only after OnPeekText ran and did not mark it handled.
                            if (onPeekEventFound && retValue != EPeekTextReturnValue.vulPeekRectAlreadyHandled)
                                PeekFieldAndApplyValues(x, y, ctrlKey, retValue, parentDocument);
                            _verifyController.VerifyScripting.OnMouseClickEx(x, y, keysPressed);
                        }
                        else if (retValue != EPeekTextReturnValue.vulPeekRectAlreadyHandled)
                        {
                            PeekFieldAndApplyValues(x, y, ctrlKey, retValue, parentDocument);
                        }

                        // Unlike PeekRect, the result and state are written only when an editable
                        // current field exists.
                        parentDocument.GetResult(CurrentResponse, false);

                        _verifyController.JobController.GetCurrentSuperDocsState(CurrentResponse, parentDocument);
                    }
                }
            });
        }

        /// <summary>
        /// Applies the words in a rectangle to the current field. Nothing happens for the default
        /// operation without ctrl or shift; overwrite, merge, ctrl or shift all collect the words.
        /// </summary>
        void PeekRectAndApplyValues(int x1, int y1, int x2, int y2, bool isCtrlkey, bool isShiftkey, EPeekTextReturnValue retValue, VerifyDocument parentDocument)
        {
            if (retValue == EPeekTextReturnValue.vulPeekOverwriteField || retValue == EPeekTextReturnValue.vulPeekMergeWithField || isCtrlkey || isShiftkey)
            {
                object[] words = _PeekRect(x1, y1, x2, y2);

                if (words != null)
                {
                    // The && binds tighter than ||, so the field is cleared either for shift with
                    // the default operation or for an explicit overwrite; ctrl with the default
                    // operation keeps the current text and appends.
                    if (isShiftkey && retValue == EPeekTextReturnValue.vulDefaultPeekOperation || retValue == EPeekTextReturnValue.vulPeekOverwriteField)
                    {
                        DRID.IField field = ((DRID.IField)parentDocument.CurrentField.Region);
                        field.Value.Text = string.Empty;
                        field.Value.BoundingBox.SetCoordinates(0, 0, 0, 0);
                    }

                    // Words are merged one by one in the order the finder returned them, each
                    // extending the text and bounding box.
                    for (int i = 0; i < words.Length; i++)
                    {
                        MergeTxtBoxWithCurrentField((ITxtBox)words[i], parentDocument);
                    }
                }
            }
        }

        /// <summary>
        /// Applies the word nearest to a click: ctrl with the default operation, or an explicit
        /// merge, appends it; any other operation replaces the field text and box with the word's
        /// own.
        /// </summary>
        void PeekFieldAndApplyValues(int x, int y, bool isCtrlkey, EPeekTextReturnValue retValue, VerifyDocument parentDocument)
        {
            ITxtBox txtBox = this._PeekField(x, y);

            if (txtBox != null)
            {
                Rectangle rect = new Rectangle(txtBox.Box.GetLeft(), txtBox.Box.GetTop(), txtBox.Box.GetRight() - txtBox.Box.GetLeft(),
                   txtBox.Box.GetBottom() - txtBox.Box.GetTop());

                // Words with an empty box or empty text are ignored, leaving the field unchanged.
                if (!rect.IsEmpty && !string.IsNullOrEmpty(txtBox.String))
                {
                    if (isCtrlkey && retValue == EPeekTextReturnValue.vulDefaultPeekOperation || retValue == EPeekTextReturnValue.vulPeekMergeWithField)
                    {
                        MergeTxtBoxWithCurrentField(txtBox, parentDocument);
                    }
                    else
                    {
                        DRID.IField field = ((DRID.IField)parentDocument.CurrentField.Region);
                        // Ties the field value to this page's index, front side, so the value
                        // refers to the page it came from.
                        field.Value.SetSheetRef(this.SuperDoc.Index, DRID.ESheetSide.vFrontSide);
                        field.BoundingBox.SetCoordinates(txtBox.Box.GetLeft(), txtBox.Box.GetTop(), txtBox.Box.GetRight(), txtBox.Box.GetBottom());
                        parentDocument.CurrentField.Text = txtBox.String;
                    }
                }
            }
        }

        /// <summary>
        /// Appends one recognized word to the current field and grows the field's bounding box to
        /// cover it; words with zero width or height are skipped.
        /// </summary>
        private void MergeTxtBoxWithCurrentField(ITxtBox textBox, VerifyDocument parentDocument)
        {
            DRID.IField field = ((DRID.IField)parentDocument.CurrentField.Region);

            Box box = textBox.Box;
            if (box.GetHeight() > 0 && box.GetWidth() > 0)
            {
                string curTxt = parentDocument.CurrentField.Text;
                // Text is joined with one space: "Total" followed by "12.50" becomes "Total
                // 12.50".
                if (string.IsNullOrEmpty(curTxt))
                    parentDocument.CurrentField.Text = textBox.String;
                else
                    parentDocument.CurrentField.Text = parentDocument.CurrentField.Text + " " + textBox.String;

                // An empty box takes the word's box as is; otherwise the union is kept, e.g. field
                // (10,10,50,20) with word (60,8,90,22) becomes (10,8,90,22).
                if (field.BoundingBox.IsEmpty)
                {
                    field.BoundingBox.SetCoordinates(box.GetLeft(), box.GetTop(), box.GetRight(), box.GetBottom());
                }
                else
                {

                    field.BoundingBox.SetCoordinates(
                    System.Math.Min(box.GetLeft(), field.BoundingBox.Left),
                    System.Math.Min(box.GetTop(), field.BoundingBox.Top),
                    System.Math.Max(box.GetRight(), field.BoundingBox.Right),
                    System.Math.Max(box.GetBottom(), field.BoundingBox.Bottom));
                }

                field.Value.SetSheetRef(this.SuperDoc.Index, DRID.ESheetSide.vFrontSide);
            }
        }

        /// <summary>
        /// Disposes every cached image and empties the cache; each image is also locked before
        /// disposal, so a reader holding that image's lock in GetImageTile, GetImageData or
        /// GetImage finishes first.
        /// </summary>
        internal void ClearImageCache()
        {
            lock (_imageCache)
            {
                foreach (System.Drawing.Bitmap bmp in _imageCache.Values)
                {
                    if (bmp != null)
                    {
                        lock (bmp)
                        {
                            bmp.Dispose();
                        }
                    }
                }
                _imageCache.Clear();
            }
        }

        /// <summary>
        /// Snippet mode takes the image from the owning document's snippets; otherwise from this
        /// page's cache.
        /// </summary>
        private System.Drawing.Image getImage(string imageSource)
        {
            System.Drawing.Image img = null;
            if (_verifyController.VerifyCoreInst.SnippetMode)
            {
                img = _verifyController.JobController.GetVerifyDocumentById(this.SuperDoc.Parent.Id).GetSnippetImage(imageSource);
            }
            else
            {
                img = this.GetPageImage(imageSource);
            }
            return img;
        }

        /// <summary>
        /// Redraws an image at the given pixel size into a new bitmap that keeps the source's
        /// resolution; the caller owns the result, and the source is not disposed.
        /// </summary>
        public static Bitmap ResizeImage(Image image, int width, int height)
        {
            var destRect = new Rectangle(0, 0, width, height);
            var destImage = new Bitmap(width, height);

            destImage.SetResolution(image.HorizontalResolution, image.VerticalResolution);

            using (var graphics = System.Drawing.Graphics.FromImage(destImage))
            {
                graphics.CompositingMode = System.Drawing.Drawing2D.CompositingMode.SourceCopy;
                graphics.CompositingQuality = System.Drawing.Drawing2D.CompositingQuality.HighQuality;
                graphics.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic;
                graphics.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.HighQuality;
                graphics.PixelOffsetMode = System.Drawing.Drawing2D.PixelOffsetMode.HighQuality;

                using (var wrapMode = new System.Drawing.Imaging.ImageAttributes())
                {
                    // Mirrored tiling at the edges gives the high-quality bicubic filter valid
                    // pixels beyond the border, which avoids a faded edge on the resized image.
                    wrapMode.SetWrapMode(System.Drawing.Drawing2D.WrapMode.TileFlipXY);
                    graphics.DrawImage(image, destRect, 0, 0, image.Width, image.Height, GraphicsUnit.Pixel, wrapMode);
                }
            }

            return destImage;
        }

        /// <summary>
        /// Returns the cached image for a source, loading it through Platform.Invoke on first
        /// request: free text is rendered, other sources come from GetImageFromServer.
        /// </summary>
        public System.Drawing.Image GetPageImage(string imageSource)
        {
            System.Drawing.Image bmp = null;
            string cacheKey = imageSource;

            lock (_imageCache)
            {
                if (!_imageCache.TryGetValue(cacheKey, out bmp))
                {
                    _verifyController.Platform.Invoke(() =>
                        {
                            if (imageSource == FreeText)
                            {
                                bmp = DrawFreeText();
                            }
                            else
                            {
                                bmp = GetImageFromServer(imageSource);
                            }

                            // The color image is resized to the scan image's width and height,
                            // loading that scan image through this method first, so both share one
                            // coordinate space.
                            if (imageSource == ColorImage && bmp != null)
                            {
                                System.Drawing.Image scanImage = GetPageImage(ScanImage);
                                int refWidth = scanImage.Width;
                                int refHeight = scanImage.Height;
                                bmp = ResizeImage(bmp, refWidth, refHeight);
                            }

                            // The entry is stored even when bmp is null, so later requests return
                            // null without fetching again.
                            _imageCache[cacheKey] = bmp;
                        });
                }
            }
            return bmp;
        }

        /// <summary>
        /// Sends the part of an image between (x1, y1) and (x2, y2), scaled to the target size, as
        /// a PNG blob; an empty blob is sent for a missing image or an invalid request.
        /// </summary>
        public void GetImageTile(string imageSource, int x1, int y1, int x2, int y2, int targetWidth, int targetHeight, Response CurrentResponse)
        {
            _verifyController.Platform.Invoke(() =>
            {

                System.Drawing.Image img = getImage(imageSource);
                if (img == null)
                {
                    CurrentResponse.SetBLOB(new byte[0], "image/png");
                }
                else
                {
                    Bitmap bmp = null;
                    lock (img)
                    {
                        // Corners may be given in either order but must lie within 0 to the image
                        // size, and both target sizes must be positive; e.g. x2 = 1300 on a
                        // 1240-wide image fails and logs the exceeded width.
                        if (System.Math.Min(x1, x2) >= 0 && System.Math.Min(y1, y2) >= 0 && System.Math.Max(x1, x2) <= img.Width
                            && System.Math.Max(y1, y2) <= img.Height && targetWidth > 0 && targetHeight > 0)
                        {
                            bmp = BRAROZO.X4D.WebVerify.Core.Common.ImageProcessing.Cut(img, x1, y1, x2, y2, targetWidth, targetHeight);
                        }
                        else
                        {
                            // A negative target size is not caught by these zero checks and is
                            // logged as an invalid image part.
                            if(targetWidth == 0)
                                Logger.Instance.LogProblem("Requested width is 0");
                            else if (targetHeight == 0)
                                Logger.Instance.LogProblem("Requested height is 0");
                            else
                            {
                                Logger.Instance.LogProblem("Requested image part is invalid");
                                if (System.Math.Max(x1, x2) > img.Width)
                                    Logger.Instance.LogProblem("X1 OR X2 >" + img.Width);
                                if (System.Math.Max(y1, y2) > img.Height)
                                    Logger.Instance.LogProblem("Y1 OR Y2 >" + img.Height);
                            }
                        }
                    }

                    if (bmp != null)
                    {
                        System.IO.MemoryStream mStream = new System.IO.MemoryStream();
                        bmp.Save(mStream, System.Drawing.Imaging.ImageFormat.Png);
                        CurrentResponse.SetBLOB(mStream.ToArray(), "image/png");
                        bmp.Dispose();
                        mStream.Dispose();
                    }
                    else
                        CurrentResponse.SetBLOB(new byte[0], "image/png");
                }
            });
        }

        /// <summary>
        /// Reports the image size as Width and Height attributes of an ImageData element, "0" when
        /// the image is missing, along with the manual rotation angle.
        /// </summary>
        public void GetImageData(string imageSource, Response CurrentResponse)
        {
            this._verifyController.Platform.Invoke(() =>
            {
                string imgWidth = "";
                string imgHeight = "";

                System.Xml.XmlElement command = CurrentResponse.CreateXMLElement("ImageData");

                System.Drawing.Image img = getImage(imageSource);

                if (img == null)
                {
                    imgWidth = imgHeight = "0";
                }
                else
                {
                    lock (img)
                    {
                        imgWidth = img.Width.ToString();
                        imgHeight = img.Height.ToString();
                    }
                }

                command.SetAttribute("Width", imgWidth);
                command.SetAttribute("Height", imgHeight);
                // ScanImage and ColorImage map to their own tags; every other source, including
                // FreeText, counts as the processed image.
                var imageTag = EImageTag.vProcessedImage;
                if (imageSource == ScanImage) imageTag = EImageTag.vScanImage;
                else if (imageSource == ColorImage) imageTag = EImageTag.vColorImage;

                // The configured image selection follows the image last sized by the client, and
                // is written only when it changes.
                if (imageTag != _verifyController.ConfigurationController.SelectedImage)
                    _verifyController.ConfigurationController.SelectedImage = imageTag;
                command.SetAttribute("ManuallyRotationAngle", _manuallyRotationAngle.ToString());
            });
        }

        /// <summary>
        /// Sends the whole image as a PNG blob, or an empty blob when the image is missing; the
        /// image is locked while it is encoded.
        /// </summary>
        public void GetImage(string imageSource, Response CurrentResponse)
        {
            _verifyController.Platform.Invoke(() =>
                {
                    System.Drawing.Image img = getImage(imageSource);
                    if (img == null)
                    {
                        CurrentResponse.SetBLOB(new byte[0], "image/png");
                    }
                    else
                    {
                        lock (img)
                        {
                            System.IO.MemoryStream mStream = new System.IO.MemoryStream();
                            img.Save(mStream, System.Drawing.Imaging.ImageFormat.Png);

                            CurrentResponse.SetBLOB(mStream.ToArray(), "image/png");
                        }
                    }
                });
        }

        /// <summary>
        /// Steps the display angle by 90 degrees and wraps it, e.g. 270 clockwise gives 360 and
        /// becomes 0, while 0 counter-clockwise gives -90 and becomes 270.
        /// </summary>
        private void calculateRotationAngle(bool rotateClockwise)
        {
            if (rotateClockwise)
                _manuallyRotationAngle = _manuallyRotationAngle + 90;
            else
                _manuallyRotationAngle = _manuallyRotationAngle - 90;

            if (_manuallyRotationAngle == 360)
                _manuallyRotationAngle = 0;
            else if (_manuallyRotationAngle == -90)
                _manuallyRotationAngle = 270;
        }

        /// <summary>
        /// Rotates a page image by a quarter turn; free text is never rotated. Depending on
        /// configuration the stored processed image is rotated and committed, or only the cached
        /// image is rotated for display.
        /// </summary>
        public void RotateImageBy90Degrees(string imageSource, bool clockwise)
        {
            if (imageSource != FreeText)
            {
                calculateRotationAngle(clockwise);

                if (_verifyController.ConfigurationController.IsSaveRotatedImagesOn)
                {
                    this._verifyController.Platform.Invoke(() =>
                    {
                        // Rotation is persisted on the front page's processed image only.
                        Zendelor.DCore.Interop.Page p = ((Sheet)this.SuperDoc.ClassData).FrontPage;

                        object idataImage = p.get_Image(EImageTag.vProcessedImage);
                        if (idataImage != null)
                        {
                            p.set_Image(EImageTag.vProcessedImage, BRAROZO.X4D.WebVerify.Core.Common.ImageProcessing.Instance.RotateTiffImage(idataImage as byte[], clockwise
                                                                                                         ? BRAROZO.X4D.WebVerify.Core.Common.ImageProcessing.RotationAngle.LeftViaCW
                                                                                                         : BRAROZO.X4D.WebVerify.Core.Common.ImageProcessing.RotationAngle.RightViaCW));

                            DRID.RID rid = p.Result;
                            if (rid != null)
                            {

                                // The recognition result's orientation is shifted by the same 90
                                // degrees, so it matches the rotated stored image.
                                if (clockwise)
                                    rid.ImageOrientation = rid.ImageOrientation + 90;
                                else
                                    rid.ImageOrientation = rid.ImageOrientation - 90;

                                p.Result = rid;

                                System.Drawing.Image img;
                                // All three cached page images are disposed and removed, so the
                                // next request reloads them from the updated page.
                                lock (_imageCache)
                                {
                                    if (_imageCache.TryGetValue(ProcImage, out img) && img != null)
                                        img.Dispose();
                                    _imageCache.Remove(ProcImage);

                                    if (_imageCache.TryGetValue(ScanImage, out img) && img != null)
                                        img.Dispose();
                                    _imageCache.Remove(ScanImage);

                                    if (_imageCache.TryGetValue(ColorImage, out img) && img != null)
                                        img.Dispose();
                                    _imageCache.Remove(ColorImage);
                                }
                            }
                        }
                        // Commits even when no processed image was present.
                        this.SuperDoc.Commit();
                    });
                }
                else
                {
                    // Without persistence, only the cached image object is rotated in place and
                    // stored back under the same key.
                    Image img = this.getImage(imageSource);
                    if (img != null)
                    {
                        lock (_imageCache)
                        {
                            img.RotateFlip(clockwise ? RotateFlipType.Rotate90FlipNone : RotateFlipType.Rotate270FlipNone);
                            _imageCache[imageSource] = img;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Loads one page image from the sheet's front page and decodes it; optionally straightens
        /// scan and color images by the recognized skew. Returns null when no image is stored or
        /// the source name is not an image tag.
        /// </summary>
        internal System.Drawing.Image GetImageFromServer(string imageSource)
        {
            System.Drawing.Image img = null;
            
            Sheet s =(Sheet)SuperDoc.ClassData;

            object objImage = null;
            bool done = false;
            // Failed reads are retried: with cnt starting at 5 and the loop running while cnt is 0
            // or more, up to six attempts are made, each failure followed by a 200 ms pause.
            int cnt = 5;
            while (objImage == null && !done && cnt >= 0)
            {
                try
                {
                    if (imageSource == ScanImage)
                    {
                        objImage = s.FrontPage.get_Image(EImageTag.vScanImage);
                    }
                    else if (imageSource == ProcImage)
                    {
                        objImage = s.FrontPage.get_Image(EImageTag.vProcessedImage);
                    }
                    else if (imageSource == ColorImage)
                    {
                        objImage = s.FrontPage.get_Image(EImageTag.vColorImage);
                    }
                    // A successful call ends the loop even if it returned null, so a missing image
                    // is not retried.
                    done = true;
                }
                catch (Exception)
                {
                    cnt--;
                    System.Threading.Thread.Sleep(200);
                }
            }

            if (objImage != null)
            {
                byte[] buffer = objImage as byte[];
                // The stream is not disposed here, since Image.FromStream needs it to stay open
                // for the life of the image.
                img = System.Drawing.Image.FromStream(new System.IO.MemoryStream(buffer));

                if (_verifyController.ConfigurationController.IsAutoRotateImagesOn)
                {
                    Zendelor.DRID.Interop.RID rid = s.FrontPage.Result;

                    if (rid != null)
                    {
                        int imgOrientation = rid.ImageOrientation;
                        float rotationAngleRad = (float)rid.Rotation;

                        // Skew is applied only when the recognized rotation is neither 0 nor a
                        // full turn, and never to the processed image.
                        if (rotationAngleRad != 0 && rotationAngleRad != (2 * Math.PI) && imageSource != ProcImage)
                        {

                            Rectangle referenceRect = new Rectangle(0, 0, img.Width, img.Height);

                            // For orientations 0 and 180 the unrotated bounds serve as reference;
                            // for other orientations the bounds are passed through
                            // CalculateRotatedRect with that orientation.
                            Rectangle referenceRectRotated = imgOrientation == 0 ||
                              imgOrientation == 180 ?
                              referenceRect : BRAROZO.X4D.WebVerify.Core.Common.ImageProcessing.CalculateRotatedRect(referenceRect, imgOrientation);

                            Rectangle rotatedRect = BRAROZO.X4D.WebVerify.Core.Common.ImageProcessing.CalculateRotatedRect(referenceRect, rotationAngleRad);

                            Bitmap rotatedBitmap = BRAROZO.X4D.WebVerify.Core.Common.ImageProcessing.RotateImage(img, rotationAngleRad);
                            img.Dispose();
                            // The rotated bitmap is cropped at half the size difference in each
                            // direction, e.g. rotated bounds of 1100 by 1500 against a reference
                            // of 1000 by 1400 give offsets 50 and 50.
                            img = BRAROZO.X4D.WebVerify.Core.Common.ImageProcessing.Crop(rotatedBitmap, (rotatedRect.Width - referenceRectRotated.Width) / 2, (rotatedRect.Height - referenceRectRotated.Height) / 2);
                            rotatedBitmap.Dispose();
                        }
                    }
                }
            }
            return img;
        }

        /// <summary>
        /// Wraps the words inside a rectangle as WordImpl items for the scripting events; an empty
        /// collection, never null, is returned when there are none.
        /// </summary>
        private TextItemsImpl GetPeekRectWords(System.Drawing.Rectangle rect)
        {
            TextItemsImpl textItems = new TextItemsImpl();
            Object[] objImgAndAreaPositions = this._PeekRect(rect.Left, rect.Top, rect.Right, rect.Bottom);

            if (objImgAndAreaPositions != null)
            {
                for (int i = 0; i < objImgAndAreaPositions.Length; i++)
                {
                    ITxtBox textBox = (Zendelor.DRecoResult.Interop.ITxtBox)objImgAndAreaPositions[i];
                    WordImpl wi = new WordImpl();
                    wi.BoundingBox = new RIDRectImpl(textBox.Box.GetLeft(), textBox.Box.GetTop(), textBox.Box.GetRight(), textBox.Box.GetBottom());
                    wi.Text = textBox.String;
                    textItems.AddWord(wi);
                }
            }

            return textItems;
        }

        /// <summary>
        /// Wraps the word nearest to a point as a single WordImpl for the scripting events, or
        /// returns an empty collection when no word is found.
        /// </summary>
        private TextItemsImpl GetPeekFieldWords(int x, int y)
        {
            TextItemsImpl textItems = new TextItemsImpl();
            ITxtBox txtBox = this._PeekField(x, y);
            if (txtBox != null)
            {
                WordImpl wi = new WordImpl();

                wi.BoundingBox = new RIDRectImpl(txtBox.Box.GetLeft(), txtBox.Box.GetTop(), txtBox.Box.GetRight(), txtBox.Box.GetBottom());
                wi.Text = txtBox.String;
                textItems.AddWord(wi);
            }

            return textItems;
        }
    }
}
