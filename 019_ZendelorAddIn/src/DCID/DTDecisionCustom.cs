/*
 * Gives managed code access to the named custom graph nodes of one custom decision, with no other
 * settings exposed. The only state is the wrapped interop object and the CustomNodeIndexer built
 * in the constructor. Each index goes straight through the owner to that interop object.
 */
using System;
using Zendelor.AddIn.LibDGraph2;
using Zendelor.DCID.Interop;

namespace Zendelor.AddIn.DCID
{
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    [System.CLSCompliant(true)]
    public class DTDecisionCustom
    {
        /// <summary>
        /// Internal so the nested indexer can reach it through m_Owner.
        /// </summary>
        internal Zendelor.DCID.Interop.IDTDecisionCustom m_InternalCOMObject;

        [System.CLSCompliant(false)]
        public DTDecisionCustom(Zendelor.DCID.Interop.IDTDecisionCustom value) //Constructor
        {
            m_InternalCOMObject = value;
            m_CustomNodeIndexer = new CustomNodeIndexer(this);
        }

        public class CustomNodeIndexer
        {
            private DTDecisionCustom m_Owner;

            public CustomNodeIndexer(DTDecisionCustom Owner)
            {
                m_Owner = Owner;
            }

            /// <summary>
            /// Gives null for an unknown name, else a new DGraph wrapper around the interop node on
            /// each read.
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
                    // Null is sent as null. A graph is unwrapped to its interop node before it is
                    // stored.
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
