/*
 * Manages a name-keyed COM region collection through lookup, existence test, creation, removal,
 * clearing and enumeration. Lookups and Create wrap results as plain Region objects and return
 * null when COM returns null. The ItemExists indexer is built once and asks the owner's COM
 * collection directly, which avoids building a wrapper just to test for a name.
 */
using System;
using System.Collections;

namespace Zendelor.AddIn.DRID
{
    [System.Runtime.InteropServices.ComVisible(false)]
    [System.CLSCompliant(true)]
    public class Regions : IEnumerable
    {
        internal Zendelor.DRID.Interop.IRegions m_InternalCOMObject;

        internal ItemExistsIndexer m_ItemExistsIndexer;

        [System.CLSCompliant(false)]
        public Regions(Zendelor.DRID.Interop.IRegions value)
        {
            this.m_InternalCOMObject = value;
            this.m_ItemExistsIndexer = new ItemExistsIndexer(this);
        }

        public Zendelor.AddIn.DRID.Region this[string Name]
        {
            get
            {
                // get_Item is called once for the null test and again for the wrapper, so a name
                // that resolves costs two COM lookups.
                if (this.m_InternalCOMObject.get_Item(Name) == null)
                {
                    return null;
                }
                return new Region(this.m_InternalCOMObject.get_Item(Name));
            }
        }

        public int Count
        {
            get
            {
                return this.m_InternalCOMObject.Count;
            }
        }

        public Zendelor.AddIn.DRID.Regions.ItemExistsIndexer ItemExists
        {
            get
            {
                return this.m_ItemExistsIndexer;
            }
        }

        public IEnumerator GetEnumerator()
        {
            return new RegionsEnumerator(this.m_InternalCOMObject.GetEnumerator());
        }

        public void Clear()
        {
            this.m_InternalCOMObject.Clear();
        }

        /// <summary>
        /// The new region is wrapped as a base Region whatever RegionType was requested; ToBlock,
        /// ToField and the other To methods reach the typed members.
        /// </summary>
        public Zendelor.AddIn.DRID.Region Create(string Name, Zendelor.AddIn.DRID.ERegionType RegionType)
        {
            Zendelor.DRID.Interop.IRegion value = this.m_InternalCOMObject.Create(Name, RegionType);
            if (value == null)
            {
                return null;
            }
            return new Zendelor.AddIn.DRID.Region(value);
        }

        public void Remove(string Name)
        {
            this.m_InternalCOMObject.Remove(Name);
        }

        /// <summary>
        /// Same shape as Columns.ItemExistsIndexer, bound to this Regions object.
        /// </summary>
        public class ItemExistsIndexer
        {
            private Zendelor.AddIn.DRID.Regions m_Owner;

            public ItemExistsIndexer(Zendelor.AddIn.DRID.Regions Owner)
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
