/*
 * Lets managed code use a named collection of document parameters by forwarding lookup, count,
 * existence checks, enumeration, clearing, creation and removal to an interop collection. Each
 * successful lookup or creation returns a new DocumentParameter wrapper, and a null from the
 * interop side becomes null. Existence checks go through one ItemExistsIndexer built in the
 * constructor, which reads the interop collection through its owner.
 */
using System;
using System.Collections;
using Zendelor.DCID.Interop;

namespace Zendelor.AddIn.DCID
{
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    [System.CLSCompliant(true)]
    public class DocumentParameters : System.Collections.IEnumerable
    {
        internal Zendelor.DCID.Interop.IDocumentParameters m_InternalCOMObject;

        [System.CLSCompliant(false)]
        public DocumentParameters(Zendelor.DCID.Interop.IDocumentParameters value) //Constructor
        {
            m_InternalCOMObject = value;
            m_ItemExistsIndexer = new ItemExistsIndexer(this);
        }

        /// <summary>
        /// Returns null when the interop lookup yields null. Otherwise it wraps the result, calling
        /// get_Item a second time to do so.
        /// </summary>
        public DocumentParameter this[String Name]
        {
            get
            {
                if (m_InternalCOMObject.get_Item(Name) == null)
                {
                    return null;
                }
                else
                {
                    return new DocumentParameter(m_InternalCOMObject.get_Item(Name));
                }
            }
        }

        public int Count
        {
            get
            {
                return m_InternalCOMObject.Count;
            }
        }

        public class ItemExistsIndexer
        {
            private DocumentParameters m_Owner;

            public ItemExistsIndexer(DocumentParameters Owner)
            {
                m_Owner = Owner;
            }

            /// <summary>
            /// Passes the name to the interop existence check and returns its result unchanged.
            /// </summary>
            public bool this[String Name]
            {
                get
                {
                    return m_Owner.m_InternalCOMObject.get_ItemExists(Name);
                }
            }
        }            
        internal ItemExistsIndexer m_ItemExistsIndexer;
        public ItemExistsIndexer ItemExists
        {
            get
            {
                return m_ItemExistsIndexer;
            }
        }

        /// <summary>
        /// Each call gets a new interop enumerator wrapped in DocumentParametersEnumerator.
        /// </summary>
        public System.Collections.IEnumerator GetEnumerator()
        {
            return new DocumentParametersEnumerator(m_InternalCOMObject.GetEnumerator());
        }

        /// <summary>
        /// Acts on the interop collection directly. Wrappers obtained earlier still hold their own
        /// interop references.
        /// </summary>
        public void Clear()
        {
            m_InternalCOMObject.Clear();
        }

        public DocumentParameter Create(String Name)
        {
            // A null result from the interop Create is returned as null, and anything else is
            // wrapped once.
            Zendelor.DCID.Interop.IDocumentParameter created = m_InternalCOMObject.Create(Name);
            if (created == null)
            {
                return null;
            }
            return new DocumentParameter(created);
        }

        public void Remove(String Name)
        {
            m_InternalCOMObject.Remove(Name);
        }
    }
}
