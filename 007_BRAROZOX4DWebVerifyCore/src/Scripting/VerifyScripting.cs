/*
 * Bridges verify-side events to handlers in the platform script manager. Each event method packs
 * its arguments into an object array and hands them, with a name from Events, to CallScript.
 * CallScript runs the work through VerifyController.Platform.Invoke, fires the event and returns
 * whatever the handler put in its result. Around that call it can reset region shadow state,
 * forwards menu changes as a client event and, when a table region changed, rebuilds the document
 * and restores the group, field, row and page. Several wrappers turn an unusable script result
 * into a default.
 */
using Zendelor.DCore.Interop;
using Zendelor.DRecoResult.Interop;
using Zendelor.DRID.Interop;
using Zendelor.Verify.Interop;
using BRAROZO.X4D.WebVerify.Core.Controller;
using BRAROZO.X4D.WebVerify.Core.Data;
using BRAROZO.X4D.WebVerify.Core.InterfaceImpl;
using System;
using System.Collections.Generic;
using System.Linq;

namespace BRAROZO.X4D.WebVerify.Core.Scripting
{
    public class VerifyScripting
    {
        /// <summary>
        /// Event names passed unchanged to FireCompEvent and CompEventHandlerExists as the handler
        /// names to look up.
        /// </summary>
        public static class Events
        {
            public static string OnJobListPrepare = "OnJobListPrepare";
            public static string OnCreateField = "OnCreateField";
            public static string OnGetFieldDisplayName = "OnGetFieldDisplayName";
            public static string OnGetDocumentDisplayName = "OnGetDocumentDisplayName";
            public static string OnStart = "OnStart";
            public static string OnGroupCreated = "OnGroupCreated";
            public static string OnDocEnter = "OnDocEnter";
            public static string OnDocExit = "OnDocExit";
            public static string OnJobLoad = "OnJobLoad";
            public static string OnFieldExit = "OnFieldExit";
            public static string OnLeaveIncompleteDoc = "OnLeaveIncompleteDoc";
            public static string OnLeaveIncompleteJob = "OnLeaveIncompleteJob";
            public static string OnFieldGetCompletions = "OnFieldGetCompletions";
            public static string OnFieldChange = "OnFieldChange";
            public static string OnFieldActivated = "OnFieldActivated";
            public static string OnPrepareDBSearch = "OnPrepareDBSearch";
            public static string OnSelectRow = "OnSelectRow";
            public static string OnSelectImageRectEx = "OnSelectImageRectEx";
            public static string OnLeaveSuperDoc = "OnLeaveSuperDoc";
            public static string OnAddTableRow = "OnAddTableRow";
            public static string OnDeleteTableRow = "OnDeleteTableRow";
            public static string OnEndNavigation = "OnEndNavigation";
            public static string OnMouseClickEx = "OnMouseClickEx";
            public static string OnPeekText = "OnPeekText";
            public static string OnJobCancel = "OnJobCancel";
            public static string OnJobCommit = "OnJobCommit";

        }

        VerifyController _verifyController;
        public VerifyScripting(VerifyController ctrl)
        {
            _verifyController = ctrl;
        }

        /// <summary>
        /// Events fired with false skip the shadow-state reset and the table rebuild in CallScript;
        /// the row and job events below pass true.
        /// </summary>
        public void OnEndNavigation(ENavigationMode mode)
        {
            this.CallScript(Events.OnEndNavigation, false, new object[] { mode });
        }
        public void OnDeleteTableRow(int rowIndex)
        {
            CallScript(Events.OnDeleteTableRow, true, new object[] { rowIndex });
        }

        public void OnAddTableRow(int rowIndex)
        {
            CallScript(Events.OnAddTableRow, true, new object[] { rowIndex });
        }

