/*
 * Tree view callbacks for a VerifyController. It reports the super document of the current page,
 * and it turns a selection request into a "SelectSuperDoc" client event that carries the
 * document's Id. Its two refresh methods do nothing.
 */
using Zendelor.DCore.Interop;
using Zendelor.Verify.Interop;
using BRAROZO.X4D.WebVerify.Core.Controller;
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Runtime.Remoting.Lifetime;
using System.Security.Permissions;

namespace BRAROZO.X4D.WebVerify.Core.InterfaceImpl
{
    //---------------------------------------------------------------------------
    [ComVisible(true)]
    class TreeViewImpl : System.MarshalByRefObject, ITreeView
    {
        /// <summary>
        /// NonSerialized keeps this field out of runtime serialization of the object.
        /// </summary>
        [NonSerialized]
        public VerifyController _verifyController;

        //---------------------------------------------------------------------------
        public TreeViewImpl(VerifyController ctrl)
        {
            _verifyController = ctrl;
        }
        /// <summary>
        /// This attribute applies to InitializeLifetimeService below, whose lease is set once while
        /// Initial: 300 minutes at first, 10 minutes sponsorship timeout and 60 seconds of renewal
        /// per call.
        /// </summary>
        [SecurityPermission(SecurityAction.Demand, Flags = SecurityPermissionFlag.Infrastructure)]
        //---------------------------------------------------------------------------
        public override Object InitializeLifetimeService()
        {
            ILease oLease = (ILease)base.InitializeLifetimeService();
            if (oLease.CurrentState == LeaseState.Initial)
            {
                oLease.InitialLeaseTime = TimeSpan.FromMinutes(Convert.ToDouble(300));
                oLease.SponsorshipTimeout = TimeSpan.FromMinutes(Convert.ToDouble(10));
                oLease.RenewOnCallTime = TimeSpan.FromSeconds(Convert.ToDouble(60));
            }
            return oLease;
        }

        //---------------------------------------------------------------------------
        public SuperDoc SelectedSuperDoc
        {
            get
            {
                // Returns null when no document is open; with a document open, its current page
                // must be set.
                if (_verifyController.CurrentDocument != null)
                    return _verifyController.CurrentDocument.CurrentPage.SuperDoc;
                else
                    return null;
            }
            set
            {
                // The selection is not applied here but sent as a client event with the super
                // document's Id, so value must not be null.
                Dictionary<string, string> args = new Dictionary<string, string>();
                args["SuperDocId"] = value.Id;
                _verifyController.EventController.FireClientEvent("SelectSuperDoc", args);
            }
        }
        //---------------------------------------------------------------------------
        public void Update()
        {
            //Do nothing. This function is called very often and would be to expensive to update event when exiting a field.
        }

        //---------------------------------------------------------------------------
        public void UpdateDocumentState(SuperDoc Document)
        {
            //Do nothing. This function is called very often and would be to expensive to update event when exiting a field.
        }

    }
}
