using Zendelor.DCat.Interop;
using Zendelor.DCID.Interop;
using Zendelor.DCore.Interop;
using Zendelor.DRecoResult.Interop;
using Zendelor.DRID.Interop;
using IRegion = Zendelor.DRID.Interop.IRegion;
using IControl = BRAROZO.X4D.WebVerify.Core.InterfaceImpl.IControl;
using Zendelor.LibDGraph2.Interop;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using BRAROZO.X4D.WebVerify.Core.InterfaceImpl;
using BRAROZO.X4D.WebVerify.Core.Controller;
using System.Drawing;
using BRAROZO.X4D.WebVerify.Core.Common;

namespace BRAROZO.X4D.WebVerify.Core.Data
{
    /// <summary>
    /// Represents a field (Node with RegionType between VREG_Y_FIELD_RECTANGLE and VREG_Y_PICKLIST.
    /// </summary>
    public class VerifyField
    {
        #region fields
        private bool _readOnly;
        private CompletionListSource _completionListSrc;

        private Dictionary<int, ListItem> _completionList = new Dictionary<int, ListItem>();

        private int _lfndIndex = 0;

        private List<VerifyField> _columns = new List<VerifyField>();
        private List<VerifyRow> _rows = new List<VerifyRow>();

        private DBColumns _itemList;

        private EVerifyDateFieldFormat _dateFormat;
        private int _amountSeparator1;
        private int _amountSeparator2;
        private int _dateSeparator;

        private IVerifyField _cidVerifyField;
        #endregion

        #region private methods

        #region initialization

        /// <summary>
        /// Initializes the _completionListSrc and the ReadOnly property.
        /// </summary>
        internal VerifyField(string name, int groupIndex, int index, VerifyDocument verifyDocument)
        {
            Name = name;
            VerifyGroupIndex = groupIndex;
            Index = index;

            VerifyDocument = verifyDocument;

            // Every field starts with FreeText. SetDBMatchFunction adds FieldInDB, which then
            // takes priority in GetCompletionList.
            SetCompletionListSource(CompletionListSource.FreeText, true);

            // The lock state is read once here. A later lock does not update ReadOnly.
            ReadOnly = verifyDocument.SuperDoc.State == EDocState.EDocState_locked;
        }

        /// <summary>
        /// Initializes this instance with the passed parameters - an enclosed field/cell.
        /// </summary>
        internal VerifyField(IRegion fieldRegion, IVerifyField cidVerifyField, int groupIndex, int index, int guiRowIndex, int guiColumnIndex, VerifyDocument verifyDocument)
            : this(fieldRegion.Name, groupIndex, index, verifyDocument)
        {
            Region = fieldRegion;
            // Setting CIDVerifyField also copies width, autoselect, alignment, date format and
            // amount separators. The lines below set some of them again from the same source.
            CIDVerifyField = cidVerifyField;

            RegionType = cidVerifyField.RegionTemplate.RegionType;
            if(RegionType == Zendelor.DCID.Interop.ERegionType.VREG_Y_FIELD_AMOUNT)
            {
                IDecimalTemplate param = (IDecimalTemplate)cidVerifyField.RegionTemplate.RegionParameter;
                Precision = param.Precision;
            }
            else if (RegionType == Zendelor.DCID.Interop.ERegionType.VREG_Y_FIELD_DATE)
            {
                // Date fields always get precision 2. Other non-amount types keep 0.
                Precision = 2;
            }

            // to display the right field name
            DisplayName = string.IsNullOrEmpty(cidVerifyField.DisplayName) ? cidVerifyField.Name : cidVerifyField.DisplayName;
            DateFormat = cidVerifyField.DateFieldFormat;
            // The date separator is taken from Separator1, the same source as AmountSeparator1.
            DateSeparator = cidVerifyField.Separator1;
            AmountSeparator1 = cidVerifyField.Separator1;
            AmountSeparator2 = cidVerifyField.Separator2;

            GUIColumnIndex = guiColumnIndex;
            GUIRowIndex = guiRowIndex;
        }

