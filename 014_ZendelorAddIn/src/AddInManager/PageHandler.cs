using System;
using Zendelor.AddIn.DCore;
using BRAROZO.X4D.AnalyzeEvents;

namespace Zendelor.AddIn.AddInManager
{
    /// <summary>
    /// A page-level handler base class with the same Connect contract as the document handlers. Its
    /// events receive Page objects.
    /// </summary>
    public class PageHandler
    {
        private Controller m_App;

        private DataScriptApplication m_DataScriptApplication;

        private ObjectFactory m_ObjectFactory;

        /// <summary>
        /// dataApp must be non-null, and Connect must run before any property that reads
        /// m_DataScriptApplication.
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
            // Reports on the handler that ran before this one in the same dispatch, as tracked by
            // DataScriptApplication.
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
        /// Called before a page starts to be analyzed.
        /// </summary>
        /// <param name="page">The Page, in the state: After page extraction and after the portrait or landscape calculation.
        /// </param>
        /// <param name="pageRecognitionArgs">Command for page parser.
        /// </param>
        [X4DEventAttribute]
        public virtual bool OnPreparePageRecognition(Page page, PageRecognitionArgs pageRecognitionArgs)
        {
            // Always throws. A page handler has to override this event if it uses it.
            throw new Exception("Error: Don't call the base implementation of this method.");
        }

        /// <summary>
        /// Called after a page has been fully extracted and analyzed
        /// </summary>
        /// <param name="oPage">The page</param>
        /// <param name="lCommand">The Analysis command from the scanner which initiated the analysis,
        /// only COF_FieldAnalyzeMode, COF_MarkAnalyzeMode and COF_TestQualification are reported, and at
        /// least two more that will be overwritten with the page/form recognition result, COF_PageParserResult
        /// and COF_FormParserResult.</param>
        /// <param name="lStep">The analyze step that caused this event to be called.</param>
        /// <returns>When you return true the system will continue, otherwise it halts.</returns>
        [X4DEventAttribute]
        public virtual bool OnPageExtracted(Page oPage, int lCommand, int lStep)
        {
            // Always throws. The override's return value decides whether processing goes on.
            throw new Exception("Error: Don't call the base implementation of this method.");
        }

        /// <summary>
        /// Called after blank page detection was performed
        /// </summary>
        /// <param name="oPage">The page</param>
        /// <param name="lCommand">The Analysis command from the scanner which initiated the analysis,
        /// only COF_FieldAnalyzeMode, COF_MarkAnalyzeMode and COF_TestQualification are reported, and at
        /// least two more that will be overwritten with the page/form recognition result, COF_PageParserResult
        /// and COF_FormParserResult.</param>
        /// <param name="eResult">If the Blank page detection showed that the page was a blank page.</param>
        /// <returns>When you return true the system will continue, otherwise it halts.</returns>
        [X4DEventAttribute(true)]
        public virtual bool OnBlankPageDetectionPerformed(Page oPage, int lCommand, EBlankPageDetectionResult eResult)
        {
            throw new Exception("Error: Don't call the base implementation of this method.");
        }
    }
}
