/*
 * Wraps the interop graph object of LibDGraph2 in a managed DGraph class that is CLS-compliant and
 * hidden from COM, and every member forwards to one internal interop reference. Interop graphs,
 * nodes and node collections coming back are wrapped in new DGraph, DNode or DNodeCollection
 * objects, with null returned as null. Wrapper arguments going in are unwrapped through their
 * internal field, with null sent as null. Loading and saving come in plain, XML, binary, zipped
 * and dumped-zip forms, to files or byte arrays, and the node tree and every flag live only on the
 * interop object.
 */
using System;
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.LibDGraph2
{
    /// <summary>
    /// wrapper class for LibDGraph2-command-interface
    /// </summary>
    [CLSCompliant(true)]
    [System.Runtime.InteropServices.ComVisible(false)]
    public class DGraph
    {
        /// <summary>
        /// Interop graph that every member forwards to; it is internal so this class can unwrap
        /// other DGraph instances, as MergeDescendants does with its argument.
        /// </summary>
        internal Zendelor.LibDGraph2.Interop.DGraph m_InternalCOMObject;

        /// <summary>
        /// constructor wrapper for LibDGraph2.DGraph for command-interface
        /// </summary>
        /// <param name="value">reference to command-interface</param>
        [CLSCompliant(false)]
        public DGraph(Zendelor.LibDGraph2.Interop.DGraph value)
        {
            m_InternalCOMObject = value;
        }

        /// <summary>
        /// constructor wrapper for LibDGraph2.DGraph for command-implementation
        /// </summary>
        /// <param name="value">reference to command-implementation</param>
        [CLSCompliant(false)]
        public DGraph(Zendelor.LibDGraph2.Interop.DGraphClass value)
        {
            // The coclass overload fills the same interface-typed field, so both constructors give
            // wrappers that behave the same.
            m_InternalCOMObject = value;
        }

        /// <summary>
        /// Reads the interop Children property twice, once for the null check and once for
        /// wrapping, and returns a new DNodeCollection on every access, so two reads are never the
        /// same object.
        /// </summary>
        public Zendelor.AddIn.LibDGraph2.DNodeCollection Children
        {
            get
            {
                if (m_InternalCOMObject.Children == null)
                    return null;

                return new Zendelor.AddIn.LibDGraph2.DNodeCollection(m_InternalCOMObject.Children);
            }
        }

        /// <summary>
        /// Read-only pass-through of the interop error text; the wrapper itself never writes it.
        /// </summary>
        public String LastError
        {
            get
            {
                return m_InternalCOMObject.LastError;
            }
        }

        /// <summary>
        /// Same check-then-wrap pattern as Children, giving a new DNode wrapper on each read and
        /// null when the interop root is null.
        /// </summary>
        public Zendelor.AddIn.LibDGraph2.DNode Root
        {
            get
            {
                if (m_InternalCOMObject.Root == null)
                    return null;

                return new Zendelor.AddIn.LibDGraph2.DNode(m_InternalCOMObject.Root);
            }
        }

        /// <summary>
        /// This flag and the ones below are stored only on the interop object; the wrapper neither
        /// caches nor validates them, so a value set here is what every later read returns from the
        /// interop side.
        /// </summary>
        public Boolean SchemaNeeded
        {
            get
            {
                return m_InternalCOMObject.SchemaNeeded;
            }
            set
            {
                m_InternalCOMObject.SchemaNeeded = value;
            }
        }

        public String Type
        {
            get
            {
                return m_InternalCOMObject.Type;
            }
            set
            {
                m_InternalCOMObject.Type = value;
            }
        }

        public Boolean WriteFormattedXML
        {
            get
            {
                return m_InternalCOMObject.WriteFormattedXML;
            }
            set
            {
                m_InternalCOMObject.WriteFormattedXML = value;
            }
        }

        public Boolean WriteTypes
        {
            get
            {
                return m_InternalCOMObject.WriteTypes;
            }
            set
            {
                m_InternalCOMObject.WriteTypes = value;
            }
        }

        public String XmlSchema
        {
            get
            {
                return m_InternalCOMObject.XmlSchema;
            }
            set
            {
                m_InternalCOMObject.XmlSchema = value;
            }
        }

        public Boolean XMLHeaderUsage
        {
            get
            {
                return m_InternalCOMObject.XMLHeaderUsage;
            }
            set
            {
                m_InternalCOMObject.XMLHeaderUsage = value;
            }
        }

        /// <summary>
        /// Read-only string taken straight from the interop object on each read.
        /// </summary>
        public String DGraphVersion
        {
            get
            {
                return m_InternalCOMObject.DGraphVersion;
            }
        }

        /// <summary>
        /// Forwards the file name unchanged; the load method with the matching name is
        /// LoadFromDumpedZippedBinaryBufferFile at the end of the class.
        /// </summary>
        public void SaveToDumpedZippedBinaryBufferFile(String sDumpedZipFileName)
        {
            m_InternalCOMObject.SaveToDumpedZippedBinaryBufferFile(sDumpedZipFileName);
        }

        public void SaveToDumpedZippedXMLBufferFile(String sDumpedZipFileName)
        {
            m_InternalCOMObject.SaveToDumpedZippedXMLBufferFile(sDumpedZipFileName);
        }

        public void Clear()
        {
            m_InternalCOMObject.Clear();
        }

        public Zendelor.AddIn.LibDGraph2.DGraph CloneGraph()
        {
            // The interop result is wrapped in a new DGraph that is independent of this wrapper; a
            // null result is returned as null rather than as an empty wrapper.
            Zendelor.LibDGraph2.Interop.DGraph returnValue = m_InternalCOMObject.CloneGraph();

            if (returnValue == null)
                return null;

            return new Zendelor.AddIn.LibDGraph2.DGraph(returnValue);
        }

        public void CopySubGraph(Zendelor.AddIn.LibDGraph2.DNode pCopy, Zendelor.AddIn.LibDGraph2.DNode pFather)
        {
            // Each wrapper argument is unwrapped to its interop node; a null wrapper is forwarded
            // as null, and how that is handled is left to the interop graph.
            m_InternalCOMObject.CopySubGraph(pCopy == null ? null : pCopy.m_InternalCOMObject, pFather == null ? null : pFather.m_InternalCOMObject);
        }

        /// <summary>
        /// Omitting realloc_existing passes false. A null interop result gives null instead of a
        /// DNode wrapping nothing.
        /// </summary>
        public Zendelor.AddIn.LibDGraph2.DNode CreateChild(String sType, [Optional] Boolean realloc_existing)
        {
            Zendelor.LibDGraph2.Interop.DNode returnValue = m_InternalCOMObject.CreateChild(sType, realloc_existing);

            if (returnValue == null)
                return null;

            return new Zendelor.AddIn.LibDGraph2.DNode(returnValue);
        }

        /// <summary>
        /// Same wrap-or-null handling as CreateChild; the path string is forwarded without any
        /// parsing here.
        /// </summary>
        public Zendelor.AddIn.LibDGraph2.DNode CreateDescendant(String sPath)
        {
            Zendelor.LibDGraph2.Interop.DNode returnValue = m_InternalCOMObject.CreateDescendant(sPath);

            if (returnValue == null)
                return null;

            return new Zendelor.AddIn.LibDGraph2.DNode(returnValue);
        }

        /// <summary>
        /// A null collection wrapper is forwarded as null; compress is false when omitted.
        /// </summary>
        public void DeleteGroupOfNodes(Zendelor.AddIn.LibDGraph2.DNodeCollection pNodeColl, [Optional] Boolean compress)
        {
            m_InternalCOMObject.DeleteGroupOfNodes(pNodeColl == null ? null : pNodeColl.m_InternalCOMObject, compress);
        }

        /// <summary>
        /// Collection results are wrapped the same way as node results, with null giving null.
        /// </summary>
        public Zendelor.AddIn.LibDGraph2.DNodeCollection GetChildrenOfType(String sType)
        {
            Zendelor.LibDGraph2.Interop.DNodeCollection returnValue = m_InternalCOMObject.GetChildrenOfType(sType);

            if (returnValue == null)
                return null;

            return new Zendelor.AddIn.LibDGraph2.DNodeCollection(returnValue);
        }

        public Zendelor.AddIn.LibDGraph2.DNode GetDescendant(String sNodePath)
        {
            Zendelor.LibDGraph2.Interop.DNode returnValue = m_InternalCOMObject.GetDescendant(sNodePath);

            if (returnValue == null)
                return null;

            return new Zendelor.AddIn.LibDGraph2.DNode(returnValue);
        }

        public Zendelor.AddIn.LibDGraph2.DNodeCollection GetDescendants(String sPath)
        {
            Zendelor.LibDGraph2.Interop.DNodeCollection returnValue = m_InternalCOMObject.GetDescendants(sPath);

            if (returnValue == null)
                return null;

            return new Zendelor.AddIn.LibDGraph2.DNodeCollection(returnValue);
        }

        public Boolean HasChildren()
        {
            return m_InternalCOMObject.HasChildren();
        }

        /// <summary>
        /// blobBuffer is passed by ref to the interop call, but only this method's copy of the
        /// reference is affected, so the caller's array variable never changes even if the interop
        /// side replaces the reference.
        /// </summary>
        public void LoadFromBinaryBuffer([In] [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)] Byte[] blobBuffer)
        {
            m_InternalCOMObject.LoadFromBinaryBuffer(ref blobBuffer);
        }

        public void LoadFromBinaryFile(String sBinaryFileName)
        {
            m_InternalCOMObject.LoadFromBinaryFile(sBinaryFileName);
        }

        /// <summary>
        /// Returns the interop EPersistFormat type itself, while SaveToBuffer and SaveToFile take
        /// the AddIn enum, so code moving values between the two relies on their members having
        /// matching numbers.
        /// </summary>
        public Zendelor.LibDGraph2.Interop.EPersistFormat LoadFromBuffer([In] [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)] Byte[] blobBuffer)
        {
            return m_InternalCOMObject.LoadFromBuffer(ref blobBuffer);
        }

        /// <summary>
        /// Forwards the file name and returns the interop EPersistFormat value unchanged.
        /// </summary>
        public Zendelor.LibDGraph2.Interop.EPersistFormat LoadFromFile(String sFileName)
        {
            return m_InternalCOMObject.LoadFromFile(sFileName);
        }

        public void LoadFromXMLFile(String sXmlFileName)
        {
            m_InternalCOMObject.LoadFromXMLFile(sXmlFileName);
        }

        public void LoadFromXMLBuffer([In] [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)] Byte[] blobBuffer)
        {
            m_InternalCOMObject.LoadFromXMLBuffer(ref blobBuffer);
        }

        public void LoadFromZippedBinaryBuffer([In] [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)] Byte[] blobBuffer)
        {
            m_InternalCOMObject.LoadFromZippedBinaryBuffer(ref blobBuffer);
        }

        /// <summary>
        /// Returns the interop string result as is; the archive name is forwarded without checks.
        /// </summary>
        public String LoadFromZippedBinaryFile(String sZipArchiveFileName)
        {

            return m_InternalCOMObject.LoadFromZippedBinaryFile(sZipArchiveFileName);
        }

        public void LoadFromZippedXMLBuffer([In] [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)] Byte[] blobBuffer)
        {
            m_InternalCOMObject.LoadFromZippedXMLBuffer(ref blobBuffer);
        }

        public String LoadFromZippedXMLFile(String sZipArchiveFileName)
        {

            return m_InternalCOMObject.LoadFromZippedXMLFile(sZipArchiveFileName);
        }

        /// <summary>
        /// The other graph is unwrapped through its internal field; passing null forwards null.
        /// </summary>
        public void MergeDescendants(Zendelor.AddIn.LibDGraph2.DGraph pGraph)
        {
            m_InternalCOMObject.MergeDescendants(pGraph == null ? null : pGraph.m_InternalCOMObject);
        }

        /// <summary>
        /// Returns nothing, unlike RemoveDescendants, which hands back the interop Int32 result.
        /// </summary>
        public void RemoveDescendant(String sPath)
        {
            m_InternalCOMObject.RemoveDescendant(sPath);
        }

        /// <summary>
        /// Returns the interop Int32 result unchanged; compress is false when omitted.
        /// </summary>
        public Int32 RemoveDescendants(String sPath, [Optional] Boolean compress)
        {

            return m_InternalCOMObject.RemoveDescendants(sPath, compress);
        }

        /// <summary>
        /// The interop call already yields Byte[], so no cast is needed here, unlike the array
        /// saves in FileFunctions.
        /// </summary>
        public Byte[] SaveToBinaryBuffer()
        {

            return m_InternalCOMObject.SaveToBinaryBuffer();
        }

        public void SaveToBinaryFile(String sBinaryFileName)
        {
            m_InternalCOMObject.SaveToBinaryFile(sBinaryFileName);
        }

        public Byte[] SaveToBuffer(Zendelor.AddIn.LibDGraph2.EPersistFormat TargetFormat)
        {
            // The enum cast converts by underlying number only: whatever value TargetFormat holds
            // is passed to the interop side as the same number, including one that names no member
            // of either enum.
            return m_InternalCOMObject.SaveToBuffer((Zendelor.LibDGraph2.Interop.EPersistFormat)TargetFormat);
        }

        public void SaveToFile(Zendelor.AddIn.LibDGraph2.EPersistFormat TargetFormat, String sFileName)
        {
            m_InternalCOMObject.SaveToFile((Zendelor.LibDGraph2.Interop.EPersistFormat)TargetFormat, sFileName);
        }

        public void SaveToXMLFile(String sXmlFileName)
        {
            m_InternalCOMObject.SaveToXMLFile(sXmlFileName);
        }

        public Byte[] SaveToXMLBuffer()
        {

            return m_InternalCOMObject.SaveToXMLBuffer();
        }

        public Byte[] SaveToZippedBinaryBuffer()
        {

            return m_InternalCOMObject.SaveToZippedBinaryBuffer();
        }

        /// <summary>
        /// Takes both the archive name and the name of the entry inside it; SaveToZippedXMLFile
        /// below has the same two-name shape.
        /// </summary>
        public void SaveToZippedBinaryFile(String sZipArchiveFileName, String sBinaryFileName)
        {
            m_InternalCOMObject.SaveToZippedBinaryFile(sZipArchiveFileName, sBinaryFileName);
        }

        public Byte[] SaveToZippedXMLBuffer()
        {

            return m_InternalCOMObject.SaveToZippedXMLBuffer();
        }

        public void SaveToZippedXMLFile(String sZipArchiveFileName, String sXmlFileName)
        {
            m_InternalCOMObject.SaveToZippedXMLFile(sZipArchiveFileName, sXmlFileName);
        }

        /// <summary>
        /// Both nodes are unwrapped, with null forwarded as null; pIndex is passed through with no
        /// range check in the wrapper.
        /// </summary>
        public void TransferNode(Zendelor.AddIn.LibDGraph2.DNode pMove, Zendelor.AddIn.LibDGraph2.DNode pFather, Int32 pIndex)
        {
            m_InternalCOMObject.TransferNode(pMove == null ? null : pMove.m_InternalCOMObject, pFather == null ? null : pFather.m_InternalCOMObject, pIndex);
        }

        /// <summary>
        /// Forwards the file name unchanged and returns nothing; any outcome is visible only
        /// through the interop graph's own state.
        /// </summary>
        public void LoadFromDumpedZippedBinaryBufferFile(String sDumpedZipFileName)
        {
            m_InternalCOMObject.LoadFromDumpedZippedBinaryBufferFile(sDumpedZipFileName);
        }

        public void LoadFromDumpedZippedXMLBufferFile(String sDumpedZipFileName)
        {
            m_InternalCOMObject.LoadFromDumpedZippedXMLBufferFile(sDumpedZipFileName);
        }
    }
}
