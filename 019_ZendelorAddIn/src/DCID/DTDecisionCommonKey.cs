/*
 * Lets managed code use one common-key decision, covering its classifier, confidence, size limits,
 * region of interest, orientation and segmentation flags. Every member forwards to the interop
 * object in m_InternalCOMObject, with no local copy. The four rectangle properties only have
 * getters and wrap the interop rectangle in a new Rect on each read, returning null when it is
 * absent. Named custom graph nodes go through one CustomNodeIndexer built in the constructor,
 * which converts between DGraph wrappers and interop nodes.
 */
using System;
using Zendelor.AddIn.LibDGraph2;
using Zendelor.DCID.Interop;

namespace Zendelor.AddIn.DCID
{
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    [System.CLSCompliant(true)]
    public class DTDecisionCommonKey
    {
        /// <summary>
        /// Shared with the nested CustomNodeIndexer, which reaches it through its owner. This is
        /// why it is internal.
        /// </summary>
        internal Zendelor.DCID.Interop.IDTDecisionCommonKey m_InternalCOMObject;

        [System.CLSCompliant(false)]
        public DTDecisionCommonKey(Zendelor.DCID.Interop.IDTDecisionCommonKey value) //Constructor
        {
            m_InternalCOMObject = value;
            m_CustomNodeIndexer = new CustomNodeIndexer(this);
        }

        /// <summary>
        /// The string goes to and from the interop object as is. Null or empty values get no
        /// special handling here.
        /// </summary>
        public String Classifier
        {
            get
            {
                return m_InternalCOMObject.Classifier;
            }
            set
            {
                m_InternalCOMObject.Classifier = value;
            }
        }
        
        /// <summary>
        /// No range is enforced on this side, so a value outside the range the interop object
        /// expects is passed through unchanged.
        /// </summary>
        public Double Confidence
        {
            get
            {
                return m_InternalCOMObject.Confidence;
            }
            set
            {
                m_InternalCOMObject.Confidence = value;
            }
        }

        /// <summary>
        /// There is only a getter, so the rectangle cannot be replaced through this wrapper. The
        /// interop property is read once for the null test and again to build the new Rect.
        /// </summary>
        public Rect Size
        {
            get
            {
                if (m_InternalCOMObject.Size == null)
                {
                    return null;
                }
                else
                {
                    return new Rect(m_InternalCOMObject.Size);
                }
            }
        }

        /// <summary>
        /// Same pattern as Size: null stays null, and any other value gets a fresh Rect wrapper on
        /// each read.
        /// </summary>
        public Rect MinSize
        {
            get
            {
                if (m_InternalCOMObject.MinSize == null)
                {
                    return null;
                }
                else
                {
                    return new Rect(m_InternalCOMObject.MinSize);
                }
            }
        }

        public Rect MaxSize
        {
            get
            {
                if (m_InternalCOMObject.MaxSize == null)
                {
                    return null;
                }
                else
                {
                    return new Rect(m_InternalCOMObject.MaxSize);
                }
            }
        }

        /// <summary>
        /// Read-only here like the other rectangles, and rewrapped on every access, so two reads
        /// never share one Rect instance.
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
                // The enum values cross between the add-in and interop enums by numeric cast, so
                // their numbers must stay in step.
                return (Zendelor.AddIn.DCID.EImageRotationDetecting)m_InternalCOMObject.RotationDetecting;
            }
            set
            {
                m_InternalCOMObject.RotationDetecting = (Zendelor.DCID.Interop.EImageRotationDetecting)value;
            }
        }

        public class CustomNodeIndexer
        {
            private DTDecisionCommonKey m_Owner;

            public CustomNodeIndexer(DTDecisionCommonKey Owner)
            {
                m_Owner = Owner;
            }

            /// <summary>
            /// A missing node name yields null. A present one yields a new DGraph over the interop
            /// node, built afresh on every read.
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
                    // Clearing by assigning null forwards null. Otherwise the DGraph's inner
                    // interop object is what is stored, not the managed wrapper.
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
        /// Like UseWordSegments below, this flag lives only in the interop object, and this wrapper
        /// just reads and writes it.
        /// </summary>
        public Boolean Resegment
        {
            get
            {
                return m_InternalCOMObject.Resegment;
            }
            set
            {
                m_InternalCOMObject.Resegment = value;
            }
        }

        public Boolean UseWordSegments
        {
            get
            {
                return m_InternalCOMObject.UseWordSegments;
            }
            set
            {
                m_InternalCOMObject.UseWordSegments = value;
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
        /// An unchecked int forwarded to the interop object, which decides which values are valid.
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
