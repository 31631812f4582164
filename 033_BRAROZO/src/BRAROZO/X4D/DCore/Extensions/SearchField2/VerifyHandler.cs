/*
 * Responds to events from the verification component. It configures edit controls when a group
 * opens, trims chosen values and fills dependent fields, and supplies and consumes a database
 * search dialog. Each handler receives the event's arguments as ref objects, looks the region up
 * in the engine's SearchFields, and works out the effective search type, which for KeyValue fields
 * is the type of step "1". A handler returns false when the field isn't its concern.
 * OnPrepareDBSearch builds the dialog parameters, and OnSelectRow passes the chosen row to
 * fillSubfields, which writes database values into the result and revalidates it. After Dispose,
 * every handler throws ObjectDisposedException.
 */
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

using Zendelor.Verify.Interop;
using Zendelor.XClassify.Configurator.SearchFields2.BusinessEntities;
using Settings = TalneNo.X4D.SearchFieldConfig.Settings;

namespace BRAROZO.X4D.DCore.Extensions.SearchField2
{
    internal class VerifyHandler : IDisposable
    {
        /// <summary>
        /// Bit flags. Fuzzy is zero, meaning no other flag is set, and the rest combine with OR;
        /// for example, Exact | NoCase = 3.
        /// </summary>
        [Flags]
        private enum xEDBSearchMode
        {
            Fuzzy = 0,
            Exact = 1 << 0,
            NoCase = 1 << 1,
            Completion = 1 << 2,
            Globbing = 1 << 3,
            WordWise = 1 << 4
        }

        /// <summary>
        /// Set by Dispose even when releasing the COM object fails; each event handler checks it
        /// first.
        /// </summary>
        private bool _disposed;
        private IVerifyCore _v;
        private SFEngine _e;

        /// <summary>
        /// Explicit implementation, so it is reached only through an IDisposable reference or a
        /// using block. Release errors are traced, not rethrown.
        /// </summary>
        void IDisposable.Dispose()
        {
            Extender.safeTrace("SFEngine::Dispose", "");
            try
            {
                try
                {
                    if (_v != null)
                    {
                        Extender.safeTrace("Dispose", "dispose _v");
                        System.Runtime.InteropServices.Marshal.ReleaseComObject(_v);
                        _v = null;
                    }
                }
                catch (System.Exception Exception)
                {
                    Extender.safeTraceException("SFEngine::IDisposable.Dispose", Exception);
                }
            }
            finally
            {
                _disposed = true;
            }
        }

        public VerifyHandler(SFEngine engine, object component)
        {
            // _v stays null when component doesn't implement IVerifyCore.
            _v = (component as IVerifyCore);
            _e = engine;
        }

