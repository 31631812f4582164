/*
 * Presents an interop list of match results as an enumerable of FingerprintMatchResult wrappers,
 * created fresh on each index access or enumeration step. Clear and Remove change the COM list
 * directly, so Count and later indices reflect those calls.
 */
using System;
using System.Collections.Generic;
using Interop = Zendelor.DFingerprint.Interop;
using System.Collections;

namespace Zendelor.AddIn.DFingerprint
{
    [System.Runtime.InteropServices.ComVisible(false)]
    [CLSCompliant(true)]
    public class FingerprintMatchResults : IEnumerable
    {
        internal Interop.FingerprintMatchResults m_InternalCOMObject;

        [CLSCompliant(false)]
        public FingerprintMatchResults(Interop.FingerprintMatchResults value)
        {
            m_InternalCOMObject = value;
        }
        [CLSCompliant(false)]
        public FingerprintMatchResults(Interop.FingerprintMatchResultsClass value)
        {
            m_InternalCOMObject = value;
        }

        /// <summary>
        /// Reads the COM element twice, once to test for null and once to wrap it, and returns null
        /// for a missing element instead of a wrapper.
        /// </summary>
        public FingerprintMatchResult this[int Index]
        {
            get
            {
                if (m_InternalCOMObject[Index] == null)
                    return null;
                return new FingerprintMatchResult(m_InternalCOMObject[Index]);
            }
        }

        public int Count
        {
            get
            {
                return m_InternalCOMObject.Count;
            }
        }

        public IEnumerator GetEnumerator()
        {
            return new FingerprintMatchResultsEnumerator(m_InternalCOMObject.GetEnumerator());
        }

        public void Clear()
        {
            m_InternalCOMObject.Clear();
        }

        public void Remove(int lIndex)
        {
            m_InternalCOMObject.Remove(lIndex);
        }
    }
}