        /// <summary>
        /// Initializes this instance with the passed parameters - a table cell.
        /// </summary>
        internal VerifyField(IRegion fieldRegion, int groupIndex, int index, int rowIndex, VerifyField verifyColumn, VerifyField parentField, VerifyDocument verifyDocument)
            : this(fieldRegion.Name, groupIndex, index, verifyDocument)
        {
            Parent = parentField;
            Region = fieldRegion;
            IsTableCell = true;
            VerifyColumn = verifyColumn;

            // Only table cells get a COMControl from the constructors.
            COMControl = new IControl(this);

            RowIndex = rowIndex;

            // The cell copies its column's values through the getters, so any fallback from
            // configuration or defaults is already resolved and stored as non-zero. Changes to the
            // configuration made later do not reach this cell.
            DateFormat = verifyColumn.DateFormat;
            DateSeparator = verifyColumn.DateSeparator;
            AmountSeparator1 = verifyColumn.AmountSeparator1;
            AmountSeparator2 = verifyColumn.AmountSeparator2;
            RegionType = verifyColumn.RegionType;
        }

        internal VerifyField(string name, int groupIndex, int index, DNode columnNode, VerifyDocument verifyDocument)
            : this (name, groupIndex, index, verifyDocument)
        {
            ColumnNode = columnNode;
            IsTableColumn = true;

            VerifyDocument.VerifyController.Platform.Invoke(() =>
            {
                // The region type comes from the region template with the same name as the column,
                // so the column name must match a configured template.
                RegionType = VerifyDocument.VerifyController.Platform.DCoreController.Config.CID.RegionTemplates[Name].RegionType;
                if (RegionType == Zendelor.DCID.Interop.ERegionType.VREG_Y_FIELD_AMOUNT)
                {
                    IDecimalTemplate param = (IDecimalTemplate)
                        VerifyDocument.VerifyController.Platform.DCoreController.Config.CID.RegionTemplates[Name].RegionParameter;
                    Precision = param.Precision;
                }
                else if (RegionType == Zendelor.DCID.Interop.ERegionType.VREG_Y_FIELD_DATE)
                {
                    Precision = 2;
                }
            });

            if (columnNode.GetDescendant("Col_Width") != null)
            {
                Width = columnNode.GetDescendant("Col_Width").GetValueInt();
            }
            // if no autoselect is set, we try to find an autoselect flag in the old dataset form
            DNode autoSelectNode = columnNode.GetDescendant("Col_Autoselect");
            // Col_Autoselect takes precedence. The older Autoselect node is read only when the new
            // one is absent. If neither exists, the value set from the template stays, otherwise
            // false.
            if (autoSelectNode == null)
            {
                DNode oldAutoselectNode = columnNode.GetDescendant("Autoselect");
                if (oldAutoselectNode != null)
                {
                    AutoSelect = oldAutoselectNode.GetValueBool();
                }
            }
            else
            {
                AutoSelect = autoSelectNode.GetValueBool();
            }
            // Each Col_ node, when present, overrides the default. Absent nodes leave 0, which the
            // getters then resolve from configuration.
            DNode dateFormatNode = columnNode.GetDescendant("Col_DateFieldFormat");
            if (dateFormatNode != null)
            {
                DateFormat = (EVerifyDateFieldFormat)dateFormatNode.GetValueInt();
            }
            DNode dateSeparatorNode = columnNode.GetDescendant("Col_DateSeparator");
            if (dateSeparatorNode != null)
            {
                DateSeparator = dateSeparatorNode.GetValueInt();
            }
            DNode amount1Seperator = columnNode.GetDescendant("Col_AmountSeparator1");
            if (amount1Seperator != null)
            {
                AmountSeparator1 = amount1Seperator.GetValueInt();
            }
            DNode amount2Seperator = columnNode.GetDescendant("Col_AmountSeparator2");
            if (amount2Seperator != null)
            {
                AmountSeparator2 = amount2Seperator.GetValueInt();
            }
            DNode displayNameNode = columnNode.GetDescendant("Col_DisplayName");
            // Without Col_DisplayName, the column shows its plain name.
            DisplayName = displayNameNode == null ? name : displayNameNode.GetValueString();
        }

        #endregion
        #endregion

        #region public properties

        /// <summary>
        /// Gets the verify document, that contains this field.
        /// </summary>
        public VerifyDocument VerifyDocument
        {
            get;
            private set;
        }

        /// <summary>
        /// Gets or sets the snippet field.
        /// </summary>
        public SnippetField SnippetField
        {
            get;
            set;
        }

        /// <summary>
        /// Gets the parent node of this node. Defined for fields in tables which refers to its column.
        /// </summary>
        public VerifyField Parent
        {
            get;
            private set;
        }

