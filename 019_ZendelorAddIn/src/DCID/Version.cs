/*
 * Wraps a version record from the interop layer, forwarding the description and the major, minor
 * and revision numbers as plain read-write properties. No value is checked or cached.
 */
using System;
using System.Runtime.InteropServices;
using Zendelor.DCID.Interop;

namespace Zendelor.AddIn.DCID
{
    /// <summary>
    /// Inside Zendelor.AddIn.DCID, the name Version resolves to this class before System.Version.
    /// Code that imports both namespaces must qualify the name.
    /// </summary>
    [ComVisible(false), CLSCompliant(true)]
    public class Version
    {
        #region Members
        internal IVersion m_InternalCOMObject;

        [CLSCompliant(false)]
        public Version(IVersion value)
        {
            this.m_InternalCOMObject = value;         
        }

        #endregion

        #region Properties
        public string Description
        {
            get { return this.m_InternalCOMObject.Description; }
            set { this.m_InternalCOMObject.Description = value; }
        }

        public int Major
        {
            get { return this.m_InternalCOMObject.Major; }
            // Forwarded unchecked, so negative numbers reach the interop object as they are.
            set { this.m_InternalCOMObject.Major = value; }
        }

        public int Minor
        {
            get { return this.m_InternalCOMObject.Minor; }
            set { this.m_InternalCOMObject.Minor = value; }
        }

        public int Revision
        {
            get { return this.m_InternalCOMObject.Revision; }
            set { this.m_InternalCOMObject.Revision = value; }
        }
        #endregion

    }
}
