/*
 * Converts loosely typed arrays from the application script and the catalogue database into
 * DBColumns and DBRows, and detects whether a field is validated by a database match function.
 * GetDBUIConfiguration builds the column layout from a search-preparation result. GetData uses
 * that layout's search values to run a FullMatch and then reads every column of each matching row.
 * CheckFieldDBFunction inspects a region template's validation scheme, and all database and
 * configuration reads go through Platform.Invoke.
 */
using System;
using System.Collections.Generic;
using Zendelor.DCat.Interop;
using Zendelor.DCID.Interop;
using Zendelor.DCore.Interop;
using BRAROZO.X4D.WebVerify.Core.Common;
using BRAROZO.X4D.WebVerify.Core.Controller;

namespace BRAROZO.X4D.WebVerify.Core.Data
{
    internal static class DBMatch
    {
        /// <summary>
        /// Decodes a positional array. Index 0 is the table name, 8 is AutoStart, 9 is DefaultIndex
        /// and 11 is MaxItemCount. Every other index holds a per-column array whose element j sets
        /// one property of column j. A null result returns null.
        /// </summary>
        internal static DBColumns GetDBUIConfiguration(Object result, VerifyController verifyController)
        {
            DBColumns dbcolumns = null;
            if (result != null)
            {
                Array dbcolumnsResultArr = result as Array;
                dbcolumns = new DBColumns();
                int length = 0;
                for (int i = 0; i < dbcolumnsResultArr.Length; i++)
                {
                    Object dbcolumn = dbcolumnsResultArr.GetValue(i);
                    if (i == 0)
                    {
                        // First value = tablename
                        dbcolumns.TableName = dbcolumn.ToString();
                    }
                    else if (i == 8)
                    {
                        dbcolumns.AutoStart = Utils.objectToBool(dbcolumn);
                    }
                    else if (i == 9)
                    {
                        dbcolumns.DefaultIndex = Utils.objectToInt(dbcolumn);
                    }
                    else if (i == 11)
                    {
                        dbcolumns.MaxItemCount = Utils.objectToInt(dbcolumn);
                    }
                    else
                    {
                        // Rest (apart from index = 0, 8, 9 and 11) should be an array
                        Array currentArr = dbcolumn as Array;
                        // The first per-column array fixes the expected length. A later array of a
                        // different length only raises an uncritical error, and processing
                        // continues over that array's own length.
                        if (length == 0)
                        {
                            length = currentArr.Length;
                        }
                        else if (length != currentArr.Length)
                        {
                            verifyController.EventController.FireUncriticalError(new Exception("Error in application script: OnPrepareDBSearch: Array with index " + i + " has invalid length."));
                        }

                        // Iterate through the array
                        for (int j = 0; j < currentArr.Length; j++)
                        {
                            String columnValue = currentArr.GetValue(j).ToString();
                            // Index 1 creates the columns, one per name, so it must come before
                            // the other per-column arrays. Indices 2 to 7, 10 and 12 then fill
                            // columns by position: with names ["Id","Name"], the value at j = 1 of
                            // index 7 becomes the display name of "Name".
                            if (i == 1)
                            {
                                DBColumn newColumn = new DBColumn(columnValue);
                                dbcolumns.Add(newColumn);
                            }
                            else if (i == 2)
                            {
                                dbcolumns[j].SearchValue = columnValue;
                            }
                            else if (i == 3)
                            {
                                dbcolumns[j].Flag = Utils.objectToInt(columnValue);
                            }
                            else if (i == 4)
                            {
                                // A true flag stores "*" as a wildcard that GetData places before
                                // the search value; index 5 does the same after it.
                                dbcolumns[j].Left = Utils.objectToBool(columnValue) ? "*" : String.Empty;
                            }
                            else if (i == 5)
                            {
                                dbcolumns[j].Right = Utils.objectToBool(columnValue) ? "*" : String.Empty;
                            }
                            else if (i == 6)
                            {
                                dbcolumns[j].Sort = Utils.objectToBool(columnValue);
                            }
                            else if (i == 7)
                            {
                                dbcolumns[j].DisplayName = columnValue;
                            }
                            else if (i == 10)
                            {
                                dbcolumns[j].Width = Utils.objectToInt(columnValue);
                            }
                            else if (i == 12)
                            {
                                dbcolumns[j].Visible = Utils.objectToBool(columnValue);
                            }
                        }

                    }
                }
            }
            return dbcolumns;
        }

