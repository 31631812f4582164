/*
 * Data holder for one recognized word, exposed to COM and remoting: its text, display text, list
 * indexes, page index and bounding box. Values are stored as set, with no checks.
 */
using Zendelor.DRID.Interop;
using Zendelor.Verify.Interop;
using System;
using System.Runtime.InteropServices;
using System.Runtime.Remoting.Lifetime;
using System.Security.Permissions;

namespace BRAROZO.X4D.WebVerify.Core.InterfaceImpl
{
    //---------------------------------------------------------------------------
    [ComVisible(true)]
    public class WordImpl : System.MarshalByRefObject, IWord
    {
        /// <summary>
        /// Same lease policy as the other remoting objects, applied only while the lease is still
        /// Initial: 300 minutes of initial life and a 10-minute sponsorship timeout.
        /// </summary>
        [SecurityPermission(SecurityAction.Demand, Flags = SecurityPermissionFlag.Infrastructure)]
        public override Object InitializeLifetimeService()
        {
            ILease oLease = (ILease)base.InitializeLifetimeService();
            if (oLease.CurrentState == LeaseState.Initial)
            {
                // RenewOnCallTime below raises the remaining lease to at least 60 seconds on each
                // call, so a word in active use does not expire.
                oLease.InitialLeaseTime = TimeSpan.FromMinutes(Convert.ToDouble(300));
                oLease.SponsorshipTimeout = TimeSpan.FromMinutes(Convert.ToDouble(10));
                oLease.RenewOnCallTime = TimeSpan.FromSeconds(Convert.ToDouble(60));
            }
            return oLease;
        }

        //---------------------------------------------------------------------------
        public string DisplayText { get; set; }
        //---------------------------------------------------------------------------
        public int ListIndex { get; set; }
        //---------------------------------------------------------------------------
        public int OriginalListIndex { get; set; }
        //---------------------------------------------------------------------------
        public int PageIndex { get; set; }
        //---------------------------------------------------------------------------
        public string Text { get; set; }
        //---------------------------------------------------------------------------
        public Zendelor.DRID.Interop.IRect BoundingBox { get; set; }
    }
}
