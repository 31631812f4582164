/*
 * Wraps an interop fingerprint collection as an enumerable of Fingerprint wrappers and forwards
 * adding, removal and folder persistence to it. Indexing and enumeration build new wrappers on
 * each access, and CreateAtEnd wraps the element that COM creates. The folder methods pass the
 * folder name and file extension through unchecked.
 */
using System;
using System.Collections.Generic;
using Interop = Zendelor.DFingerprint.Interop;
using System.Collections;

namespace Zendelor.AddIn.DFingerprint
{
    [System.Runtime.InteropServices.ComVisible(false)]
    [CLSCompliant(true)]
    public class Fingerprints : IEnumerable
    {
        internal Interop.Fingerprints m_InternalCOMObject;

        [CLSCompliant(false)]
        public Fingerprints(Interop.Fingerprints value)
        {
            m_InternalCOMObject = value;
        }
        [CLSCompliant(false)]
        public Fingerprints(Interop.FingerprintsClass value)
        {
            m_InternalCOMObject = value;
        }

        /// <summary>
        /// The COM indexer is called twice per access, and a null element comes back as null.
        /// </summary>
        public Fingerprint this[int Index]
        {
            get
            {
                if (m_InternalCOMObject[Index] == null)
                    return null;
                return new Fingerprint(m_InternalCOMObject[Index]);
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
            return new FingerprintsEnumerator(m_InternalCOMObject.GetEnumerator());
        }

        public void Clear()
        {
            m_InternalCOMObject.Clear();
        }

        public void Remove(int lIndex)
        {
            m_InternalCOMObject.Remove(lIndex);
        }

        /// <summary>
        /// A null element from COM is returned as null rather than wrapped.
        /// </summary>
        public Fingerprint CreateAtEnd()
        {
            Interop.Fingerprint returnValue;
            returnValue = m_InternalCOMObject.CreateAtEnd();
            if (returnValue == null) return null;
            return new Fingerprint(returnValue);
        }

        /// <summary>
        /// Folder and extension strings are forwarded without validation; the COM collection
        /// decides what happens to elements it already holds.
        /// </summary>
        public void LoadFromFolder(string sFolderName, string sFingerprintFileExtension)
        {
            m_InternalCOMObject.LoadFromFolder(sFolderName, sFingerprintFileExtension);
        }

        public void SaveToFolder(string sFolderName, string sFingerprintFileExtension)
        {
            m_InternalCOMObject.SaveToFolder(sFolderName, sFingerprintFileExtension);
        }
    }
}
