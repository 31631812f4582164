using System;
using System.Linq;

using Zendelor.DCore.Interop;
using Zendelor.DRID.Interop;
using DContextEngine;



namespace BRAROZO.X4D.ScriptingSupport.Context
{
    /// <summary>
    /// All scripting support functions related to table handling.
    /// </summary>
    public class TableFinder : DContextEngine.Finders.TableFinder
    {
        private CForVerifyOnly _ForVerifyOnly;

        /// <summary>
        /// The verify-only helper is built once per finder and keeps a reference back to it.
        /// </summary>
        public TableFinder(String TableName, Zendelor.DCore.Interop.SuperDoc DocSuperDoc, Zendelor.DRID.Interop.RID Result)
            : base(TableName, DocSuperDoc, Result)
        {
            _ForVerifyOnly = new CForVerifyOnly(this);
        }

        /// <summary>
        /// If a line in the table has been marked invalid from the IField script (either by this class or by itself), then remove it.
        /// </summary>
        public void RemoveInvalidLinesFromTable()
        {
            // 0 is passed through to the base overload unchanged.
            base.RemoveInvalidLinesFromTable(0);
        }

        /// <summary>
        /// If lines are marked to be added from the IField script (either by this class or by itself), then add them.
        /// Note that the function doesn't need to be called if the data is validated before Export, since then the functionality is built-in.
        /// </summary>
        public void AddRowsToTarget()
        {
            // Calls the base overload with 0. The parameterless method of the same name stays
            // reachable because the call has an argument.
            AddRowsToTarget(0);
        }

        /// <summary>
        /// Functions that should only be called by the IField script will be available here, to ensure no double work added by the user.
        /// </summary>
        public CForVerifyOnly ForVerifyOnly
        {
            get
            {
                return _ForVerifyOnly;
            }
        }

        /// <summary>
        /// Groups calls meant only for the IField script, keeping them apart from the general table
        /// methods.
        /// </summary>
        public class CForVerifyOnly
        {
            private TableFinder Parent;
            internal CForVerifyOnly(TableFinder CurrentParent)
            {
                Parent = CurrentParent;
            }

            /// <summary>
            /// Changes the SearchLine attribute to the current line when doing a search.
            /// </summary>
            public bool DoSearchUsingCurrentLineAsReference()
            {
                // Forwards to the parent finder and returns its result unchanged.
                return Parent.DoSearchUsingCurrentLineAsReference();
            }

        }
    }
}
