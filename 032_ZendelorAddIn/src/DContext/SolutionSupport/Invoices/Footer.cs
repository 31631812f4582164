/*
 * Runs an invoice footer search. DoSearch passes the input result, a graph configuration and the
 * document to a finder created for each instance, then wraps the returned result in a new RID.
 */
using Zendelor.AddIn.DRID;
using Zendelor.AddIn.DCore;
using Zendelor.AddIn.LibDGraph2;

namespace Zendelor.AddIn.DContext.SolutionSupport.Invoices
{
    public class Footer
    {
        #region Internal Properties
        /// <summary>
        /// The constructor overwrites this null initializer.
        /// </summary>
        internal Zendelor.DContextEngine.Finders.Footer m_InternalCOMObject = null;
        #endregion

        #region Constructor
        internal Footer()
        {
            m_InternalCOMObject = new Zendelor.DContextEngine.Finders.Footer();
        }
        #endregion

        #region Public Methods
        public RID DoSearch(RID InputResult, DGraph CfgInp, SuperDoc SuperDoc)
        {
            Zendelor.DRID.Interop.RID outputResult = m_InternalCOMObject.DoSearch(InputResult.m_InternalDerivedCOMObject, CfgInp.m_InternalCOMObject, SuperDoc.m_InternalCOMObject);
            return new RID(outputResult);
        }
        #endregion
    }
}
