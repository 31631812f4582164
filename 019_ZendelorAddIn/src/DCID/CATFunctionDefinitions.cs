/*
 * Exposes the interop collection of function definitions as a non-generic IEnumerable with indexed
 * read, Count and Create. Unlike the function and anchor-point collections it offers no Remove,
 * Move or Clear, so through this wrapper definitions can only be added.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using Zendelor.DCID.Interop;

namespace Zendelor.AddIn.DCID
{
    [CLSCompliant(true)]
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public class CATFunctionDefinitions : IEnumerable
    {
        internal Zendelor.DCID.Interop.ICATFunctionDefinitions m_InternalCOMObject;
        [CLSCompliant(false)]
        public CATFunctionDefinitions(Zendelor.DCID.Interop.ICATFunctionDefinitions value)
        {
            m_InternalCOMObject = value;
        }

        public Zendelor.AddIn.DCID.CATFunctionDefinition this[int Index]
        {
            get
            {
                // Index is forwarded unchecked, so range handling belongs to the interop
                // collection; the indexer is read twice and wrapped anew each time.
                if (m_InternalCOMObject[Index] == null)
                    return null;
                else
                    return new CATFunctionDefinition(m_InternalCOMObject[Index]);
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
            return new CATFunctionDefinitionsEnumerator(m_InternalCOMObject.GetEnumerator());
        }

        public Zendelor.AddIn.DCID.CATFunctionDefinition Create(string Name, string Description)
        {
            // Name and Description go to the interop Create as given; a null result becomes null.
            Zendelor.DCID.Interop.ICATFunctionDefinition definition = m_InternalCOMObject.Create((Name), (Description));
            if (definition == null)
                return null;
            else
                return new CATFunctionDefinition(definition);
        }
    }

}