        /// <summary>
        /// Runs a FullMatch over the table using every column that has a search value, then builds
        /// one DBRow per returned row id by selecting each column's value. A null result gives an
        /// empty DBRows.
        /// </summary>
        internal static DBRows GetData(DBColumns columns, VerifyController verifyController)
        {
            DBRows dbrows = new DBRows();
            List<string> namesList = new List<string>();
            List<string> valuesList = new List<string>();
            List<int> flags = new List<int>();
            if (columns.IsSearchParameterSet())
            {
                foreach (DBColumn col in columns)
                {
                    if (!String.IsNullOrEmpty(col.SearchValue))
                    {
                        namesList.Add(col.ColumnName);
                        // The wildcards wrap the value, so Left "*", value "Mill" and an empty
                        // Right search for "*Mill".
                        valuesList.Add(col.Left + col.SearchValue + col.Right);
                        flags.Add(col.Flag);
                    }
                }
            }
            else
            {
                // If there is no search parameter entered, search [*]
                namesList.Add(columns[0].ColumnName);
                // With no search value set, the first column is searched with a bare wildcard,
                // which requires at least one column.
                String searchString = "*";
                valuesList.Add(searchString);
                flags.Add(columns[0].Flag);
            }
            object result = null;
            verifyController.Platform.Invoke(() => { result = ((IDatabase)verifyController.Platform.DCoreController.Utilities.CATDatabase).FullMatch(columns.TableName, namesList.ToArray(), valuesList.ToArray(), flags.ToArray(), 300); });
            

            if (result != null)
            {
                Array rowsResultArr = result as Array;
                for (int i = 0; i < rowsResultArr.Length; i++)
                {
                    // Each element is cast directly to int and used as a row id.
                    int rowId = (int)rowsResultArr.GetValue(i);
                    DBRow row = new DBRow(rowId);
                    // All configured columns are read for the row inside one Invoke. Each new
                    // DBColumn takes its settings from the layout column and its Value from
                    // Select.
                    verifyController.Platform.Invoke(() =>
                            {
                                foreach (DBColumn col in columns)
                                {
                                    DBColumn newColumn = new DBColumn(col);
                                    newColumn.Value = ((IDatabase)verifyController.Platform.DCoreController.Utilities.CATDatabase).Select(columns.TableName, col.ColumnName, rowId);
                                    row.Columns.Add(newColumn);
                                }
                            });
                    
                    dbrows.Add(row);
                }
            }
            return dbrows;
        }

        /// <summary>
        /// Returns true when the field's validation scheme names a CAT function that is defined
        /// with type ECFT_MATCH. If no regionTemplate is passed, the field's own template is used;
        /// with neither available, the result is false.
        /// </summary>
        internal static bool CheckFieldDBFunction(IVerifyField fieldCID, IRegionTemplate regionTemplate, CID cid, VerifyField verifyFieldInternal, VerifyController verifyController)
        {
            if (regionTemplate == null)
            {
                if (fieldCID == null)
                {
                    return false;
                }
                regionTemplate = fieldCID.RegionTemplate;
            }
            if (regionTemplate != null)
            {
                if (regionTemplate.ValidationScheme.CATFunction != null)
                {
                    String currCATFkt = regionTemplate.ValidationScheme.CATFunction.Name;
                    ICATFunctionDefinitions catFunkDefinitions = null;
                    verifyController.Platform.Invoke(() => { catFunkDefinitions = verifyController.Platform.DCoreController.Config.CID.BaseConfiguration.CATFunctionDefinitions; });
                    foreach (ICATFunctionDefinition catFunk in catFunkDefinitions)
                    {
                        if (catFunk.Name == currCATFkt && catFunk.Type == ECATFunctionType.ECFT_MATCH)
                        {
                            // The match function is set only when there are at least two
                            // parameters and the first two are valid, but a matching definition
                            // returns true either way.
                            if (regionTemplate.ValidationScheme.CATFunction.Parameters.Count > 1)
                            {
                                if (regionTemplate.ValidationScheme.CATFunction.Parameters[0].IsValid &&
                                    regionTemplate.ValidationScheme.CATFunction.Parameters[1].IsValid)
                                {
                                    verifyFieldInternal.SetDBMatchFunction(regionTemplate.ValidationScheme.CATFunction.Parameters[0].Value,
                                        regionTemplate.ValidationScheme.CATFunction.Parameters[1].Value);
                                }
                            }
                            return true;
                        }
                    }
                }
            }
            return false;
        }
    }
}
