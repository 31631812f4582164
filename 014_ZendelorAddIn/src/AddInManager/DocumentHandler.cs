/*
 * Gives document-level script handlers a common base. Connect stores the controller and the
 * data-script application, and caches that application's object factory; the read-only properties
 * then expose them. The two previous-handler properties read through to the connected application
 * on every access, so Connect must run first. Each virtual event method throws unless a subclass
 * overrides it.
 */
using System;
using Zendelor.AddIn.DCore;
using Zendelor.AddIn.DRID;

namespace Zendelor.AddIn.AddInManager
{
    /// <summary>
    /// Base class for all objects created by the DataScript
    /// </summary>
    public class DocumentHandler
    {
        /// <summary>
        /// Shared text for every event method below; a call that reaches one of them means the
        /// subclass has not overridden that event.
        /// </summary>
        private const string errorMessageBaseImplementation = "Error: Don't call the base implementation of this method.";

        private Controller m_App;

        private DataScriptApplication m_DataScriptApplication;

        private ObjectFactory m_ObjectFactory;

        public void Connect(Controller app, DataScriptApplication dataApp)
        {
            m_App = app;
            m_DataScriptApplication = dataApp;
            // dataApp must not be null, since its factory is read here; ObjectFactory then returns
            // this cached value until Connect is called again.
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
            // Before Connect, m_DataScriptApplication is null and this throws
            // NullReferenceException; PreviousHandlerResult behaves the same way.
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
        public virtual bool OnApprove(RID Result)
        {
            throw new Exception(errorMessageBaseImplementation);
        }

        [X4DEventAttribute]
        public virtual bool OnComplete(SuperDoc SuperDoc, RID Result)
        {
            throw new Exception(errorMessageBaseImplementation);
        }

        [X4DEventAttribute]
        public virtual bool OnExport(SuperDoc SuperDoc, RID ResultIn, RID ResultOut)
        {
            throw new Exception(errorMessageBaseImplementation);
        }

        [X4DEventAttribute]
        public virtual bool OnValidate(RID Result)
        {
            throw new Exception(errorMessageBaseImplementation);
        }

        [X4DEventAttribute]
        public virtual string OnPrepareParamClientOut(SuperDoc SuperDoc)
        {
            throw new Exception(errorMessageBaseImplementation);
        }
    }
}
