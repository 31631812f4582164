/*
 * Gives the whole process one shared CAT database and Tcl interpreter through static members. Init
 * either takes both from a running client controller or creates a standalone pair bound together;
 * the second overload takes a supplied database and switches on API mode. The query helpers call
 * gCatDB directly, so Init or the DB getter must run first. TableExists and ColumnExists cache
 * positive and negative answers in static sets keyed by upper-case names, so each table or column
 * is looked up once per process.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Zendelor.DCore.Interop;
using Zendelor.DCat.Interop;
using Zendelor.DCID.Interop;

namespace DContextEngine.Finders
{
        /// <summary>
        /// Wraps Zendelors DCat.Interop.Database object.
        /// All method calls must be done by executing "DB.*".
        /// The call "DB" returns the DCat.Interop.Database instance.
        /// </summary>
        public static partial class CatDB4Context
        {
            /// <summary>
            /// The controller stays null in standalone mode, and MasterDataTables dereferences it.
            /// </summary>
            private static Controller CoreApplication = null;
            internal static IDatabase gCatDB = null;
            internal static Interp gCatInterp = null;

            /// <summary>
            /// NoTables holds tables known to be absent. DBLayout maps known tables to the columns
            /// found so far. NotInDBLayout holds columns known to be absent, per table.
            /// </summary>
            private static HashSet<string> NoTables = new HashSet<string>();
            private static Dictionary<string, HashSet<string>> DBLayout = new Dictionary<string, HashSet<string>>();
            private static Dictionary<string, HashSet<string>> NotInDBLayout = new Dictionary<string, HashSet<string>>();
            /// <summary>
            /// Returns a reference to the used Tcl-interpreter.
            /// </summary>
            public static Interp Interp { get { if (gCatInterp == null) { gCatInterp = new InterpClass(); } return gCatInterp; } }

            /// <summary>
            /// Returns a reference to the CAT database.
            /// </summary>
            public static IDatabase DB { get { if (gCatDB == null) gCatDB = new DatabaseClass(); return gCatDB; } }

            /// <summary>
            /// True once a database has been set by Init or created by the DB getter.
            /// </summary>
            public static bool IsInitialized()
            {
                return gCatDB != null;
            }
            /// <summary>
            /// Must be called in production mode. CoreApplication must be initialized (Externals.CoreAppliation).
            /// </summary>
            /// <param name="Core">pointer to a running DocuWare client for the OPS database.</param>
            public static void Init(Controller Core)
            {
                CoreApplication = Core;
                // With no controller, or a controller without utilities, a new interpreter is
                // created and a new database is bound to it.
                if (Core == null)
                {
                    gCatInterp = new InterpClass();
                    gCatDB = new DatabaseClass();
                    gCatDB.Bind(gCatInterp);
                }
                else if (Core.Utilities == null)
                {
                    gCatInterp = new InterpClass();
                    gCatDB = new DatabaseClass();
                    gCatDB.Bind(gCatInterp);
                }
                else
                {
                    // Uses the client's own database and interpreter; only a missing database
                    // raises an error.
                    gCatDB = CoreApplication.Utilities.CATDatabase;
                    gCatInterp = CoreApplication.Utilities.CATInterpreter;
                    if (gCatDB == null) throw new ApplicationException("Error initializing CAT-Database");
                }
            }//end Init(CoreApplicationc);

            /// <summary>
            /// This method is used in BoB API for initializing CatDB.
            /// </summary>
            /// <param name="CatDB">a DCat instance</param>
            public static void Init(IDatabase CatDB)
            {
                // Only the database is replaced; the Interp getter creates an interpreter on
                // demand if none exists.
                gCatDB = CatDB;                
                Externals.APIMode = true;
            }

            public static object FullMatch(string Table, object Columns, object values, object Flags, int MaxNumber)
            {
                return gCatDB.FullMatch(Table, Columns, values, Flags, MaxNumber);
            }//end FullMatch();

            public static object MatchEntries(string Table, object Columns, object values)
            {
                return gCatDB.MatchEntries(Table, Columns, values);
            }//end MatchEntries();

            /// <summary>
            /// returns the row ids matching the value in the given column.
            /// </summary>
            public static int[] Match(string Table, string Column, string Value, object Flags)
            {
                // Converts the boxed row ids to ints; an empty result gives GetUpperBound of -1
                // and so a zero-length array. MaxNumber 0 is passed on as the match limit.
                object[] Rows = (object[])gCatDB.FullMatch(Table, Column, Value, Flags, 0);
                int[] Result = new int[Rows.GetUpperBound(0) + 1];
                for (int i = 0; i <= Rows.GetUpperBound(0); i++)
                    Result[i] = (int)Rows[i];
                return Result;
            }//end Match();

            public static string Select(string Table, string Column, int RawId)
            {
                return gCatDB.Select(Table, Column, RawId);
            }//end Select();

            /// <summary>
            /// Needs Init to have been called with a non-null controller that has a configuration.
            /// </summary>
            public static IMasterDataTables MasterDataTables
            {
                get
                {
                    return ((ICID)CoreApplication.Config.CID).BaseConfiguration.DBLayout.MasterDataTables;
                }
            }//end MasterDataTables;

            public static string BaseDirectory
            {
                get
                {
                    if (gCatDB == null) return null;
                    // Apply returns 0 on success, and only then does Result hold the directory;
                    // otherwise null is returned.
                    if (gCatDB.Apply("GetBaseDirectory", new object[0]) != 0) return null;
                    return gCatDB.Result;
                }
            }//end BaseDirectory();

            /// <summary>
            /// returns result of TCL call without "c!redo" support.
            /// </summary>
            /// <param name="TableName"></param>
            /// <returns></returns>
            public static bool TableExists(string TableName)
            {
                try
                {
                    if (gCatDB == null) return false;

                    // Names are compared in upper case, so "orders" and "ORDERS" share one cache
                    // entry.
                    TableName = TableName.ToUpper();
                    if (NoTables.Contains(TableName))
                        return false;
                    if (DBLayout.ContainsKey(TableName))
                        return true;
                    // "tables" yields space-separated names. For example, a result of "Orders
                    // Items" marks ORDERS as found, and ORDERS then gets an empty column set in
                    // DBLayout.
                    gCatDB.Apply("tables", null);
                    bool Found = false;
                    foreach (string TableNm in gCatDB.Result.Split(' '))
                        if (TableNm.ToUpper() == TableName)
                        {
                            Found = true;
                            break;
                        }
                    if (Found)
                        DBLayout.Add(TableName, new HashSet<string>());
                    else
                        NoTables.Add(TableName);
                    return Found;
                }
                catch (Exception E)
                {
                    string ErrMsg = E.StackTrace;
                    throw;
                }
            }//end TableExists();

            /// <summary>
            /// returns result of TCL call without "c!redo" support.
            /// </summary>
            /// <param name="TableName"></param>
            /// <returns></returns>
            public static bool ColumnExists(string tableName, string columnName)
            {
                try
                {
                    // An unknown table answers false before any column lookup.
                    if (!TableExists(tableName))
                        return false;
                    string tblName = tableName.ToUpper();
                    columnName = columnName.ToUpper();
                    // Only the negative cache stops the lookup early; a column already recorded in
                    // DBLayout still triggers a "fields" call.
                    if (NotInDBLayout.ContainsKey(tblName))
                        if (NotInDBLayout[tblName].Contains(columnName))
                            return false;
                    // The table name is passed in its original case, while the cache keys use
                    // upper case.
                    gCatDB.Apply("fields", tableName);
                    foreach (string fldName in gCatDB.Result.Split(' '))
                        if (fldName.ToUpper() == columnName)
                        {
                            DBLayout[tblName].Add(columnName);
                            return true;
                        }
                    if (!NotInDBLayout.ContainsKey(tblName))
                        NotInDBLayout.Add(tblName, new HashSet<string>());
                    NotInDBLayout[tblName].Add(columnName);
                    return false;
                }
                catch (Exception E)
                {
                    string ErrMsg = E.StackTrace;
                    throw;
                }
            }//end ColumnExists();

            /// <summary>
            /// returns number of rows in table.
            /// </summary>
            /// <param name="TableName"></param>
            /// <returns></returns>
            public static int RowCount(String Table)
            {
                // Returns 0 both for an empty table and for a failed call.
                if (gCatDB.Apply("rows", Table) == 0)
                    return Convert.ToInt32(gCatDB.Result);
                return 0;
            }//end RowCount();

            /// <summary>
            /// The new database is bound to the given interpreter and returned without replacing
            /// gCatDB; the result of the load is not checked.
            /// </summary>
            public static Zendelor.DCat.Interop.Database CreateDBFromFile(Interp TCL, string FileName)
            {
                Database R = new DatabaseClass();
                R.Bind(TCL);
                R.Apply("load", FileName);
                return R;
            }

            /// <summary>
            /// Loads into the shared database and returns the interpreter's result text for the
            /// load.
            /// </summary>
            public static String LoadDBFromFile(string FileName)
            {
                gCatDB.Apply("load", FileName);
                return gCatDB.Result;
            }//end LoadDBFromFile();
        } //end CatDB4Context;
}
