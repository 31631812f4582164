/*
 * Offers read-only access to a COM list of regions through an int indexer, Count and enumeration,
 * with no Create, Remove or Clear. Each item comes back as a new plain Region wrapper, or as null
 * when COM gives null.
 */
using System;
using System.Collections;

namespace Zendelor.AddIn.DRID
{
    [System.Runtime.InteropServices.ComVisible(false)]
    [System.CLSCompliant(true)]
    public class RegionList : IEnumerable
    {
        internal Zendelor.DRID.Interop.IRegionList m_InternalCOMObject;

        [System.CLSCompliant(false)]
        public RegionList(Zendelor.DRID.Interop.IRegionList value)
        {
            this.m_InternalCOMObject = value;
        }

        public Region this[int Index]
        {
            get
            {
                if (this.m_InternalCOMObject[Index] == null)
                {
                    return null;
                }
                return new Region(this.m_InternalCOMObject[Index]);
            }
        }

        public int Count
        {
            get
            {
                return this.m_InternalCOMObject.Count;
            }
        }

        public IEnumerator GetEnumerator()
        {
            // Each call wraps a new COM enumerator in a RegionListEnumerator.
            return new RegionListEnumerator(this.m_InternalCOMObject.GetEnumerator());
        }
    }
}
