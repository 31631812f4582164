/*
 * Exposes the interop collection of parameter definitions as an IEnumerable with indexed read,
 * Count and Create, forwarding each to the interop collection. Items are handed out as new
 * CATParameterDefinition wrappers on every access, and null stays null.
 */
using System;
using Zendelor.DCID.Interop;
using System.Collections;
using System.Collections.Generic;

namespace Zendelor.AddIn.DCID
{
    [CLSCompliant(true)]
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public class CATParameterDefinitions : IEnumerable
    {
        internal Zendelor.DCID.Interop.ICATParameterDefinitions m_InternalCOMObject;
        [CLSCompliant(false)]
        public CATParameterDefinitions(Zendelor.DCID.Interop.ICATParameterDefinitions value)
        {
            m_InternalCOMObject = value;
        }


        public Zendelor.AddIn.DCID.CATParameterDefinition this[int Index]
        {
            get
            {
                if (m_InternalCOMObject[Index] == null)
                    return null;
                else
                    return new CATParameterDefinition(m_InternalCOMObject[Index]);
            }
        }

        public int Count
        {
            get
            {
                return m_InternalCOMObject.Count;
            }
        }

        public IEnumerator GetEnumerator()
        {
            return new CATParameterDefinitionsEnumerator(m_InternalCOMObject.GetEnumerator());
        }

        public Zendelor.AddIn.DCID.CATParameterDefinition Create(string Name, ECATParameterType Type, string Description)
        {
            // The add-in Type is cast to the interop enum by number before the call, so a member
            // with value 2 arrives as interop value 2 regardless of its name; a null result is
            // returned as null.
            Zendelor.DCID.Interop.ICATParameterDefinition definition = m_InternalCOMObject.Create(Name, (Zendelor.DCID.Interop.ECATParameterType)Type, Description);
            if (definition == null)
                return null;
            else
                return new CATParameterDefinition(definition);
        }
    }

}
