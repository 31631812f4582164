using System;
using Microsoft.VisualBasic;
using Zendelor.AddIn.DCore;

namespace Zendelor.AddIn.AddInManager
{
    /// <summary>
    /// Base class for all objects created by the DataScript
    /// </summary>
    public class SuperDocUnitHandler
    {
        /// <summary>
        /// The unit-level handler base class, with the same Connect and property pattern as the
        /// other handlers.
        /// </summary>
        private Controller m_App;

        private DataScriptApplication m_DataScriptApplication;

        private ObjectFactory m_ObjectFactory;

        /// <summary>
        /// Must run before any property is read. A null dataApp throws at once.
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
            // A live read from DataScriptApplication.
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
        /// Called if ApprovalComponent was used to approve a superdoc. 
        ///
        /// Application performs a validation first, the use_valid handler is then called and returns false, 
        /// ApplicationMessage is updated, and the approval of course cancelled.
        /// When use_valid returns true, use_ok is called. 
        /// If this returns false, the unit completion is cancelled, otherwise complete_ok is queued 
        /// to inform the supervisor of the complete_ok action.
        /// </summary>
        /// <param name="SuperDoc">The superDoc that must be approved.</param>
        /// <returns>True when Application is allowed to approve.</returns>
		[X4DEventAttribute]
		public virtual bool OnApprove(SuperDoc SuperDoc)
		{
			// Always throws. Per the summary, the override runs only after use_valid returned
			// true, and returning false cancels unit completion.
			throw new System.Exception("Error: Don't call the base implementation of this method.");
		}

        /// <summary>
        /// Called on various occasions where a complete SuperDoc (unit) validation is required.
        /// </summary>
        /// <param name="SuperDoc">The superDoc</param>
        /// <returns>True if the superDoc is valid, otherwise false.</returns>
		[X4DEventAttribute]
		public virtual bool OnValidate(SuperDoc SuperDoc)
		{
			// Always throws. The override must return false for an invalid unit.
			throw new System.Exception("Error: Don't call the base implementation of this method.");
		}
    }
}