        /// <summary>
        /// Configures the controls of a newly created edit group in three passes over the same
        /// list. Pass one handles fields with an effective search type. Pass two handles fields
        /// whose SearchType is None and which no earlier field has claimed. Pass three applies the
        /// child settings that root fields listed for other fields. Returns false, after tracing,
        /// if any step throws.
        /// </summary>
        internal bool OnGroupCreated(ref object vResult, ref object vParams)
        {
            if (_disposed)
                throw new ObjectDisposedException("SearchField2::VerifyHandler");

            _e.trace_debug2("OnGroupCreated", "");
            try
            {
                // Roots are fields whose own settings were applied. Children map a field name to
                // the settings a root assigned to it.
                HashSet<string> handledRootFields = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
                Dictionary<string, Settings.VerifyFieldConfig> handledChildFields = new Dictionary<string, Settings.VerifyFieldConfig>(StringComparer.OrdinalIgnoreCase);

                List<Zendelor.Verify.Interop.IControl> groupControls = new List<Zendelor.Verify.Interop.IControl>();
                // Only controls bound to a region can be matched against SearchFields.
                foreach (Zendelor.Verify.Interop.IControl control in _v.EditView)
                    if (control.Region != null)
                        groupControls.Add(control);

                foreach (Zendelor.Verify.Interop.IControl control in groupControls)
                {
                    string fieldName = control.Region.Name;
                    if (_e.SearchFields.ContainsKey(fieldName))
                    {
                        SearchField sf = _e.SearchFields[fieldName];
                        SearchType choice = (sf.SearchType == SearchType.KeyValue) ? sf.FieldConfig.GetSearchStepType("1") : sf.SearchType;
                        if (choice != SearchType.None)
                        {
                            if (choice == SearchType.TableMatch)
                            {
                                _e.trace_debug2("OnGroupCreated", " configure " + sf.Name);

                                // The custom database dialog is enabled only for table-match
                                // fields, while alternatives can be shown for any search type
                                // other than None.
                                if (sf.VerifySettings.ShowDbDialog)
                                    control.CustomDBEnabled = true;
                            }

                            if (sf.VerifySettings.ShowAlternatives)
                            {
                                _e.trace_debug2("OnGroupCreated", " configure " + sf.Name);
                                control.ShowFieldAlternatives = true;
                            }

                            handledRootFields.Add(sf.Name);

                            // The first root that lists a child decides that child's settings;
                            // later entries with the same name are ignored.
                            foreach (Settings.VerifyFieldConfig fieldConfig in sf.VerifySettings.Fields)
                                if(!handledChildFields.ContainsKey(fieldConfig.Name))
                                    handledChildFields.Add(fieldConfig.Name, fieldConfig);
                        }
                    }
                }

                foreach (Zendelor.Verify.Interop.IControl control in groupControls)
                {

                    string fieldName = control.Region.Name;
                    if (_e.SearchFields.ContainsKey(fieldName))
                    {
                        SearchField sf = _e.SearchFields[fieldName];
                        if (sf.SearchType == SearchType.None)
                        {
                            // Skipped when the field is already a root or was claimed as a child,
                            // so a root's assignment isn't overridden by the field's own settings.
                            // A second control with the same region name is also skipped, because
                            // the first one marked the name as a root.
                            if (!handledRootFields.Contains(sf.Name) && !handledChildFields.ContainsKey(sf.Name))
                            {
                                if (sf.VerifySettings.ShowAlternatives || sf.VerifySettings.ShowDbDialog)
                                    _e.trace_debug2("OnGroupCreated", " configure " + sf.Name);

                                if (sf.VerifySettings.ShowAlternatives)
                                    control.ShowFieldAlternatives = true;

                                if (sf.VerifySettings.ShowDbDialog)
                                    control.CustomDBEnabled = true;

                                handledRootFields.Add(sf.Name);
                                foreach (Settings.VerifyFieldConfig fieldConfig in sf.VerifySettings.Fields)
                                    if (!handledChildFields.ContainsKey(fieldConfig.Name))
                                        handledChildFields.Add(fieldConfig.Name, fieldConfig);
                            }
                        }
                    }
                }

                foreach (Zendelor.Verify.Interop.IControl control in groupControls)
                {

                    string fieldName = control.Region.Name;
                    if (_e.SearchFields.ContainsKey(fieldName))
                    {
                        // A field that is also a root keeps its own settings. Adding the name to
                        // the roots afterwards stops a repeated control for the same name from
                        // being configured twice.
                        if (handledChildFields.ContainsKey(fieldName) && !handledRootFields.Contains(fieldName))
                        {
                            Settings.VerifyFieldConfig fieldSettings = handledChildFields[fieldName];
                            if (fieldSettings.ReadOnly || fieldSettings.ShowCompletions  || fieldSettings.ShowDbDialog)
                                _e.trace_debug2("OnGroupCreated", " configure subfield " + fieldSettings.Name);

                            if (fieldSettings.ReadOnly)
                                control.ReadOnly = true;

                            // The child setting is named ShowCompletions but sets the same control
                            // flag as ShowAlternatives.
                            if (fieldSettings.ShowCompletions)
                                control.ShowFieldAlternatives = true;

							if (fieldSettings.ShowDbDialog)
								control.CustomDBEnabled = true;

                            handledRootFields.Add(fieldSettings.Name);
                        } 
                    }
                }

                return true;
            }
            catch (System.Exception ex)
            {
                _e.traceException("OnGroupCreated", ex);
                return false;
            }
        }

