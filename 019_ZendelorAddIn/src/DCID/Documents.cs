/*
 * Lets managed code use a named collection of documents by forwarding lookup, count, existence
 * tests, enumeration, clearing, creation, removal and import to an interop collection. Create
 * takes both a document name and a template name, which are passed together to the interop Create.
 * Found or created documents come back in new Document wrappers, or null when the interop side
 * returns null. Existence checks run through one ItemExistsIndexer set up in the constructor.
 */
using System;
using System.Collections;
using Zendelor.DCID.Interop;

namespace Zendelor.AddIn.DCID
{
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    [System.CLSCompliant(true)]
    public class Documents : System.Collections.IEnumerable
    {
        internal Zendelor.DCID.Interop.IDocuments m_InternalCOMObject;

        [System.CLSCompliant(false)]
        public Documents(Zendelor.DCID.Interop.IDocuments value) //Constructor
        {
            m_InternalCOMObject = value;
            m_ItemExistsIndexer = new ItemExistsIndexer(this);
        }

        /// <summary>
        /// get_Item is called once for the null check and again to wrap, and each hit returns a new
        /// Document.
        /// </summary>
        public Document this[String Name]
        {
            get
            {
                if (m_InternalCOMObject.get_Item(Name) == null)
                {
                    return null;
                }
                else
                {
                    return new Document(m_InternalCOMObject.get_Item(Name));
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
            private Documents m_Owner;

            public ItemExistsIndexer(Documents Owner)
            {
                m_Owner = Owner;
            }

            /// <summary>
            /// Forwards the name to the interop existence check and returns its result as is.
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
        /// Every call wraps a fresh interop enumerator, so loops do not share state.
        /// </summary>
        public System.Collections.IEnumerator GetEnumerator()
        {
            return new DocumentsEnumerator(m_InternalCOMObject.GetEnumerator());
        }

        public void Clear()
        {
            m_InternalCOMObject.Clear();
        }

        public Document Create(String Name, String TemplateName)
        {
            // Both names go to the interop Create unchecked. A null result is returned as null and
            // is not wrapped.
            Zendelor.DCID.Interop.IDocument created = m_InternalCOMObject.Create(Name, TemplateName);
            if (created == null)
            {
                return null;
            }
            return new Document(created);
        }

        public void Remove(String Name)
        {
            m_InternalCOMObject.Remove(Name);
        }

        public void ImportItem(Document pDoc)
        {
            // A null document is sent as null instead of being dereferenced. Otherwise the
            // document's inner interop object is handed over, not the managed wrapper.
            m_InternalCOMObject.ImportItem(pDoc == null ? null : pDoc.m_InternalCOMObject);
        }
    }
}
