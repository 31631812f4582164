/*
 * Wraps an interop CAT function with a name and a parameter list, letting callers add parameters,
 * clear the function or copy another function into it through Assign.
 */
using System;
using Interop = Zendelor.DCID.Interop;

namespace Zendelor.AddIn.DCID
{
    [System.Runtime.InteropServices.ComVisible(false)]
    [CLSCompliant(true)]
    public class CATFunction
    {
        internal Interop.CATFunction m_InternalCOMObject;

        [CLSCompliant(false)]
        public CATFunction(Interop.CATFunction value)
        {
            m_InternalCOMObject = value;
        }
        /// <summary>
        /// Takes the class type and stores it in the interface-typed field, which compiles because
        /// the class converts to that interface.
        /// </summary>
        [CLSCompliant(false)]
        public CATFunction(Interop.CATFunctionClass value)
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
        public CATParameters Parameters
        { 
            get
            {
                if (m_InternalCOMObject.Parameters == null) return null;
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

        /// <summary>
        /// A null argument is forwarded as null; otherwise the wrapped COM object is passed on, so
        /// the copy happens entirely on the COM side.
        /// </summary>
        public void Assign(CATFunction pICATFunction)
        {
            m_InternalCOMObject.Assign(((pICATFunction == null) ? null : pICATFunction.m_InternalCOMObject));
        }
    }
}