        /// <summary>
        /// Gets a value indicating this Field is a column inside a table
        /// </summary>
        public bool IsTableColumn
        {
            get;
            set;
        }

        /// <summary>
        /// Gets a value indicating this Field is a cell inside a table
        /// </summary>
        public bool IsTableCell
        {
            get;
            set;
        }

        /// <summary>
        /// Gets the group index.
        /// </summary>
        public int VerifyGroupIndex
        {
            get;
            private set;
        }

        /// <summary>
        /// Gets the index. Fields are returned in ascending order by group and index within this group.
        /// </summary>
        public int Index
        {
            get;
            private set;
        }

        /// <summary>
        /// Gets the name.
        /// </summary>
        public string Name
        {
            get;
            private set;
        }

        /// <summary>
        /// Gets or sets the control for tables
        /// </summary>
        public Zendelor.Verify.Interop.IControl COMControl
        {
            get;
            set;
        }

        /// <summary>
        /// Gets or sets the active cell for tables
        /// </summary>
        public Zendelor.Verify.Interop.IControl ActiveCell
        {
            get;
            set;
        }

        public bool IsTable
        {
            get;
            set;
        }

        /// <summary>
        /// Gets a value 'this instance's ReadOnly flag in the javascript code is old and has to be updated
        /// </summary>
        public bool ReadOnlyFlagChanged
        {
            get;
            set;
        }
        /// <summary>
        /// Gets or sets a value 'this instance's ReadOnly flag in the verify-gui
        /// </summary>
        public bool ReadOnly
        {
            get
            {
                return _readOnly;
            }
            set
            {
                _readOnly = value;
                // The change flag is raised on every assignment, even when the value is the same,
                // so the GUI copy gets refreshed.
                ReadOnlyFlagChanged = true;
            }
        }

        /// <summary>
        /// Gets the row index, represents the 'y' position inside the table,
        /// is set when this node is initialized
        /// </summary>
        public int RowIndex
        {
            get;
            private set;
        }

        /// <summary>
        /// Gets the precision of an amount field
        /// </summary>
        public int Precision
        {
            get;
            private set;
        }

        /// <summary>
        /// Gets the VerifyRegionType.
        /// </summary>
        public Zendelor.DCID.Interop.ERegionType RegionType
        {
            get;
            private set;
        }

        /// <summary>
        /// Gets the column name in DB
        /// </summary>
        public string ColumnNameInDB
        {
            get;
            private set;
        }

        /// <summary>
        /// Gets the table name in the database
        /// </summary>
        public string TableNameInDB
        {
            get;
            private set;
        }

        /// <summary>
        /// Sets the database fields/column name which represents this field.
        /// </summary>
        /// <param name="tableName">Name of the database table.</param>
        /// <param name="columnName">Name of database column (this fields data).</param>
        public void SetDBMatchFunction(string tableName, string columnName)
        {
            SetCompletionListSource(CompletionListSource.FieldInDB, true);
            ColumnNameInDB = columnName;
            TableNameInDB = tableName;
        }

        /// <summary>
        /// Sets the passed Completionlist source to the passed value in this instance's _completionListSrc field.
        /// </summary>
        public void SetCompletionListSource(CompletionListSource source, bool value)
        {
            if (value)
            {
                // Setting a flag that is already set changes nothing.
                if ((_completionListSrc & source) != source)
                {
                    _completionListSrc |= source;
                }
            }
            else
            {
                // XOR runs only when every bit of source is present, so here it always clears and
                // never toggles. If only some bits of a combined value are set, nothing is
                // cleared. Example: src = FreeText (8), clear FreeText|FieldInDB (12): 8 & 12 = 8
                // ≠ 12, so src stays 8.
                if ((_completionListSrc & source) == source)
                {
                    _completionListSrc ^= source;
                }
            }
        }

        /// <summary>
        /// Determines whether [is completion list source set] [the specified source].
        /// </summary>
        /// <param name="source">The source.</param>
        /// <returns>
        ///   <c>true</c> if [is completion list source set] [the specified source]; otherwise, <c>false</c>.
        /// </returns>
        public bool IsCompletionListSourceSet(CompletionListSource source)
        {
            // None needs an equality test, because (x & 0) == 0 would be true for every x.
            if (source == CompletionListSource.None)
            {
                return _completionListSrc == CompletionListSource.None;
            }
            else
            {
                return (_completionListSrc & source) == source;
            }
        }

