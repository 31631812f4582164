/*
 * Wraps an interop check scheme, passing its VerifyApproval flag through in both directions and
 * forwarding Assign with another scheme's interop object.
 */
using System;
using Zendelor.DCID.Interop;
using Zendelor.AddIn.LibDGraph2;

namespace Zendelor.AddIn.DCID
{
    [CLSCompliant(true)]
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public class CheckScheme
    {
        internal Zendelor.DCID.Interop.ICheckScheme m_InternalCOMObject;
        [CLSCompliant(false)]
        public CheckScheme(Zendelor.DCID.Interop.ICheckScheme value)
        {
            m_InternalCOMObject = value;
        }


        public bool VerifyApproval
        {
            get
            {
                return m_InternalCOMObject.VerifyApproval;
            }
            set
            {
                m_InternalCOMObject.VerifyApproval = (value);
            }
        }

        public void Assign(Zendelor.AddIn.DCID.CheckScheme pICheckScheme)
        {
            // A null argument reaches the interop Assign as null instead of being rejected here.
            m_InternalCOMObject.Assign((pICheckScheme == null ? null : pICheckScheme.m_InternalCOMObject));
        }
    }

}