        /// <summary>
        /// Handles an edited field value. It acts only on field regions whose SearchField is of
        /// kind Field with an effective TableMatch or ColumnMatch type; anything else returns false
        /// with no change.
        /// </summary>
        internal bool OnFieldChange(ref object vResult, ref object vParams)
        {
            if (_disposed)
                throw new ObjectDisposedException("SearchField2::VerifyHandler");

            try
            {
                object[] parameters = vParams as object[];
                Zendelor.Verify.Interop.IControl control = parameters[0] as Zendelor.Verify.Interop.IControl;
                if (control.Region.RegionType != Zendelor.DRID.Interop.ERegionType.ERegionType__Field)
                    return false;

                // Looked up by the control's own name, whereas OnGroupCreated uses the region's
                // name.
                string fieldName = control.Name;
                _e.trace_debug2("OnFieldChange", fieldName);

                if (!_e.SearchFields.ContainsKey(fieldName))
                    return false;

                SearchField sf = _e.SearchFields[fieldName];
                if (sf.RegionKind != RegionDescriptor.RegionKind.Field)
                    return false;

                SearchType choice = (sf.SearchType == SearchType.KeyValue) ? sf.FieldConfig.GetSearchStepType("1") : sf.SearchType;  
                if ((choice != SearchType.TableMatch) && (choice != SearchType.ColumnMatch)) 
                    return false;
                SearchFieldConfig sfConfig = sf.FieldConfig.FindBindableObject("1");
               
                Zendelor.DRID.Interop.IField field = (Zendelor.DRID.Interop.IField) control.Region;

                string oldValue = field.Value.Text;

                // Text from the first '#' onward is cut off. A pos below 1 covers both no '#' (-1)
                // and a leading '#' (0), and both leave the field untouched. Example: "ACME#17"
                // becomes "ACME".
                int pos = oldValue.IndexOf('#');
                if (pos < 1)
                    return false;

                string newValue = oldValue.Substring(0, pos);
                _e.trace_debug2("OnFieldChange", "  fix value '" + oldValue + "' => '" + newValue + "'");
                field.Value.Text = newValue;

                if (!String.IsNullOrEmpty(oldValue))
                {
                  
                    Zendelor.DRID.Interop.RID result = _v.CurrentDocument.Result;
                    // Matching uses oldValue, the text from before the cut, compared
                    // case-insensitively against each alternative's full text.
                    foreach (Zendelor.DRID.Interop.IValue alt in field.Alternatives)
                    {
                        if (alt.Text.Equals(oldValue, StringComparison.OrdinalIgnoreCase))
                        {
                            foreach (Settings.OutputField sfOutputField in sf.PostProcessingSettings.OutputFields)
                            {
                                string regionName = sfOutputField.FieldName;

                                // Each alternative keeps its subfield values as field attributes,
                                // one per output region and alternative index, and the tag comes
                                // from SFEngine.GetAltValueTag. Missing attributes or target
                                // regions are skipped without a trace.
                                string attrName = SFEngine.GetAltValueTag(regionName, alt.Index);
                                if (field.Attributes.get_ItemExists(attrName))
                                {
                                    if (result.Regions.get_ItemExists(regionName))
                                    {
                                        string regionValue = field.Attributes[attrName];
                                        _e.trace_debug2("OnFieldChange", "  " + regionName + "=" + regionValue);
                                        Zendelor.DRID.Interop.IField targetField = result.Regions[regionName] as Zendelor.DRID.Interop.IField;
                                        targetField.Value.Text = regionValue;
                                    }
                                }
                            }
                        }
                    }
                }

                return true;
            }
            catch (System.Exception ex)
            {
                _e.traceException("OnFieldChange", ex);
                return false;
            }
        }



