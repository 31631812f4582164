/*
 * Serves navigation requests from COM or remoting callers by turning each one into a named client
 * event on the controller's EventController. A custom lifetime lease keeps the remote object alive
 * across long sessions. The plain navigation calls fire an event with no parameters and return
 * true. SetActiveDocument rejects hidden documents before it fires a fire-and-forget event
 * carrying the document id. SetActiveField queues the field lookup onto the platform's thread and
 * returns before that work has run.
 */
using System;
using System.Collections.Generic;
using Zendelor.Verify.Interop;
using BRAROZO.X4D.WebVerify.Core.Controller;

namespace BRAROZO.X4D.WebVerify.Core.InterfaceImpl
{
    [System.Runtime.InteropServices.ComVisible(true)]
    class NavigationImpl : MarshalByRefObject, INavigator
    {
        /// <summary>
        /// Set once in the constructor; it supplies the EventController, JobController, Platform
        /// and CurrentDocument that every method depends on.
        /// </summary>
        VerifyController _verifyController;

        #region Implementation of native Interface Method API

        /// <summary>
        /// Implementation of remote interface.
        /// </summary>
        /// <returns></returns>
        [System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityAction.Demand, Flags = System.Security.Permissions.SecurityPermissionFlag.Infrastructure)]
        public override object InitializeLifetimeService()
        {
            // Lease times can only be changed while the lease is still Initial, so a lease that is
            // already active is returned unchanged.
            System.Runtime.Remoting.Lifetime.ILease lease =
                (System.Runtime.Remoting.Lifetime.ILease)base.InitializeLifetimeService();

            if (lease.CurrentState == System.Runtime.Remoting.Lifetime.LeaseState.Initial)
            {
                // 5 * 60 minutes is five hours of initial life. Sponsors get ten minutes to
                // respond, and each incoming call extends the remaining time to at least sixty
                // seconds.
                lease.InitialLeaseTime = TimeSpan.FromMinutes(5 * 60);
                lease.SponsorshipTimeout = TimeSpan.FromMinutes(10);
                lease.RenewOnCallTime = TimeSpan.FromSeconds(60);
            }
            return lease;
        }

        public NavigationImpl(VerifyController ctrl)
        {
            _verifyController = ctrl;
        }

        public Boolean GoToNextErrorField()
        {
            // The return value is true whatever the client does with the event, and the same holds
            // for the other navigation methods below.
            _verifyController.EventController.FireClientEvent("NextErrorField", null);
            return true;
        }

        public Boolean NextDocument()
        {
            _verifyController.EventController.FireClientEvent("NextDocument", null);
            return true;
        }

        public Boolean NextField()
        {
            _verifyController.EventController.FireClientEvent("NextField", null);
            return true;
        }

        public Boolean NextGroup()
        {
            _verifyController.EventController.FireClientEvent("NextGroup", null);
            return true;
        }

        public Boolean PreviousDocument()
        {
            _verifyController.EventController.FireClientEvent("PreviousDocument", null);
            return true;
        }

        public Boolean PreviousField()
        {
            _verifyController.EventController.FireClientEvent("PreviousField", null);
            return true;
        }

        public Boolean PreviousGroup()
        {
            _verifyController.EventController.FireClientEvent("PreviousGroup", null);
            return true;
        }

        public Boolean SetActiveDocument(Zendelor.DCore.Interop.Document Document)
        {
            Dictionary<string, string> parms = new Dictionary<String, string>();

            //einen Stub für diese Funktion schaffen sonst geht es nicht.
            IntPtr punk = System.Runtime.InteropServices.Marshal.GetIUnknownForObject(
                Document);
            // The document is fetched back through its IUnknown pointer.
            Zendelor.DCore.Interop.Document myDocument =
                (Zendelor.DCore.Interop.Document)System.Runtime.InteropServices.Marshal.GetObjectForIUnknown(punk);
            // This balances the reference that GetIUnknownForObject added; myDocument keeps its
            // own managed wrapper.
            System.Runtime.InteropServices.Marshal.Release(punk);

            // Visibility is checked on the document's SuperDoc. A hidden one throws
            // ArgumentException before any event is fired.
            if (!_verifyController.JobController.IsSuperDocVisible(myDocument.SuperDoc, null))
            {
                throw new ArgumentException("'Document' must not be a hidden one.");
            }

            // The client receives the SuperDoc id under the key "DocId". This event uses
            // FireAndForgetClientEvent rather than FireClientEvent.
            parms["DocId"] = myDocument.SuperDoc.Id;
            _verifyController.EventController.FireAndForgetClientEvent("SetActiveDocument", parms);
            return true;
        }

        public Boolean SetActiveField(Zendelor.DRID.Interop.IRegion Region)
        {
            // The waiting-dialog event fires on the caller's thread before the work is queued, and
            // the method returns true before the field has been set.
            _verifyController.EventController.FireClientEvent("OpenModalWaitingDialog",
                new Dictionary<string, string>());

            //it's been necessary to move the call to SetActiveField() to the verify thread because otherwise
            //the CurrentDocument was < null >. Only one exception had been sieze and the errorlog had been written
            //at Zendelor.LogManager.LoggerClass.doWrite(String Line)
            _verifyController.Platform.BeginInvoke(new Action(() =>
            {
                Data.VerifyField verifyField;

                // A region inside an ITable is looked up by table name, region name and the row
                // index of its IField.
                if (Region.Parent != null &&
                    Region.Parent is Zendelor.DRID.Interop.ITable)
                {
                    verifyField = _verifyController.CurrentDocument.GetFieldByName(
                        Region.Parent.Name, Region.Name, (Region as Zendelor.DRID.Interop.IField).RowIndex);
                }
                else
                {
                    // Any other region is looked up by its name alone, with an empty second name
                    // and row -1.
                    verifyField = _verifyController.CurrentDocument.GetFieldByName(Region.Name, "", -1);
                }

                // The same arguments are used for both kinds of region, and the SetActiveField
                // event fires only after the field has been made current.
                _verifyController.CurrentDocument.SetCurrentField(verifyField, false, "Undefined");

                _verifyController.EventController.FireClientEvent("SetActiveField",
                    new Dictionary<string, string>());
            }));
            return true;
        }
        #endregion

    }
}
