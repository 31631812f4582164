/*
 * Wraps the Verify tree view so add-in code can read or set the selected SuperDoc and ask for a
 * full refresh or a refresh of one document's state. SuperDoc values are wrapped on read and
 * unwrapped on write.
 */
using System;
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.Verify
{
    [System.Runtime.InteropServices.ComVisible(false), System.CLSCompliant(true)]
    public class TreeView
    {
        internal Zendelor.Verify.Interop.ITreeView m_InternalCOMObject;

        [System.CLSCompliant(false)]
        public TreeView(Zendelor.Verify.Interop.ITreeView value)
        {
            WrapperList.AddToList(value, "TreeView");
            m_InternalCOMObject = value;
        }

        public Zendelor.AddIn.DCore.SuperDoc SelectedSuperDoc
        {
            get
            {
                // Each read builds a new SuperDoc wrapper; when nothing is selected it returns
                // null.
                if (m_InternalCOMObject.SelectedSuperDoc == null)
                    return null;

                return new Zendelor.AddIn.DCore.SuperDoc(m_InternalCOMObject.SelectedSuperDoc);
            }
            set
            {
                // Null is passed through explicitly, because value.m_InternalCOMObject cannot be
                // read on a null value.
                if (value == null)
                {
                    this.m_InternalCOMObject.SelectedSuperDoc = null;
                    return;
                }

                this.m_InternalCOMObject.SelectedSuperDoc = value.m_InternalCOMObject;
            }
        }

        //***********************************************
        // Core Methods
        //***********************************************
        public void Update()
        {
            this.m_InternalCOMObject.Update();
        }

        public void UpdateDocumentState(Zendelor.AddIn.DCore.SuperDoc Document)
        {
            this.m_InternalCOMObject.UpdateDocumentState(Document == null ? null : Document.m_InternalCOMObject);
        }
    }
}
