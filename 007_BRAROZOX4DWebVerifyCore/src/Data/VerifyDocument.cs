/*
 * Holds the verification state of one document: it finds its SuperDoc by id, builds groups, fields
 * and table rows from the configured verify template and the result regions, and handles requests
 * that edit fields, add or remove table rows, move focus, revalidate, exit and save. Most public
 * methods do their work inside the delegate passed to VerifyController.Platform.Invoke and report
 * back by appending XML elements to a Response. ActivateDocument must run before any member that
 * reads VerifyGroups, Fields or the field lookup, because those are filled only there, and every
 * table edit calls it again so the rebuilt objects match the changed rows. Shadow state at index 0
 * is reset before an edit and read afterwards, so GetResult can send only what changed. In snippet
 * mode, field crops are packed into one cached image per image source, and the crop positions
 * replace the page coordinates in later output.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.Linq;
using System.Xml;
using Zendelor.DRID.Interop;
using Zendelor.LibDGraph2.Interop;
using Zendelor.Verify.Interop;
using BRAROZO.X4D.WebVerify.Core.Common;
using BRAROZO.X4D.WebVerify.Core.Controller;
using BRAROZO.X4D.WebVerify.Core.InterfaceImpl;
using BRAROZO.X4D.WebVerify.Core.Scripting;

namespace BRAROZO.X4D.WebVerify.Core.Data
{
    /// <summary>
    /// Contains the Data of a Document being verified.
    /// </summary>
    public class VerifyDocument
    {
        /// <summary>
        /// Backing value for CurrentGroupIndex; it may hold an index outside VerifyGroups, and then
        /// CurrentGroup is null.
        /// </summary>
        private int _currentGroupIndex;
        /// <summary>
        /// Lookup filled by ActivateDocument: top-level fields are keyed by region name, table
        /// cells by column name, '#' and row index, e.g. a cell of column Amount in row 2 is stored
        /// under Amount#2. The whole dictionary is replaced on each rebuild, so VerifyField objects
        /// taken from it before a table edit are no longer the ones it holds afterwards.
        /// </summary>
        private Dictionary<string, VerifyField> _fieldsDictionary = new Dictionary<string, VerifyField>();
        /// <summary>
        /// Cache of composed snippet images per image source, filled by GetSnippetImage.
        /// ClearSnippetImage disposes and empties it, so an Image handed out by GetSnippetImage is
        /// usable only until that call.
        /// </summary>
        private Dictionary<string, Image> _imageSourceToSnippetImage = new Dictionary<string, Image>();

        /// <summary>
        /// Initializes a new instance of the <see cref="VerifyDocument"/> class.
        /// </summary>
        /// <param name="docId">The document id of the SuperDoc.</param>
        /// <param name="ctrl">The VerifyController instance.</param>
        internal VerifyDocument(string docId, VerifyController ctrl)
        {
            // Only the controller and SuperDoc are set here; VerifyGroups, Fields and the field
            // lookup stay unset until ActivateDocument runs, so members that read them need that
            // call first.
            this.VerifyController = ctrl;
            this.SuperDoc = this.VerifyController.JobController.SearchSuperDoc(docId);
        }

        /// <summary>
        /// Handles the change of a field text and writes the updated fields to the response.
        /// </summary>
        /// <param name="fieldName">The field name.</param>
        /// <param name="fieldText">The new field text.</param>
        /// <param name="reqId">The request id.</param>
        /// <param name="columnName">The table column name.</param>
        /// <param name="rowId">The table row index.</param>
        /// <param name="listId">The list id.</param>
        /// <param name="CurrentResponse">The current response.</param>
        public void FieldChange(string fieldName, string fieldText, string reqId, string columnName, int rowId, int listId, Response CurrentResponse)
        {
            // When fieldName is empty no field is changed and the response carries every field
            // without the update flag; otherwise only the changes caused by this edit are sent.
            this.VerifyController.Platform.Invoke(() =>
            {
                if (!string.IsNullOrEmpty(fieldName))
                {
                    // Shadow state is cleared before the new text is set, so the changed flags
                    // that GetResult reads afterwards reflect only this edit and whatever it
                    // triggers, not earlier ones.
                    this.ResetShadowState();
                    // For a table cell, columnName and rowId select the cell entry and fieldName
                    // plays no part in the lookup.
                    VerifyField verifyField = this.GetFieldByName(fieldName, columnName, rowId);
                    verifyField.SetFieldText(fieldText, false, listId);
                }

                // checkShadowState is true exactly when a field was edited; it adds the update
                // attribute and limits output to changed fields, tables, the current field and
                // fields whose read-only flag changed.
                XmlElement xmlResult = this.GetResult(CurrentResponse, !string.IsNullOrEmpty(fieldName));
                // The request id is echoed on the Fields element so the answer can be matched to
                // its request.
                xmlResult.SetAttribute("ResponseId", reqId);
                // The SuperDoc states are appended to the same response after the field list.
                this.VerifyController.JobController.GetCurrentSuperDocsState(CurrentResponse, this);
            });
        }

        /// <summary>
        /// Owning controller; all platform, scripting, job and edit view access in this class goes
        /// through it.
        /// </summary>
        internal VerifyController VerifyController { get; private set; }

        /// <summary>
        /// Gets the Boolean that indicates whether the user modified the state, values or readonly states of any region on the document.
        /// </summary>
        /// 
        public bool IsModified { get; set; }

        /// <summary>
        /// Gets the VerifyPage that is currently displayed on the page verifier control.
        /// </summary>
        /// 
        public VerifyPage CurrentPage { get; private set; }


        /// <summary>
        /// Gets the List of VerifyFields for this current document.
        /// </summary>
        /// 
        internal List<VerifyField> Fields { get; private set; }

        /// <summary>
        /// Gets the VerifyField that is currently being verified.
        /// </summary>
        /// 
        public VerifyField CurrentField { get; private set; }

        /// <summary>
        /// Gets or sets the Current VerifyGroup being verified.
        /// </summary>
        /// 
        public VerifyGroup CurrentGroup { get; internal set; }

        /// <summary>
        /// Gets the List of VerifyGroups that contains a List of VerifyFields.
        /// </summary>
        /// 
        public List<VerifyGroup> VerifyGroups { get; private set; }

        /// <summary>
        /// Gets or sets the DCore SuperDoc that contains the Result RID object.
        /// </summary>
        /// <value>
        /// The super doc.
        /// </value>
        public Zendelor.DCore.Interop.SuperDoc SuperDoc { get; set; }

        /// <summary>
        /// Gets or sets the index of the current group.
        /// </summary>
        /// <value>
        /// The index of the current group.
        /// </value>
        public int CurrentGroupIndex
        {
            // The getter is internal, so code outside the assembly can only set the index.
            internal get
            {
                return this._currentGroupIndex;
            }

            set
            {
                // Assigning refreshes CurrentGroup: an index in range selects that group, while
                // any other value, such as -1 or one past the last group, leaves CurrentGroup null
                // but keeps the raw index. VerifyGroups must already be built, since its Count is
                // read here.
                this._currentGroupIndex = value;
                if (this._currentGroupIndex >= 0 && this.VerifyGroups.Count > this._currentGroupIndex)
                {
                    this.CurrentGroup = this.VerifyGroups[this._currentGroupIndex];
                }
                else
                {
                    this.CurrentGroup = null;
                }
            }
        }

        /// <summary>
        /// Deletes a table line in a VerifyTable.
        /// </summary>
        /// <param name="tableName">The name of the table to remove a line.</param>
        /// <param name="rowIndex">The element index in the parent region rows collection of the Row.</param>
        /// <param name="response">The response.</param>
        /// 
        public void DeleteTableLine(string tableName, int rowIndex, Response response)
        {
            // Removes one row from the table region, revalidates it, rebuilds the document
            // structures and moves the focus to a neighbouring row.
            this.VerifyController.Platform.Invoke(() =>
            {
                VerifyField verifyField = this.GetFieldByName(tableName);
                // rowCount is taken before the removal; it is used both to check the index and
                // later to detect that the last row was deleted.
                int rowCount = verifyField.Rows.Count;
                ITable table = (ITable)verifyField.Region;
                // Only 0 through rowCount-1 are accepted; any other index throws before anything
                // is changed.
                if (rowIndex > -1 && rowIndex < rowCount)
                {
                    table.Rows.Remove(rowIndex);
                    // Revalidating right after the removal brings the table's state in line with
                    // its new set of rows.
                    this.VerifyController.Platform.DCoreController.Validator.RevalidateRegion(table);
                }
                else
                {
                    throw new Exception("Invalid row index " + rowIndex + ", row count=" + rowCount);
                }

                // IsModified is what SaveResultChanging and PrepareExitDocument check to treat the
                // document as changed.
                this.IsModified = true;

                // The rebuild is needed because the VerifyRow and cell objects, and their Name#row
                // keys, were created from the old rows; without it the lookups below would still
                // see the removed row.
                this.ActivateDocument(false);
   
                // When the last row was deleted the focus moves one row up, e.g. with 3 rows,
                // deleting index 2 gives 1; deleting the only row gives -1.
                if (rowCount == rowIndex + 1)
                {
                    rowIndex--;
                }

                // With no row left the focus goes to Fields[0], the first field added during the
                // rebuild, which is a top-level field of the first group; this needs at least one
                // field in the document.
                if (rowIndex >= 0)
                {
                    // Focus lands on the first column of the row that now holds the deleted row's
                    // index, which is the row that followed it, or the new last row.
                    this.SetCurrentField(tableName, verifyField.Columns[0].Name, rowIndex);
                }
                else
                {
                    this.SetCurrentField(this.Fields[0].Name);
                }

                
                // The script receives the adjusted index, which is -1 when the table became empty.
                this.VerifyController.VerifyScripting.OnDeleteTableRow(rowIndex);
                
                // The full field list is written without shadow filtering, since row positions and
                // keys have shifted.
                this.GetResult(response, false);
            });
        }

        /// <summary>
        /// Inserts a new table line in a VerifyTable.
        /// </summary>
        /// <param name="tableName">The name of the table to add a new line.</param>
        /// <param name="rowIndex">The element index in the parent region rows collection of the Row.</param>
        /// <param name="response">The response.</param>
        /// 
        public void InsertTableLine(string tableName, int rowIndex, Response response)
        {
            this.VerifyController.Platform.Invoke(() =>
            {
                VerifyField verifyField = this.GetFieldByName(tableName);
                int rowCount = verifyField.Rows.Count;
                ITable table = (ITable)verifyField.Region;

                // Inserting at the end, or into an empty table, is expressed as -1, and the code
                // below treats -1 as meaning the new row is the last one. E.g. with 2 rows,
                // rowIndex 2 becomes -1.
                if (rowIndex == rowCount || rowCount == 0)
                {
                    rowIndex = -1;
                }

                table.Rows.Create(rowIndex);

                // IsModified is set so that saving and exiting treat the document as changed.
                this.IsModified = true;

                // Revalidate table
                this.VerifyController.Platform.DCoreController.Validator.RevalidateRegion(table);

                // The rebuild gives the new row its VerifyRow, cell objects and Name#row keys;
                // rows after an inserted one get new keys as well.
                this.ActivateDocument(false);

                // The table is looked up again because the rebuild replaced the field dictionary,
                // and the earlier verifyField object is no longer the one stored in it.
                VerifyField verifyTable = this.GetFieldByName(tableName);
                if (rowIndex == -1)
                {
                    // Continuing the example, the rebuilt table has 3 rows, so the focus goes to
                    // row 2.
                    rowIndex = verifyTable.Rows.Count - 1;
                }

                // Requires the table to have at least one column; the key used is the first column
                // name, '#' and rowIndex.
                this.SetCurrentField(tableName, verifyTable.Columns[0].Name, rowIndex);

                // The script is told the index of the row that now has the focus.
                this.VerifyController.VerifyScripting.OnAddTableRow(rowIndex);

                this.GetResult(response, false);
            });
        }

        /// <summary>
        /// Clears the snippet image.
        /// </summary>
        /// 
        public void ClearSnippetImage()
        {
            // Each cached image is disposed before the cache is emptied, so images returned by
            // earlier GetSnippetImage calls must not be used afterwards.
            foreach (var image in this._imageSourceToSnippetImage.Values)
            {
                image.Dispose();
            }

            this._imageSourceToSnippetImage.Clear();
        }

        /// <summary>
        /// Prepares to exit document when the user clicks the exit button on the page.
        /// </summary>
        /// <param name="res">The response.</param>
        /// 
        public void PrepareExitDocument(Response res)
        {
            // Writes an Action element whose ExitMode is Silent when the document can be left
            // directly and Normal when it is treated as incomplete; each branch below sets one of
            // the two.
            this.VerifyController.Platform.Invoke(() =>
            {
                XmlElement xmlExitMode = res.CreateXMLElement("Action", null);

                // The return below only leaves the delegate; the Action element already created
                // stays in the response.
                if (this.SuperDoc.State == Zendelor.DCore.Interop.EDocState.edsSuspended)
                {
                    // A suspended document is handled as verified
                    xmlExitMode.SetAttribute("ExitMode", "Silent");
                    return;
                }

                // The check relies on enum order: a document state below edsVerified, or a
                // modified document whose result state is below evsTested, counts as incomplete
                // and is handed to the leave-incomplete script.
                if ((this.SuperDoc.State < Zendelor.DCore.Interop.EDocState.edsVerified && this.SuperDoc.State != Zendelor.DCore.Interop.EDocState.edsSuspended) || (this.IsModified && this.SuperDoc.State != Zendelor.DCore.Interop.EDocState.edsSuspended && this.Result.State < EState.evsTested))
                {
                    object retVal = this.VerifyController.VerifyScripting.OnLeaveIncompleteDoc();

                    // Normal is the default for an incomplete document and stays when the script
                    // returns null or any value other than the two handled below.
                    xmlExitMode.SetAttribute("ExitMode", "Normal");
                    if (retVal != null)
                    {
                        // The script's return value is unboxed to EReturnValue; a boxed value of
                        // another type would throw InvalidCastException here.
                        EReturnValue res2 = (EReturnValue)retVal;
                        // evrvLeaveDocument lets the user leave the document without a prompt.
                        if (res2 == EReturnValue.evrvLeaveDocument)
                        {
                            xmlExitMode.SetAttribute("ExitMode", "Silent");
                            return;
                        }
                        else if (res2 == EReturnValue.evrvResultFinal)
                        {
                            // For evrvResultFinal the result state is carried into the SuperDoc
                            // state before leaving, unlike evrvLeaveDocument, which leaves both
                            // untouched.
                            this.VerifyController.Platform.DCoreController.DocHandler.TranslateResultState(this.Result, this.SuperDoc);
                            
                            // The user already assigned a satisfy state to this RID.
                            xmlExitMode.SetAttribute("ExitMode", "Silent");
                        }
                    }
                }
                else
                {
                    // A complete document whose result is evsDisputed still has its result state
                    // translated to the SuperDoc before the silent exit; other states are left as
                    // they are.
                    if (this.Result.State == EState.evsDisputed)
                    {
                        this.VerifyController.Platform.DCoreController.DocHandler.TranslateResultState(this.Result, this.SuperDoc);
                    }

                    xmlExitMode.SetAttribute("ExitMode", "Silent");
                }
            });
        }

        /// <summary>
        /// Gets the snippet image.
        /// </summary>
        /// <param name="imageSource">The image source URI of the page being displayed.</param>
        /// <returns>An Image representing the snippet image.</returns>
        /// 
        public Image GetSnippetImage(string imageSource)
        {
            // Composes one image from the crops of every field and table cell that has a
            // SnippetField, laid out in rows with 15 pixel gaps, and records where each crop went.
            // result stays null when no crop could be obtained, and that case is not cached.
            Image result = null;
            this.VerifyController.Platform.Invoke(() =>
            {
                // Image alread loaded and tranlated
                if (this._imageSourceToSnippetImage.ContainsKey(imageSource))
                {
                    result = this._imageSourceToSnippetImage[imageSource];
                }
                else
                {
                    // First pass measures only: w is the x offset within the current row, h the
                    // top of the current row and rh the tallest crop in it, and the running maxima
                    // become the bitmap size. Each crop is sized by its region's bounding box,
                    // with a 15 pixel gap to its right and above every row, so the first row
                    // starts at y=15.
                    int w = 0, h = 0, rh = 0, calculatedWisthd = 0, calculatedHeight = 0;
                    // The composed bitmap uses 24 bits per pixel; the resolution starts at 300 dpi
                    // and is overwritten with that of the last crop obtained.
                    PixelFormat pixelFormat = PixelFormat.Format24bppRgb;
                    float xResolution = 300f, yResolution = 300f;
                    // Crops are kept per field so the second pass draws the same images without
                    // requesting them again.
                    Dictionary<VerifyField, Image> fieldToSnippet = new Dictionary<VerifyField, Image>();

                    foreach (var group in this.VerifyGroups)
                    {
                        foreach (var field in group)
                        {
                            // For tables, each cell that exists in its row and has a SnippetField
                            // is measured; a new snippet row starts whenever the cell's RowIndex
                            // differs from the previous cell's, so each table row becomes its own
                            // line.
                            if (field.IsTable)
                            {
                                int rowIndex = -1;
                                foreach (var row in field.Rows)
                                {
                                    foreach (var column in field.Columns)
                                    {
                                        VerifyField cellField;
                                        if (row.TryGetValue(column.Name, out cellField) && cellField.SnippetField != null)
                                        {
                                            // Obtém a imagem do campo
                                            Image imageForField = cellField.GetImageForField(imageSource);
                                            // A null crop is stored too, but it takes no space
                                            // here and is skipped in the second pass.
                                            fieldToSnippet[cellField] = imageForField;

                                            if (imageForField != null)
                                            {
                                                xResolution = imageForField.HorizontalResolution;
                                                yResolution = imageForField.VerticalResolution;

                                                if (rowIndex != cellField.RowIndex)
                                                {
                                                    rowIndex = cellField.RowIndex;
                                                    w = 0;
                                                    // Starting a new row moves down by the previous
                                                    // row's tallest crop plus 15 and restarts w at 0.
                                                    h += rh + 15;
                                                    rh = 0;
                                                }

                                                w += cellField.Region.BoundingBox.Width() + 15;
                                                if (rh < cellField.Region.BoundingBox.Height())
                                                {
                                                    rh = cellField.Region.BoundingBox.Height();
                                                }

                                                // Width is the largest w reached, which includes the
                                                // trailing 15 pixel gap; height is the lowest crop
                                                // bottom seen.
                                                if (calculatedWisthd < w)
                                                {
                                                    calculatedWisthd = w;
                                                }

                                                if (calculatedHeight < h + cellField.Region.BoundingBox.Height())
                                                {
                                                    calculatedHeight = h + cellField.Region.BoundingBox.Height();
                                                }
                                            }
                                        }
                                    }
                                }
                            }
                            else
                            {
                                // A plain field starts a new snippet row when its GUIColumnIndex
                                // is 0, that is, when it is the first field on its template grid
                                // row, so fields keep the row layout of the template.
                                if (field.SnippetField != null)
                                {
                                    Image imageForField = field.GetImageForField(imageSource);
                                    fieldToSnippet[field] = imageForField;

                                    if (imageForField != null)
                                    {
                                        xResolution = imageForField.HorizontalResolution;
                                        yResolution = imageForField.VerticalResolution;

                                        // E.g. a grid row holding a 100x20 field at column 0 and a
                                        // 50x30 field at column 1: the first gives h=15, w=115,
                                        // rh=20, and the second gives w=180, rh=30, so the size
                                        // becomes 180x45, and the second pass later draws the
                                        // crops at (0,15) and (115,15).
                                        if (field.GUIColumnIndex == 0)
                                        {
                                            w = 0;
                                            h += rh + 15;
                                            rh = 0;
                                        }

                                        w += field.Region.BoundingBox.Width() + 15;
                                        if (rh < field.Region.BoundingBox.Height())
                                        {
                                            rh = field.Region.BoundingBox.Height();
                                        }

                                        if (calculatedWisthd < w)
                                        {
                                            calculatedWisthd = w;
                                        }

                                        if (calculatedHeight < h + field.Region.BoundingBox.Height())
                                        {
                                            calculatedHeight = h + field.Region.BoundingBox.Height();
                                        }
                                    }
                                }
                            }
                        }
                    }

                    // Nothing is drawn or cached unless at least one crop was measured; result
                    // then stays null.
                    if (calculatedWisthd > 0 && calculatedHeight > 0)
                    {
                        // The second pass repeats the same walk and offset arithmetic from zero,
                        // so each crop is drawn exactly where the first pass reserved space for
                        // it.
                        w = 0;
                        h = 0;
                        rh = 0;
                        Bitmap finalImage = ImageProcessing.EmptyBitmap(new Size(calculatedWisthd, calculatedHeight), pixelFormat);
                        finalImage.SetResolution(xResolution, yResolution);

                        foreach (var group in this.VerifyGroups)
                        {
                            foreach (var field in group)
                            {
                                if (field.IsTable)
                                {
                                    // Handle Tables
                                    int rowIndex = -1;
                                    foreach (var row in field.Rows)
                                    {
                                        foreach (var column in field.Columns)
                                        {
                                            VerifyField cellField;
                                            if (row.TryGetValue(column.Name, out cellField) && cellField.SnippetField != null)
                                            {
                                                Image bmp = null;
                                                fieldToSnippet.TryGetValue(cellField, out bmp);
                                                // Fields whose crop was null in the first pass are
                                                // skipped here as well, keeping both passes aligned.
                                                if (cellField.SnippetField != null && bmp != null)
                                                {
                                                    Image img = bmp;
                                                    if (rowIndex != cellField.RowIndex)
                                                    {
                                                        rowIndex = cellField.RowIndex;
                                                        w = 0;
                                                        h += rh + 15;
                                                        rh = 0;
                                                    }

                                                    if (pixelFormat == PixelFormat.Format1bppIndexed)
                                                    {
                                                        ImageProcessing.InsertBitmap(finalImage, new Point(w, h), (Bitmap)img);
                                                    }
                                                    else
                                                    {
                                                        // Each crop gets its own Graphics object, which is
                                                        // disposed once the crop is drawn.
                                                        using (var gr = Graphics.FromImage(finalImage))
                                                        {
                                                            gr.DrawImageUnscaled((Bitmap)img, new Point(w, h));
                                                        }
                                                    }

                                                    // SnippetRect records the crop's place in the
                                                    // composed image, sized by the region's bounding
                                                    // box; createXMLFieldContent later sends these
                                                    // coordinates instead of the page ones.
                                                    cellField.SnippetField.SnippetRect = new Rectangle(new Point(w, h), new Size(cellField.Region.BoundingBox.Width(), cellField.Region.BoundingBox.Height()));

                                                    w += cellField.Region.BoundingBox.Width() + 15;
                                                    if (rh < cellField.Region.BoundingBox.Height())
                                                    {
                                                        rh = cellField.Region.BoundingBox.Height();
                                                    }
                                                }
                                            }
                                        }
                                    }
                                }
                                else
                                {
                                    // Not tables
                                    Image bmp = null;
                                    fieldToSnippet.TryGetValue(field, out bmp);
                                    if (field.SnippetField != null && bmp != null)
                                    {
                                        Image img = bmp;
                                        // Same row rule as in the first pass: grid column 0 starts
                                        // a new line.
                                        if (field.GUIColumnIndex == 0)
                                        {
                                            w = 0;
                                            h += rh + 15;
                                            rh = 0;
                                        }

                                        if (pixelFormat == PixelFormat.Format1bppIndexed)
                                        {
                                            ImageProcessing.InsertBitmap(finalImage, new Point(w, h), (Bitmap)img);
                                        }
                                        else
                                        {
                                            using (var gr = Graphics.FromImage(finalImage))
                                            {
                                                gr.DrawImageUnscaled((Bitmap)img, new Point(w, h));
                                            }
                                        }

                                        // As for table cells, the field's place in the composed
                                        // image is stored for later responses.
                                        field.SnippetField.SnippetRect = new Rectangle(new Point(w, h), new Size(field.Region.BoundingBox.Width(), field.Region.BoundingBox.Height()));

                                        w += field.Region.BoundingBox.Width() + 15;
                                        if (rh < field.Region.BoundingBox.Height())
                                        {
                                            rh = field.Region.BoundingBox.Height();
                                        }
                                    }
                                }
                            }
                        }

                        // Caching under the image source makes later calls with the same source
                        // return this bitmap, and keep its SnippetRect values, without recomputing
                        // them.
                        this._imageSourceToSnippetImage[imageSource] = finalImage;
                        result = finalImage;
                    }
                }
            });

            return result;
        }

        /// <summary>
        /// "Activates" the current document.
        /// </summary>
        /// <param name="SetFocusToFirstGroup">if set to <c>true</c> the first group of this instance will have its focused denoted by a visual clue,
        /// otherwise the focus is clear from all groups.</param>
        public void ActivateDocument(bool SetFocusToFirstGroup)
        {
            this.VerifyController.Platform.Invoke(() =>
            {
                // Without a result, or when the result's document name is missing from the CID
                // documents, nothing is rebuilt and the earlier structures stay as they were.
                if (this.Result == null)
                {
                    Logger.Instance.LogDebug("buildInternalDataStructure, WARNING: RID not found");
                    return;
                }

                Zendelor.DCID.Interop.CID cid = this.VerifyController.Platform.DCoreController.Config.CID;
                if (!this.VerifyController.Platform.DCoreController.Config.CID.Documents.get_ItemExists(this.Result.Name))
                {
                    Logger.Instance.LogDebug("Document template " + this.Result.Name + " not found in CID. The Document must be reclassify");
                    return;
                }

                // Under the controller's current document lock, CurrentDocument points at this
                // document for the whole rebuild and is set back to the previous value at the end,
                // so that anything reading CurrentDocument during the rebuild sees this document.
                lock (this.VerifyController._currentDocumentLock)
                {
                    VerifyDocument currentDocument = this.VerifyController.CurrentDocument;
                    this.VerifyController.CurrentDocument = this;
                    Zendelor.DCID.Interop.IDocument docDescriptor = this.VerifyController.Platform.DCoreController.Config.CID.Documents[this.Result.Name];
                    Zendelor.DCID.Interop.IVerifyDocument template = docDescriptor.VerifyParameter;

                    // The script checks are done once; when an event is absent, every field counts
                    // as visible and keeps its configured display name.
                    bool onCreateFieldEventExists = this.VerifyController.VerifyScripting.IsEventExists(VerifyScripting.Events.OnCreateField);
                    bool onGetFieldDisplayNameEventExists = this.VerifyController.VerifyScripting.IsEventExists(VerifyScripting.Events.OnGetFieldDisplayName);

                    // displayNameIndex counts every field and table cell created, in creation
                    // order, across all groups.
                    int displayNameIndex = 0;
                    List<VerifyGroup> verifyGroups = new List<VerifyGroup>();
                    List<VerifyField> verifyFields = new List<VerifyField>();
                    Dictionary<string, VerifyField> localFieldsDictionary = new Dictionary<string, VerifyField>();
                    int groupId = 0;

                    // Each template group's FormatString lays out its fields: ';' separates grid
                    // rows and ',' separates cells, with empty parts dropped. E.g. 'A,B;C' puts A
                    // at row 0 column 0, B at row 0 column 1 and C at row 1 column 0.
                    foreach (Zendelor.DCID.Interop.IVerifyGroup group in template.Groups)
                    {
                        VerifyGroup verifyGroup = new VerifyGroup(groupId);
                        string[] rowStrings = group.FormatString.Split(new string[] { ";" }, StringSplitOptions.RemoveEmptyEntries);
                        int gridRow = 0;
                        foreach (string item in rowStrings)
                        {
                            string[] cellStrings = item.Split(new string[] { "," }, StringSplitOptions.RemoveEmptyEntries);
                            int gridColumn = 0;
                            foreach (string regionName in cellStrings)
                            {
                                // Names that are not among the group's fields are ignored and do
                                // not advance gridColumn.
                                if (group.Fields.get_ItemExists(regionName))
                                {
                                    // handling the case of M4_BGENGINE-9961
                                    // no such region in result
                                    if (this.Result.Regions.get_ItemExists(regionName) == false)
                                    {
                                        Logger.Instance.LogDebug("buildInternalDataStructure, Region " + regionName + " not found in result, skip");
                                        continue;
                                    }

                                    // Filter fields visibilit according to the onCreateField script event
                                    if (!onCreateFieldEventExists || this.VerifyController.VerifyScripting.IsFieldVisible(regionName))
                                    {
                                        VerifyField verifyField = new VerifyField(this.Result.Regions[regionName], group.Fields[regionName], groupId, displayNameIndex++, gridRow, gridColumn, this);
                                        verifyGroup.Add(verifyField);
                                        verifyFields.Add(verifyField);
                                        localFieldsDictionary[regionName] = verifyField;

                                        if (onGetFieldDisplayNameEventExists)
                                        {
                                            verifyField.DisplayName = this.VerifyController.VerifyScripting.GetFieldDisplayNameFromScript(verifyField.Name);
                                        }

                                        // Check DB Function
                                        DBMatch.CheckFieldDBFunction(verifyField.CIDVerifyField, null, cid, verifyField, this.VerifyController);

                                        // Table fields get their columns from the Table_Attribute
                                        // custom node and one VerifyRow per table row.
                                        if (verifyField.CIDVerifyField.RegionTemplate.RegionType == Zendelor.DCID.Interop.ERegionType.evrtTable)
                                        {
                                            verifyField.IsTable = true;

                                            DGraph dgOd = verifyField.CIDVerifyField.get_CustomNode("Table_Attribute");

                                            VerifyField verifyTable = verifyField;
                                            foreach (DNode dNodeColumn in dgOd.Children)
                                            {
                                                string colName = dNodeColumn.GetDescendant("Col_Name").GetValueString();
                                                DNode dn = dNodeColumn.GetDescendant("Col_Enabled");
                                                // A column without a Col_Enabled node counts as
                                                // enabled, and an enabled column can still be hidden
                                                // by the script.
                                                if (dn == null || dn.GetValueBool())
                                                {
                                                    if (!onCreateFieldEventExists || this.VerifyController.VerifyScripting.IsFieldVisible(colName))
                                                    {
                                                        VerifyField columnVerifyField = verifyTable.AddColumn(colName, dNodeColumn);
                                                        if (onGetFieldDisplayNameEventExists)
                                                        {
                                                            columnVerifyField.DisplayName = this.VerifyController.VerifyScripting.GetFieldDisplayNameFromScript(columnVerifyField.Name);
                                                        }
                                                    }
                                                }
                                            }

                                            ITable table = (ITable)verifyTable.Region;
                                            foreach (IRow iRow in table.Rows)
                                            {
                                                VerifyRow verifyRow = verifyTable.AddRow(iRow);
                                                foreach (var column in verifyTable.Columns)
                                                {
                                                    // Cells are created only for columns that passed the
                                                    // filters above and whose region exists in that row,
                                                    // so a row may hold fewer cells than there are
                                                    // columns.
                                                    if (iRow.Regions.get_ItemExists(column.Name))
                                                    {
                                                        VerifyField vr = new VerifyField(iRow.Regions[column.Name], groupId, displayNameIndex++, iRow.Index, column, verifyTable, this);
                                                        // Cells are keyed by column name and the row's own
                                                        // Index, the same key GetFieldByName builds from
                                                        // columnName and rowId.
                                                        localFieldsDictionary[vr.Name + "#" + iRow.Index] = vr;
                                                        DBMatch.CheckFieldDBFunction(null, cid.RegionTemplates[vr.Name], cid, vr, this.VerifyController);

                                                        verifyRow.Add(vr.Name, vr);
                                                        // Cells go into the flat Fields list right after
                                                        // their table but not into the group, so loops over
                                                        // groups see only the table itself.
                                                        verifyFields.Add(vr);
                                                    }
                                                }
                                            }
                                        }

                                        gridColumn++;
                                    }
                                }
                            }

                            gridRow++;
                        }

                        // A group with no visible field is dropped and does not consume a groupId,
                        // so ids stay equal to positions in VerifyGroups, which SetCurrentField
                        // compares with CurrentGroupIndex.
                        if (verifyGroup.Count > 0)
                        {
                            verifyGroups.Add(verifyGroup);
                            groupId++;
                        }
                    }

                    // The new lists and dictionary replace the old ones only after the whole walk
                    // has finished.
                    this.VerifyGroups = verifyGroups;
                    this.Fields = verifyFields;
                    this._fieldsDictionary = localFieldsDictionary;

                    // Re-assigning the index re-resolves CurrentGroup against the new list; if the
                    // group count shrank below it, CurrentGroup becomes null.
                    this.CurrentGroupIndex = this.CurrentGroupIndex;

                    if (SetFocusToFirstGroup)
                    {
                        // Focusing the first group fills the edit view and focuses its first field
                        // without firing OnGroupCreated or the field scripts.
                        this.SetCurrentFieldGroup(0, true, false);
                    }

                    this.VerifyController.CurrentDocument = currentDocument;
                }
            });
        }

        /// <summary>
        /// Gets the verify field by name.
        /// </summary>
        /// <param name="fieldName">The name of the field name.</param>
        /// <param name="columnName">Name of the table column.</param>
        /// <param name="rowId">The table row index.</param>
        /// <returns>A <see cref="VerifyField"/> from the specified parameters.</returns>
        ///
        public VerifyField GetFieldByName(string fieldName, string columnName = "", int rowId = -1)
        {
            // Both forms use the Dictionary indexer, so an unknown name, or a row without that
            // cell, throws KeyNotFoundException rather than returning null.
            VerifyField res;
            if (!string.IsNullOrEmpty(columnName))
            {
                // For table cells the key is columnName#rowId, e.g. Amount#0.
                res = this._fieldsDictionary[columnName + "#" + rowId];
            }
            else
            {
                res = this._fieldsDictionary[fieldName];
            }

            return res;
        }

        /// <summary>
        /// Sets the current field group.
        /// </summary>
        /// <param name="index">The index of the field group to set as current.</param>
        /// <param name="setFocusToFirstField">if set to <c>true</c> the first VerifyField of the specified group index gets the focus.</param>
        /// <param name="fireComponentScripts">A value indicating whether to fire the onGroupCreated event.</param>
        /// 
        public void SetCurrentFieldGroup(int index, bool setFocusToFirstField, bool fireComponentScripts = true)
        {
            this.VerifyController.Platform.Invoke(() =>
            {
                // An out-of-range index leaves CurrentGroup null, and the method then stops before
                // the edit view is touched.
                this.CurrentGroupIndex = index;

                if (this.CurrentGroup == null)
                {
                    return;
                }

                EditViewImpl editView = (EditViewImpl)this.VerifyController.VerifyCoreInst.EditView;
                // The edit view is cleared and refilled with one control per field of the group,
                // where a table counts as one field.
                editView.Clear();
                foreach (var item in this.CurrentGroup)
                {
                    editView.AddControl(item);
                }

                if (fireComponentScripts)
                {
                    this.VerifyController.VerifyScripting.OnGroupCreated();
                }

                if (this.CurrentGroup.Count > 0)
                {
                    if (setFocusToFirstField)
                    {
                        VerifyField verifyField = this.CurrentGroup[0];
                        if (verifyField.IsTable)
                        {
                            // A table is focused on its first column in row 0, which needs at
                            // least one column and one row; the field scripts are not fired for
                            // this automatic focus.
                            this.SetCurrentField(verifyField.Name, verifyField.Columns[0].Name, 0, false);
                        }
                        else
                        {
                            this.SetCurrentField(verifyField.Name, string.Empty, -1, false);
                        }
                    }
                }
            });
        }

        /// <summary>
        /// Sets the current field according to the specified VerifyField unique name.
        /// </summary>
        /// <param name="fieldName">The field name.</param>
        /// <param name="columnName">The table VerifyField column name. This param must be empty when not used.</param>
        /// <param name="rowId">The table VerifyField row index name. This param must be -1 when not used.</param>
        /// <param name="fireComponentScripts">if set to <c>true</c> [fire component scripts].</param>
        /// 
        public void SetCurrentField(string fieldName, string columnName = "", int rowId = -1, bool fireComponentScripts = true, string NavigationMode = null)
        {
            // Looks the field up and passes it to the VerifyField overload; nothing happens while
            // there is no result.
            this.VerifyController.Platform.Invoke(() =>
            {
                if (this.Result == null)
                {
                    return;
                }

                this.SetCurrentField(this.GetFieldByName(fieldName, columnName, rowId), fireComponentScripts, NavigationMode);
            });
        }

        /// <summary>
        /// Sets the current field.
        /// </summary>
        /// <param name="field">The VerifyField.</param>
        /// <param name="fireComponentScripts">if set to <c>true</c> fire the component scripts.</param>
        /// 
        public void SetCurrentField(VerifyField field, bool fireComponentScripts = true, string NavigationMode = null)
        {
            if (this.Result == null)
            {
                return;
            }

            this.CurrentField = field;

            if (this.CurrentField.IsTableCell)
            {
                // For a cell, the parent table's ActiveCell is moved to the cell's control, so the
                // table's active cell follows the focus.
                this.CurrentField.Parent.ActiveCell = this.CurrentField.COMControl;
            }

            // Switching to the field's group rebuilds the edit view; setFocusToFirstField is false
            // so the switch does not move the focus away from this field, while OnGroupCreated
            // still fires.
            if (this.CurrentField.VerifyGroupIndex != this.CurrentGroupIndex)
            {
                this.SetCurrentFieldGroup(this.CurrentField.VerifyGroupIndex, false);
            }

            // OnFieldActivated fires only for plain field regions; focusing a table region itself
            // does not raise it.
            if (fireComponentScripts && this.CurrentField.Region.RegionType == ERegionType.evrtField)
            {
                this.VerifyController.VerifyScripting.OnFieldActivated();
            }

            // Also fire the component scripts if the user changed the current field using the navigation pane.
            if (fireComponentScripts && !string.IsNullOrEmpty(NavigationMode))
            {
                // NavigationMode carries the numeric enum value as text; int.Parse throws on
                // anything that is not a number.
                this.VerifyController.VerifyScripting.OnEndNavigation((ENavigationMode)int.Parse(NavigationMode));
            }
        }

        /// <summary>
        /// Sets the current page of this document.
        /// </summary>
        /// <param name="p">The <see cref="VerifyPage"/> to be set as current.</param>
        ///
        public void SetCurrentPage(VerifyPage p)
        {
            this.VerifyController.Platform.Invoke(() =>
            {
                this.CurrentPage = p;
            });
        }

        /// <summary>
        /// Resets the shadow state of the VerifyDocument's all regions.
        /// </summary>
        ///
        public void ResetShadowState()
        {
            // Clears the change flags at index 0 for every top-level field and table in the
            // groups, and for the rows of each table, so that changes read at index 0 afterwards
            // start from this point.
            this.VerifyController.Platform.Invoke(() =>
            {
                List<VerifyGroup> lst = this.VerifyGroups;
                foreach (VerifyGroup g in lst)
                {
                    foreach (VerifyField f in g)
                    {
                        // Reset main RID Document RegionShadow state (RegionsAndTables)
                        f.Region.ResetShadowState(0);
                        if (f.Region.RegionType == ERegionType.evrtTable)
                        {
                            // Reset Table Row(s) Shadow State
                            ((ITable)f.Region).ResetShadowStates(0);
                        }
                    }
                }
            });
        }

        /// <summary>
        /// Gets the XML result with fields information.
        /// </summary>
        /// <param name="CurrentResponse">The current response.</param>
        /// <param name="checkShadowState">if set to <c>true</c> will check the Shadow State of the document regions.</param>
        /// <returns>An <see cref="XmlElement"/> containing a list of fields information.</returns>
        /// 
        public XmlElement GetResult(Response CurrentResponse, bool checkShadowState)
        {
            // The Fields element is created before the delegate runs, so the caller gets it even
            // when there is no result, and it then has no children.
            XmlElement xmlResult = CurrentResponse.CreateXMLElement("Fields", null);
            this.VerifyController.Platform.Invoke(() =>
            {
                if (this.Result != null)
                {
                    List<VerifyGroup> lst = this.VerifyGroups;
                    // The current field is read once, so every field in this pass is compared
                    // against the same value.
                    VerifyField currentField = this.CurrentField;
                    if (checkShadowState)
                    {
                        // update=1 marks a partial answer that holds only changed fields.
                        xmlResult.SetAttribute("update", "1");
                    }

                    foreach (var verifyGroup in lst)
                    {
                        foreach (var verifyField in verifyGroup)
                        {
                            // Without shadow checking, every top-level field and table is written.
                            // With it, a field is written when its state or value changed, when it
                            // is the current field or when its read-only flag changed; tables
                            // always pass, because their rows are filtered inside
                            // createXMLFieldContent.
                            if (((checkShadowState && (verifyField.Region.get_StateChanged(0) || verifyField.Region.get_ValueChanged(0)))
                               || (!checkShadowState
                                   || (verifyField.Region != null && verifyField.Region.RegionType == ERegionType.evrtTable)
                                   || verifyField == currentField || verifyField.ReadOnlyFlagChanged)))
                            {
                                this.createXMLFieldContent(verifyField, currentField, xmlResult, checkShadowState, CurrentResponse);
                            }
                        }
                    }
                }
            });

            return xmlResult;
        }

        /// <summary>
        /// Writes one Field element for a plain field, or a table Field element followed by Row
        /// elements for a table; table cells come back here through recursion with the row as
        /// parent.
        /// </summary>
        private void createXMLFieldContent(VerifyField verifyField, VerifyField currentField, XmlElement parent, bool checkShadowState, Response CurrentResponse)
        {
            if (verifyField.Region.RegionType == ERegionType.evrtField)
            {
                // Write Attributes
                if ((checkShadowState && (verifyField.Region.get_StateChanged(0) || verifyField.Region.get_ValueChanged(0)))
                   || (!checkShadowState || verifyField == currentField || verifyField.ReadOnlyFlagChanged))
                {
                    IField field = (IField)verifyField.Region;
                    XmlElement xmlField = CurrentResponse.CreateXMLElement("Field", parent);
                    if (verifyField == currentField)
                    {
                        xmlField.SetAttribute("focus", "1");
                    }

                    // Coordinates and page come from the field value's bounding box on the page;
                    // in snippet mode they may be replaced below.
                    xmlField.SetAttribute("l", field.Value.BoundingBox.Left.ToString());
                    xmlField.SetAttribute("r", field.Value.BoundingBox.Right.ToString());
                    xmlField.SetAttribute("t", field.Value.BoundingBox.Top.ToString());
                    xmlField.SetAttribute("b", field.Value.BoundingBox.Bottom.ToString());
                    xmlField.SetAttribute("page", field.Value.SheetIndex.ToString());
                    xmlField.SetAttribute("readonly", verifyField.ReadOnly ? "1" : "0");
                    // The read-only change flag is cleared once written, so a change is reported
                    // in one response only.
                    verifyField.ReadOnlyFlagChanged = false;
                    xmlField.SetAttribute("text", verifyField.Text);
                    xmlField.SetAttribute("name", field.Name);
                    xmlField.SetAttribute("state", ((int)field.State).ToString());
                    xmlField.SetAttribute("errorstate", ((int)field.ErrorState).ToString());

                    // Write varlidation message
                    string msg = field.ConstraintMessage;
                    if (string.IsNullOrEmpty(msg))
                    {
                        msg = field.ErrorDescription;
                        if (string.IsNullOrEmpty(msg))
                        {
                            switch (field.ErrorState)
                            {
                                case EError.evsBuiltInFailed:
                                    msg = Strings.RidErrorBuiltinRuleFailed;
                                    break;
                                case EError.evsCatFailed:
                                    msg = Strings.RidErrorCatFailed;
                                    break;
                                case EError.evsCatRuntimeError:
                                    msg = Strings.RidErrorCatRuntimeError;
                                    break;
                                case EError.evsConstraintFailed:
                                    msg = Strings.RidErrorConstraintFailed;
                                    break;
                                case EError.evsContainsReject:
                                    msg = Strings.RidErrorContainsReject;
                                    break;
                                case EError.evsDBLookupFailed:
                                    msg = Strings.RidErrorDBLookupFailed;
                                    break;
                                case EError.evsDescendantsFaulty:
                                    msg = Strings.RidErrorDescendantsFaulty;
                                    break;
                                case EError.evsExtractionError:
                                    msg = Strings.RidErrorExtractionError;
                                    break;
                                case EError.evsFormatFailed:
                                    msg = Strings.RidErrorFormatFailed;
                                    break;
                                case EError.evsIsEmpty:
                                    msg = Strings.RidErrorIsEmpty;
                                    break;
                                case EError.evsMissingRegions:
                                    msg = Strings.RidErrorMissingRegions;
                                    break;
                                case EError.evsScriptFailed:
                                    msg = Strings.RidErrorScriptFailed;
                                    break;
                                case EError.evsScriptRuntimeError:
                                    msg = Strings.RidErrorScriptRuntimeError;
                                    break;
                                case EError.evsUserMustApprove:
                                    msg = Strings.RidErrorUserMustApprove;
                                    break;
                            }
                        }
                    }

                    xmlField.SetAttribute("constraintmessage", msg);

                    // In snippet mode a field gets its SnippetField the first time it is written,
                    // provided its box is larger than 3 pixels in both directions, and only fields
                    // with one are placed by GetSnippetImage. Once it exists, its SnippetRect
                    // replaces the page coordinates written above.
                    if (this.VerifyController.VerifyCoreInst.SnippetMode)
                    {
                        if (verifyField.SnippetField == null)
                        {
                            if (field.Value.BoundingBox.Height() > 3 && field.Value.BoundingBox.Width() > 3)
                            {
                                verifyField.SnippetField = new SnippetField();
                                verifyField.SnippetField.OriginalRect = new Rectangle(field.Value.BoundingBox.Left, field.Value.BoundingBox.Top, field.Value.BoundingBox.Width(), field.Value.BoundingBox.Height());
                                verifyField.SnippetField.SheetIndex = field.Value.SheetIndex;
                            }
                        }
                        else
                        {
                            xmlField.SetAttribute("l", verifyField.SnippetField.SnippetRect.Left.ToString());
                            xmlField.SetAttribute("r", verifyField.SnippetField.SnippetRect.Right.ToString());
                            xmlField.SetAttribute("t", verifyField.SnippetField.SnippetRect.Top.ToString());
                            xmlField.SetAttribute("b", verifyField.SnippetField.SnippetRect.Bottom.ToString());
                        }
                    }
                }
            }
            else if (verifyField.Region.RegionType == ERegionType.evrtTable)
            {
                ITable table = (ITable)verifyField.Region;
                // When the table value changed, the whole table is written without shadow
                // filtering, every row and cell included, and without the update attribute.
                if (verifyField.Region.get_ValueChanged(0))
                {
                    checkShadowState = false;
                }

                bool existsChanges = false;
                int rowIndex = 0;
                foreach (VerifyRow verifyRow in verifyField.Rows)
                {
                    // A row is written when it changed, when shadow checking is off, or when the
                    // current field is a table cell with the same row index.
                    if (((checkShadowState && (verifyRow.Region.get_StateChanged(0) || verifyRow.Region.get_ValueChanged(0)))
                       || (!checkShadowState || (this.CurrentField != null && this.CurrentField.IsTableCell && this.CurrentField.RowIndex == rowIndex))))
                    {
                        // Write Attributes
                        if (!existsChanges)
                        {
                            XmlElement xmlTable = CurrentResponse.CreateXMLElement("Field", parent);
                            xmlTable.SetAttribute("name", table.Name);
                            if (checkShadowState)
                            {
                                xmlTable.SetAttribute("update", "1");
                            }

                            existsChanges = true;
                        }

                        // Write row contents
                        XmlElement xmlRow = CurrentResponse.CreateXMLElement("Row", parent);
                        // A row without a region is written with -1 for every coordinate and the
                        // page, and without a rowindex attribute.
                        if (verifyRow.Region != null)
                        {
                            xmlRow.SetAttribute("l", verifyRow.Region.BoundingBox.Left.ToString());
                            xmlRow.SetAttribute("r", verifyRow.Region.BoundingBox.Right.ToString());
                            xmlRow.SetAttribute("t", verifyRow.Region.BoundingBox.Top.ToString());
                            xmlRow.SetAttribute("b", verifyRow.Region.BoundingBox.Bottom.ToString());
                            xmlRow.SetAttribute("page", verifyRow.Region.SheetIndex.ToString());

                            xmlRow.SetAttribute("rowindex", rowIndex.ToString());
                        }
                        else
                        {
                            xmlRow.SetAttribute("l", "-1");
                            xmlRow.SetAttribute("r", "-1");
                            xmlRow.SetAttribute("t", "-1");
                            xmlRow.SetAttribute("b", "-1");
                            xmlRow.SetAttribute("page", "-1");
                        }

                        // Cells are written through this same method with the row as parent, and
                        // with checkShadowState possibly forced off above.
                        foreach (VerifyField verifyTableField in verifyRow.Values)
                        {
                            this.createXMLFieldContent(verifyTableField, currentField, xmlRow, checkShadowState, CurrentResponse);
                        }
                    }

                    rowIndex++;
                }
            }
        }

        /// <summary>
        /// Gets the fields configuration.
        /// </summary>
        /// <param name="CurrentResponse">The current response.</param>
        /// 
        public void GetFieldsConfiguration(Response CurrentResponse)
        {
            // VerifyGroups is read before the delegate runs, so the configuration reflects the
            // groups built by the last ActivateDocument.
            List<VerifyGroup> lstFieldGroups = this.VerifyGroups;
            this.VerifyController.Platform.Invoke(() =>
            {
                // The validator is pointed at this result; Save later calls SetResult with null to
                // release it.
                this.VerifyController.Platform.DCoreController.Validator.SetResult(this.Result);

                RID rid = this.Result;
                XmlElement xmlDocument = CurrentResponse.CreateXMLElement("Document", null);
                xmlDocument.SetAttribute("Name", rid.Name);

                // Each VerifyGroup is enumerated as a List<VerifyField>, giving one FieldsGroup
                // element per group and one Field per top-level field or table.
                foreach (List<VerifyField> lstFields in lstFieldGroups)
                {
                    XmlElement xmlFieldGroup = CurrentResponse.CreateXMLElement("FieldsGroup", xmlDocument);
                    foreach (VerifyField vf in lstFields)
                    {
                        XmlElement xmlField = CurrentResponse.CreateXMLElement("Field", xmlFieldGroup);
                        this.getFieldConfiguration(xmlField, vf);
                        // GridColumn and GridRow are the positions assigned from the template
                        // FormatString during ActivateDocument.
                        xmlField.SetAttribute("GridColumn", vf.GUIColumnIndex.ToString());
                        xmlField.SetAttribute("GridRow", vf.GUIRowIndex.ToString());

                        if (vf.IsTable)
                        {
                            VerifyField vtbl = vf;
                            // Tables additionally list their visible columns, not their rows or
                            // cells.
                            foreach (VerifyField vc in vtbl.Columns)
                            {
                                XmlElement xmlColumn = CurrentResponse.CreateXMLElement("Column", xmlField);
                                this.getFieldConfiguration(xmlColumn, vc);
                            }
                        }
                    }
                }
            });
        }

        private void getFieldConfiguration(XmlElement xmlField, VerifyField verifyField)
        {
            xmlField.SetAttribute("Name", verifyField.Name);
            xmlField.SetAttribute("DisplayName", verifyField.DisplayName);
            xmlField.SetAttribute("Alignment", ((int)verifyField.Alignment).ToString());
            xmlField.SetAttribute("IsAutoselect", verifyField.AutoSelect.ToString());
            xmlField.SetAttribute("Width", verifyField.Width.ToString());
            // The flag is 0 when the completion source is None and 1 for any other source.
            xmlField.SetAttribute("FieldIsCompletionAvailable", verifyField.IsCompletionListSourceSet(VerifyField.CompletionListSource.None) ? "0" : "1");
            xmlField.SetAttribute("Type", verifyField.RegionType.ToString());

            // Dates add a format and one separator, amounts and numbers add two separators and a
            // precision, and other types get no extra attributes.
            if (verifyField.RegionType == Zendelor.DCID.Interop.ERegionType.evrtDate)
            {
                xmlField.SetAttribute("DateFormatString", verifyField.DateFormat.ToString());
                xmlField.SetAttribute("Separator1", verifyField.DateSeparator.ToString());
            }
            else if (verifyField.RegionType == Zendelor.DCID.Interop.ERegionType.evrtAmount || verifyField.RegionType == Zendelor.DCID.Interop.ERegionType.evrtNumber)
            {
                xmlField.SetAttribute("Separator1", verifyField.AmountSeparator1.ToString());
                xmlField.SetAttribute("Separator2", verifyField.AmountSeparator2.ToString());
                xmlField.SetAttribute("Precision", verifyField.Precision.ToString());
            }
        }

        /// <summary>
        /// Gets the DCore Result contents.
        /// </summary>
        /// <value>
        /// The result.
        /// </value>
        public RID Result
        {
            // Read through SuperDoc.ClassData on every access rather than cached, so it follows a
            // replaced SuperDoc or ClassData result.
            get { return this.SuperDoc.ClassData.Result; }
        }

        /// <summary>
        /// Saves the RID result changing.
        /// </summary>
        /// <param name="forceApproval">if set to <c>true</c> force approval.</param>
        public void SaveResultChanging(bool forceApproval)
        {
            // Nothing happens unless approval is forced, or the document was modified and is not
            // suspended.
            if (forceApproval || (this.IsModified && this.SuperDoc.State != Zendelor.DCore.Interop.EDocState.edsSuspended))
            {
                if (forceApproval)
                {
                    // Forced approval sets the SuperDoc to edsVerified directly, skipping the
                    // translation of the result state.
                    this.SuperDoc.State = Zendelor.DCore.Interop.EDocState.edsVerified;
                }
                else
                {
                    this.VerifyController.Platform.DCoreController.DocHandler.TranslateResultState(this.Result, this.SuperDoc);
                }

                // The result is written back to ClassData and the ascending tree is evaluated
                // again so the SuperDoc reflects it.
                this.SuperDoc.ClassData.Result = this.Result;
                this.VerifyController.Platform.DCoreController.Validator.EvaluateAscendingTree(this.SuperDoc);
            }
        }

        /// <summary>
        /// Sets the document error flag.
        /// </summary>
        /// <param name="comment">The comment.</param>
        public void SetDocumentErrorFlag(string comment)
        {
            this.VerifyController.Platform.Invoke(() =>
            {
                // The comment is kept as the VerifyComment user property, and the SuperDoc is
                // marked as having a reject.
                this.SuperDoc.set_UserProperty("VerifyComment", comment);
                this.SuperDoc.ErrorState = Zendelor.DCore.Interop.EErrorState.eesHasReject;
            });
        }

        /// <summary>
        /// Saves the VerifyDocument result.
        /// </summary>
        /// <param name="forceApproval">if set to <c>true</c> force approval.</param>
        /// <param name="callExitDocScript">if set to <c>true</c> the exit document scripting event will be handled by the component.</param>
        ///
        internal void Save(bool forceApproval, bool callExitDocScript)
        {
            // Order matters here: changes are saved first, then the exit script runs, then the
            // validator is released, the SuperDoc is finished and committed, and the document tree
            // for its id is cleared.
            this.SaveResultChanging(forceApproval);

            if (callExitDocScript)
            {
                this.VerifyController.VerifyScripting.OnDocExit();
            }

            this.VerifyController.Platform.DCoreController.Validator.SetResult(null);
            this.SuperDoc.FinishProcessing();
            this.SuperDoc.Commit();

            this.VerifyController.JobController.ClearDocumentTree(this.SuperDoc.Id);

            // With IsModified cleared, a later SaveResultChanging without forced approval does
            // nothing.
            this.IsModified = false;
        }

        /// <summary>
        /// Revalidates the document.
        /// </summary>
        /// <param name="currentResponse">The current response.</param>
        /// 
        public void RevalidateDocument(Response currentResponse)
        {
            this.VerifyController.Platform.Invoke(() =>
            {
                if (this.Result != null)
                {
                    // The result is reset to untested with no error so that the revalidation
                    // computes its state from scratch.
                    this.Result.State = EState.evsUntested;
                    this.Result.ErrorState = EError.evsNoError;
                    this.VerifyController.Platform.DCoreController.Validator.RevalidateRegion(this.Result);
                    // The new result state is carried into the SuperDoc and its tree; afterwards
                    // the full field list and the SuperDoc states are sent.
                    this.VerifyController.Platform.DCoreController.DocHandler.TranslateResultState(this.Result, this.SuperDoc);
                    this.VerifyController.Platform.DCoreController.Validator.EvaluateAscendingTree(this.SuperDoc);
                    // Marking the document modified makes SaveResultChanging and
                    // PrepareExitDocument treat it as changed.
                    this.IsModified = true;
                    this.GetResult(currentResponse, false);
                    this.VerifyController.JobController.GetCurrentSuperDocsState(currentResponse, this);
                }
            });
        }
    }
}
