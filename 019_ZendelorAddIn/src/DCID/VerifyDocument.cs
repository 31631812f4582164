/*
 * Wraps a verification document from the interop layer, turning its two group collections into
 * VerifyGroups wrappers and mapping a field to its region. Each getter builds a new wrapper per
 * call and returns null when the interop side returns null.
 */
using System;
using System.Runtime.InteropServices;
using Zendelor.DCID.Interop;

namespace Zendelor.AddIn.DCID
{
    [ComVisible(false), CLSCompliant(true)]
    public class VerifyDocument
    {
        #region Members
        internal IVerifyDocument m_InternalCOMObject;

        [CLSCompliant(false)]
        public VerifyDocument(IVerifyDocument value)
        {
            this.m_InternalCOMObject = value;
        }

        #endregion

        #region Properties
        public VerifyGroups Groups
        {
            // Groups and LocalGroups are separate interop properties. Each is read twice per
            // access, once for the null test and once for the wrapper.
            get { return (m_InternalCOMObject.Groups == null ? null : new VerifyGroups(m_InternalCOMObject.Groups)); }
        }

        public VerifyGroups LocalGroups
        {
            get { return (m_InternalCOMObject.LocalGroups == null ? null : new VerifyGroups(m_InternalCOMObject.LocalGroups)); }
        }
        #endregion


        #region Methods
        public Region GetRegionByField(VerifyField pField)
        {
            // Unwraps the field to its interop object, passing null when pField is null. A
            // non-null result is wrapped in a new Region.
            IRegion value = this.m_InternalCOMObject.GetRegionByField(pField == null ? null : pField.m_InternalCOMObject);
            if (value == null) return null;
            return new Region(value);
        }
        #endregion
    }
}
