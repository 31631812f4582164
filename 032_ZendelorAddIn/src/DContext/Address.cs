/*
 * Runs an address search over a page range. DoSearch hands the input result and the document to a
 * context-engine finder and wraps the returned result in a new RID.
 */
using Zendelor.AddIn.DRID;
using Zendelor.DContextEngine.Finders;
using Zendelor.AddIn.DCore;

namespace Zendelor.AddIn.DContext
{
    public class Address
    {
        #region Internal Properties
        internal Zendelor.DContextEngine.Finders.Address m_InternalCOMObject;
        #endregion

        #region Constructor
        /// <summary>
        /// Internal, so only assembly code creates instances, and each instance gets its own
        /// finder.
        /// </summary>
        internal Address()
        {
            m_InternalCOMObject = new Zendelor.DContextEngine.Finders.Address();
        }
        #endregion

        #region Public Methods
        public RID DoSearch(RID InputResult, int FromPage, int ToPage, SuperDoc SuperDoc)
        {
            Zendelor.DRID.Interop.RID outputResult = m_InternalCOMObject.DoSearch(InputResult.m_InternalDerivedCOMObject, FromPage, ToPage, SuperDoc.m_InternalCOMObject);
            return new RID(outputResult);
        }
        #endregion

    }
}
