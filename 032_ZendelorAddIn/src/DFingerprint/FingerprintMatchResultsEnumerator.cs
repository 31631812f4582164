/*
 * Adapts the COM list's enumerator so that each element comes out as a new FingerprintMatchResult
 * wrapper, while MoveNext and Reset pass straight through.
 */
using System.Collections.Generic;
using Interop = Zendelor.DFingerprint.Interop;
using System.Collections;

namespace Zendelor.AddIn.DFingerprint
{
    public class FingerprintMatchResultsEnumerator : IEnumerator
    {
        IEnumerator m_Enumerator;

        public FingerprintMatchResultsEnumerator( IEnumerator Enumerator)
        {
            m_Enumerator = Enumerator;
        }

        public object Current
        {
            get
            {
                // Unlike the indexer, there is no null test: a null element gets wrapped, and an
                // element of another type makes the cast throw InvalidCastException.
                return new FingerprintMatchResult((Interop.FingerprintMatchResult)(m_Enumerator.Current));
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
