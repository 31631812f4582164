/*
 * Wraps a context-engine VAT ID finder that internal code hands in. DoSearch copies the engine's
 * result list into a new list and wraps each item in a RecoItem. Callers therefore get their own
 * list, and adding or removing entries in it leaves the engine's list alone.
 */
using System.Collections.Generic;

namespace Zendelor.AddIn.DContext.SolutionSupport.Invoices
{
    public class VATIdFinder
    {
        #region Private fields
        internal Zendelor.DContextEngine.SolutionSupport.Invoices.VATIdFinder m_InternalCOMObject;
        #endregion

        #region Constructor
        internal VATIdFinder(DContextEngine.SolutionSupport.Invoices.VATIdFinder vatIdFinder)
        {
            m_InternalCOMObject = vatIdFinder;
        }
        #endregion

        #region public Methods
        public List<IRecoItem> DoSearch(DCore.SuperDoc SuperDoc)
        {
            List<Zendelor.DContextEngine.Finders.IRecoItem> returnValueList = m_InternalCOMObject.DoSearch(SuperDoc.m_InternalCOMObject);
            List<IRecoItem> returnValue = new List<IRecoItem>();
            foreach (Zendelor.DContextEngine.Finders.IRecoItem recoItem in returnValueList)
            {
                returnValue.Add(new RecoItem(recoItem));
            }
            return returnValue;
        }



        /// <summary>
        /// The candidate is passed by ref, so the engine may write a changed value back into the
        /// caller's variable; the bool result is returned unchanged.
        /// </summary>
        public bool Check(ref string VatCandidate)
        {
            return m_InternalCOMObject.Check(ref VatCandidate);
        }

        #endregion
    }
}
