/*
 * Wraps one interop CATParameter, passing its IsValid flag and Value string through in both
 * directions and forwarding Clear and Assign. IsValid is writable here, so this wrapper stores it
 * as given rather than deriving it from Value.
 */
using System;
using Zendelor.DCID.Interop;

namespace Zendelor.AddIn.DCID
{
    [CLSCompliant(true)]
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public class CATParameter
    {
        internal Zendelor.DCID.Interop.ICATParameter m_InternalCOMObject;
        [CLSCompliant(false)]
        public CATParameter(Zendelor.DCID.Interop.ICATParameter value)
        {
            m_InternalCOMObject = value;
        }


        public bool IsValid
        {
            get
            {
                return m_InternalCOMObject.IsValid;
            }
            set
            {
                m_InternalCOMObject.IsValid = (value);
            }
        }

        public string Value
        {
            get
            {
                return m_InternalCOMObject.Value;

            }
            set
            {
                m_InternalCOMObject.Value = (value);
            }
        }

        public void Clear()
        {
            m_InternalCOMObject.Clear();
        }

        public void Assign(Zendelor.AddIn.DCID.CATParameter pICATParameter)
        {
            // A null source reaches the interop Assign as null; otherwise its internal interop
            // parameter is handed over.
            m_InternalCOMObject.Assign((pICATParameter == null ? null : pICATParameter.m_InternalCOMObject));
        }
    }

}
