/*
 * Wraps a scripting-support table finder built for one named table, document and result.
 * Properties and methods forward to that finder directly. The HashSet and Dictionary properties
 * return whatever object the wrapped finder's property returns, and no copy is made here.
 * ForVerifyOnly creates a nested wrapper over the same inner finder on first read, and the nested
 * class is hidden from editor completion.
 */
using Zendelor.AddIn.DRID;
using BRAROZO.X4D.ScriptingSupport.Context;
using System.Collections.Generic;
using System.ComponentModel;

namespace Zendelor.AddIn.DContext
{
    public class TableFinder
    {
        #region Private fields
        /// <summary>
        /// Created in the constructor and never reassigned. Any VerifyOnly wrapper also holds it,
        /// so both act on one finder.
        /// </summary>
        private BRAROZO.X4D.ScriptingSupport.Context.TableFinder _TableFinder;
        /// <summary>
        /// Stays null until ForVerifyOnly is first read.
        /// </summary>
        private VerifyOnly _ForVerifyOnly = null;
        #endregion
        #region Constructor

        /// <summary>
        /// Internal, so scripts receive instances from assembly code. The table name, the
        /// document's COM object and the result's derived COM object go straight to the inner
        /// finder's constructor.
        /// </summary>
        internal TableFinder(string TableName, DCore.SuperDoc SuperDoc, RID Result)
        {
            _TableFinder = new BRAROZO.X4D.ScriptingSupport.Context.TableFinder(TableName, SuperDoc.m_InternalCOMObject, Result.m_InternalDerivedCOMObject);
        }
        #endregion

        #region Public Properties
        public HashSet<string> AboveRegions
        {
            get { return _TableFinder.AboveRegions; }
        }

        public HashSet<string> BelowRegions
        {
            get { return _TableFinder.BelowRegions; }
        }

        public bool ForceCompleteCheck
        {
            get { return _TableFinder.ForceCompleteCheck; }
            set { _TableFinder.ForceCompleteCheck = value; }
        }

        public Dictionary<string, bool> FuzzyGeometrics
        {
            get { return _TableFinder.FuzzyGeometrics; }
        }

        public bool HasTable
        {
            get { return _TableFinder.HasTable; }
        }

        public bool IsEmpty
        {
            get { return _TableFinder.IsEmpty; }
        }

        public bool ReplaceDefault
        {
            get { return _TableFinder.ReplaceDefault; }
            set { _TableFinder.ReplaceDefault = value; }
        }

        public Dictionary<string, bool> Required
        {
            get { return _TableFinder.Required; }
        }
        #endregion

        #region Public Methods
        public void AddRowsToTarget()
        {
            _TableFinder.AddRowsToTarget();
        }

        /// <summary>
        /// The parameterless overload and this Mode overload call separate inner overloads, and
        /// this wrapper supplies no default Mode of its own.
        /// </summary>
        public void AddRowsToTarget(int Mode)
        {
            _TableFinder.AddRowsToTarget(Mode);
        }

        public void RemoveInvalidLinesFromTable()
        {
            _TableFinder.RemoveInvalidLinesFromTable();
        }

        public void RemoveInvalidLinesFromTable(int Mode)
        {
            _TableFinder.RemoveInvalidLinesFromTable(Mode);
        }


        public void AdjustTableWithCandidateColumns(string KeyColumn, bool RemoveInvalidLinesAfterRebuild)
        {
            _TableFinder.AdjustTableWithCandidateColumns(KeyColumn, RemoveInvalidLinesAfterRebuild);
        }

        public void ClearColumn(string ColName)
        {
            _TableFinder.ClearColumn(ColName);
        }

        public void ClearRows()
        {
            _TableFinder.ClearRows();
        }

        /// <summary>
        /// This member is virtual, as are RemoveOverlappingLinesFromTable and SortRows, so a
        /// subclass can replace these steps. The other methods, including the ConfigName overload
        /// of DoSearch, cannot be overridden.
        /// </summary>
        public virtual void DoSearch()
        {
            _TableFinder.DoSearch();
        }

        public void DoSearch(string ConfigName)
        {
            _TableFinder.DoSearch(ConfigName);
        }

        public void DoSearchGoodLines()
        {
            _TableFinder.DoSearchGoodLines();
        }

        public void DoSearchGoodLines(string ConfigName)
        {
            _TableFinder.DoSearchGoodLines(ConfigName);
        }

        public void ProcessTableOnlyByColumnDefinitionsAndGeometry(string KeyColumn)
        {
            _TableFinder.ProcessTableOnlyByColumnDefinitionsAndGeometry(KeyColumn);
        }

        public virtual void RemoveOverlappingLinesFromTable(int Mode, string FilledRegion)
        {
            _TableFinder.RemoveOverlappingLinesFromTable(Mode, FilledRegion);
        }

        public virtual void SortRows()
        {
            _TableFinder.SortRows();
        }

        /// <summary>
        /// Static, so it works on the given table alone and needs no finder instance. It passes the
        /// table's derived COM object.
        /// </summary>
        public static void SetRowBoundingBoxes(Table TargetTable)
        {
            BRAROZO.X4D.ScriptingSupport.Context.TableFinder.SetRowBoundingBoxes(TargetTable.m_InternalDerivedCOMObject);
        }

        /// <summary>
        /// This overload returns a string, while the named-rule overload returns a bool; both pass
        /// the row's COM object.
        /// </summary>
        public string CheckRule(Row CurrentRow)
        {
            return _TableFinder.CheckRule(CurrentRow.m_InternalCOMObject);
        }

        public bool CheckRule(string RuleName, Row CurrentRow)
        {
            return _TableFinder.CheckRule(RuleName, CurrentRow.m_InternalCOMObject);
        }

        #endregion

        #region Backwards Compatibility
        public VerifyOnly ForVerifyOnly
        {
            get
            {
                // Created on first read and reused, so repeated reads return the same VerifyOnly
                // object.
                if (_ForVerifyOnly == null)
                {
                    _ForVerifyOnly = new VerifyOnly(this._TableFinder);
                }
                return _ForVerifyOnly;
            }
        }

        /// <summary>
        /// Hidden from editor completion by EditorBrowsable Never. It holds a reference to the
        /// inner finder, not to this wrapper.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        public class VerifyOnly
        {
            #region Private fields
            private BRAROZO.X4D.ScriptingSupport.Context.TableFinder _VerifyScopeTableFinder;
            #endregion


            #region Constructor
            internal VerifyOnly(BRAROZO.X4D.ScriptingSupport.Context.TableFinder TableFinder)
            {
                _VerifyScopeTableFinder = TableFinder;
            }
            #endregion

            #region Public Methods
            public bool DoSearchUsingCurrentLineAsReference()
            {
                // Forwards to the inner finder's own ForVerifyOnly member and returns its bool.
                return _VerifyScopeTableFinder.ForVerifyOnly.DoSearchUsingCurrentLineAsReference();
            }

            #endregion
        }

        #endregion

    }
}
