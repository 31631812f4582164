/*
 * Wraps the interop field collection returned by VerifyGroup.Fields, giving name-keyed lookup, an
 * existence check, a count, enumeration, and create, remove, move-in and clear operations, all
 * forwarded to the interop collection. Lookups and Create return a new VerifyField wrapper or
 * null. The ItemExists indexer object is built once, so callers write ItemExists["name"].
 */
using System;
using System.Runtime.InteropServices;
using Zendelor.DCID.Interop;

namespace Zendelor.AddIn.DCID
{

    [ComVisible(false), CLSCompliant(true)]
    public class VerifyFields : System.Collections.IEnumerable
    {
        #region Members
        internal IVerifyFields m_InternalCOMObject;
        /// <summary>
        /// Built once in the constructor and returned by every read of ItemExists.
        /// </summary>
        internal ItemExistsIndexer m_ItemExistsIndexer;

        [CLSCompliant(false)]
        public VerifyFields(IVerifyFields value)
        {
            this.m_InternalCOMObject = value;
            m_ItemExistsIndexer = new ItemExistsIndexer(this);
        }
        #endregion

        #region Indexers
        public VerifyField this[string Name]
        {
            // get_Item is called twice, once for the null test and once for the wrapper. A null
            // interop result gives null, and each other read builds a new VerifyField.
            get { return (m_InternalCOMObject.get_Item(Name) == null ? null : new VerifyField(m_InternalCOMObject.get_Item(Name))); }
        }

        public ItemExistsIndexer ItemExists
        {
            get { return this.m_ItemExistsIndexer; }
        }
        #endregion

        #region Properties
        public int Count
        {
            get { return this.m_InternalCOMObject.Count; }
        }
        #endregion

        #region GetEnumerator
        /// <summary>
        /// The enumerator is non-generic, so a foreach over this collection casts each element to
        /// the loop variable's type at run time.
        /// </summary>
        public System.Collections.IEnumerator GetEnumerator()
        {
            return new VerifyFieldsEnumerator(this.m_InternalCOMObject.GetEnumerator());
        }
        #endregion

        #region Methods
        public void Clear()
        {
            this.m_InternalCOMObject.Clear();
        }
        /// <summary>
        /// Name and RegionName are passed through unchanged. A null interop result gives null
        /// rather than a wrapper around null.
        /// </summary>
        public VerifyField Create(string Name, string RegionName)
        {
            IVerifyField value = this.m_InternalCOMObject.Create(Name, RegionName);
            if (value == null) return null;
            return new VerifyField(value);
        }
        public void Remove(string Name)
        {
            this.m_InternalCOMObject.Remove(Name);
        }
        /// <summary>
        /// A null pItem is forwarded as null; otherwise the field's interop object is passed.
        /// </summary>
        public void MoveIn(VerifyField pItem)
        {
            this.m_InternalCOMObject.MoveIn(pItem == null ? null : pItem.m_InternalCOMObject);
        }
        #endregion

        #region ItemExistsIndexer class for indexor
        public class ItemExistsIndexer
        {
            private VerifyFields m_Owner;
            public ItemExistsIndexer(VerifyFields Owner)
            {
                this.m_Owner = Owner;
            }

            // Note the name of the property is still Item!
            public bool this[string Name]
            {
                // Forwards straight to get_ItemExists, with no local lookup.
                get { return m_Owner.m_InternalCOMObject.get_ItemExists(Name); }
            }
        }
        #endregion
    }
}