        /// <summary>
        /// Writes row rowId of table into the main field f (from resultColumn) and into every
        /// output subfield, then revalidates if anything changed. A negative rowId leaves f alone
        /// and clears each subfield to an empty string. Returns true only when at least one field's
        /// text changed.
        /// </summary>
        private bool fillSubfields(string csFunction, SearchField sf, string table, string resultColumn, Zendelor.DRID.Interop.IField f, int rowId)
        {
            // A set, so a field changed twice is revalidated only once.
            HashSet<Zendelor.DRID.Interop.IField> modified = new HashSet<Zendelor.DRID.Interop.IField>();
            Zendelor.DCat.Interop.Database db = _e._ctr.Utilities.CATDatabase;
            Zendelor.DRID.Interop.RID result = _v.CurrentDocument.Result;

            if (rowId >= 0 && !String.IsNullOrEmpty(resultColumn))
            {
                string val = db.Select(table, resultColumn, rowId);
                // Written only when the value differs, so unchanged fields aren't revalidated.
                if (val != f.Value.Text)
                {
                    f.Value.Text = val;
                    modified.Add(f);
                }
            }

            foreach (Settings.OutputField sfOutputField in sf.PostProcessingSettings.OutputFields)
            {
                string columnName = sfOutputField.ColumnName;
                string regionName = sfOutputField.FieldName;
                // A missing target region is logged as an error and skipped; the remaining
                // subfields are still filled.
                if (!result.Regions.get_ItemExists(regionName))
                {
                    _e.trace(Zendelor.DCore.Interop.ELogMsgCategory.eLogCategory__Error, csFunction, "target subfield " + regionName + " is missing" );
                    continue;
                }

                string value = (rowId >= 0) ? db.Select(table, columnName, rowId) : "";
                Zendelor.DRID.Interop.IField subField = result.Regions[regionName] as Zendelor.DRID.Interop.IField;
                if (value != subField.Value.Text)
                {
                    _e.trace_debug2(csFunction, "  assign target subfield " + regionName + "=" + value);
                    Zendelor.DRID.Interop.IValue val = subField.Value;
                    val.Text = value;
                    // The subfield takes the main field's bounding box along with its text.
                    val.BoundingBox.Assign(f.BoundingBox);
                    modified.Add(subField);
                }
            }

            if (modified.Count > 0)
            {
                _e.trace_debug2(csFunction, "revalidate result");
                List<object> tmp = new List<object>();
                foreach (Zendelor.DRID.Interop.IField fld in modified)
                {
                    tmp.Add(fld);
                }

                // The order is kept: the modified regions are revalidated first, then the result
                // state is carried to the super document, and then that document's ascending tree
                // is evaluated.
                _e._ctr.Validator.RevalidateRegions(tmp.ToArray());

                _e._ctr.DocHandler.TranslateResultState(result, _v.CurrentDocument.SuperDoc);
                _e._ctr.Validator.EvaluateAscendingTree(_v.CurrentDocument.SuperDoc);
            }

            return (modified.Count > 0);
        }

