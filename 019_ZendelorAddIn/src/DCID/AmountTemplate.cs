/*
 * Holds the interop IAmountTemplate object passed to the constructor and adds no members of its
 * own; the internal field lets other wrappers in this assembly reach the underlying object.
 */
using System;
using Zendelor.DCID.Interop;
using Zendelor.AddIn.LibDGraph2;

namespace Zendelor.AddIn.DCID
{
    [CLSCompliant(true)]
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public class AmountTemplate
    {
        internal Zendelor.DCID.Interop.IAmountTemplate m_InternalCOMObject;
        [CLSCompliant(false)]
        public AmountTemplate(Zendelor.DCID.Interop.IAmountTemplate value)
        {
            m_InternalCOMObject = value;
        }
    }

}
