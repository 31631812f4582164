/*
 * Adapts the interop collection's enumerator so each element comes out as a new DNode wrapper.
 * MoveNext and Reset are forwarded unchanged.
 */
using System.Collections;

namespace Zendelor.AddIn.LibDGraph2
{
    public class DNodeCollectionEnumerator : IEnumerator
    {
        private IEnumerator m_Enumerator;

        public DNodeCollectionEnumerator(IEnumerator Enumerator)
        {
            m_Enumerator = Enumerator;
        }

        public object Current
        {
            get
            {
                // Each element must be an interop DNode or the cast throws InvalidCastException.
                return new DNode((Zendelor.LibDGraph2.Interop.DNode)(m_Enumerator.Current));
            }
        }

        public bool MoveNext()
        {
            return m_Enumerator.MoveNext();
        }

        public void Reset()
        {
            m_Enumerator.Reset();
        }
    }

}
