using System;
using Microsoft.VisualBasic;
using Zendelor.AddIn.DCore;


namespace Zendelor.AddIn.AddInManager
{
    /// <summary>
    /// The document-level SuperDoc handler base class, with the same Connect and property pattern
    /// as the others.
    /// </summary>
    public class SuperDocDocumentHandler
    {
        private Controller m_App;

        private DataScriptApplication m_DataScriptApplication;

        private ObjectFactory m_ObjectFactory;

        /// <summary>
        /// dataApp must be non-null. Call Connect before using any other member.
        /// </summary>
        public void Connect(Controller app, DataScriptApplication dataApp)
        {
            m_App = app;
            m_DataScriptApplication = dataApp;
            m_ObjectFactory = m_DataScriptApplication.ObjectFactory;
        }

        public Controller App
        {
            get { return m_App; }
        }

        public ObjectFactory ObjectFactory
        {
            get { return m_ObjectFactory; }
        }

        /// <summary>
        /// Returns true if the previous event handler was called.
        /// </summary>
        public bool PreviousHandlerCalled
        {
            // Read from DataScriptApplication on every access.
            get { return m_DataScriptApplication.PreviousHandlerCalled; }
        }

        /// <summary>
        /// Returns the result of the previous event handler.
        /// </summary>
        public object PreviousHandlerResult
        {
            get { return m_DataScriptApplication.PreviousHandlerResult; }
        }

        /// <summary>
        /// Called if the ApprovalComponent was used to Approve the Superdoc, e.g. the ApprovalComponents OK-Button was clicked.
        /// For off line complete updates usually the application forces a validation first, for this validation the use_valid event is fired.
        /// If the operator choice in ApprovalComponent is OK (complete_ok) or Split (complete_split) then the use_ok event is fired
        /// after the use_valid event, when it returns true.
        /// The use_canceled, use_suspended and use_notify events are fired without the call to the use_valid event.
        /// OnApprove aborts with unprocessed when it returns false.
        /// </summary>
        /// <param name="SuperDoc">The superdoc</param>
        /// <returns>True, false = unprocessed</returns>
        [X4DEventAttribute]
        public virtual bool OnApprove(SuperDoc SuperDoc)
        {
            // Always throws. A false return from the override leaves the document unprocessed.
            throw new Exception("Error: Don't call the base implementation of this method.");
        }

        /// <summary>
        /// This event is used to validate a SuperDoc.
        /// For example in the approval a test for valid result data is made before calling validation.
        /// </summary>
        /// <param name="SuperDoc">The SuperDoc</param>
        /// <returns>False if the SuperDoc is not valid</returns>
        [X4DEventAttribute]
        public virtual bool OnValidate(SuperDoc SuperDoc)
        {
            // Always throws. A false return from the override marks the SuperDoc invalid.
            throw new Exception("Error: Don't call the base implementation of this method.");
        }
    }
}
