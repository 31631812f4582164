/*
 * Lets managed code use an ordered list of document parts addressed by integer index, where each
 * part is exposed as a PageLinks wrapper. Every member forwards to the interop collection in
 * m_InternalCOMObject. Create, Remove and Move change positions inside that collection, so an
 * index read before such a call may point elsewhere afterwards.
 */
using System;
using System.Collections;
using Zendelor.DCID.Interop;

namespace Zendelor.AddIn.DCID
{
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    [System.CLSCompliant(true)]
    public class DocumentParts : System.Collections.IEnumerable
    {
        internal Zendelor.DCID.Interop.IDocumentParts m_InternalCOMObject;

        [System.CLSCompliant(false)]
        public DocumentParts(Zendelor.DCID.Interop.IDocumentParts value) //Constructor
        {
            m_InternalCOMObject = value;
        }

        /// <summary>
        /// The interop indexer is read once for the null test and once to wrap. A null part gives
        /// null, and any other part gives a new PageLinks.
        /// </summary>
        public PageLinks this[int Index]
        {
            get
            {
                if (m_InternalCOMObject[Index] == null)
                {
                    return null;
                }
                else
                {
                    return new PageLinks(m_InternalCOMObject[Index]);
                }
            }
        }

        public int Count
        {
            get
            {
                return m_InternalCOMObject.Count;
            }
        }

        public System.Collections.IEnumerator GetEnumerator()
        {
            return new DocumentPartsEnumerator(m_InternalCOMObject.GetEnumerator());
        }

        public void Clear()
        {
            m_InternalCOMObject.Clear();
        }

        /// <summary>
        /// The default of -1 goes to the interop Create unchanged, which decides both where the
        /// part goes and which int to return.
        /// </summary>
        public int Create(int IndexBefore = -1)
        {
            return m_InternalCOMObject.Create(IndexBefore);
        }

        public void Remove(int Index)
        {
            m_InternalCOMObject.Remove(Index);
        }

        /// <summary>
        /// Both indexes are passed unchecked. Range rules and the handling of equal indexes belong
        /// to the interop collection.
        /// </summary>
        public void Move(int Index, int NewIndex)
        {
            m_InternalCOMObject.Move(Index, NewIndex);
        }
    }
}
