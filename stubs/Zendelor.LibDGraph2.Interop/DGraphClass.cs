// Stand-in for the graph class of the capture engine's LibDGraph2 COM interop assembly: holds its data in memory, persists it as XML or binary, plain or zipped.
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace Zendelor.LibDGraph2.Interop
{
    [ProgId("LibDGraph2.DGraph"), ClassInterface(ClassInterfaceType.None), System.ComponentModel.TypeDescriptionProvider(typeof(GraphClassNames))]
    public class DGraphClass : DGraph, IDGraph
    {
        private DNodeClass m_Root;

        public DGraphClass()
        {
            m_Root = new DNodeClass(this, "ROOT");
            WriteFormattedXML = true;
            XMLHeaderUsage = true;
        }

        internal void SetRoot(DNodeClass root)
        {
            root.m_Parent = null;
            root.SetGraph(this);
            m_Root = root;
        }

        internal DNodeClass RootNode { get { return m_Root; } }

        public DNode Root { get { return m_Root; } }
        public DNodeCollection Children { get { return m_Root.Children; } }
        public string Type { get { return m_Root.m_Type; } set { m_Root.m_Type = value ?? ""; } }
        public string LastError { get; internal set; } = "";
        public bool SchemaNeeded { get; set; }
        public string XmlSchema { get; set; } = "";
        public bool WriteFormattedXML { get; set; }
        public bool WriteTypes { get; set; }
        public bool XMLHeaderUsage { get; set; }
        public string DGraphVersion { get { return typeof(DGraphClass).Assembly.GetName().Version.ToString(); } }

        public void Clear()
        {
            m_Root.RemoveAllChildren();
            m_Root.RemoveAllAttributes();
            m_Root.ClearValue();
        }

        public DGraph CloneGraph() { return m_Root.CloneSubGraph(); }

        public void CopySubGraph(DNode pCopy, DNode pFather)
        {
            var father = (DNodeClass)(pFather ?? m_Root);
            father.m_Children.Add(((DNodeClass)pCopy).DeepCopy(father.m_Graph, father, new Dictionary<DNodeClass, DNodeClass>()));
        }

        public DNode CreateChild(string sType, bool realloc_existing = false) { return m_Root.CreateChild(sType, realloc_existing); }
        public DNode CreateChild(string sType, object realloc_existing) { return m_Root.CreateChild(sType, realloc_existing); }
        public DNode CreateDescendant(string sPath) { return m_Root.CreateDescendant(NodePath.Absolute(sPath)); }

        public void DeleteGroupOfNodes(DNodeCollection pNodeColl, bool compress = false)
        {
            if (pNodeColl == null) return;
            foreach (DNode n in pNodeColl) n.RemoveFromGraph(compress);
        }

        public DNodeCollection GetChildrenOfType(string sType) { return m_Root.GetChildrenOfType(sType); }
        public DNode GetDescendant(string sNodePath) { return m_Root.GetDescendant(NodePath.Absolute(sNodePath)); }
        public DNodeCollection GetDescendants(string sPath) { return m_Root.GetDescendants(NodePath.Absolute(sPath)); }
        public bool HasChildren() { return m_Root.HasChildren(); }
        public void MergeDescendants(DGraph pGraph) { m_Root.MergeDescendants(pGraph); }
        public void RemoveDescendant(string sPath) { m_Root.RemoveDescendant(NodePath.Absolute(sPath)); }
        public int RemoveDescendants(string sPath, bool compress = false) { return m_Root.RemoveDescendants(NodePath.Absolute(sPath), compress); }

        public void TransferNode(DNode pMove, DNode pFather, int pIndex)
        {
            var move = (DNodeClass)pMove;
            var father = (DNodeClass)(pFather ?? m_Root);
            for (var a = father; a != null; a = a.m_Parent)
                if (a == move) throw new ArgumentException("A node cannot be moved below itself.");
            move.RemoveFromGraph();
            move.m_Parent = father;
            move.SetGraph(father.m_Graph);
            if (pIndex < 0 || pIndex > father.m_Children.Count) father.m_Children.Add(move); else father.m_Children.Insert(pIndex, move);
        }

        // ---- persistence ----
        private void Load(byte[] buffer, EPersistFormat expected)
        {
            try
            {
                SetRoot(GraphPersist.Read(buffer, expected, this));
                LastError = "";
            }
            catch (Exception ex)
            {
                LastError = ex.Message;
                throw;
            }
        }

        public EPersistFormat LoadFromBuffer(byte[] blobBuffer)
        {
            var format = GraphPersist.Detect(blobBuffer);
            Load(blobBuffer, EPersistFormat.pfUnknown);
            return format;
        }

        public EPersistFormat LoadFromFile(string sFileName)
        {
            var format = LoadFromBuffer(System.IO.File.ReadAllBytes(sFileName));
            return (format & EPersistFormat.pfZippedBuffer) != 0 ? (format & ~EPersistFormat.pfZippedBuffer) | EPersistFormat.pfZipped : format;
        }

        public void LoadFromXMLBuffer(byte[] blobBuffer) { Load(blobBuffer, EPersistFormat.pfXML); }
        public void LoadFromXMLFile(string sXmlFileName) { LoadFromXMLBuffer(System.IO.File.ReadAllBytes(sXmlFileName)); }
        public void LoadFromBinaryBuffer(byte[] blobBuffer) { Load(blobBuffer, EPersistFormat.pfBinary); }
        public void LoadFromBinaryFile(string sBinaryFileName) { LoadFromBinaryBuffer(System.IO.File.ReadAllBytes(sBinaryFileName)); }
        public void LoadFromZippedXMLBuffer(byte[] blobBuffer) { Load(GraphPersist.Unzip(blobBuffer, out _), EPersistFormat.pfXML); }
        public void LoadFromZippedBinaryBuffer(byte[] blobBuffer) { Load(GraphPersist.Unzip(blobBuffer, out _), EPersistFormat.pfBinary); }

        // The interop passes buffers by reference; the callers use both forms.
        public EPersistFormat LoadFromBuffer(ref byte[] blobBuffer) { return LoadFromBuffer(blobBuffer); }
        public void LoadFromXMLBuffer(ref byte[] blobBuffer) { LoadFromXMLBuffer(blobBuffer); }
        public void LoadFromBinaryBuffer(ref byte[] blobBuffer) { LoadFromBinaryBuffer(blobBuffer); }
        public void LoadFromZippedXMLBuffer(ref byte[] blobBuffer) { LoadFromZippedXMLBuffer(blobBuffer); }
        public void LoadFromZippedBinaryBuffer(ref byte[] blobBuffer) { LoadFromZippedBinaryBuffer(blobBuffer); }

        public string LoadFromZippedXMLFile(string sZipArchiveFileName)
        {
            string name;
            Load(GraphPersist.Unzip(System.IO.File.ReadAllBytes(sZipArchiveFileName), out name), EPersistFormat.pfXML);
            return name;
        }

        public string LoadFromZippedBinaryFile(string sZipArchiveFileName)
        {
            string name;
            Load(GraphPersist.Unzip(System.IO.File.ReadAllBytes(sZipArchiveFileName), out name), EPersistFormat.pfBinary);
            return name;
        }

        public void LoadFromDumpedZippedBinaryBufferFile(string sDumpedZipFileName) { LoadFromZippedBinaryBuffer(System.IO.File.ReadAllBytes(sDumpedZipFileName)); }
        public void LoadFromDumpedZippedXMLBufferFile(string sDumpedZipFileName) { LoadFromZippedXMLBuffer(System.IO.File.ReadAllBytes(sDumpedZipFileName)); }

        public byte[] SaveToBuffer(EPersistFormat TargetFormat)
        {
            bool binary = (TargetFormat & EPersistFormat.pfBinary) != 0 && (TargetFormat & EPersistFormat.pfXML) == 0;
            var plain = binary ? SaveToBinaryBuffer() : SaveToXMLBuffer();
            if ((TargetFormat & (EPersistFormat.pfZipped | EPersistFormat.pfZippedBuffer)) == 0) return plain;
            return GraphPersist.Zip(plain, binary ? "DGraph.bin" : "DGraph.xml");
        }

        public void SaveToFile(EPersistFormat TargetFormat, string sFileName)
        {
            bool binary = (TargetFormat & EPersistFormat.pfBinary) != 0 && (TargetFormat & EPersistFormat.pfXML) == 0;
            if ((TargetFormat & EPersistFormat.pfZipped) != 0)
            {
                var entry = System.IO.Path.GetFileNameWithoutExtension(sFileName) + (binary ? ".bin" : ".xml");
                System.IO.File.WriteAllBytes(sFileName, GraphPersist.Zip(binary ? SaveToBinaryBuffer() : SaveToXMLBuffer(), entry));
            }
            else System.IO.File.WriteAllBytes(sFileName, SaveToBuffer(TargetFormat));
        }

        public byte[] SaveToXMLBuffer() { return GraphPersist.WriteXml(m_Root, WriteFormattedXML, XMLHeaderUsage, WriteTypes); }
        public void SaveToXMLFile(string sXmlFileName) { System.IO.File.WriteAllBytes(sXmlFileName, SaveToXMLBuffer()); }
        public byte[] SaveToBinaryBuffer() { return GraphPersist.WriteBinary(m_Root); }
        public void SaveToBinaryFile(string sBinaryFileName) { System.IO.File.WriteAllBytes(sBinaryFileName, SaveToBinaryBuffer()); }
        public byte[] SaveToZippedXMLBuffer() { return GraphPersist.Zip(SaveToXMLBuffer(), "DGraph.xml"); }
        public void SaveToZippedXMLFile(string sZipArchiveFileName, string sXmlFileName) { System.IO.File.WriteAllBytes(sZipArchiveFileName, GraphPersist.Zip(SaveToXMLBuffer(), sXmlFileName)); }
        public byte[] SaveToZippedBinaryBuffer() { return GraphPersist.Zip(SaveToBinaryBuffer(), "DGraph.bin"); }
        public void SaveToZippedBinaryFile(string sZipArchiveFileName, string sBinaryFileName) { System.IO.File.WriteAllBytes(sZipArchiveFileName, GraphPersist.Zip(SaveToBinaryBuffer(), sBinaryFileName)); }
        public void SaveToDumpedZippedBinaryBufferFile(string sDumpedZipFileName) { System.IO.File.WriteAllBytes(sDumpedZipFileName, SaveToZippedBinaryBuffer()); }
        public void SaveToDumpedZippedXMLBufferFile(string sDumpedZipFileName) { System.IO.File.WriteAllBytes(sDumpedZipFileName, SaveToZippedXMLBuffer()); }
    }
}
