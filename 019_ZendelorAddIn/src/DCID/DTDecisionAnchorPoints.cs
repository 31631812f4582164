/*
 * Lets managed callers read and change the settings of one anchor-point decision by forwarding
 * every property to the interop object held in m_InternalCOMObject. No value is cached, so each
 * get or set reaches the interop object at that moment. Nested objects such as AnchorPoints and
 * named custom graph nodes are wrapped in new managed objects on each read, and a null from the
 * interop side stays null. Custom nodes go through one CustomNodeIndexer created in the
 * constructor, which reaches back through its owner to the same interop object.
 */
using System;
using Zendelor.AddIn.LibDGraph2;
using Zendelor.DCID.Interop;

namespace Zendelor.AddIn.DCID
{
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    [System.CLSCompliant(true)]
    public class DTDecisionAnchorPoints
    {
        /// <summary>
        /// Shared by this wrapper and its nested CustomNodeIndexer. It is internal so other types
        /// in the assembly can reach the raw interface.
        /// </summary>
        internal Zendelor.DCID.Interop.IDTDecisionAnchorPoints m_InternalCOMObject;

        [System.CLSCompliant(false)]
        public DTDecisionAnchorPoints(Zendelor.DCID.Interop.IDTDecisionAnchorPoints value) //Constructor
        {
            m_InternalCOMObject = value;
            // The indexer keeps only this owner and reads m_InternalCOMObject on every access, so
            // CustomNode hands out this one instance for the object's whole life.
            m_CustomNodeIndexer = new CustomNodeIndexer(this);
        }

        public AnchorPoints AnchorPoints
        {
            get
            {
                // The interop property is read twice, once for the null test and once to wrap it.
                // Each call builds a new AnchorPoints, so two reads never return the same
                // reference.
                if (m_InternalCOMObject.AnchorPoints == null)
                {
                    return null;
                }
                else
                {
                    return new AnchorPoints(m_InternalCOMObject.AnchorPoints);
                }
             
            }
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
                // The casts convert between the add-in enum and the interop enum by underlying
                // number, so the two enums must keep the same number for each member. A number
                // with no matching member passes through as an unnamed value instead of failing.
                return (Zendelor.AddIn.DCID.EImageRotationDetecting)m_InternalCOMObject.RotationDetecting;
            }
            set
            {
                m_InternalCOMObject.RotationDetecting = (Zendelor.DCID.Interop.EImageRotationDetecting)value;
            }
        }

        public class CustomNodeIndexer
        {
            private DTDecisionAnchorPoints m_Owner;

            public CustomNodeIndexer(DTDecisionAnchorPoints Owner)
            {
                m_Owner = Owner;
            }

            /// <summary>
            /// A name with no node gives null. Otherwise a new DGraph wraps the interop node, so
            /// reading one name twice gives two distinct wrappers over the same node.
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
                    // A null graph is forwarded as null instead of being dereferenced. A non-null
                    // graph is unwrapped so the interop layer gets its own node object and not the
                    // managed wrapper.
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
        /// Passed through as a plain int with no range check here, so any rule on allowed values
        /// lives in the interop object.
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
