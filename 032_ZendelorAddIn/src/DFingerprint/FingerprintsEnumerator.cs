/*
 * Adapts the COM collection's enumerator so Current yields a new Fingerprint wrapper for each
 * element, while MoveNext and Reset pass straight through.
 */
using System.Collections.Generic;
using Interop = Zendelor.DFingerprint.Interop;
using System.Collections;

namespace Zendelor.AddIn.DFingerprint
{
    public class FingerprintsEnumerator : IEnumerator
    {
        IEnumerator m_Enumerator;

        public FingerprintsEnumerator( IEnumerator Enumerator)
        {
            m_Enumerator = Enumerator;
        }

        public object Current
        {
            get
            {
                // Unlike the indexer, there is no null test here; an element of another type makes
                // the cast throw InvalidCastException.
                return new Fingerprint((Interop.Fingerprint)(m_Enumerator.Current));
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
