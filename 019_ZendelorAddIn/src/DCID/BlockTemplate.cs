/*
 * Holds the interop IBlockTemplate object given to the constructor and exposes no members of its
 * own; the internal field lets other wrappers in this assembly reach it.
 */
using System;
using Zendelor.DCID.Interop;
using Zendelor.AddIn.LibDGraph2;

namespace Zendelor.AddIn.DCID
{
    [CLSCompliant(true)]
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public class BlockTemplate
    {
        internal Zendelor.DCID.Interop.IBlockTemplate m_InternalCOMObject;
        [CLSCompliant(false)]
        public BlockTemplate(Zendelor.DCID.Interop.IBlockTemplate value)
        {
            m_InternalCOMObject = value;
        }
    }

}
