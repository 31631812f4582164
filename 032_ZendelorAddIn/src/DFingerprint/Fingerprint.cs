/*
 * Wraps an interop fingerprint and forwards file and buffer conversion to it. Buffers travel as
 * object, so the wrapper neither checks nor converts their contents.
 */
using System;
using Interop = Zendelor.DFingerprint.Interop;

namespace Zendelor.AddIn.DFingerprint
{
    [System.Runtime.InteropServices.ComVisible(false)]
    [CLSCompliant(true)]
    public class Fingerprint
    {
        internal Interop.Fingerprint m_InternalCOMObject;

        [CLSCompliant(false)]
        public Fingerprint(Interop.Fingerprint value)
        {
            m_InternalCOMObject = value;
        }
        [CLSCompliant(false)]
        public Fingerprint(Interop.FingerprintClass value)
        {
            m_InternalCOMObject = value;
        }

        /// <summary>
        /// Returns the COM result as an object without interpreting it.
        /// </summary>
        public object LoadFromFile(string sFileName)
        {
            return m_InternalCOMObject.LoadFromFile(sFileName);
        }

        public void SaveToFile(string sFileName)
        {
            m_InternalCOMObject.SaveToFile(sFileName);
        }

        public object ConvertToBuffer()
        {
            return m_InternalCOMObject.ConvertToBuffer();
        }

        /// <summary>
        /// The argument is forwarded as an untyped object, so any type mismatch shows up only in
        /// the COM call.
        /// </summary>
        public void CreateFromBuffer(object vtFingerprint)
        {
            m_InternalCOMObject.CreateFromBuffer(vtFingerprint);
        }
    }
}