        public bool IsEventExists(string eventName)
        {
            bool result = false;
            // The lookup runs inside Platform.Invoke like the events themselves; result stays
            // false unless the delegate sets it.
            _verifyController.Platform.Invoke(() =>
            {
                result = _verifyController.Platform.DCoreController.ScriptManager.CompEventHandlerExists(eventName);
            });
            return result;
        }

        public bool IsFieldVisible(string fieldName)
        {
            // Any non-bool result counts as visible, including null when the handler gives nothing
            // or CallScript caught an error.
            object result = this.CallScript(Events.OnCreateField, true, new object[] { fieldName });
            if (!(result is bool))
            {
                return true;
            }
            return (bool)result;
        }

        public object OnPeekText(Zendelor.Verify.Interop.IControl control, RectImpl rect, TextItemsImpl textItems, int keys)
        {
            return this.CallScript(Events.OnPeekText, false, new object[] { control, rect, textItems, keys });
        }

        public void OnMouseClickEx(int x, int y, int flags)
        {
            this.CallScript(Events.OnMouseClickEx, false, new object[] { x, y, flags });
        }

        public object OnSelectImageRectEx(int x1, int y1, int x2, int y2, int flags)
        {
            // The constructor takes x1, x2, y1, y2, so the arguments are regrouped by axis here;
            // the script receives the rectangle and the flags.
            var rect = new RectImpl(x1, x2, y1, y2);
            return this.CallScript(Events.OnSelectImageRectEx, false, new object[] { rect, flags });
        }

        public void OnJobListPrepare(Zendelor.LibDGraph2.Interop.DGraph dgJobList)
        {
            this.CallScript(Events.OnJobListPrepare, true, new object[] { dgJobList });
        }

        public string OnGetDocumentDisplayName(string documentName)
        {
            // Any non-null result is accepted via ToString, so a handler returning 42 names the
            // document "42"; null keeps the original name.
            object result = this.CallScript(Events.OnGetDocumentDisplayName, true, new object[] { documentName });
            if (result != null)
            {
                return result.ToString();
            }
            return documentName;
        }

        public string GetFieldDisplayNameFromScript(string fieldName)
        {
            // Only a string replaces the field name, so a handler returning 42 leaves fieldName
            // unchanged, unlike the document display name.
            object result = this.CallScript(Events.OnGetFieldDisplayName, true, new object[] { fieldName });
            if (!(result is string))
            {
                return fieldName;
            }
            return result.ToString();
        }

        public void OnStart()
        {
            // The filter is cleared before the script runs, so the OnStart handler starts with no
            // filter set.
            _verifyController.ConfigurationController.SuperDocFilterProperty = null;
            this.CallScript(Events.OnStart, true, new object[] { });
        }

        public void OnGroupCreated()
        {
            this.CallScript(Events.OnGroupCreated, true, new object[] { });
        }

        public void OnJobLoad()
        {
            this.CallScript(Events.OnJobLoad, true, new object[] { });
        }
        public void OnJobCommit()
        {
            this.CallScript(Events.OnJobCommit, true, new object[] { });
        }

        public void OnJobCancel()
        {
            this.CallScript(Events.OnJobCancel, true, new object[] { });
        }

        public void OnDocEnter()
        {
            this.CallScript(Events.OnDocEnter, true, new object[] { });
        }

        public object OnLeaveIncompleteDoc()
        {
            return this.CallScript(Events.OnLeaveIncompleteDoc, true, new object[] { });
        }

        public object OnLeaveIncompleteJob()
        {
            return this.CallScript(Events.OnLeaveIncompleteJob, true, new object[] { });
        }

        public object OnFieldExit(IRegion region)
        {
            return this.CallScript(Events.OnFieldExit, false, new object[] { region });
        }

        public void OnDocExit()
        {
            // The bool binds to the params array, so the handler receives one argument, true.
            this.CallScript(Events.OnDocExit, true, true);
        }
        public void OnFieldChanged()
        {
            // COMControl is the wrapper EditViewImpl.AddControl stored on the field; these field
            // events read CurrentField, so a current field must exist.
            this.CallScript(Events.OnFieldChange, false, new object[] { _verifyController.CurrentDocument.CurrentField.COMControl });
        }

