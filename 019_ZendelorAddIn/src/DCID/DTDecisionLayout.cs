/*
 * Lets managed code use one layout decision by forwarding its orientation, rotation and
 * custom-node members to the interop object in m_InternalCOMObject. No value is held locally, so
 * reads always show the interop object's present state. Custom graph nodes are reached by name
 * through one CustomNodeIndexer created in the constructor. That indexer wraps each node it reads
 * in a new DGraph and unwraps a DGraph before it writes.
 */
using System;
using Zendelor.AddIn.LibDGraph2;
using Zendelor.DCID.Interop;

namespace Zendelor.AddIn.DCID
{
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    [System.CLSCompliant(true)]
    public class DTDecisionLayout
    {
        /// <summary>
        /// Internal so the nested CustomNodeIndexer can use it through its owner.
        /// </summary>
        internal Zendelor.DCID.Interop.IDTDecisionLayout m_InternalCOMObject;

        [System.CLSCompliant(false)]
        public DTDecisionLayout(Zendelor.DCID.Interop.IDTDecisionLayout value) //Constructor
        {
            m_InternalCOMObject = value;
            m_CustomNodeIndexer = new CustomNodeIndexer(this);
        }

        public Boolean AutomaticOrientation
        {
            get
            {
                return m_InternalCOMObject.AutomaticOrientation;
            }
            set
            {
                m_InternalCOMObject.AutomaticOrientation = value;
            }
        }

        public Boolean LeftToRight
        {
            get
            {
                return m_InternalCOMObject.LeftToRight;
            }
            set
            {
                m_InternalCOMObject.LeftToRight = value;
            }
        }

        public Boolean BottomToTop
        {
            get
            {
                return m_InternalCOMObject.BottomToTop;
            }
            set
            {
                m_InternalCOMObject.BottomToTop = value;
            }
        }

        public EImageRotationDetecting RotationDetecting
        {
            get
            {
                // Conversion in both directions is a cast by number between the two enums, so
                // their members must share values.
                return (Zendelor.AddIn.DCID.EImageRotationDetecting)m_InternalCOMObject.RotationDetecting;
            }
            set
            {
                m_InternalCOMObject.RotationDetecting = (Zendelor.DCID.Interop.EImageRotationDetecting)value;
            }
        }

        public class CustomNodeIndexer
        {
            private DTDecisionLayout m_Owner;

            public CustomNodeIndexer(DTDecisionLayout Owner)
            {
                m_Owner = Owner;
            }

            /// <summary>
            /// Returns null if the interop object has no node for Name. Otherwise it returns a
            /// fresh DGraph, so repeated reads give distinct wrappers over one node.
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
                    // A null value is forwarded directly. A DGraph is unwrapped so the interop
                    // object receives its own node type.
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

        public Boolean FixOrientation
        {
            get
            {
                return m_InternalCOMObject.FixOrientation;
            }
            set
            {
                m_InternalCOMObject.FixOrientation = value;
            }
        }

        /// <summary>
        /// An Int32 passed through unchecked. Any valid range is enforced, if at all, by the
        /// interop object.
        /// </summary>
        public Int32 RotationDegree
        {
            get
            {
                return m_InternalCOMObject.RotationDegree;
            }
            set
            {
                m_InternalCOMObject.RotationDegree = value;
            }
        }

        /// <summary>
        /// Forwarded as a plain int with no check here.
        /// </summary>
        public int AutomaticOrientationMethod
        {
            get
            {
                return m_InternalCOMObject.AutomaticOrientationMethod;
            }
            set
            {
                m_InternalCOMObject.AutomaticOrientationMethod = value;
            }
        }
    }
}
