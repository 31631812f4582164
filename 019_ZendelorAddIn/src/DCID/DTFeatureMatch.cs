/*
 * Lets managed code use one named feature match, covering its name, tag, match type, match data
 * and custom graph nodes. Every member reads or writes the interop object in m_InternalCOMObject
 * at call time. Name and MatchType can only be read here: the name changes only through Rename,
 * and the type is given when DTFeatureMatches.Create builds the match. Custom nodes go through one
 * CustomNodeIndexer set up in the constructor.
 */
using System;
using Zendelor.AddIn.LibDGraph2;
using Zendelor.DCID.Interop;

namespace Zendelor.AddIn.DCID
{
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    [System.CLSCompliant(true)]
    public class DTFeatureMatch
    {
        internal Zendelor.DCID.Interop.IDTFeatureMatch m_InternalCOMObject;

        [System.CLSCompliant(false)]
        public DTFeatureMatch(Zendelor.DCID.Interop.IDTFeatureMatch value) //Constructor
        {
            m_InternalCOMObject = value;
            m_CustomNodeIndexer = new CustomNodeIndexer(this);
        }

        /// <summary>
        /// There is no setter, so Rename is the only way to change the name through this wrapper.
        /// </summary>
        public String Name
        {
            get
            {
                return m_InternalCOMObject.Name;
            }
        }

        public String Tag
        {
            get
            {
                return m_InternalCOMObject.Tag;
            }
            set
            {
                m_InternalCOMObject.Tag = value;
            }
        }

        /// <summary>
        /// Read-only and converted from the interop enum by numeric cast, so both enums must keep
        /// matching values.
        /// </summary>
        public EFeatureMatchType MatchType
        {
            get
            {
                return (Zendelor.AddIn.DCID.EFeatureMatchType)m_InternalCOMObject.MatchType;
            }
        }

        /// <summary>
        /// A new FeatureMatchData wrapper is built on every read.
        /// </summary>
        public FeatureMatchData FeatureMatchData
        {
            get
            {
                return new FeatureMatchData(m_InternalCOMObject.FeatureMatchData);
            }
        }

        public class CustomNodeIndexer
        {
            private DTFeatureMatch m_Owner;

            public CustomNodeIndexer(DTFeatureMatch Owner)
            {
                m_Owner = Owner;
            }

            /// <summary>
            /// Null for a missing name, else a new DGraph over the interop node on each read.
            /// </summary>
            public DGraph this[string Name]
            {
                get
                {
                    if (m_Owner.m_InternalCOMObject.get_CustomNode(Name) == null)
                    {
                        return null;
                    }
                    else
                    {
                        return new DGraph(m_Owner.m_InternalCOMObject.get_CustomNode(Name));
                    }

                }

                set
                {
                    // Null is forwarded as null, and a DGraph is reduced to its interop node.
                    if (value == null)
                    {
                        m_Owner.m_InternalCOMObject.set_CustomNode(Name, null);
                    }
                    else
                    {
                        m_Owner.m_InternalCOMObject.set_CustomNode(Name, value.m_InternalCOMObject);
                    }
                }


            }
        }
        internal CustomNodeIndexer m_CustomNodeIndexer;
        public CustomNodeIndexer CustomNode
        {
            get
            {
                return m_CustomNodeIndexer;
            }
        }

        /// <summary>
        /// This wrapper keeps no copy of the name, so Name shows the new value as soon as the
        /// interop object does.
        /// </summary>
        public void Rename(String Name)
        {
            m_InternalCOMObject.Rename(Name);
        }
    }
}