        /// <summary>
        /// Gets the completion list of this field for f.e. the combo box.
        /// </summary>
        /// <value>The completion list.</value>
        public Dictionary<int, ListItem> CompletionList
        {
            get { return _completionList; }
        }

        /// <summary>
        /// Gets the completion list.
        /// </summary>
        internal IEnumerable<object> GetCompletionList()
        {
            IEnumerable<object> completionList = new List<object>();
            // Tables never get suggestions. Every path that finds nothing returns an empty list,
            // never null.
            if (!IsTable)
            {
                // Only the first source that is set counts, in the order alternatives, script,
                // database, free text. For example, if both FieldInDB and FreeText are set, only
                // the database is asked.
                if (IsCompletionListSourceSet(CompletionListSource.ShowFieldAlternatives))
                {
                    List<ListItem> listItems = new List<ListItem>();
                    foreach(IValue alternative in ((IField)Region).Alternatives)
                    {
                        var item = new ListItem(_lfndIndex)
                            {
                                Text = alternative.Text
                            };
                        item.PageIndex = alternative.SheetIndex;
                        item.SetBoxCoordinates(
                            alternative.BoundingBox.Left,
                            alternative.BoundingBox.Top,
                            alternative.BoundingBox.Right,
                            alternative.BoundingBox.Bottom);
                        listItems.Add(item);
                        // _lfndIndex only ever grows, so each suggestion gets a key that is unique
                        // within this field. _completionList keeps the items from earlier calls
                        // too, so SetFieldText can still resolve an index the GUI received before.
                        _completionList[_lfndIndex++] = item;
                    }
                    completionList = listItems.ToArray();
                }
                else if (IsCompletionListSourceSet(CompletionListSource.ScriptCompletionsEnabled))
                {
                    completionList = VerifyDocument.VerifyController.VerifyScripting.OnGetFieldCompletion(Region).ToArray();
                }
                else if (IsCompletionListSourceSet(CompletionListSource.FieldInDB))
                {
                    object matchResult = null;
                    VerifyDocument.VerifyController.Platform.Invoke(() =>
                        {
                            // The database is searched with the field's current text, in the
                            // single configured column.
                            matchResult = VerifyDocument.VerifyController.Platform.DCoreController.Utilities.CATDatabase.FullMatch(TableNameInDB, new string[] { ColumnNameInDB }, new string[] { Text }, new int[] { 6 }, 100);
                        });
                    if (matchResult != null)
                    {
                        var rows = new Dictionary<int, string>();
                        VerifyDocument.VerifyController.Platform.Invoke(() =>
                        {
                            // Null entries in the match result are skipped. A text that already
                            // appeared is dropped, so each value is listed once and the first row
                            // number found wins.
                            foreach (object res in (object[])matchResult)
                            {
                                if (res != null)
                                {
                                    var rowNo = (int)res;
                                    var value = VerifyDocument.VerifyController.Platform.DCoreController.Utilities.CATDatabase.Select(TableNameInDB, ColumnNameInDB, rowNo);
                                    if (!rows.ContainsValue(value))
                                    {
                                        rows.Add(rowNo, value);
                                    }
                                }
                            }
                        });
                        // Database suggestions are plain strings, not ListItems. They carry no box
                        // or page and are not added to _completionList, so they cannot be picked
                        // by index in SetFieldText.
                        completionList = rows.Values.ToArray();
                    }
                }
                else
                {
                    // With no current page, the free-text source yields an empty list.
                    if (VerifyDocument.CurrentPage != null)
                    {
                        var matchResults = VerifyDocument.CurrentPage.MatchFreeTextEntries(this);
                        if (matchResults != null)
                        {
                            List<ListItem> listItems = new List<ListItem>();
                            foreach (ITxtBox txt in (object[])matchResults.Completions)
                            {
                                var item = new ListItem(_lfndIndex)
                                {
                                    Text = txt.String
                                };
                                item.SetBoxCoordinates(
                                    txt.Box.GetLeft(),
                                    txt.Box.GetTop(),
                                    txt.Box.GetRight(),
                                    txt.Box.GetBottom());
                                item.PageIndex = txt.Page;
                                listItems.Add(item);
                                _completionList[_lfndIndex++] = item;
                            }
                            List<object> resList = new List<object>();
                            foreach (ListItem item in listItems)
                            {
                                resList.Add(item);
                            }
                            completionList = resList;
                        }
                    }
                }
            }
            return completionList;
        }

