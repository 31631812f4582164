/*
 * Holds a word template's interop interface and exposes no members of its own. Code in this
 * assembly can reach the interop object through the internal field.
 */
using System;
using System.Runtime.InteropServices;
using Zendelor.DCID.Interop;

namespace Zendelor.AddIn.DCID
{
    [ComVisible(false), CLSCompliant(true)]
    public class WordTemplate
    {
        #region Members
        internal IWordTemplate m_InternalCOMObject;
        #endregion

        [CLSCompliant(false)]
        public WordTemplate(IWordTemplate value)
        {
            this.m_InternalCOMObject = value;
        }

    }
}
