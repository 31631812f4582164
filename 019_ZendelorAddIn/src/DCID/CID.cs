/*
 * Serves as the root wrapper for an interop CID object: its getters hand out the page, document,
 * template, configuration, script and process collections as new add-in wrappers, and its methods
 * load and save the whole object through files, byte buffers or a DGraph. Persist formats cross
 * the boundary as casts by numeric value between the add-in and interop EPersistFormat enums.
 * Getters return null when the interop side does, and each read builds a new wrapper, so repeated
 * reads give distinct wrapper objects.
 */
using System;
using Zendelor.DCID.Interop;

namespace Zendelor.AddIn.DCID
{
    [CLSCompliant(true)]
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public class CID
    {
        internal Zendelor.DCID.Interop.CID m_InternalCOMObject;
        [CLSCompliant(false)]
        public CID(Zendelor.DCID.Interop.CID value)
        {
            m_InternalCOMObject = value;
        }
        [CLSCompliant(false)]
        public CID(Zendelor.DCID.Interop.CIDClass value)
        {
            // The interop class type is accepted as well as the interface; both constructors store
            // into the same field.
            m_InternalCOMObject = value;
        }


        public Zendelor.AddIn.DCID.Control Control
        {
            get
            {
                if (m_InternalCOMObject.Control == null)
                    return null;
                else
                    return new Control(m_InternalCOMObject.Control);
            }
        }

        public Zendelor.AddIn.DCID.RegionTemplates RegionTemplates
        {
            get
            {
                if (m_InternalCOMObject.RegionTemplates == null)
                    return null;
                else
                    return new RegionTemplates(m_InternalCOMObject.RegionTemplates);
            }
        }

        public Zendelor.AddIn.DCID.DocumentTemplates DocumentTemplates
        {
            get
            {
                if (m_InternalCOMObject.DocumentTemplates == null)
                    return null;
                else
                    return new DocumentTemplates(m_InternalCOMObject.DocumentTemplates);
            }
        }

        public Zendelor.AddIn.DCID.Pages Pages
        {
            get
            {
                if (m_InternalCOMObject.Pages == null)
                    return null;
                else
                    return new Pages(m_InternalCOMObject.Pages);
            }
        }

        public Zendelor.AddIn.DCID.PageTypes PageTypes
        {
            get
            {
                if (m_InternalCOMObject.PageTypes == null)
                    return null;
                else
                    return new PageTypes(m_InternalCOMObject.PageTypes);
            }
        }

        public Zendelor.AddIn.DCID.Documents Documents
        {
            get
            {
                if (m_InternalCOMObject.Documents == null)
                    return null;
                else
                    return new Documents(m_InternalCOMObject.Documents);
            }
        }

        public Zendelor.AddIn.DCID.BaseConfiguration BaseConfiguration
        {
            get
            {
                if (m_InternalCOMObject.BaseConfiguration == null)
                    return null;
                else
                    return new BaseConfiguration(m_InternalCOMObject.BaseConfiguration);
            }
        }

        public Zendelor.AddIn.DCID.CustomDocLevels CustomDocLevels
        {
            get
            {
                if (m_InternalCOMObject.CustomDocLevels == null)
                    return null;
                else
                    return new CustomDocLevels(m_InternalCOMObject.CustomDocLevels);
            }
        }

        public Zendelor.AddIn.DCID.PageTypeSets PageTypeSets
        {
            get
            {
                if (m_InternalCOMObject.PageTypeSets == null)
                    return null;
                else
                    return new PageTypeSets(m_InternalCOMObject.PageTypeSets);
            }
        }

        public Zendelor.AddIn.DCID.Script GlobalScript
        {
            get
            {
                if (m_InternalCOMObject.GlobalScript == null)
                    return null;
                else
                    return new Script(m_InternalCOMObject.GlobalScript);
            }
            set
            {
                // Assigning null forwards null to the interop property; otherwise the given
                // wrapper's internal interop Script is assigned, not the wrapper.
                if (value == null)
                    m_InternalCOMObject.GlobalScript = null;
                else
                    m_InternalCOMObject.GlobalScript = value.m_InternalCOMObject;
            }
        }

        public Zendelor.AddIn.DCID.ProcessInfos ProcessInfos
        {
            get
            {
                if (m_InternalCOMObject.ProcessInfos == null)
                    return null;
                else
                    return new ProcessInfos(m_InternalCOMObject.ProcessInfos);
            }
        }

        public Zendelor.AddIn.DCID.GlobalScripts GlobalScripts
        {
            get
            {
                if (m_InternalCOMObject.GlobalScripts == null)
                    return null;
                else
                    return new GlobalScripts(m_InternalCOMObject.GlobalScripts);
            }
        }

        public void Clear()
        {
            m_InternalCOMObject.Clear();
        }

        public Zendelor.AddIn.LibDGraph2.EPersistFormat LoadFromFile(string FileName, Zendelor.AddIn.LibDGraph2.EPersistFormat eInputFormat)
        {
            // The format passed in and the format returned both cross by numeric cast; the
            // returned value comes from the interop load, not from eInputFormat.
            return (Zendelor.AddIn.LibDGraph2.EPersistFormat)m_InternalCOMObject.LoadFromFile(FileName, (Zendelor.LibDGraph2.Interop.EPersistFormat)eInputFormat);
        }

        public Zendelor.AddIn.LibDGraph2.EPersistFormat LoadFromBuffer(byte[] blobBuffer, Zendelor.AddIn.LibDGraph2.EPersistFormat eInputFormat)
        {
            // blobBuffer must go by ref to match the interop signature; because this method takes
            // it by value, a replaced array reference stays inside this method and never reaches
            // the caller's variable.
            return (Zendelor.AddIn.LibDGraph2.EPersistFormat)m_InternalCOMObject.LoadFromBuffer(ref blobBuffer, (Zendelor.LibDGraph2.Interop.EPersistFormat)eInputFormat);
        }

        public void SaveToFile(string FileName, Zendelor.AddIn.LibDGraph2.EPersistFormat eFormat)
        {
            m_InternalCOMObject.SaveToFile(FileName, (Zendelor.LibDGraph2.Interop.EPersistFormat)eFormat);
        }

        public byte[] SaveToBuffer(Zendelor.AddIn.LibDGraph2.EPersistFormat eFormat)
        {
            // The array comes straight from the interop call and is returned as is.
            return m_InternalCOMObject.SaveToBuffer((Zendelor.LibDGraph2.Interop.EPersistFormat)eFormat);
        }

        public Zendelor.AddIn.LibDGraph2.DGraph SaveToGraph()
        {
            // A null graph from the interop side gives null; otherwise it is wrapped in the add-in
            // DGraph type.
            Zendelor.LibDGraph2.Interop.DGraph graph = m_InternalCOMObject.SaveToGraph();
            if (graph == null)
                return null;
            else
                return new Zendelor.AddIn.LibDGraph2.DGraph(graph);
        }

        public void LoadFromGraph(Zendelor.AddIn.LibDGraph2.DGraph pVal)
        {
            // Null is forwarded as null; otherwise the graph's internal interop object is passed.
            m_InternalCOMObject.LoadFromGraph((pVal == null ? null : pVal.m_InternalCOMObject));
        }

        public void Backup(string SrcFilePath, string DstFilePath, bool SrcIsSplitted)
        {
            // All three arguments go through unchanged; SrcIsSplitted is a plain flag whose effect
            // is decided by the interop Backup.
            m_InternalCOMObject.Backup(SrcFilePath, DstFilePath, SrcIsSplitted);
        }
    }
}