        public DBRows GetDBData(string[] keys, string[] values)
        {
            // Returns null until GetFieldDBUIConfiguration has built the column list.
            if (_itemList == null)
            {
                return null;
            }
            // Search values from the previous call are cleared first, so a column left out of this
            // call is not searched with an old value.
            foreach (DBColumn column in _itemList)
            {
                column.SearchValue = string.Empty;
            }
            for (int i = 0; i < keys.Length; i++)
            {
                string key = keys[i];
                string val = values[i];
                // we have to assign the specific search value to the right column.
                if (key.StartsWith("FI_"))
                {
                    key = key.Substring("FI_".Length);
                    var dbColumn = _itemList.GetDBColumnByColumnName(key);
                    dbColumn.SearchValue = val;
                }
            }
            return DBMatch.GetData(_itemList, VerifyDocument.VerifyController);
        }

        public DBColumns GetFieldDBUIConfiguration()
        {
            var template = VerifyDocument.VerifyController.VerifyScripting.OnPrepareDBSearch((IField)Region);
            // This replaces the cached column list that GetDBData and LastDBItemList use.
            _itemList = DBMatch.GetDBUIConfiguration(template, VerifyDocument.VerifyController);
            return _itemList;
        }

        /// <summary>
        /// The last database item list
        /// </summary>
        /// <value>The last DB item list.</value>
        public DBColumns LastDBItemList
        {
            get
            {
                return _itemList;
            }
        }

        public bool CustomDBEnabled
        {
            get;
            set;
        }

        public string DisplayName
        {
            get;
            set;
        }

        public int GUIRowIndex
        {
            get;
            private set;
        }

        public int GUIColumnIndex
        {
            get;
            private set;
        }
        #endregion

        #region supported interop members

        /// <summary>
        /// Gets the Format of Date Fields.
        /// </summary>
        public EVerifyDateFieldFormat DateFormat
        {
            get
            {
                return getDateFormat();
            }
            private set
            {
                _dateFormat = value;
            }
        }

        /// <summary>
        /// Gets the Amount Separator 1
        /// </summary>
        public int AmountSeparator1
        {
            get
            {
                return getAmountSeparator1();
            }
            private set
            {
                _amountSeparator1 = value;
            }
        }

        /// <summary>
        /// Gets the Amount Separator 2
        /// </summary>
        public int AmountSeparator2
        {
            get
            {
                return getAmountSeparator2();
            }
            private set
            {
                _amountSeparator2 = value;
            }
        }

        /// <summary>
        /// Gets the Date Separator
        /// </summary>
        public int DateSeparator
        {
            get
            {
                return getDateSeparator();
            }
            private set
            {
                _dateSeparator = value;
            }
        }

        public string Text
        {
            get
            {
                // value doesn't have subnodes (*.fid.osd)
                return ((IField)Region).Value.Text;
            }
            set
            {
                // The setter counts as a script edit with no picked suggestion, so OnFieldChanged
                // is not raised and the box stays unchanged.
                SetFieldText(value, true, -1);
            }
        }

        private EVerifyDateFieldFormat getDateFormat()
        {
            // The value falls back from the field's own setting to the base configuration.
            // FORMAT_0 counts as unset.
            EVerifyDateFieldFormat formatString = _dateFormat;
            // when we arrive at the parent complex type, we try to get the setting from its parent type if possible
            if (formatString == EVerifyDateFieldFormat.VERIFY_INTERPRET_AS_FORMAT_0)
            {
                VerifyDocument.VerifyController.Platform.Invoke
                (
                        () =>
                        {
                            formatString = VerifyDocument.VerifyController.Platform.DCoreController.Config.CID.BaseConfiguration.Verify.DateFieldFormat;
                        }
                );
            }
            return formatString;
        }

        private int getDateSeparator()
        {
            // Zero means unset. The lookup order is field, then base configuration, then the fixed
            // default. Example: _dateSeparator 0 and a configured 0 give 46.
            int dateSeparator = _dateSeparator;
            // when we arrive at the parent complex type, we try to get the setting from its parent type if possible
            if (dateSeparator == 0)
            {
                VerifyDocument.VerifyController.Platform.Invoke
                (
                    () =>
                    {
                        // IVerifyConfiguration.DateSeparator
                        dateSeparator = VerifyDocument.VerifyController.Platform.DCoreController.Config.CID.BaseConfiguration.Verify.DateSeparator;
                    }
                );
                if (dateSeparator == 0)
                {
                    // Used only when neither the field nor the configuration gives a separator.
                    dateSeparator = 46; // adjust default to german dates
                }
            }
            return dateSeparator;
        }

