/*
 * Exposes the interop list of CATFunction objects as an IEnumerable with indexed read, Count,
 * Clear, Create, Remove and Move, each passed straight to the interop list. Items are returned as
 * new CATFunction wrappers built through the constructor that takes the interop interface.
 */
using System;
using System.Collections.Generic;
using Zendelor.DCID.Interop;
using System.Collections;

namespace Zendelor.AddIn.DCID
{
    [CLSCompliant(true)]
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public class CATFunctions : IEnumerable
    {
        internal Zendelor.DCID.Interop.ICATFunctions m_InternalCOMObject;
        [CLSCompliant(false)]
        public CATFunctions(Zendelor.DCID.Interop.ICATFunctions value)
        {
            m_InternalCOMObject = value;
        }

        public Zendelor.AddIn.DCID.CATFunction this[int Index]
        {
            get
            {
                if (m_InternalCOMObject[Index] == null)
                    return null;
                else
                    return new CATFunction(m_InternalCOMObject[Index]);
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
            return new CATFunctionsEnumerator(m_InternalCOMObject.GetEnumerator());
        }

        public void Clear()
        {
            m_InternalCOMObject.Clear();
        }

        public Zendelor.AddIn.DCID.CATFunction Create(int IndexBefore = -1)
        {
            // Omitting IndexBefore forwards -1 unchanged; the position it selects is up to the
            // interop list, and a null result is returned as null.
            Zendelor.DCID.Interop.CATFunction function = m_InternalCOMObject.Create((IndexBefore));
            if (function == null)
                return null;
            else
                return new CATFunction(function);
        }

        public void Remove(int Index)
        {
            m_InternalCOMObject.Remove(Index);
        }

        /// <summary>
        /// Index and NewIndex go through without bounds checks, so out-of-range values surface as
        /// whatever the interop Move reports.
        /// </summary>
        public void Move(int Index, int NewIndex)
        {
            m_InternalCOMObject.Move(Index, NewIndex);
        }
    }

}
