/*
 * Wraps one interop CATFunction, exposing its Name, its parameter collection and calls to add
 * parameters, clear, and assign from another function. Every call forwards to the interop object;
 * Parameters builds a new CATParameters wrapper on each read.
 */
using System;

namespace Zendelor.AddIn.DCID
{
    [CLSCompliant(true)]
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public class CATFunction
    {
        internal Zendelor.DCID.Interop.CATFunction m_InternalCOMObject;
        [CLSCompliant(false)]
        public CATFunction(Zendelor.DCID.Interop.CATFunction value)
        {
            m_InternalCOMObject = value;
        }
        /// <summary>
        /// Accepts the interop class type as well as the interface; both end up in the same field,
        /// so either constructor gives an identical wrapper.
        /// </summary>
        [CLSCompliant(false)]
        public CATFunction(Zendelor.DCID.Interop.CATFunctionClass value)
        {
            m_InternalCOMObject = value;
        }


        public string Name
        {
            get
            {
                return m_InternalCOMObject.Name;
            }
            set
            {
                m_InternalCOMObject.Name = value;
            }
        }

        public Zendelor.AddIn.DCID.CATParameters Parameters
        {
            get
            {
                if (m_InternalCOMObject.Parameters == null)
                    return null;
                else
                    return new CATParameters(m_InternalCOMObject.Parameters);
            }
        }

        public void CreateParameter(bool IsPlaceholder, string Value)
        {
            m_InternalCOMObject.CreateParameter(IsPlaceholder, Value);
        }

        public void Clear()
        {
            m_InternalCOMObject.Clear();
        }

        public void Assign(Zendelor.AddIn.DCID.CATFunction pICATFunction)
        {
            // A null source is forwarded as null rather than rejected here; otherwise the source's
            // internal interop object is handed over.
            m_InternalCOMObject.Assign((pICATFunction == null ? null : pICATFunction.m_InternalCOMObject));
        }
    }

}
