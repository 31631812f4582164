/*
 * Wraps a verification document template from the interop layer and exposes only its group
 * collection. That collection is wrapped in a new VerifyGroups on each read, or comes back as null
 * when the interop property is null.
 */
using System;
using System.Runtime.InteropServices;
using Zendelor.DCID.Interop;

namespace Zendelor.AddIn.DCID
{
    [ComVisible(false), CLSCompliant(true)]
    public class VerifyDocumentTemplate
    {
        #region Members
        internal IVerifyDocumentTemplate m_InternalCOMObject;

        [CLSCompliant(false)]
        public VerifyDocumentTemplate(IVerifyDocumentTemplate value)
        {
            this.m_InternalCOMObject = value;
        }

        #endregion


        #region Properties
        public VerifyGroups Groups
        {
            // Unlike VerifyDocument, there is no LocalGroups here.
            get { return (m_InternalCOMObject.Groups == null ? null : new VerifyGroups(m_InternalCOMObject.Groups)); }
        }

        #endregion

    }
}
