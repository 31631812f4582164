/*
 * Wraps the interop group collection, which is indexed by position rather than name, and forwards
 * count, enumeration, clear, create, remove and move to it. The indexer builds a new VerifyGroup
 * on each read, or returns null when the interop side returns null.
 */
using System;
using System.Runtime.InteropServices;
using Zendelor.DCID.Interop;

namespace Zendelor.AddIn.DCID
{
    [ComVisible(false), CLSCompliant(true)]
    public class VerifyGroups : System.Collections.IEnumerable
    {
        #region Members
        internal IVerifyGroups m_InternalCOMObject;

        [CLSCompliant(false)]
        public VerifyGroups(IVerifyGroups value)
        {
            this.m_InternalCOMObject = value;         
        }
        #endregion

        #region Indexers
        public VerifyGroup this[int Index]
        {
            // The interop indexer is read twice, once for the null test and once for the wrapper.
            get { return (m_InternalCOMObject[Index] == null ? null : new VerifyGroup(m_InternalCOMObject[Index])); }
        }
        #endregion

        #region Properties
        public int Count
        {
            get { return this.m_InternalCOMObject.Count; }
        }
        #endregion

        #region GetEnumerator
        public System.Collections.IEnumerator GetEnumerator()
        {
            return new VerifyGroupsEnumerator(this.m_InternalCOMObject.GetEnumerator());
        }
        #endregion

        #region Methods
        public void Clear()
        {
            this.m_InternalCOMObject.Clear();
        }

        /// <summary>
        /// Returns the interop result unchanged. The default of -1 is compiled into each caller's
        /// call site, so changing it here affects only callers that are recompiled.
        /// </summary>
        public int Create(string Name, int IndexBefore = -1)
        {
            return this.m_InternalCOMObject.Create(Name, IndexBefore);
        }

        public void Remove(int Index)
        {
            this.m_InternalCOMObject.Remove(Index);
        }

        /// <summary>
        /// Both indexes are forwarded unchecked; range handling is left to the interop method.
        /// </summary>
        public void Move(int Index, int NewIndex)
        {
            this.m_InternalCOMObject.Move(Index, NewIndex);
        }
        #endregion
    }
}