        private int getAmountSeparator1()
        {
            int amountSeparator1 = _amountSeparator1;
            // Same fallback chain as the date separator: field, then configuration, then 44.
            if (amountSeparator1 == 0)
            {
                VerifyDocument.VerifyController.Platform.Invoke
                (
                        () =>
                        {
                            amountSeparator1 = VerifyDocument.VerifyController.Platform.DCoreController.Config.CID.BaseConfiguration.Verify.AmountSeparator1;
                        }
                );
                if (amountSeparator1 == 0)
                {
                    amountSeparator1 = 44; // adjust default to german amounts
                }
            }
            return amountSeparator1;
        }

        private int getAmountSeparator2()
        {
            int amountSeparator2 = _amountSeparator2;
            // Same fallback chain: field, then configuration, then 46.
            if (amountSeparator2 == 0)
            {
                VerifyDocument.VerifyController.Platform.Invoke
                (
                        () =>
                        {
                            amountSeparator2 = VerifyDocument.VerifyController.Platform.DCoreController.Config.CID.BaseConfiguration.Verify.AmountSeparator2;
                        }
                );
                if (amountSeparator2 == 0)
                {
                    amountSeparator2 = 46; // adjust default to german amounts
                }
            }
            return amountSeparator2;
        }/// <summary>
        /// Sets the text.
        /// </summary>
        /// <param name="newText">The text.</param>
        public void SetFieldText(string newText, bool fromScript, int listItem)
        {
            // Everything that touches the field region runs inside Platform.Invoke, like every
            // other platform access in this class.
            VerifyDocument.VerifyController.Platform.Invoke(() =>
            {
                IField field = (IField)Region;

                VerifyDocument.IsModified = true;

                field.Value.Text = newText;

                // -1 means no suggestion was picked. Any other value must be a key handed out by
                // GetCompletionList. An unknown key keeps the previous box and sheet and only
                // changes the text.
                if (listItem != -1)
                {
                    ListItem list_item = null;
                    if (this.CompletionList.TryGetValue(listItem, out list_item))
                    {
                        field.Value.BoundingBox.SetCoordinates(list_item.Box.Left, list_item.Box.Top, list_item.Box.Right, list_item.Box.Bottom);
                        field.Value.SetSheetRef(list_item.PageIndex, ESheetSide.ESheetSide_front);
                    }
                }
                
                // Revalidation runs after the text and any box or sheet are written, so the
                // validator sees the new value and its position.
                VerifyDocument.VerifyController.Platform.DCoreController.Validator.RevalidateRegion(field);

                // Scripts are told about the change only when it did not come from a script. A
                // script that sets a field's text therefore does not trigger its own change
                // handler again.
                if (!fromScript)
                {
                    VerifyDocument.VerifyController.VerifyScripting.OnFieldChanged();
                }

                // A locked document is never re-evaluated here, although the new text, box and
                // sheet above have already been written to it.
                if ((VerifyDocument.SuperDoc.State != EDocState.EDocState_locked))
                {
                    // State is compared and coded via an enum property of the RID (ERIDState) and the SuperDoc (EDocState) 
                    // You can't compare them directly as the mapping isnt one-by-one, so compare if they're "above/below" a certain limit:
                    bool reevalResultState = (((int)VerifyDocument.Result.State > (int)ERIDState.RIDState_computeddoubt)
                                        && (VerifyDocument.SuperDoc.State <= EDocState.EDocState_partiallylocked));
                    bool reevalResultState2 = (((int)VerifyDocument.Result.State < (int)ERIDState.RIDState_computeddoubt)
                                        && (VerifyDocument.SuperDoc.State >= EDocState.EDocState_partiallylocked));
                    if (reevalResultState || reevalResultState2)
                    {
                        VerifyDocument.VerifyController.Platform.DCoreController.DocHandler.TranslateResultState(VerifyDocument.Result, VerifyDocument.SuperDoc);
                        VerifyDocument.VerifyController.Platform.DCoreController.Validator.EvaluateAscendingTree(VerifyDocument.SuperDoc);
                    }
                }
            });
        }

        #endregion

        #region raw gui information for templatefiles for the web gui
        /// <summary>
        /// Gets or sets a value indicating whether this field is visible.
        /// </summary>
        public bool IsVisible
        {
            get;
            set;
        }

