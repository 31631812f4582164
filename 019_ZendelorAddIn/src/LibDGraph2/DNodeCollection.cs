/*
 * Wraps an interop node collection so add-in code can count, index and enumerate its nodes as
 * DNode wrappers. Each indexer read and each enumerated element is wrapped in a new DNode, so
 * reading the same position twice gives two distinct instances.
 */
using System.Collections;
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.LibDGraph2
{
    [ComVisible(false)]
    [System.CLSCompliant(true)]
    public class DNodeCollection : IEnumerable
    {
        internal Zendelor.LibDGraph2.Interop.DNodeCollection m_InternalCOMObject;

        [System.CLSCompliant(false)]
        public DNodeCollection(Zendelor.LibDGraph2.Interop.DNodeCollection value)
        {
            m_InternalCOMObject = value;
        }

        [System.CLSCompliant(false)]
        public DNodeCollection(Zendelor.LibDGraph2.Interop.DNodeCollectionClass value)
        {
            m_InternalCOMObject = value;
        }

        public int Count
        {
            get
            {
                return m_InternalCOMObject.Count;
            }
        }

        public DNode this[int Index]
        {
            get
            {
                // The index is passed to the interop collection unchanged. Its base and its
                // handling of out-of-range values are decided there.
                return new DNode(m_InternalCOMObject[Index]);
            }
        }

        public IEnumerator GetEnumerator()
        {
            return new DNodeCollectionEnumerator(m_InternalCOMObject.GetEnumerator());
        }
    }

}
