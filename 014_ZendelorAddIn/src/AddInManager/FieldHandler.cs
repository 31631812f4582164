/*
 * Gives field-level script handlers the same connection state as DocumentHandler. Connect stores
 * the controller and the data-script application and caches its object factory, and the
 * previous-handler properties read through to that application. Its three event methods take the
 * field's Region, and each throws unless overridden.
 */
using System;
using Microsoft.VisualBasic;
using Zendelor.AddIn.DCore;
using Zendelor.AddIn.DRID;

namespace Zendelor.AddIn.AddInManager
{
    /// <summary>
    /// Base class for all objects created by the DataScript
    /// </summary>
    public class FieldHandler
    {
        private Controller m_App;

        private DataScriptApplication m_DataScriptApplication;

        private ObjectFactory m_ObjectFactory;

        public void Connect(Controller app, DataScriptApplication dataApp)
        {
            m_App = app;
            m_DataScriptApplication = dataApp;
            // A null dataApp fails here; calling Connect again replaces all three fields together.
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
            // Reads the connected application on each access, so this throws
            // NullReferenceException until Connect has run.
            get { return m_DataScriptApplication.PreviousHandlerCalled; }
        }

        /// <summary>
        /// Returns the result of the previous event handler.
        /// </summary>
        public object PreviousHandlerResult
        {
            get { return m_DataScriptApplication.PreviousHandlerResult; }
        }

        [X4DEventAttribute]
        public virtual bool OnApprove(RID Result, Region Region)
        {
            // The message is repeated inline rather than shared as in DocumentHandler, so a
            // wording change must be made in each method.
            throw new Exception("Error: Don't call the base implementation of this method.");
        }

        [X4DEventAttribute]
        public virtual bool OnExportFormat(Region Region)
        {
            throw new Exception("Error: Don't call the base implementation of this method.");
        }

        [X4DEventAttribute]
        public virtual bool OnValidate(RID Result, Region Region)
        {
            throw new Exception("Error: Don't call the base implementation of this method.");
        }
    }
}
