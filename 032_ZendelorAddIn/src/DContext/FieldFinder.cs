/*
 * Wraps a context-engine field finder built for one SuperDoc. SearchFieldInTable passes the
 * document, result and search field through and returns the finder's bool unchanged.
 */
namespace Zendelor.AddIn.DContext
{
    public class FieldFinder
    {

        #region Internal Properties
        internal Zendelor.DContextEngine.Finders.FieldFinder m_InternalCOMObject;
        #endregion

        #region Constructor
        internal FieldFinder(Zendelor.AddIn.DCore.SuperDoc SuperDoc)
        {

            m_InternalCOMObject = new Zendelor.DContextEngine.Finders.FieldFinder(SuperDoc.m_InternalCOMObject);
        }
        #endregion

        #region Public Methods
        /// <summary>
        /// The SuperDoc given here is passed separately from the one the finder was built with.
        /// </summary>
        public bool SearchFieldInTable(DCore.SuperDoc SuperDoc, DRID.RID Result, CSearchField sf)
        {
            return m_InternalCOMObject.SearchFieldInTable(SuperDoc.m_InternalCOMObject, Result.m_InternalDerivedCOMObject, sf.m_InternalCOMObject);
        }
        #endregion

    }
}
