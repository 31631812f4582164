/*
 * Wraps a verification region from the interop layer. It forwards the region's maximum length and
 * character filter to the interop object on every read and write, with no checks in between.
 */
using System;
using System.Runtime.InteropServices;
using Zendelor.DCID.Interop;

namespace Zendelor.AddIn.DCID
{
    [ComVisible(false), CLSCompliant(true)]
    public class VerifyRegion
    {
        #region Members
        internal IVerifyRegion m_InternalCOMObject;

        [CLSCompliant(false)]
        public VerifyRegion(IVerifyRegion value)
        {
            this.m_InternalCOMObject = value;
        }

        #endregion

        #region Properties
        public int MaxLength
        {
            get { return this.m_InternalCOMObject.MaxLength; }
            // Any int, including zero or a negative number, is passed on unchecked.
            set { this.m_InternalCOMObject.MaxLength = value; }
        }

        public string CharacterFilter
        {
            get { return this.m_InternalCOMObject.CharacterFilter; }
            set { this.m_InternalCOMObject.CharacterFilter = value; }
        }
        #endregion

    }
}
