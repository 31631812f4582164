/*
 * Presents a name-keyed COM column collection. Lookups, Create and enumeration each hand back new
 * Column wrappers, or null when the COM call yields null. The ItemExists helper is built once in
 * the constructor and reaches back into this object's COM field, so ItemExists[name] asks the COM
 * collection directly without building a Column.
 */
using System;
using System.Collections;

namespace Zendelor.AddIn.DRID
{
    [System.CLSCompliant(true)]
    [System.Runtime.InteropServices.ComVisible(false)]
    public class Columns : IEnumerable
    {
        internal Zendelor.DRID.Interop.IColumns m_InternalCOMObject;

        internal ItemExistsIndexer m_ItemExistsIndexer;

        [System.CLSCompliant(false)]
        public Columns(Zendelor.DRID.Interop.IColumns value)
        {
            this.m_InternalCOMObject = value;
            this.m_ItemExistsIndexer = new ItemExistsIndexer(this);
        }

        public Zendelor.AddIn.DRID.Column this[string Name]
        {
            get
            {
                // get_Item is called twice, once for the null test and once for the wrapper; a
                // null from COM gives null here.
                if (this.m_InternalCOMObject.get_Item(Name) == null)
                {
                    return null;
                }
                return new Zendelor.AddIn.DRID.Column(this.m_InternalCOMObject.get_Item(Name));
            }
        }

        public int Count
        {
            get
            {
                return this.m_InternalCOMObject.Count;
            }
        }

        public Zendelor.AddIn.DRID.Columns.ItemExistsIndexer ItemExists
        {
            get
            {
                return this.m_ItemExistsIndexer;
            }
        }

        public IEnumerator GetEnumerator()
        {
            // Each call wraps a new COM enumerator in a ColumnsEnumerator.
            return new Zendelor.AddIn.DRID.ColumnsEnumerator(this.m_InternalCOMObject.GetEnumerator());
        }

        public void Clear()
        {
            this.m_InternalCOMObject.Clear();
        }

        public Zendelor.AddIn.DRID.Column Create(string Name, Zendelor.AddIn.DRID.ERegionType RegionType)
        {
            Zendelor.DRID.Interop.IColumn value = this.m_InternalCOMObject.Create(Name, RegionType);
            if (value == null)
            {
                return null;
            }
            return new Zendelor.AddIn.DRID.Column(value);
        }

        public void Remove(string Name)
        {
            this.m_InternalCOMObject.Remove(Name);
        }

        /// <summary>
        /// Lets callers write ItemExists[name] as an indexer; it holds only its owner, so it reads
        /// whatever COM object the owner currently holds.
        /// </summary>
        public class ItemExistsIndexer
        {
            private Zendelor.AddIn.DRID.Columns m_Owner;

            public ItemExistsIndexer(Zendelor.AddIn.DRID.Columns Owner)
            {
                this.m_Owner = Owner;
            }

            public bool this[string Name]
            {
                get
                {
                    return this.m_Owner.m_InternalCOMObject.get_ItemExists(Name);
                }
            }
        }
    }
}
