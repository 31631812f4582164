/*
 * Lets managed code use one grey-tone feature match by exposing its region of interest, grey-tone
 * range and custom graph nodes from the interop object in m_InternalCOMObject. Both ROI and
 * GreyTone can only be read, and each read builds a new managed value from the interop data.
 * Custom nodes are indexed by name through one CustomNodeIndexer created in the constructor.
 */
using System;
using Zendelor.AddIn.LibDGraph2;
using Zendelor.DCID.Interop;

namespace Zendelor.AddIn.DCID
{
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    [System.CLSCompliant(true)]
    public class DTFeatureMatchGreyTone
    {
        internal Zendelor.DCID.Interop.IDTFeatureMatchGreyTone m_InternalCOMObject;

        [System.CLSCompliant(false)]
        public DTFeatureMatchGreyTone(Zendelor.DCID.Interop.IDTFeatureMatchGreyTone value) //Constructor
        {
            m_InternalCOMObject = value;
            m_CustomNodeIndexer = new CustomNodeIndexer(this);
        }

        /// <summary>
        /// Null from the interop side stays null. Otherwise a fresh Rect is returned on each read.
        /// </summary>
        public Rect ROI
        {
            get
            {
                if (m_InternalCOMObject.ROI == null)
                {
                    return null;
                }
                else
                {
                    return new Rect(m_InternalCOMObject.ROI);
                }
            }
        }

        /// <summary>
        /// The interop GreyTone property is read twice, once for Min and once for Max. The new
        /// TRange is built from those two values alone, so it has no link back to the interop
        /// object.
        /// </summary>
        public TRange GreyTone
        {
            get
            {
                return new TRange(m_InternalCOMObject.GreyTone.Min, m_InternalCOMObject.GreyTone.Max);
            }
        }

        public class CustomNodeIndexer
        {
            private DTFeatureMatchGreyTone m_Owner;

            public CustomNodeIndexer(DTFeatureMatchGreyTone Owner)
            {
                m_Owner = Owner;
            }

            /// <summary>
            /// A missing name gives null. A present one gives a new DGraph wrapper each time.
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
                    // Null passes straight through. A non-null graph is unwrapped to its interop
                    // node.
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
    }
}