        /// <summary>
        /// Gets the region.
        /// </summary>
        public IRegion Region
        {
            get;
            private set;
        }

        /// <summary>
        /// Gets the cid verify field.
        /// </summary>
        public IVerifyField CIDVerifyField
        {
            get
            {
                return _cidVerifyField;
            }
            private set
            {
                _cidVerifyField = value;

                Width = _cidVerifyField.Width;
                AutoSelect = _cidVerifyField.Autoselect;
                // items not considered by OCV and colver for keybindings:
                // Readonly, EditOnly , LineEditActivate
                Alignment = _cidVerifyField.Alignment;
                DateFormat = _cidVerifyField.DateFieldFormat;
                AmountSeparator1 = _cidVerifyField.Separator1;
                AmountSeparator2 = _cidVerifyField.Separator2;
            }
        }

        /// <summary>
        /// Gets the alignment.
        /// </summary>
        public EVerifyFieldAlignment Alignment
        {
            get;
            private set;
        }

        /// <summary>
        /// Gets a value indicating whether [auto select].
        /// </summary>
        /// <value><c>true</c> if [auto select]; otherwise, <c>false</c>.</value>
        public bool AutoSelect
        {
            get;
            internal set;
        }
        /// <summary>
        /// Gets the width.
        /// </summary>
        /// <value>The width.</value>
        public int Width
        {
            get;
            internal set;
        }

        /// <summary>
        /// Gets the image for this field.
        /// </summary>
        /// <value>
        /// The image.
        /// </value>
        public System.Drawing.Image GetImageForField(string imageSource)
        {
            if (SnippetField != null)
            {
                // get the sheet back and then get the unsnippeted page
                VerifyPage snippetPage = VerifyDocument.VerifyController.JobController.GetVerifyPageById(VerifyDocument.SuperDoc.Children[SnippetField.SheetIndex].Id);

                var img = snippetPage.GetPageImage(imageSource);

                if (img != null)
                {
                    Rectangle Sheet = new Rectangle(0, 0, img.Size.Width, img.Size.Height);
                    if (Sheet.IntersectsWith(SnippetField.OriginalRect))
                    {
                        return ImageProcessing.BitmapFromBitmap(img, SnippetField.OriginalRect);
                    }
                }
            }
            return null;
        }

        #endregion

        #region table methods

        /// <summary>
        /// Gets the table column from this instance if this instance is a cell, otherwise null.
        /// </summary>
        public VerifyField VerifyColumn
        {
            get;
            set;
        }

        private DNode ColumnNode
        {
            get;
            set;
        }

        /// <summary>
        /// Gets the columns of this instance.
        /// </summary>
        public List<VerifyField> Columns
        {
            get
            {
                return _columns;
            }
        }

        public List<VerifyRow> Rows
        {
            get
            {
                return _rows;
            }
        }

        /// <summary>
        /// adds a column to this instance if this instance is a table.
        /// </summary>
        /// <param name="columnName">Name of the column.</param>
        /// <param name="columnNode">The column node.</param>
        /// <returns></returns>
        public VerifyField AddColumn(string columnName, DNode columnNode)
        {
            // Columns are created with group and index -1, because they are not ordered among the
            // document's fields.
            VerifyField column = new VerifyField(columnName, -1, -1, columnNode, VerifyDocument);
            _columns.Add(column);
            return column;
        }

        /// <summary>
        /// adds a row to this instance if this instance is a table.
        /// </summary>
        /// <param name="rowRID">The row RID.</param>
        /// <returns></returns>
        public VerifyRow AddRow(IRow rowRID)
        {
            VerifyRow row = new VerifyRow(rowRID);
            _rows.Add(row);
            return row;
        }

        #endregion

        #region sub enums
        #region former cid enums

        /// <summary>
        /// Represents the different sources of the completion list for a certain field.
        /// </summary>
        [Flags]
        public enum CompletionListSource
        {
            None = 0,
            ShowFieldAlternatives = 1,
            ScriptCompletionsEnabled = 2,
            FieldInDB = 4,
            FreeText = 8
        }

        /// <summary>
        /// UI field types used in old UIManager
        /// </summary>
        public enum UIFieldType
        {
            TextBox = 0,
            Combobox = 1,
            List = 2,
            Table = 3
        }

        #endregion
        #endregion

    }
}
