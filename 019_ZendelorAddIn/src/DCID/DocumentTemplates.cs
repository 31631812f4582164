/*
 * Lets managed code use a named collection of document templates by forwarding lookup, count,
 * existence tests, enumeration, clearing, creation and removal to an interop collection. Lookups
 * and Create wrap interop templates in new DocumentTemplate objects, and a null from the interop
 * side becomes null. Existence checks use one ItemExistsIndexer made in the constructor, which
 * reads the collection through its owner.
 */
using System;
using System.Collections;
using Zendelor.DCID.Interop;

namespace Zendelor.AddIn.DCID
{
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    [System.CLSCompliant(true)]
    public class DocumentTemplates : System.Collections.IEnumerable
    {
        internal Zendelor.DCID.Interop.IDocumentTemplates m_InternalCOMObject;

        [System.CLSCompliant(false)]
        public DocumentTemplates(Zendelor.DCID.Interop.IDocumentTemplates value) //Constructor
        {
            m_InternalCOMObject = value;
            // ItemExists returns this one instance throughout, and it queries the interop
            // collection live on every index.
            m_ItemExistsIndexer = new ItemExistsIndexer(this);
        }

        /// <summary>
        /// Null for a name the interop lookup does not resolve. Otherwise a new wrapper is built,
        /// so separate lookups give distinct objects over one template.
        /// </summary>
        public DocumentTemplate this[String Name]
        {
            get
            {
                if (m_InternalCOMObject.get_Item(Name) == null)
                {
                    return null;
                }
                else
                {
                    return new DocumentTemplate(m_InternalCOMObject.get_Item(Name));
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
            private DocumentTemplates m_Owner;

            public ItemExistsIndexer(DocumentTemplates Owner)
            {
                m_Owner = Owner;
            }

            /// <summary>
            /// Returns the interop collection's answer directly, without building a template
            /// wrapper.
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
        /// Each call wraps a new interop enumerator in DocumentTemplatesEnumerator.
        /// </summary>
        public System.Collections.IEnumerator GetEnumerator()
        {
            return new DocumentTemplatesEnumerator(m_InternalCOMObject.GetEnumerator());
        }

        public void Clear()
        {
            m_InternalCOMObject.Clear();
        }

        public DocumentTemplate Create(String Name)
        {
            // If the interop Create returns null, that null is passed on. Otherwise the template
            // is wrapped once.
            Zendelor.DCID.Interop.IDocumentTemplate created = m_InternalCOMObject.Create(Name);
            if (created == null)
            {
                return null;
            }
            return new DocumentTemplate(created);
        }

        public void Remove(String Name)
        {
            m_InternalCOMObject.Remove(Name);
        }
    }
}
