/*
 * Wraps the root interop CID object and gives typed access to its configuration collections,
 * scripts and process information, plus load, save and backup operations. Every collection getter
 * checks the COM property for null and returns either null or a new wrapper, never a wrapper
 * around nothing. Data can be persisted through files, byte buffers or a LibDGraph2 graph.
 * GlobalScript is the one property that can also be replaced from outside.
 */
using System;
using Interop = Zendelor.DCID.Interop;

namespace Zendelor.AddIn.DCID
{
    [System.Runtime.InteropServices.ComVisible(false)]
    [CLSCompliant(true)]
    public class CID
    {
        /// <summary>
        /// Interface-typed COM reference used by every member; only the constructors assign it
        /// within this class.
        /// </summary>
        internal Interop.CID m_InternalCOMObject;

        [CLSCompliant(false)]
        public CID(Interop.CID value)
        {
            m_InternalCOMObject = value;
        }
        [CLSCompliant(false)]
        public CID(Interop.CIDClass value)
        {
            m_InternalCOMObject = value;
        }

        /// <summary>
        /// Each access reads Control from COM twice and builds a new Control wrapper, so two
        /// results compared by reference are unequal even for the same COM object.
        /// </summary>
        public Control Control
        {
            get 
            {
                if (m_InternalCOMObject.Control == null) return null;
                return new Control(m_InternalCOMObject.Control);
            }
        }

        public RegionTemplates RegionTemplates
        {
            get 
            {
                if (m_InternalCOMObject.RegionTemplates == null) return null;
                return new RegionTemplates(m_InternalCOMObject.RegionTemplates);
            }
        }

        public DocumentTemplates DocumentTemplates
        {
            get 
            {
                if (m_InternalCOMObject.DocumentTemplates == null) return null;
                return new DocumentTemplates(m_InternalCOMObject.DocumentTemplates);
            }
        }

        public Pages Pages
        {
            get 
            {
                if (m_InternalCOMObject.Pages == null) return null;
                return new Pages(m_InternalCOMObject.Pages);
            }
        }

        public PageTypes PageTypes
        {
            get 
            {
                if (m_InternalCOMObject.PageTypes == null) return null;
                return new PageTypes(m_InternalCOMObject.PageTypes);
            }
        }

        public Documents Documents
        {
            get 
            {
                if (m_InternalCOMObject.Documents == null) return null;
                return new Documents(m_InternalCOMObject.Documents);
            }
        }

        public BaseConfiguration BaseConfiguration
        {
            get 
            {
                if (m_InternalCOMObject.BaseConfiguration == null) return null;
                return new BaseConfiguration(m_InternalCOMObject.BaseConfiguration);
            }
        }

        public CustomDocLevels CustomDocLevels
        {
            get 
            {
                if (m_InternalCOMObject.CustomDocLevels == null) return null;
                return new CustomDocLevels(m_InternalCOMObject.CustomDocLevels);
            }
        }

        public PageTypeSets PageTypeSets
        {
            get 
            {
                if (m_InternalCOMObject.PageTypeSets == null) return null;
                return new PageTypeSets(m_InternalCOMObject.PageTypeSets);
            }
        }

        public Script GlobalScript
        {
            get 
            {
                if (m_InternalCOMObject.GlobalScript == null) return null;
                return new Script(m_InternalCOMObject.GlobalScript);
            }
            // A null value is written through as null; any other value has its COM script
            // unwrapped and assigned.
            set 
            {
                if (value == null)
                    m_InternalCOMObject.GlobalScript = null;
                else
                    m_InternalCOMObject.GlobalScript = value.m_InternalCOMObject;
            }
        }

        public ProcessInfos ProcessInfos
        {
            get 
            {
                if (m_InternalCOMObject.ProcessInfos == null) return null;
                return new ProcessInfos(m_InternalCOMObject.ProcessInfos);
            }
        }

        public GlobalScripts GlobalScripts
        {
            get 
            {
                if (m_InternalCOMObject.GlobalScripts == null) return null;
                return new GlobalScripts(m_InternalCOMObject.GlobalScripts);
            }
        }

        public void Clear()
        {
            m_InternalCOMObject.Clear();
        }

        /// <summary>
        /// Returns the persist format value reported by the COM load, unchanged.
        /// </summary>
        public LibDGraph2.EPersistFormat LoadFromFile(string FileName, LibDGraph2.EPersistFormat eInputFormat)
        {
            return m_InternalCOMObject.LoadFromFile(FileName, eInputFormat);
        }

        /// <summary>
        /// The array reaches COM by reference through this method's own parameter, so if the call
        /// replaces the array, the caller's variable still points at the original.
        /// </summary>
        public LibDGraph2.EPersistFormat LoadFromBuffer(byte[] blobBuffer, LibDGraph2.EPersistFormat eInputFormat)
        {
            return m_InternalCOMObject.LoadFromBuffer(ref blobBuffer, eInputFormat);
        }

        public void SaveToFile(string FileName, LibDGraph2.EPersistFormat eFormat)
        {
            m_InternalCOMObject.SaveToFile(FileName, eFormat);
        }

        public byte[] SaveToBuffer(LibDGraph2.EPersistFormat eFormat)
        {
            return m_InternalCOMObject.SaveToBuffer(eFormat);
        }

        /// <summary>
        /// The interop type is written out with global:: because the Interop alias in this file
        /// points at the DCID interop namespace, not the LibDGraph2 one; a null graph from COM is
        /// returned as null.
        /// </summary>
        public LibDGraph2.DGraph SaveToGraph()
        {
            global::Zendelor.LibDGraph2.Interop.DGraph returnValue;
            returnValue = m_InternalCOMObject.SaveToGraph();
            if (returnValue == null) return null;
            return new LibDGraph2.DGraph(returnValue);
        }

        /// <summary>
        /// A null graph is forwarded as null instead of failing on the unwrap.
        /// </summary>
        public void LoadFromGraph(LibDGraph2.DGraph pVal)
        {
            m_InternalCOMObject.LoadFromGraph(((pVal == null) ? null : pVal.m_InternalCOMObject));
        }

        /// <summary>
        /// Both paths and SrcIsSplitted are forwarded as given, with no checks in this wrapper.
        /// </summary>
        public void Backup(string SrcFilePath, string DstFilePath, bool SrcIsSplitted)
        {
            m_InternalCOMObject.Backup(SrcFilePath, DstFilePath, SrcIsSplitted);
        }
    }
}
