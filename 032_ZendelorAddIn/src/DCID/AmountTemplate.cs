/*
 * Holds an interop amount template so other wrappers can pass it around; it has no members beyond
 * this COM reference.
 */
using System;
using Interop = Zendelor.DCID.Interop;

namespace Zendelor.AddIn.DCID
{
    [System.Runtime.InteropServices.ComVisible(false)]
    [CLSCompliant(true)]
    public class AmountTemplate
    {
        internal Interop.IAmountTemplate m_InternalCOMObject;

        [CLSCompliant(false)]
        public AmountTemplate(Interop.IAmountTemplate value)
        {
            m_InternalCOMObject = value;
        }
    }
}
