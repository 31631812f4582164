/*
 * Wraps the Verify navigator, which moves between fields, error fields, groups and documents. Each
 * method forwards to the engine and returns its bool result unchanged; this class keeps no
 * position of its own.
 */
using System;
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.Verify
{
    [System.Runtime.InteropServices.ComVisible(false), System.CLSCompliant(true)]
    public class Navigator
    {
        internal Zendelor.Verify.Interop.INavigator m_InternalCOMObject;

        [System.CLSCompliant(false)]
        public Navigator(Zendelor.Verify.Interop.INavigator value)
        {
            WrapperList.AddToList(value, "Navigator");
            m_InternalCOMObject = value;
        }

        public bool GoToNextErrorField()
        {
            return m_InternalCOMObject.GoToNextErrorField();
        }

        public bool NextField()
        {
            return m_InternalCOMObject.NextField();
        }

        public bool NextGroup()
        {
            return m_InternalCOMObject.NextGroup();
        }

        public bool NextDocument()
        {
            return m_InternalCOMObject.NextDocument();
        }

        public bool PreviousField()
        {
            return m_InternalCOMObject.PreviousField();
        }

        public bool PreviousGroup()
        {
            return m_InternalCOMObject.PreviousGroup();
        }

        public bool PreviousDocument()
        {
            return m_InternalCOMObject.PreviousDocument();
        }

        /// <summary>
        /// A null Region or Document is forwarded as null rather than dereferenced, and the
        /// engine's bool result is returned as is.
        /// </summary>
        public bool SetActiveField(Zendelor.AddIn.DRID.Region Region)
        {
            return m_InternalCOMObject.SetActiveField(Region == null ? null : Region.m_InternalCOMObject);
        }

        public bool SetActiveDocument(Zendelor.AddIn.DCore.Document Document)
        {
            return m_InternalCOMObject.SetActiveDocument(Document == null ? null : Document.m_InternalCOMObject);
        }
    }
}
