/*
 * Wraps one interop match result, exposing its fingerprint ID, confidence and three text line
 * counts as read-write properties that go straight to the COM object. Nothing here relates the
 * counts to one another or bounds the confidence, and the setters store whatever they are given.
 */
using System;
using Interop = Zendelor.DFingerprint.Interop;


namespace Zendelor.AddIn.DFingerprint
{
    [CLSCompliant(true)]
    [System.Runtime.InteropServices.ComVisible(false)]
    public class FingerprintMatchResult
    {
        /// <summary>
        /// Every property reads and writes this object directly, so the wrapper holds no copy and
        /// always shows the current COM values.
        /// </summary>
        internal Interop.FingerprintMatchResult m_InternalCOMObject;

        [CLSCompliant(false)]
        public FingerprintMatchResult(Interop.FingerprintMatchResult value)
        {
            m_InternalCOMObject = value;
        }
        /// <summary>
        /// Takes the class type and stores it as the interface, which compiles because the class
        /// converts to it.
        /// </summary>
        [CLSCompliant(false)]
        public FingerprintMatchResult(Interop.FingerprintMatchResultClass value)
        {
            m_InternalCOMObject = value;
        }

        public int FingerprintID
        { 
            get
            {
                return m_InternalCOMObject.FingerprintID;
            } 
            set 
            { 
                m_InternalCOMObject.FingerprintID = value;
            } 
        }
        public int MatchedTextLineCount
        { 
            get
            {
                return m_InternalCOMObject.MatchedTextLineCount;
            } 
            set 
            { 
                m_InternalCOMObject.MatchedTextLineCount = value;
            } 
        }
        /// <summary>
        /// A double passed through without rounding or a range check.
        /// </summary>
        public double MatchConfidence
        { 
            get
            {
                return m_InternalCOMObject.MatchConfidence;
            } 
            set 
            { 
                m_InternalCOMObject.MatchConfidence = value;
            } 
        }
        public int InputTextLineCount
        { 
            get
            {
                return m_InternalCOMObject.InputTextLineCount;
            } 
            set 
            { 
                m_InternalCOMObject.InputTextLineCount = value;
            } 
        }
        public int ReferenceTextLineCount
        { 
            get
            {
                return m_InternalCOMObject.ReferenceTextLineCount;
            } 
            set 
            { 
                m_InternalCOMObject.ReferenceTextLineCount = value;
            } 
        }
    }
}
