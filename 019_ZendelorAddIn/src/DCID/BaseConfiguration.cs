/*
 * Wraps the interop base configuration, handing out each child object as a fresh add-in wrapper
 * and passing LanguageID and Version straight through. Custom nodes are reached through a nested
 * indexer object created once in the constructor; it keeps a reference back to this wrapper and
 * reads the owner's internal interop field on every call, so setting a node writes directly into
 * the underlying configuration. Every object getter returns null when the interop property is
 * null.
 */
using System;
using Zendelor.DCID.Interop;
using Zendelor.AddIn.LibDGraph2;

namespace Zendelor.AddIn.DCID
{
    [CLSCompliant(true)]
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public class BaseConfiguration
    {
        internal Zendelor.DCID.Interop.IBaseConfiguration m_InternalCOMObject;
        /// <summary>
        /// Created once per wrapper and never replaced, so CustomNode always returns the same
        /// indexer instance.
        /// </summary>
        internal CustomNodeIndexer m_CustomNodeIndexer;

        [CLSCompliant(false)]
        public BaseConfiguration(Zendelor.DCID.Interop.IBaseConfiguration value)
        {
            m_InternalCOMObject = value;
            m_CustomNodeIndexer = new CustomNodeIndexer(this);
        }


        public Zendelor.AddIn.DCID.CATFunctionDefinitions CATFunctionDefinitions
        {
            get
            {
                if (m_InternalCOMObject.CATFunctionDefinitions == null)
                    return null;
                else
                    return new CATFunctionDefinitions(m_InternalCOMObject.CATFunctionDefinitions);
            }
        }

        public Zendelor.AddIn.DCID.Formats Formats
        {
            get
            {
                if (m_InternalCOMObject.Formats == null)
                    return null;
                else
                    return new Formats(m_InternalCOMObject.Formats);
            }
        }

        public Zendelor.AddIn.DCID.DesignerPlugIns DesignerPlugIns
        {
            get
            {
                if (m_InternalCOMObject.DesignerPlugIns == null)
                    return null;
                else
                    return new DesignerPlugIns(m_InternalCOMObject.DesignerPlugIns);
            }
        }

        public CustomNodeIndexer CustomNode
        {
            get
            {
                return m_CustomNodeIndexer;
            }
        }

        public Zendelor.AddIn.DCID.Scripting Scripting
        {
            get
            {
                if (m_InternalCOMObject.Scripting == null)
                    return null;
                else
                    return new Scripting(m_InternalCOMObject.Scripting);
            }
        }

        public Zendelor.AddIn.DCID.GlobalParameter GlobalParameter
        {
            get
            {
                if (m_InternalCOMObject.GlobalParameter == null)
                    return null;
                else
                    return new GlobalParameter(m_InternalCOMObject.GlobalParameter);
            }
        }

        public Zendelor.AddIn.DCID.DBLayout DBLayout
        {
            get
            {
                if (m_InternalCOMObject.DBLayout == null)
                    return null;
                else
                    return new DBLayout(m_InternalCOMObject.DBLayout);
            }
        }

        public Zendelor.AddIn.DCID.VerifyBase Verify
        {
            get
            {
                if (m_InternalCOMObject.Verify == null)
                    return null;
                else
                    return new VerifyBase(m_InternalCOMObject.Verify);
            }
        }

        /// <summary>
        /// LanguageID and Version are plain integers passed through without range checks in either
        /// direction.
        /// </summary>
        public int LanguageID
        {
            get
            {
                return (m_InternalCOMObject.LanguageID);
            }
            set
            {
                m_InternalCOMObject.LanguageID = (value);
            }
        }

        public int Version
        {
            get
            {
                return (m_InternalCOMObject.Version);
            }
            set
            {
                m_InternalCOMObject.Version = (value);
            }
        }

        /// <summary>
        /// Gives callers the syntax CustomNode[name] for the interop's named get_CustomNode and
        /// set_CustomNode accessors, which a plain C# property cannot express because it takes no
        /// parameter.
        /// </summary>
        public class CustomNodeIndexer
        {
            private BaseConfiguration m_Owner;

            public CustomNodeIndexer(BaseConfiguration Owner)
            {
                m_Owner = Owner;
            }

            public DGraph this[string Name]
            {
                get
                {
                    // The lookup by Name runs twice, once for the null test and once to build the
                    // DGraph, and each read yields a new DGraph wrapper.
                    if(m_Owner.m_InternalCOMObject.get_CustomNode(Name) == null)
                        return null;
                    else
                        return new DGraph(m_Owner.m_InternalCOMObject.get_CustomNode(Name));
                }
                set
                {
                    // Assigning null forwards null to set_CustomNode; any other DGraph hands over
                    // its internal interop graph object, not the wrapper itself.
                    if (value == null)
                        m_Owner.m_InternalCOMObject.set_CustomNode(Name, null);
                    else
                        m_Owner.m_InternalCOMObject.set_CustomNode(Name, value.m_InternalCOMObject);
                }
            }
        }
    }

}
