/*
 * Exposes a VerifyField to COM and .NET Remoting clients through the
 * Zendelor.Verify.Interop.IControl interface. Most members pass straight through to the wrapped
 * field. The completion flags are read and written as CompletionListSource bits on the field.
 * ShowList does no work locally: it raises a client event through the field's document and
 * controllers. Because the class derives from MarshalByRefObject, how long a remote proxy stays
 * valid depends on the lease set up in InitializeLifetimeService.
 */
using System;
using System.Collections.Generic;

using System.Security.Permissions;
using System.Runtime.Remoting.Lifetime;
using System.Security.Policy;
using BRAROZO.X4D.WebVerify.Core.Controller;

namespace BRAROZO.X4D.WebVerify.Core.InterfaceImpl
{
    [System.Runtime.InteropServices.ComVisible(true)]
    public class IControl : MarshalByRefObject, Zendelor.Verify.Interop.IControl
    {
        /// <summary>
        /// The first two values are read as minutes and the last as seconds. That gives a
        /// 300-minute initial lease, a 10-minute sponsorship timeout and a 60-second renew-on-call
        /// time.
        /// </summary>
        public const double RemotingLifetimeServiceInitialLeaseTime = 300;
        public const double RemotingLifetimeServiceSponsorshipTimeout = 10;
        public const double RemotingLifetimeRenewOnCallTime = 60;


        /// <summary>
        /// The constructor does not check this for null. With a null field, every member that
        /// delegates to it throws NullReferenceException.
        /// </summary>
        private BRAROZO.X4D.WebVerify.Core.Data.VerifyField _verifyField;


        /// <summary>
        /// Sets a finite lease for the remoting lifetime.
        ///  https://msdn.microsoft.com/en-us/library/6t16s706(v=vs.110).aspx
        /// </summary>
        [SecurityPermission(SecurityAction.Demand, Flags = SecurityPermissionFlag.Infrastructure)]
        public override object InitializeLifetimeService()
        {
            ILease lease = (ILease)base.InitializeLifetimeService();
            // Lease properties can be changed only while the lease is in the Initial state. Once
            // the object is registered, setting them throws, so the values are applied only the
            // first time.
            if (lease.CurrentState == LeaseState.Initial)
            {
                lease.InitialLeaseTime = TimeSpan.FromMinutes(RemotingLifetimeServiceInitialLeaseTime);
                lease.SponsorshipTimeout = TimeSpan.FromMinutes(RemotingLifetimeServiceSponsorshipTimeout);
                // Each remote call pushes expiry out to at least 60 seconds from that call. It
                // does not extend a lease that has more time than that left.
                lease.RenewOnCallTime = TimeSpan.FromSeconds(RemotingLifetimeRenewOnCallTime);
            }
            return lease;
        }

        public IControl(Data.VerifyField verifyField)
        {
            _verifyField = verifyField;
        }


        /// <summary>
        /// Returns the field's active cell wrapped as another interop control. Clients can then
        /// work with the focused cell instead of this field.
        /// </summary>
        public Zendelor.Verify.Interop.IControl ActiveCell
        {
            get { return _verifyField.ActiveCell; }
        }

        public string Caption
        {
            get { return _verifyField.DisplayName; }
            set { _verifyField.DisplayName = value; }
        }

        public void ClearInternalLineInfo()
        {

        }

        public bool CustomDBEnabled
        {
            get { return _verifyField.CustomDBEnabled; }
            set { _verifyField.CustomDBEnabled = value; }
        }

        public void DeleteLine(int Index)
        {
            Logger.Instance.LogDebug("index:"+Index);
        }

        public bool FieldInConstraint
        {
            get { return false; }
        }

        public int FontHeight
        {
            get { return 10; }
            set { ; }
        }

        public int Height
        {
            get { return 10; }
            set { ; }
        }

        public void InsertLine(int IndexBefore)
        {

        }

        public int ListHeight
        {
            set { ; }
        }

        public bool MultiLine
        {
            get { return false; }
            set { ; }
        }

        public string Name
        {
            get { return _verifyField.Name; }
        }

        public bool ReadOnly
        {
            get { return _verifyField.ReadOnly; }
            set { _verifyField.ReadOnly = value; }
        }

        public Zendelor.DRID.Interop.IRegion Region
        {
            get { return _verifyField.Region; }
        }

        /// <summary>
        /// Read-only view of the same completion-source bits. Unlike the two flags below, clients
        /// cannot change it.
        /// </summary>
        public bool FieldInDB
        {
            get { return _verifyField.IsCompletionListSourceSet(Data.VerifyField.CompletionListSource.FieldInDB); }
        }

        public bool ScriptCompletionsEnabled
        {
            get { return _verifyField.IsCompletionListSourceSet(Data.VerifyField.CompletionListSource.ScriptCompletionsEnabled); }
            set { _verifyField.SetCompletionListSource(Data.VerifyField.CompletionListSource.ScriptCompletionsEnabled, value); }
        }

        public bool ShowFieldAlternatives
        {
            get { return _verifyField.IsCompletionListSourceSet(Data.VerifyField.CompletionListSource.ShowFieldAlternatives); }
            set { _verifyField.SetCompletionListSource(Data.VerifyField.CompletionListSource.ShowFieldAlternatives, value); }
        }

        public int SelEndPos
        {
            get { return 0; }
        }

        public int SelStartPos
        {
            get { return 0; }
        }

        public void SetSelection(int StartPos, int EndPos)
        {

        }

        /// <summary>
        /// Builds a string payload for the client. For a table cell at row 3, the result is
        /// RegionName set to the field name and RowIndex set to "3". Non-table fields send only
        /// RegionName.
        /// </summary>
        public void ShowList()
        {
            var dict = new Dictionary<string, string>();
            dict["RegionName"] = _verifyField.Name;
            if (_verifyField.IsTableCell)
            {
                dict["RowIndex"] = _verifyField.RowIndex.ToString();
            }
            // Fire-and-forget means no reply is awaited, so this method returns before the client
            // has shown anything.
            _verifyField.VerifyDocument.VerifyController.EventController.FireAndForgetClientEvent("ShowList", dict);
        }

        public string Text
        {
            get { return _verifyField.Text; }
            set { _verifyField.Text = value; }
        }

        public int TextLimit
        {
            get { return 0; }
            set { ; }
        }
    }
}
