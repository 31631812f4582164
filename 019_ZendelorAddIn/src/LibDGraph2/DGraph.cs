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
        /// Every member casts this field to IDGraph before calling, whichever constructor set it.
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
            m_InternalCOMObject = value;
        }

        /// <summary>
        /// The native Children is read twice, and each access returns a new wrapper, or null when
        /// the native side gives null.
        /// </summary>
        public Zendelor.AddIn.LibDGraph2.DNodeCollection Children
        {
            get
            {
                if (((Zendelor.LibDGraph2.Interop.IDGraph)m_InternalCOMObject).Children == null)
                    return null;

                return new Zendelor.AddIn.LibDGraph2.DNodeCollection(((Zendelor.LibDGraph2.Interop.IDGraph)m_InternalCOMObject).Children);
            }
        }

        public String LastError
        {
            get
            {
                return ((Zendelor.LibDGraph2.Interop.IDGraph)m_InternalCOMObject).LastError;
            }
        }

        /// <summary>
        /// Same pattern as Children: null from the native side stays null, otherwise Root is
        /// wrapped anew on each read.
        /// </summary>
        public Zendelor.AddIn.LibDGraph2.DNode Root
        {
            get
            {
                if (((Zendelor.LibDGraph2.Interop.IDGraph)m_InternalCOMObject).Root == null)
                    return null;

                return new Zendelor.AddIn.LibDGraph2.DNode(((Zendelor.LibDGraph2.Interop.IDGraph)m_InternalCOMObject).Root);
            }
        }

        public Boolean SchemaNeeded
        {
            get
            {
                return ((Zendelor.LibDGraph2.Interop.IDGraph)m_InternalCOMObject).SchemaNeeded;
            }
            set
            {
                ((Zendelor.LibDGraph2.Interop.IDGraph)m_InternalCOMObject).SchemaNeeded = value;
            }
        }

        public String Type
        {
            get
            {
                return ((Zendelor.LibDGraph2.Interop.IDGraph)m_InternalCOMObject).Type;
            }
            set
            {
                ((Zendelor.LibDGraph2.Interop.IDGraph)m_InternalCOMObject).Type = value;
            }
        }

        public Boolean WriteFormattedXML
        {
            get
            {
                return ((Zendelor.LibDGraph2.Interop.IDGraph)m_InternalCOMObject).WriteFormattedXML;
            }
            set
            {
                ((Zendelor.LibDGraph2.Interop.IDGraph)m_InternalCOMObject).WriteFormattedXML = value;
            }
        }

        public Boolean WriteTypes
        {
            get
            {
                return ((Zendelor.LibDGraph2.Interop.IDGraph)m_InternalCOMObject).WriteTypes;
            }
            set
            {
                ((Zendelor.LibDGraph2.Interop.IDGraph)m_InternalCOMObject).WriteTypes = value;
            }
        }

        public String XmlSchema
        {
            get
            {
                return ((Zendelor.LibDGraph2.Interop.IDGraph)m_InternalCOMObject).XmlSchema;
            }
            set
            {
                ((Zendelor.LibDGraph2.Interop.IDGraph)m_InternalCOMObject).XmlSchema = value;
            }
        }

        public Boolean XMLHeaderUsage
        {
            get
            {
                return ((Zendelor.LibDGraph2.Interop.IDGraph)m_InternalCOMObject).XMLHeaderUsage;
            }
            set
            {
                ((Zendelor.LibDGraph2.Interop.IDGraph)m_InternalCOMObject).XMLHeaderUsage = value;
            }
        }

        public String DGraphVersion
        {
            get
            {
                return ((Zendelor.LibDGraph2.Interop.IDGraph)m_InternalCOMObject).DGraphVersion;
            }
        }

        public void SaveToDumpedZippedBinaryBufferFile(String sDumpedZipFileName)
        {
            ((Zendelor.LibDGraph2.Interop.IDGraph)m_InternalCOMObject).SaveToDumpedZippedBinaryBufferFile(sDumpedZipFileName);
        }

        public void SaveToDumpedZippedXMLBufferFile(String sDumpedZipFileName)
        {
            ((Zendelor.LibDGraph2.Interop.IDGraph)m_InternalCOMObject).SaveToDumpedZippedXMLBufferFile(sDumpedZipFileName);
        }

        public void Clear()
        {
            ((Zendelor.LibDGraph2.Interop.IDGraph)m_InternalCOMObject).Clear();
        }

        /// <summary>
        /// A null clone from the native side gives null; otherwise the result is a new, separate
        /// wrapper.
        /// </summary>
        public Zendelor.AddIn.LibDGraph2.DGraph CloneGraph()
        {
            Zendelor.LibDGraph2.Interop.DGraph returnValue = ((Zendelor.LibDGraph2.Interop.IDGraph)m_InternalCOMObject).CloneGraph();

            if (returnValue == null)
                return null;

            return new Zendelor.AddIn.LibDGraph2.DGraph(returnValue);
        }

        /// <summary>
        /// Null wrapper arguments are passed to the native call as null instead of throwing here;
        /// what null means is up to the native side.
        /// </summary>
        public void CopySubGraph(Zendelor.AddIn.LibDGraph2.DNode pCopy, Zendelor.AddIn.LibDGraph2.DNode pFather)
        {
            ((Zendelor.LibDGraph2.Interop.IDGraph)m_InternalCOMObject).CopySubGraph(pCopy == null ? null : pCopy.m_InternalCOMObject, pFather == null ? null : pFather.m_InternalCOMObject);
        }

        /// <summary>
        /// realloc_existing defaults to false when left out; a null native result gives null.
        /// </summary>
        public Zendelor.AddIn.LibDGraph2.DNode CreateChild(String sType, [Optional] Boolean realloc_existing)
        {
            Zendelor.LibDGraph2.Interop.DNode returnValue = ((Zendelor.LibDGraph2.Interop.IDGraph)m_InternalCOMObject).CreateChild(sType, realloc_existing);

            if (returnValue == null)
                return null;

            return new Zendelor.AddIn.LibDGraph2.DNode(returnValue);
        }

        public Zendelor.AddIn.LibDGraph2.DNode CreateDescendant(String sPath)
        {
            Zendelor.LibDGraph2.Interop.DNode returnValue = ((Zendelor.LibDGraph2.Interop.IDGraph)m_InternalCOMObject).CreateDescendant(sPath);

            if (returnValue == null)
                return null;

            return new Zendelor.AddIn.LibDGraph2.DNode(returnValue);
        }

        /// <summary>
        /// A null collection is passed on as null; compress defaults to false.
        /// </summary>
        public void DeleteGroupOfNodes(Zendelor.AddIn.LibDGraph2.DNodeCollection pNodeColl, [Optional] Boolean compress)
        {
            ((Zendelor.LibDGraph2.Interop.IDGraph)m_InternalCOMObject).DeleteGroupOfNodes(pNodeColl == null ? null : pNodeColl.m_InternalCOMObject, compress);
        }

        public Zendelor.AddIn.LibDGraph2.DNodeCollection GetChildrenOfType(String sType)
        {
            Zendelor.LibDGraph2.Interop.DNodeCollection returnValue = ((Zendelor.LibDGraph2.Interop.IDGraph)m_InternalCOMObject).GetChildrenOfType(sType);

            if (returnValue == null)
                return null;

            return new Zendelor.AddIn.LibDGraph2.DNodeCollection(returnValue);
        }

        public Zendelor.AddIn.LibDGraph2.DNode GetDescendant(String sNodePath)
        {
            Zendelor.LibDGraph2.Interop.DNode returnValue = ((Zendelor.LibDGraph2.Interop.IDGraph)m_InternalCOMObject).GetDescendant(sNodePath);

            if (returnValue == null)
                return null;

            return new Zendelor.AddIn.LibDGraph2.DNode(returnValue);
        }

        public Zendelor.AddIn.LibDGraph2.DNodeCollection GetDescendants(String sPath)
        {
            Zendelor.LibDGraph2.Interop.DNodeCollection returnValue = ((Zendelor.LibDGraph2.Interop.IDGraph)m_InternalCOMObject).GetDescendants(sPath);

            if (returnValue == null)
                return null;

            return new Zendelor.AddIn.LibDGraph2.DNodeCollection(returnValue);
        }

        public Boolean HasChildren()
        {
            return ((Zendelor.LibDGraph2.Interop.IDGraph)m_InternalCOMObject).HasChildren();
        }

        /// <summary>
        /// The array goes to the native call by ref; the MarshalAs attribute on a parameter of this
        /// managed method does not change how it is passed on.
        /// </summary>
        public void LoadFromBinaryBuffer([In] [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)] Byte[] blobBuffer)
        {
            ((Zendelor.LibDGraph2.Interop.IDGraph)m_InternalCOMObject).LoadFromBinaryBuffer(ref blobBuffer);
        }

        public void LoadFromBinaryFile(String sBinaryFileName)
        {
            ((Zendelor.LibDGraph2.Interop.IDGraph)m_InternalCOMObject).LoadFromBinaryFile(sBinaryFileName);
        }

        /// <summary>
        /// Returns the native persist format of the loaded buffer, using the interop enum type
        /// directly instead of the AddIn EPersistFormat.
        /// </summary>
        public Zendelor.LibDGraph2.Interop.EPersistFormat LoadFromBuffer([In] [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)] Byte[] blobBuffer)
        {
            return ((Zendelor.LibDGraph2.Interop.IDGraph)m_InternalCOMObject).LoadFromBuffer(ref blobBuffer);
        }

        /// <summary>
        /// Returns the native persist format, as the interop enum, like LoadFromBuffer.
        /// </summary>
        public Zendelor.LibDGraph2.Interop.EPersistFormat LoadFromFile(String sFileName)
        {
            return ((Zendelor.LibDGraph2.Interop.IDGraph)m_InternalCOMObject).LoadFromFile(sFileName);
        }

        public void LoadFromXMLFile(String sXmlFileName)
        {
            ((Zendelor.LibDGraph2.Interop.IDGraph)m_InternalCOMObject).LoadFromXMLFile(sXmlFileName);
        }

        public void LoadFromXMLBuffer([In] [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)] Byte[] blobBuffer)
        {
            ((Zendelor.LibDGraph2.Interop.IDGraph)m_InternalCOMObject).LoadFromXMLBuffer(ref blobBuffer);
        }

        public void LoadFromZippedBinaryBuffer([In] [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)] Byte[] blobBuffer)
        {
            ((Zendelor.LibDGraph2.Interop.IDGraph)m_InternalCOMObject).LoadFromZippedBinaryBuffer(ref blobBuffer);
        }

        public String LoadFromZippedBinaryFile(String sZipArchiveFileName)
        {

            return ((Zendelor.LibDGraph2.Interop.IDGraph)m_InternalCOMObject).LoadFromZippedBinaryFile(sZipArchiveFileName);
        }

        public void LoadFromZippedXMLBuffer([In] [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)] Byte[] blobBuffer)
        {
            ((Zendelor.LibDGraph2.Interop.IDGraph)m_InternalCOMObject).LoadFromZippedXMLBuffer(ref blobBuffer);
        }

        public String LoadFromZippedXMLFile(String sZipArchiveFileName)
        {

            return ((Zendelor.LibDGraph2.Interop.IDGraph)m_InternalCOMObject).LoadFromZippedXMLFile(sZipArchiveFileName);
        }

        /// <summary>
        /// A null graph is passed on as null.
        /// </summary>
        public void MergeDescendants(Zendelor.AddIn.LibDGraph2.DGraph pGraph)
        {
            ((Zendelor.LibDGraph2.Interop.IDGraph)m_InternalCOMObject).MergeDescendants(pGraph == null ? null : pGraph.m_InternalCOMObject);
        }

        public void RemoveDescendant(String sPath)
        {
            ((Zendelor.LibDGraph2.Interop.IDGraph)m_InternalCOMObject).RemoveDescendant(sPath);
        }

        /// <summary>
        /// compress defaults to false; the count comes back from the native side unchanged.
        /// </summary>
        public Int32 RemoveDescendants(String sPath, [Optional] Boolean compress)
        {

            return ((Zendelor.LibDGraph2.Interop.IDGraph)m_InternalCOMObject).RemoveDescendants(sPath, compress);
        }

        public Byte[] SaveToBinaryBuffer()
        {

            return ((Zendelor.LibDGraph2.Interop.IDGraph)m_InternalCOMObject).SaveToBinaryBuffer();
        }

        public void SaveToBinaryFile(String sBinaryFileName)
        {
            ((Zendelor.LibDGraph2.Interop.IDGraph)m_InternalCOMObject).SaveToBinaryFile(sBinaryFileName);
        }

        /// <summary>
        /// The AddIn enum is cast to the interop enum by its numeric value, so both enums must keep
        /// the same member values.
        /// </summary>
        public Byte[] SaveToBuffer(Zendelor.AddIn.LibDGraph2.EPersistFormat TargetFormat)
        {
            return ((Zendelor.LibDGraph2.Interop.IDGraph)m_InternalCOMObject).SaveToBuffer((Zendelor.LibDGraph2.Interop.EPersistFormat)TargetFormat);
        }

        /// <summary>
        /// The format is converted by numeric cast, as in SaveToBuffer.
        /// </summary>
        public void SaveToFile(Zendelor.AddIn.LibDGraph2.EPersistFormat TargetFormat, String sFileName)
        {
            ((Zendelor.LibDGraph2.Interop.IDGraph)m_InternalCOMObject).SaveToFile((Zendelor.LibDGraph2.Interop.EPersistFormat)TargetFormat, sFileName);
        }

        public void SaveToXMLFile(String sXmlFileName)
        {
            ((Zendelor.LibDGraph2.Interop.IDGraph)m_InternalCOMObject).SaveToXMLFile(sXmlFileName);
        }

        public Byte[] SaveToXMLBuffer()
        {

            return ((Zendelor.LibDGraph2.Interop.IDGraph)m_InternalCOMObject).SaveToXMLBuffer();
        }

        public Byte[] SaveToZippedBinaryBuffer()
        {

            return ((Zendelor.LibDGraph2.Interop.IDGraph)m_InternalCOMObject).SaveToZippedBinaryBuffer();
        }

        public void SaveToZippedBinaryFile(String sZipArchiveFileName, String sBinaryFileName)
        {
            ((Zendelor.LibDGraph2.Interop.IDGraph)m_InternalCOMObject).SaveToZippedBinaryFile(sZipArchiveFileName, sBinaryFileName);
        }

        public Byte[] SaveToZippedXMLBuffer()
        {

            return ((Zendelor.LibDGraph2.Interop.IDGraph)m_InternalCOMObject).SaveToZippedXMLBuffer();
        }

        public void SaveToZippedXMLFile(String sZipArchiveFileName, String sXmlFileName)
        {
            ((Zendelor.LibDGraph2.Interop.IDGraph)m_InternalCOMObject).SaveToZippedXMLFile(sZipArchiveFileName, sXmlFileName);
        }

        /// <summary>
        /// Null node arguments are passed on as null; pIndex goes to the native side unchecked.
        /// </summary>
        public void TransferNode(Zendelor.AddIn.LibDGraph2.DNode pMove, Zendelor.AddIn.LibDGraph2.DNode pFather, Int32 pIndex)
        {
            ((Zendelor.LibDGraph2.Interop.IDGraph)m_InternalCOMObject).TransferNode(pMove == null ? null : pMove.m_InternalCOMObject, pFather == null ? null : pFather.m_InternalCOMObject, pIndex);
        }

        public void LoadFromDumpedZippedBinaryBufferFile(String sDumpedZipFileName)
        {
            ((Zendelor.LibDGraph2.Interop.IDGraph)m_InternalCOMObject).LoadFromDumpedZippedBinaryBufferFile(sDumpedZipFileName);
        }

        public void LoadFromDumpedZippedXMLBufferFile(String sDumpedZipFileName)
        {
            ((Zendelor.LibDGraph2.Interop.IDGraph)m_InternalCOMObject).LoadFromDumpedZippedXMLBufferFile(sDumpedZipFileName);
        }
    }
}