        /// <summary>
        /// Builds the parameters for the database search dialog of a table-match field that has
        /// ShowDbDialog set, and returns them in vResult. Returns false when the dialog shouldn't
        /// open, and also when the table or column settings are missing, which is traced as an
        /// error. There is no try block, so exceptions reach the caller.
        /// </summary>
        internal bool OnPrepareDBSearch(ref object vResult, ref object vParams)
        {
            if (_disposed)
                throw new ObjectDisposedException("SearchField2::VerifyHandler");

            object[] parameters = vParams as object[];
            Zendelor.DRID.Interop.IRegion region = parameters[0] as Zendelor.DRID.Interop.IRegion;
            if (region.RegionType != Zendelor.DRID.Interop.ERegionType.ERegionType__Field)
                return false;

            string fieldName = region.Name;
            if (!_e.SearchFields.ContainsKey(fieldName))
                return false;

            Zendelor.DRID.Interop.IField field = region  as Zendelor.DRID.Interop.IField;

            SearchField sf = _e.SearchFields[fieldName];

            SearchType choice = (sf.SearchType == SearchType.KeyValue) ? sf.FieldConfig.GetSearchStepType("1") : sf.SearchType;
            if (choice != SearchType.TableMatch)
                return false;

            if (!sf.VerifySettings.ShowDbDialog)
                return false;

            _e.trace_debug("OnPrepareDBSearch", fieldName);
            SearchFieldConfig sfConfig = sf.FieldConfig.FindBindableObject("1");
            string table = sfConfig.TbTable;
            string resultColumn = sfConfig.TbResultColumn;

            if (String.IsNullOrEmpty(table))
            {
                _e.trace(Zendelor.DCore.Interop.ELogMsgCategory.eLogCategory__Error, "OnPrepareDBSearch", "missing Table in fieldConfig");
                return false;
            }

            if (sf.VerifySettings.DbDialogSettings == null || sf.VerifySettings.DbDialogSettings.Columns.Count == 0)
            {
                _e.trace(Zendelor.DCore.Interop.ELogMsgCategory.eLogCategory__Error, "OnPrepareDBSearch", "invalid DbDialogSettings in fieldConfig");
                return false;
            }
            Zendelor.DRID.Interop.RID result = _v.CurrentDocument.Result;
            Dictionary<string, string> fieldName2RegionName = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
            // Maps a database column to its target region. Add throws if two output fields name
            // the same column, compared case-insensitively.
            foreach (Settings.OutputField sfOutputField in sf.PostProcessingSettings.OutputFields)
            {
                fieldName2RegionName.Add(sfOutputField.ColumnName, sfOutputField.FieldName);
            }

            List<object> header = new List<object>();
            List<object> fieldsString = new List<object>();
            List<object> fieldsType = new List<object>();
            List<object> fieldsOption1 = new List<object>();
            List<object> fieldsOption2 = new List<object>();
            List<object> fieldsOption3 = new List<object>();
            List<object> fieldsWidth = new List<object>();
            List<object> displayNames = new List<object>();
            List<object> fieldsVisible = new List<object>();

            ////////////////// order the colum list
            List<Settings.DbColumnConfig> cfgs = new List<Settings.DbColumnConfig>();
            // The result column goes first, followed by the other columns in configured order.
            // Example: columns Name, Id, City with result column Id give Id, Name, City. The name
            // match here is case-sensitive.
            if (!String.IsNullOrEmpty(resultColumn))
            {
                foreach (Settings.DbColumnConfig dbc in sf.VerifySettings.DbDialogSettings.Columns)
                {
                    if (dbc.Name == resultColumn)
                        cfgs.Add(dbc);
                }
            }
            foreach (Settings.DbColumnConfig dbc in sf.VerifySettings.DbDialogSettings.Columns)
            {
                if (String.IsNullOrEmpty(resultColumn) || resultColumn != dbc.Name )
                    cfgs.Add(dbc);
            }

            foreach (Settings.DbColumnConfig dbc in cfgs)
            {
                header.Add(dbc.Name);
                displayNames.Add(dbc.DisplayName);

                string value = "";
                // Initial values: the result column takes the field's current text, and other
                // columns take the text of their mapped output region if it exists. Otherwise the
                // value stays empty.
                if (dbc.FillInitValue)
                {
                    if (!String.IsNullOrEmpty(resultColumn) && resultColumn == dbc.Name )
                    {
                        value = field.Value.Text;
                    }
                    else
                    {
                        if (fieldName2RegionName.ContainsKey(dbc.Name))
                        {
                            string regionName = fieldName2RegionName[dbc.Name];
                            if (result.Regions.get_ItemExists(regionName))
                            {
                                value = (result.Regions[regionName] as Zendelor.DRID.Interop.IField).Value.Text;
                            }
                        }
                    }
                }
                fieldsString.Add(value);
                // These four entries are the same for every column.
                fieldsType.Add("11");
                fieldsOption1.Add("false");
                fieldsOption2.Add("true");
                fieldsOption3.Add("false");
                fieldsWidth.Add(dbc.ColumnWidth.ToString());
                fieldsVisible.Add((dbc.Visible) ? "true" : "false");
            }

            // The arrays are parallel, with one entry per column in cfgs order. The scalar entries
            // are fixed: false, the Fuzzy search mode (0) and 100.
            var param = new object[13] 
            { 
                    table, 
                    header.ToArray(),
                    fieldsString.ToArray(),
                    fieldsType.ToArray(),
                    fieldsOption1.ToArray(),
                    fieldsOption2.ToArray(),
                    fieldsOption3.ToArray(),
                    displayNames.ToArray(),
                    false,
                    (int)xEDBSearchMode.Fuzzy,
                    fieldsWidth.ToArray(),
                    100,
                    fieldsVisible.ToArray()
            };

            // Trace only: each array is written on one line, with "<EMPTY>" in place of empty
            // strings.
            foreach (var p in param)
            {
                if (p.GetType().IsArray)
                {
                    string s = string.Empty;
                    foreach ( var v in p as object[])
                    {
                        s += " " + ((v.ToString() == "") ? "<EMPTY>" : v.ToString());
                    }
                    _e.trace_debug2("OnPrepareDBSearch", "  " + s);
                }
                else
                {
                    _e.trace_debug2("OnPrepareDBSearch", "  " + ((p.ToString() == "") ? "<EMPTY>" : p.ToString()));
                }
            }
            vResult = param;
            return true;
        }

