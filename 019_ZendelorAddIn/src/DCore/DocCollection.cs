/*
 * Wraps a COM document collection so add-in code can count, index, enumerate and reorder its
 * documents, with each element handed out as a new SuperDoc wrapper. Enumeration goes through a
 * DocCollectionEnumerator built around the COM enumerator.
 */
using Zendelor.DCore.Interop;
namespace Zendelor.AddIn.DCore
{
    #region System usings
    using System;
    #endregion

    #region User usings

    #endregion

    /// <summary>
    /// Proxy class to fullfill CLR Compliant guidelines
    /// /// </summary>
    
    [System.Runtime.InteropServices.ComVisible(false)]
    [global::System.CLSCompliant(true)]  
        public class DocCollection : System.Collections.IEnumerable
    {

        #region Constructors

        /// <summary>
        /// Initialization constructor
        /// </summary>
        /// <param name="value"></param>
        [global::System.CLSCompliant(false)]
        public DocCollection(Zendelor.DCore.Interop.DocCollection value)
        {
            m_InternalCOMObject = value;
        }
        [global::System.CLSCompliant(false)]
        public DocCollection(Zendelor.DCore.Interop.DocCollectionClass value)
        {
            m_InternalCOMObject = value;
        }

        internal Zendelor.DCore.Interop.DocCollection m_InternalCOMObject;

        #endregion


        #region Public Methods

        #endregion

        #region Public Properties

        public int Count
        {
            get
            {
				return m_InternalCOMObject.Count;
            }
        }

        public SuperDoc this[int Index]
        {
            get
            {
                // The COM indexer is reached through the _DocCollection interface and called
                // twice, once for the null test and once to wrap. A null element therefore comes
                // back as null and any other as a fresh SuperDoc.
                return ((_DocCollection)m_InternalCOMObject)[Index] == null ? null : new global::Zendelor.AddIn.DCore.SuperDoc(((_DocCollection)m_InternalCOMObject)[Index]);
            }
        } 
        #endregion

        public System.Collections.IEnumerator GetEnumerator()
        {
            return new DocCollectionEnumerator(m_InternalCOMObject.GetEnumerator());
        }

        public void Move(int Index, int NewIndex = -1)
        {
            // NewIndex defaults to -1 and, like Index, is passed to the core as is.
            m_InternalCOMObject.Move(Index, NewIndex);
        }
    }
}
