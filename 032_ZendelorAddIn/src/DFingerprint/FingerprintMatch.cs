/*
 * Runs fingerprint matching through an interop match object, after Initialize hands it a
 * controller's COM object. MatchFingerprint takes only a fingerprint, the collection-based calls
 * take both a fingerprint and a collection, and SetFingerprintCollection hands a collection to the
 * COM object on its own. The two factory methods build new COM fingerprints and collections
 * without touching the wrapped match object. Match results come back as FingerprintMatchResults
 * wrappers, or as null when COM returns none.
 */
using System;
using Interop = Zendelor.DFingerprint.Interop;

namespace Zendelor.AddIn.DFingerprint
{
    [System.Runtime.InteropServices.ComVisible(false)]
    [CLSCompliant(true)]
    public class FingerprintMatch
    {
        internal Interop.FingerprintMatch m_InternalCOMObject;

        [CLSCompliant(false)]
        public FingerprintMatch(Interop.FingerprintMatch value)
        {
            m_InternalCOMObject = value;
        }
        [CLSCompliant(false)]
        public FingerprintMatch(Interop.FingerprintMatchClass value)
        {
            m_InternalCOMObject = value;
        }

        /// <summary>
        /// Instantiates a COM collection class directly, so the result is never null and does not
        /// depend on this match object.
        /// </summary>
        public Fingerprints CreateFingerprintCollection()
        {
            Interop.Fingerprints returnValue;
            returnValue = new Interop.FingerprintsClass();
            return new Fingerprints(returnValue);
        }

        public Fingerprint CreateFingerprint()
        {
            Interop.Fingerprint returnValue;
            returnValue = new Interop.FingerprintClass();
            return new Fingerprint(returnValue);
        }

        /// <summary>
        /// Hidden from editors and marked obsolete; it only forwards to Initialize, so both
        /// spellings behave the same.
        /// </summary>
        [System.ComponentModel.Browsable(false)]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        [Obsolete("Replaced by Initialize")]
        public void Initialise(DCore.Controller Controller)
        {
            Initialize(Controller);
        }
        /// <summary>
        /// Controller is dereferenced without a null check, so a null controller throws
        /// NullReferenceException here before reaching COM; the COM method keeps the Initialise
        /// spelling.
        /// </summary>
        public void Initialize(DCore.Controller Controller)
        {
            m_InternalCOMObject.Initialise(Controller.m_InternalCOMObject);
        }

        /// <summary>
        /// Either argument may be null and is forwarded as null; a null result from COM is returned
        /// as null.
        /// </summary>
        public FingerprintMatchResults MatchInCollectionExpert(Fingerprint pIFingerprint, Fingerprints pIFingerprints)
        {
            Interop.FingerprintMatchResults returnValue;
            returnValue = m_InternalCOMObject.MatchInCollectionExpert(((pIFingerprint == null) ? null : pIFingerprint.m_InternalCOMObject), ((pIFingerprints == null) ? null : pIFingerprints.m_InternalCOMObject));
            if (returnValue == null) return null;
            return new FingerprintMatchResults(returnValue);
        }

        public FingerprintMatchResults MatchFingerprint(Fingerprint pIFingerprint)
        {
            Interop.FingerprintMatchResults returnValue;
            returnValue = m_InternalCOMObject.MatchFingerprint(((pIFingerprint == null) ? null : pIFingerprint.m_InternalCOMObject));
            if (returnValue == null) return null;
            return new FingerprintMatchResults(returnValue);
        }

        public void SetFingerprintCollection(Fingerprints pIFingerprints)
        {
            m_InternalCOMObject.SetFingerprintCollection(((pIFingerprints == null) ? null : pIFingerprints.m_InternalCOMObject));
        }

        public int MatchInCollection(Fingerprint pIFingerprint, Fingerprints pIFingerprints)
        {
            return m_InternalCOMObject.MatchInCollection(((pIFingerprint == null) ? null : pIFingerprint.m_InternalCOMObject), ((pIFingerprints == null) ? null : pIFingerprints.m_InternalCOMObject));
        }
    }
}
