/*
 * Lets managed code work with a named collection of feature matches by wrapping an interop
 * collection: it looks up, counts, tests for, enumerates, creates and removes entries. Lookups by
 * name return a new DTFeatureMatch wrapper, or null when the interop lookup yields null.
 * Enumeration wraps the interop enumerator in DTFeatureMatchesEnumerator. Name existence is
 * checked through one ItemExistsIndexer created in the constructor, which queries the interop
 * collection through its owner.
 */
using System;
using System.Collections;
using Zendelor.DCID.Interop;

namespace Zendelor.AddIn.DCID
{
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    [System.CLSCompliant(true)]
    public class DTFeatureMatches : System.Collections.IEnumerable
    {
        internal Zendelor.DCID.Interop.IDTFeatureMatches m_InternalCOMObject;

        [System.CLSCompliant(false)]
        public DTFeatureMatches(Zendelor.DCID.Interop.IDTFeatureMatches value) //Constructor
        {
            m_InternalCOMObject = value;
            // ItemExists hands out this single instance, which reads the interop collection live
            // on every index.
            m_ItemExistsIndexer = new ItemExistsIndexer(this);
        }

        /// <summary>
        /// get_Item is called once for the null test and again to wrap. Each hit returns a new
        /// DTFeatureMatch, so two lookups of one name are not reference-equal.
        /// </summary>
        public DTFeatureMatch this[String Name]
        {
            get
            {
                if (m_InternalCOMObject.get_Item(Name) == null)
                {
                    return null;
                }
                else
                {
                    return new DTFeatureMatch(m_InternalCOMObject.get_Item(Name));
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
            private DTFeatureMatches m_Owner;

            public ItemExistsIndexer(DTFeatureMatches Owner)
            {
                m_Owner = Owner;
            }

            /// <summary>
            /// Gives the interop collection's own answer for the name, without touching any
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
        /// A new DTFeatureMatchIterator is built on each read, and null stays null.
        /// </summary>
        public DTFeatureMatchIterator Iterator
        {
            get
            {
                if (m_InternalCOMObject.Iterator == null)
                {
                    return null;
                }
                else
                {
                    return new DTFeatureMatchIterator(m_InternalCOMObject.Iterator);
                }
            }
        }

        public System.Collections.IEnumerator GetEnumerator()
        {
            // Each call wraps a fresh interop enumerator, so separate foreach loops do not share
            // position.
            return new DTFeatureMatchesEnumerator(m_InternalCOMObject.GetEnumerator());
        }

        public DTFeatureMatch Create(String Name, EFeatureMatchType MatchType)
        {
            // The match type is cast by number into the interop enum. A null result from the
            // interop Create is returned as null instead of being wrapped.
            Zendelor.DCID.Interop.IDTFeatureMatch created = m_InternalCOMObject.Create(Name, (Zendelor.DCID.Interop.EFeatureMatchType)MatchType);
            if (created == null)
            {
                return null;
            }
            return new DTFeatureMatch(created);
        }

        public void Remove(String Name)
        {
            m_InternalCOMObject.Remove(Name);
        }

    }
}