        /// <summary>
        /// Handles a row chosen in the database dialog; the parameters hold the region and the row
        /// id. Only table-match fields with ShowDbDialog fill anything, and they return true even
        /// when fillSubfields changed nothing. Every other case returns false.
        /// </summary>
        internal bool OnSelectRow(ref object vResult, ref object vParams)
        {
            if (_disposed)
                throw new ObjectDisposedException("SearchField2::VerifyHandler");

            object[] parameters = vParams as object[];
            Zendelor.DRID.Interop.IRegion region = parameters[0] as Zendelor.DRID.Interop.IRegion;
            if (region.RegionType != Zendelor.DRID.Interop.ERegionType.ERegionType__Field)
                return false;

            string fieldName = region.Name;
            // Convert.ToInt32 accepts numbers and numeric strings, and throws on text that isn't a
            // number.
            int rowId = Convert.ToInt32(parameters[1]);

            if (!_e.SearchFields.ContainsKey(fieldName))
                return false;

            SearchField sf = _e.SearchFields[fieldName];

            SearchType choice = (sf.SearchType == SearchType.KeyValue) ? sf.FieldConfig.GetSearchStepType("1") : sf.SearchType;
            switch (choice)
            {
                case SearchType.TableMatch:
                    {
                        if (!sf.VerifySettings.ShowDbDialog)
                            return false;


                        _e.trace_debug("OnPrepareDBSearch", "field " + fieldName + ", rowId=" + rowId);
                        SearchFieldConfig sfConfig = sf.FieldConfig.FindBindableObject("1");
                        string table = sfConfig.TbTable;
                        string resultColumn = sfConfig.TbResultColumn;

                        Zendelor.DRID.Interop.IField field = region as Zendelor.DRID.Interop.IField;
                        fillSubfields("OnPrepareDBSearch", sf, table, resultColumn, field, rowId);

                        return true;
                    }
                // Column-match fields return false whether or not the dialog is enabled.
                case SearchType.ColumnMatch:
                    if (!sf.VerifySettings.ShowDbDialog)
                        return false;
                    break;
                case SearchType.Regex:
                default:
                    {
                        break;
                    }
            }

            return false;
        }
    }
}