        public void OnFieldActivated()
        {
            this.CallScript(Events.OnFieldActivated, false, new object[] { _verifyController.CurrentDocument.CurrentField.COMControl });
        }

        /// <summary>
        /// Passes the current field's region together with the selected row id.
        /// </summary>
        public void OnSelectRow(string rowId)
        {
            this.CallScript(Events.OnSelectRow, false, new object[] { _verifyController.CurrentDocument.CurrentField.Region, rowId });
        }

        public object OnPrepareDBSearch(IField field)
        {
            return this.CallScript(Events.OnPrepareDBSearch, true, new object[] { field });
        }

        public IEnumerable<string> OnGetFieldCompletion(IRegion region)
        {
            var result = this.CallScript(Events.OnFieldGetCompletions, true, new object[] { region });
            var list = new List<string>();
            if (result != null)
            {
                // The result is treated as an object array. Null entries are dropped and the rest
                // are converted with ToString, so {"a", null, 3} gives "a" and "3". A null result
                // gives an empty list.
                foreach (var s in (object[])result)
                {
                    if (s != null)
                    {
                        list.Add(s.ToString());
                    }
                }
            }
            return list;
        }

        /// <summary>
        /// reesetShadowState turns on both the pre-event ResetShadowState(0) on every region and
        /// the post-event change scan. The delegate writes result, which is returned after
        /// Platform.Invoke completes.
        /// </summary>
        public object CallScript(string eventName, bool reesetShadowState, params object[] params1)
        {
            object result = null;
            _verifyController.Platform.Invoke(() =>
            {
                try
                {
                    // Paired with the ValueChanged[0] scan below: shadow state is reset on every
                    // region of the current result before the handler runs.
                    if (reesetShadowState)
                    {
                        if (_verifyController.CurrentDocument != null)
                        {
                            if (_verifyController.CurrentDocument.Result != null)
                            {
                                foreach (IRegion item in _verifyController.CurrentDocument.Result.Regions)
                                {
                                    item.ResetShadowState(0);
                                }
                            }
                        }
                    }
                    object oResult = null;

                    // FireCompEvent takes the arguments by ref, so a local reference to the array
                    // is passed.
                    object[] p = params1;
                    _verifyController.Platform.DCoreController.ScriptManager.FireCompEvent(eventName, ref oResult, ref p);
                    // result is set before the follow-up steps, so a later exception still returns
                    // the script's value.
                    result = oResult;
                    // When MenuController.IsModified is set after the handler, one
                    // ConfigurationChanged client event is fired and the flag cleared, so the next
                    // call does not fire it again.
                    if (_verifyController.MenuController.IsModified)
                    {
                        _verifyController.EventController.FireClientEvent("ConfigurationChanged", null);
                        _verifyController.MenuController.IsModified = false;
                    }

                    if (_verifyController.CurrentDocument != null)
                    {
                        if (_verifyController.CurrentDocument.Result != null)
                        {
                            if (reesetShadowState)
                            {
                                bool tableChange = false;
                                // Any changed region marks the document modified. The scan stops
                                // at the first changed table region, since one is enough to
                                // trigger the rebuild.
                                foreach (IRegion item2 in _verifyController.CurrentDocument.Result.Regions)
                                {
                                    if (item2.ValueChanged[0])
                                    {
                                        _verifyController.CurrentDocument.IsModified = true;
                                        if (item2.RegionType == ERegionType.rtTable)
                                        {
                                            tableChange = true;
                                            break;
                                        }
                                    }
                                }
                                if (tableChange)
                                {
                                    Logger.Instance.LogDebug("CallScript " + eventName + ": recreateDocument enter", new object[] { });
                                    // Saves the position before ActivateDocument(false) rebuilds
                                    // the document; -1 and empty strings mean nothing was saved.
                                    int groupIndex = -1;
                                    string currentFieldName = string.Empty;
                                    string currentPageId = string.Empty;
                                    string currentGroupId = _verifyController.CurrentDocument.SuperDoc.Id;
                                    string currentTableFieldName = string.Empty;
                                    int rowIndex = -1;

                                    if (_verifyController.CurrentDocument.CurrentPage != null)
                                    {
                                        currentPageId = _verifyController.CurrentDocument.CurrentPage.SuperDoc.Id;
                                    }

                                    if (_verifyController.CurrentDocument.CurrentGroup != null)
                                    {
                                        groupIndex = _verifyController.CurrentDocument.CurrentGroup.Index;
                                    }

                                    // With no current field the access throws and the name falls
                                    // back to empty, which later sends focus to the first field of
                                    // the group. A failure reading the parent clears the name as
                                    // well.
                                    try
                                    {
                                        currentFieldName = _verifyController.CurrentDocument.CurrentField.Name;
                                        if (_verifyController.CurrentDocument.CurrentField.IsTableCell)
                                        {
                                            currentTableFieldName = _verifyController.CurrentDocument.CurrentField.Parent.Name;
                                            rowIndex = _verifyController.CurrentDocument.CurrentField.RowIndex;
                                        }
                                    }
                                    catch (Exception)
                                    {
                                        currentFieldName = string.Empty;
                                    }

                                    _verifyController.CurrentDocument.ActivateDocument(false);
                                    // The validator is given the current result again after
                                    // reactivation.
                                    _verifyController.Platform.DCoreController.Validator.SetResult(_verifyController.CurrentDocument.Result);
                                    if (!string.IsNullOrEmpty(currentFieldName))
                                    {
                                        if (rowIndex != -1)
                                        {
                                            var tableField = _verifyController.CurrentDocument.GetFieldByName(currentTableFieldName);
                                            // A group index of -1, meaning none was saved, becomes
                                            // group 0.
                                            _verifyController.CurrentDocument.SetCurrentFieldGroup(groupIndex == -1 ? 0 : groupIndex, false);
                                            if (tableField.Rows.Count != 0)
                                            {
                                                // Clamps to the last row when rows were removed: a
                                                // saved row 5 in a table now holding 3 rows becomes
                                                // row 2. An empty table leaves no field selected.
                                                if (tableField.Rows.Count <= rowIndex)
                                                {
                                                    rowIndex = tableField.Rows.Count - 1;
                                                }
                                                _verifyController.CurrentDocument.SetCurrentField(currentTableFieldName, currentFieldName, rowIndex);
                                            }
                                        }
                                        else
                                        {
                                            _verifyController.CurrentDocument.SetCurrentFieldGroup(groupIndex == -1 ? 0 : groupIndex, false);
                                            _verifyController.CurrentDocument.SetCurrentField(currentFieldName);
                                        }
                                    }
                                    else
                                    {
                                        _verifyController.CurrentDocument.SetCurrentFieldGroup(groupIndex == -1 ? 0 : groupIndex, setFocusToFirstField: true);
                                    }

                                    // The page is looked up again by its saved id; when no page
                                    // was current, the empty id is passed as is.
                                    _verifyController.CurrentDocument.SetCurrentPage(_verifyController.JobController.GetVerifyPageById(currentPageId));
                                    _verifyController.CurrentDocument.IsModified = true;
                                    Logger.Instance.LogDebug("CallScript " + eventName + ": recreateDocument exit", new object[] { });
                                }
                            }
                        }
                    }
                }
                catch (Exception ex)
                {
                    // Errors inside the script call are logged and reported as non-critical
                    // instead of reaching the caller, so result is null unless the handler had
                    // already returned a value.
                    Logger.Instance.LogException(ex);
                    _verifyController.EventController.FireUncriticalError(ex);
                }
            });
            return result;
        }
    }
}
