/*
 * Collects Region objects for revalidation and turns them into the form the engine takes:
 * GetDCoreRepresentation replaces each region with its internal COM object, in list order. The
 * constructor is internal, so only this assembly creates instances; callers then fill the list
 * with Add and edit it with RemoveAt and Clear.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using Zendelor.AddIn.DRID;

namespace Zendelor.AddIn.DCore
{
    /// <summary>
    /// This class represents a field region which can be used as attribute for "revalidation"
    /// </summary>
    [CLSCompliantAttribute(true)]
    public class RevalidateRegionList
    {
        private List<Region> m_List;

        public Region this[Int32 Index]
        {
            get
            {
                return m_List[Index];
            }
        }

        public Int32 Count
        {
            get
            {
                return m_List.Count;
            }
        }

        internal RevalidateRegionList()
        {
            m_List = new List<Region>();
        }

        /// <summary>
        /// A null list gives null, not an empty array; otherwise two added regions give a
        /// two-element array holding their COM objects.
        /// </summary>
        internal static Object[] GetDCoreRepresentation(RevalidateRegionList list)
        {
            if (list == null)
                return null;

            Object[] ResList;
            ResList = new Object[(list.m_List.Count)];

            Int32 i = 0;
            foreach (Region res in list.m_List)
            {
                ResList[i] = res.m_InternalCOMObject;
                i++;
            }

            return ResList;
        }

        /// <summary>
        /// Accepts null and duplicate regions without checking.
        /// </summary>
        public void Add(Region newItem)
        {
            m_List.Add(newItem);
        }

        public void RemoveAt(Int32 Index)
        {
            m_List.RemoveAt(Index);
        }

        public void Clear()
        {
            m_List.Clear();
        }

        public RevalidateRegionListEnumerator GetEnumerator()
        {
            return new RevalidateRegionListEnumerator(m_List.GetEnumerator());
        }

    }
}
