/*
 * Exposes the verify document's field controls to scripts as a COM-visible edit view.
 * VerifyController.CurrentDocument supplies the field that has focus. An internal list holds the
 * IControl wrappers that AddControl(VerifyField) creates and links back to each field through
 * COMControl. Scripts reach those wrappers by name or position through the indexer, get_ItemExists
 * and enumeration, and ActiveControl returns the wrapper of the current field. Creating or
 * removing controls through the interface throws NotSupportedException.
 */
using Zendelor.DRID.Interop;
using Zendelor.Verify.Interop;
using BRAROZO.X4D.WebVerify.Core.Controller;
using BRAROZO.X4D.WebVerify.Core.Data;
using System;
using System.Collections;
using System.Collections.Generic;

namespace BRAROZO.X4D.WebVerify.Core.InterfaceImpl
{
    [global::System.Runtime.InteropServices.ComVisible(true)]
    class EditViewImpl : MarshalByRefObject, IEditView, IEnumerable
    {
        private VerifyController VerifyController;

        #region Object Lifetime Utils
        /// <summary>
        /// Sets the remoting lease only while it is still Initial, since lease times can be changed
        /// only in that state. The proxy then lives 300 minutes from creation, sponsors get 10
        /// minutes to answer, and each remote call tops the remaining time up to at least 60
        /// seconds.
        /// </summary>
        [System.Security.Permissions.SecurityPermissionAttribute(System.Security.Permissions.SecurityAction.Demand, Flags = System.Security.Permissions.SecurityPermissionFlag.Infrastructure)]
        public override Object InitializeLifetimeService()
        {
            System.Runtime.Remoting.Lifetime.ILease lease =
                (System.Runtime.Remoting.Lifetime.ILease)base.InitializeLifetimeService();
            if (lease.CurrentState == System.Runtime.Remoting.Lifetime.LeaseState.Initial)
            {
                lease.InitialLeaseTime = TimeSpan.FromMinutes(300);
                lease.SponsorshipTimeout = TimeSpan.FromMinutes(10);
                lease.RenewOnCallTime = TimeSpan.FromSeconds(60);
            }
            return lease;
        }
        #endregion

        /// <summary>
        /// Holds wrappers in the order AddControl received them, which is the order integer
        /// indexing and enumeration see.
        /// </summary>
        private List<IControl> _controlList = new List<IControl>();

        internal EditViewImpl(VerifyController verifyController)
        {
            this.VerifyController = verifyController;
        }

        #region IEditView Members

        public Zendelor.Verify.Interop.IControl ActiveControl
        {
            get
            {
                // A table cell reports its parent's wrapper, so scripts see the table control
                // rather than the cell; with no current field the result is null.
                if (VerifyController.CurrentDocument.CurrentField !=null)
                {
                    if (VerifyController.CurrentDocument.CurrentField.IsTableCell)
                    {
                        return VerifyController.CurrentDocument.CurrentField.Parent.COMControl;
                    }
                    else
                    {
                        return VerifyController.CurrentDocument.CurrentField.COMControl;
                    }
                }
                return null;
            }
        }

        public void Clear()
        {
            // Empties only this list; fields keep the COMControl reference set when they were
            // added.
            _controlList.Clear();
        }

        public int Count
        {
            get { return _controlList.Count; }
        }

        public Zendelor.Verify.Interop.IControl CreateControl(IRegion Region, global::Zendelor.DCore.Interop.SuperDoc Document, string DisplayName, int cx, int cy, bool Placement)
        {
            throw new NotSupportedException();
        }

        public IEnumerator GetEnumerator()
        {
            return _controlList.GetEnumerator();
        }

        public void RemoveControl(string Name)
        {
            throw new NotSupportedException();
        }

        public void SetFocus(IRegion Region)
        {
        }

        public void Update()
        {
        }

        #endregion

        #region IPropertyProxy Members

        public bool get_ItemExists(string Name)
        {
            // Linear, case-sensitive scan by Name.
            foreach (IControl cont in _controlList)
            {
                if (cont.Name == Name)
                {
                    return true;
                }
            }
            return false;
        }

        public object this[object Index]
        {
            get
            {
                if (Index == null)
                {
                    return null;
                }
                else
                {
                    // The type match is exact. A string finds the first control with that name or
                    // yields null. A boxed int is a list position, and List<T> rejects one out of
                    // range with ArgumentOutOfRangeException. Any other type, even a long such as
                    // 2L, throws ArgumentException.
                    if (Index.GetType() == typeof(string))
                    {
                        string index = Index.ToString();

                        foreach (IControl cont in _controlList)
                        {
                            if (cont.Name == index)
                            {
                                return cont;
                            }
                        }
                    }
                    else
                    {
                        if (Index.GetType()==typeof(int))
                        {
                            return _controlList[(int)Index];
                        }
                        throw new ArgumentException("unknown type of object " + Index.GetType().ToString());
                    }
                    return null;
                }

            }
        }

        private void AddControl(IControl control)
        {
            _controlList.Add(control);
        }

        internal void AddControl(VerifyField verifyField)
        {

            // Wraps the field and stores the wrapper on it, so ActiveControl and the field script
            // events reach this same instance through COMControl.
            IControl control = new IControl(verifyField);
            verifyField.COMControl = control;
            AddControl(control);
        }

        #endregion
    }
}
