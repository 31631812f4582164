using System;
using Microsoft.VisualBasic;
using Zendelor.AddIn.DCore;


namespace Zendelor.AddIn.AddInManager
{
    /// <summary>
    /// Base class for all objects created by the DataScript
    /// </summary>
    public class SuperDocBatchHandler
    {
        /// <summary>
        /// The batch handler base class. Its job events (cancel, commit, enter) return void, so
        /// only an exception can report failure from them.
        /// </summary>
        private Controller m_App;

        private DataScriptApplication m_DataScriptApplication;

        private ObjectFactory m_ObjectFactory;

        /// <summary>
        /// dataApp is read straight away, so passing null fails here rather than later.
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
            // Forwarded to the shared application object at each read.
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
        /// Called if the ApprovalComponent was used to Approve the Superdoc, e.g. the ApprovalComponents OK-Button was clicked
        /// For off line complete updates usually the application forces a validation first, for this validation the use_valid event is fired.
        /// If the operator choice in ApprovalComponent is OK (complete_ok) or Split (complete_split) then the use_ok event is fired
        /// after the use_valid event, when it returns true.
        /// The use_canceled, use_suspended and use_notify events are fired without the call to the use_valid event.
        /// use_ok aborts with unprocessed when it returns false.
        /// </summary>
        /// <param name="SuperDoc">The superdoc</param>
        /// <returns>True, false = unprocessed</returns>
        [X4DEventAttribute]
        public virtual bool OnApprove(SuperDoc SuperDoc)
        {
            // Always throws. Per the summary, a false return from the override leaves the SuperDoc
            // unprocessed.
            throw new Exception("Error: Don't call the base implementation of this method.");
        }

        /// <summary>
        /// Called before a batch job gets cancelled.
        /// </summary>
        /// <param name="Reason">Indicates the reason why the job is cancelled (see JobCompletionReason enum).</param>
        /// <param name="Message">An optional message indicating a reason or comment.</param>
        [X4DEventAttribute]
        public virtual void OnJobCancel(EJobCompletionReason Reason, string Message)
        {
            // The void return means the override cannot veto a cancel by return value.
            throw new Exception("Error: Don't call the base implementation of this method.");
        }

        /// <summary>
        /// Called before a job gets committed.
        /// </summary>
        /// <param name="Reason">Indicates the reason why the job is committed (see JobCompletionReason enum).</param>
        /// <param name="Message">An optional message indicating a reason or comment.</param>
        [X4DEventAttribute]
        public virtual void OnJobCommit(EJobCompletionReason Reason, string Message)
        {
            // As with OnJobCancel, the override has no return value to refuse a commit.
            throw new Exception("Error: Don't call the base implementation of this method.");
        }

        /// <summary>
        /// Called when a job is entered.
        /// </summary>
        [X4DEventAttribute]
        public virtual void OnJobEnter()
        {
            // Always throws. The override takes no arguments and reads what it needs through App.
            throw new Exception("Error: Don't call the base implementation of this method.");
        }

        /// <summary>
        /// Called on various occasions where a complete SuperDoc (unit) validation is required.
        /// </summary>
        /// <param name="SuperDoc">The SuperDoc</param>
        /// <returns>True, false if invalid</returns>
        [X4DEventAttribute]
        public virtual bool OnValidate(SuperDoc SuperDoc)
        {
            // Always throws. A false return from the override marks the SuperDoc invalid.
            throw new Exception("Error: Don't call the base implementation of this method.");
        }

        /// <summary>
        /// Called when a command is sent by the supervisor to the X4D system.
        /// </summary>
        /// <param name="sCommand">A well-defined command.</param>
        /// <param name="xmlCommandParams">May include
        /// additional parameters passed by the client.</param>
        /// <param name="xmlCustomData">Can carry superdoc field 
        /// values from the client or empty value.</param>
        /// <returns>Possible values: True - Command was successfully managed from the script
        ///							False - Command was not managed from the script <br />
        ///							..otherwise an exception is thrown
        /// </returns>
		[X4DEventAttribute]
        public virtual string OnExecuteCommand(string sCommand, string xmlCommandParams, string xmlCustomData)
        {
            // The return value is a string, not a bool, so the override's result is passed on as
            // text.
            throw new System.Exception("Error: Don't call the base implementation of this method.");
        }       
    }
}
