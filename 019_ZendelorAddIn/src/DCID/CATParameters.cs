/*
 * Exposes the interop parameter list as a read-only IEnumerable offering indexed access, Count and
 * enumeration. No member here changes the list, and each indexed read wraps the item in a new
 * CATParameter or returns null.
 */
using System;
using System.Collections.Generic;
using Zendelor.DCID.Interop;
using System.Collections;

namespace Zendelor.AddIn.DCID
{
    [CLSCompliant(true)]
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public class CATParameters : IEnumerable
    {
        internal Zendelor.DCID.Interop.ICATParameters m_InternalCOMObject;
        [CLSCompliant(false)]
        public CATParameters(Zendelor.DCID.Interop.ICATParameters value)
        {
            m_InternalCOMObject = value;
        }

        public Zendelor.AddIn.DCID.CATParameter this[int Index]
        {
            get
            {
                if (m_InternalCOMObject[Index] == null)
                    return null;
                else
                    return new CATParameter(m_InternalCOMObject[Index]);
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
            // Enumeration is handed to CATParametersEnumerator over the interop list's own
            // enumerator.
            return new CATParametersEnumerator(m_InternalCOMObject.GetEnumerator());
        }
    }

}
