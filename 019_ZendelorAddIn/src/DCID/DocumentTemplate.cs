/*
 * Lets managed code use one named document template, covering its tag, custom graph nodes, region
 * links, verification settings, constraints and scripts. Each member forwards to the interop
 * object in m_InternalCOMObject at the time of the call. The four sub-object properties can only
 * be read, and each read builds a new wrapper or returns null when the interop object has none.
 * Custom nodes are indexed by name through one CustomNodeIndexer created in the constructor.
 */
using System;
using Zendelor.AddIn.LibDGraph2;
using Zendelor.DCID.Interop;

namespace Zendelor.AddIn.DCID
{
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    [System.CLSCompliant(true)]
    public class DocumentTemplate
    {
        /// <summary>
        /// Internal so the nested indexer, which holds only its owner, can reach the interop
        /// interface.
        /// </summary>
        internal Zendelor.DCID.Interop.IDocumentTemplate m_InternalCOMObject;

        [System.CLSCompliant(false)]
        public DocumentTemplate(Zendelor.DCID.Interop.IDocumentTemplate value) //Constructor
        {
            m_InternalCOMObject = value;
            m_CustomNodeIndexer = new CustomNodeIndexer(this);
        }

        public string Name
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

        public class CustomNodeIndexer
        {
            private DocumentTemplate m_Owner;

            public CustomNodeIndexer(DocumentTemplate Owner)
            {
                m_Owner = Owner;
            }

            /// <summary>
            /// Unknown names give null. Known names give a fresh DGraph on every read, with
            /// get_CustomNode called twice along the way.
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
                    // Null is forwarded directly. A DGraph is unwrapped to its interop node before
                    // it is stored.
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
        /// Regions, VerifyParameter, Constraints and Scripts all follow one rule: read the interop
        /// property, return null if it is null, otherwise wrap it anew, so repeated reads never
        /// share an instance.
        /// </summary>
        public RegionTemplateLinks Regions
        {
            get
            {
                if (m_InternalCOMObject.Regions == null)
                {
                    return null;
                }
                else
                {
                    return new RegionTemplateLinks(m_InternalCOMObject.Regions);
                }
            }
        }

        public VerifyDocumentTemplate VerifyParameter
        {
            get
            {
                if (m_InternalCOMObject.VerifyParameter == null)
                {
                    return null;
                }
                else
                {
                    return new VerifyDocumentTemplate(m_InternalCOMObject.VerifyParameter);
                }
            }
        }

        public Constraints Constraints
        {
            get
            {
                if (m_InternalCOMObject.Constraints == null)
                {
                    return null;
                }
                else
                {
                    return new Constraints(m_InternalCOMObject.Constraints);
                }
            }
        }

        public Scripts Scripts
        {
            get
            {
                if (m_InternalCOMObject.Scripts == null)
                {
                    return null;
                }
                else
                {
                    return new Scripts(m_InternalCOMObject.Scripts);
                }
            }
        }    

        /// <summary>
        /// Name has no setter, so this is the only rename path, and the new name is read back from
        /// the interop object.
        /// </summary>
        public void Rename(String NewName)
        {
            m_InternalCOMObject.Rename(NewName);
        }
    }
}
