/*
 * Lets managed code use one combination decision by passing each orientation and rotation setting
 * straight through to the interop object in m_InternalCOMObject. Nothing is stored on the managed
 * side, so every read reflects the interop object's current state. Named custom graph nodes are
 * read and written through a single CustomNodeIndexer created in the constructor. That indexer
 * reaches the interop object through its owner, wrapping nodes on the way out and unwrapping them
 * on the way in.
 */
using System;
using Zendelor.AddIn.LibDGraph2;
using Zendelor.DCID.Interop;

namespace Zendelor.AddIn.DCID
{
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    [System.CLSCompliant(true)]
    public class DTDecisionCombination
    {
        /// <summary>
        /// Read by the nested indexer through its owner reference, which is why it is internal and
        /// not private.
        /// </summary>
        internal Zendelor.DCID.Interop.IDTDecisionCombination m_InternalCOMObject;

        [System.CLSCompliant(false)]
        public DTDecisionCombination(Zendelor.DCID.Interop.IDTDecisionCombination value) //Constructor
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
                // Both directions are numeric casts between the add-in and interop enums, so their
                // member values must stay aligned.
                return (Zendelor.AddIn.DCID.EImageRotationDetecting)m_InternalCOMObject.RotationDetecting;
            }
            set
            {
                m_InternalCOMObject.RotationDetecting = (Zendelor.DCID.Interop.EImageRotationDetecting)value;
            }
        }

        public class CustomNodeIndexer
        {
            private DTDecisionCombination m_Owner;

            public CustomNodeIndexer(DTDecisionCombination Owner)
            {
                m_Owner = Owner;
            }

            /// <summary>
            /// Returns null when the interop object has no node under Name. Otherwise it returns a
            /// new DGraph around the node, so each read yields a different wrapper.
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
                    // Null is passed through unchanged. Any other graph has its inner interop node
                    // passed, so the stored node is the one the DGraph wraps.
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
        /// The int goes to the interop object unchecked, so which values are allowed is decided
        /// there.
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
