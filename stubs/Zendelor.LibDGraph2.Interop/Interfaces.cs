// Stand-in for the interfaces and coclass interfaces of the capture engine's LibDGraph2 COM interop assembly.
using System;
using System.Collections;
using System.Runtime.InteropServices;

namespace Zendelor.LibDGraph2.Interop
{
    /// <summary>A node of a graph: type name, attributes, one typed value and ordered children.</summary>
    [ComImport, Guid("5B0C1D52-7D0E-4E8B-9C61-0F3A2B1D4E11")]
    public interface IDNode : IEnumerable
    {
        string Type { get; set; }
        string Name { get; set; }
        int Index { get; }
        DNode Parent { get; }
        DGraph Graph { get; }
        DNodeCollection Children { get; }
        int AttributeCount { get; }
        AttributeIndexer Attribute { get; }
        string DataType { get; }
        EDatatypes DataTypeEnum { get; }
        object Value { get; set; }

        string get_Attribute(string sAttributeName);
        void set_Attribute(string sAttributeName, string value);
        /// <summary>The default member: node["name"] is the attribute.</summary>
        string this[string sAttributeName] { get; set; }
        void GetAttributeByIndex(int Index, ref object vAttributeName, ref object vAttributeValue);
        void RemoveAttribute(string sName);
        void RemoveAllAttributes();

        DNode CreateChild(string sType, bool realloc_existing = false);
        DNode CreateChild(string sType, object realloc_existing);
        DNode CreateDescendant(string sPath);
        void CreateReference(string sType, DNode pNode);
        DNode GetDescendant(string sNodePath);
        DNodeCollection GetDescendants(string sPath);
        DNodeCollection GetChildrenOfType(string sType);
        bool HasChildren();
        string GetAbsolutePath();
        DGraph CloneSubGraph();
        void MergeDescendants(DGraph pGraph);
        void RemoveAllChildren();
        void RemoveDescendant(string sPath);
        int RemoveDescendants(string sPath, bool compress = false);
        void RemoveFromGraph(bool compress = false);

        void ClearValue();
        string GetValueString();
        int GetValueInt();
        double GetValueDouble();
        float GetValueFloat();
        bool GetValueBool();
        sbyte GetValueChar();
        byte[] GetValueBlob();
        double GetValueDateTime();
        DNode GetValueReference();
        void SetValueString(string Value);
        void SetValueInt(int Value);
        void SetValueDouble(double Value);
        void SetValueFloat(float Value);
        void SetValueBool(bool Value);
        void SetValueChar(sbyte Value);
        void SetValueBlob(ref byte[] blobBuffer);
        void SetValueDateTime(double Value);
        void SetValueReference(DNode pNode);
    }

    [ComImport, Guid("5B0C1D52-7D0E-4E8B-9C61-0F3A2B1D4E01"), CoClass(typeof(DNodeClass))]
    public interface DNode : IDNode { }

    /// <summary>An ordered list of nodes.</summary>
    [ComImport, Guid("5B0C1D52-7D0E-4E8B-9C61-0F3A2B1D4E12")]
    public interface IDNodeCollection : IEnumerable
    {
        int Count { get; }
        DNode this[int Index] { get; }
        DIterator Iterator { get; }
    }

    /// <summary>Walks a node list.</summary>
    [ComImport, Guid("5B0C1D52-7D0E-4E8B-9C61-0F3A2B1D4E14")]
    public interface IDIterator
    {
        DNode CurrentNode { get; }
        void Next();
        void Reset();
    }

    [ComImport, Guid("5B0C1D52-7D0E-4E8B-9C61-0F3A2B1D4E04"), CoClass(typeof(DIteratorClass))]
    public interface DIterator : IDIterator { }

    [ComImport, Guid("5B0C1D52-7D0E-4E8B-9C61-0F3A2B1D4E02"), CoClass(typeof(DNodeCollectionClass))]
    public interface DNodeCollection : IDNodeCollection { }

    /// <summary>A graph: a root node and its descendants, persisted as XML or binary, plain or zipped.</summary>
    [ComImport, Guid("5B0C1D52-7D0E-4E8B-9C61-0F3A2B1D4E13")]
    public interface IDGraph
    {
        DNode Root { get; }
        DNodeCollection Children { get; }
        string Type { get; set; }
        string LastError { get; }
        bool SchemaNeeded { get; set; }
        string XmlSchema { get; set; }
        bool WriteFormattedXML { get; set; }
        bool WriteTypes { get; set; }
        bool XMLHeaderUsage { get; set; }
        string DGraphVersion { get; }

        void Clear();
        DGraph CloneGraph();
        void CopySubGraph(DNode pCopy, DNode pFather);
        DNode CreateChild(string sType, bool realloc_existing = false);
        DNode CreateChild(string sType, object realloc_existing);
        DNode CreateDescendant(string sPath);
        void DeleteGroupOfNodes(DNodeCollection pNodeColl, bool compress = false);
        DNodeCollection GetChildrenOfType(string sType);
        DNode GetDescendant(string sNodePath);
        DNodeCollection GetDescendants(string sPath);
        bool HasChildren();
        void MergeDescendants(DGraph pGraph);
        void RemoveDescendant(string sPath);
        int RemoveDescendants(string sPath, bool compress = false);
        void TransferNode(DNode pMove, DNode pFather, int pIndex);

        EPersistFormat LoadFromBuffer(ref byte[] blobBuffer);
        EPersistFormat LoadFromFile(string sFileName);
        void LoadFromXMLBuffer(ref byte[] blobBuffer);
        void LoadFromXMLFile(string sXmlFileName);
        void LoadFromBinaryBuffer(ref byte[] blobBuffer);
        void LoadFromBinaryFile(string sBinaryFileName);
        void LoadFromZippedXMLBuffer(ref byte[] blobBuffer);
        string LoadFromZippedXMLFile(string sZipArchiveFileName);
        void LoadFromZippedBinaryBuffer(ref byte[] blobBuffer);
        string LoadFromZippedBinaryFile(string sZipArchiveFileName);
        void LoadFromDumpedZippedBinaryBufferFile(string sDumpedZipFileName);
        void LoadFromDumpedZippedXMLBufferFile(string sDumpedZipFileName);

        byte[] SaveToBuffer(EPersistFormat TargetFormat);
        void SaveToFile(EPersistFormat TargetFormat, string sFileName);
        byte[] SaveToXMLBuffer();
        void SaveToXMLFile(string sXmlFileName);
        byte[] SaveToBinaryBuffer();
        void SaveToBinaryFile(string sBinaryFileName);
        byte[] SaveToZippedXMLBuffer();
        void SaveToZippedXMLFile(string sZipArchiveFileName, string sXmlFileName);
        byte[] SaveToZippedBinaryBuffer();
        void SaveToZippedBinaryFile(string sZipArchiveFileName, string sBinaryFileName);
        void SaveToDumpedZippedBinaryBufferFile(string sDumpedZipFileName);
        void SaveToDumpedZippedXMLBufferFile(string sDumpedZipFileName);
    }

    [ComImport, Guid("5B0C1D52-7D0E-4E8B-9C61-0F3A2B1D4E03"), CoClass(typeof(DGraphClass))]
    public interface DGraph : IDGraph { }

    /// <summary>Gives node.Attribute["name"] (C#) and node.Attribute("name") (VB).</summary>
    public sealed class AttributeIndexer
    {
        private readonly IDNode m_Node;
        internal AttributeIndexer(IDNode node) { m_Node = node; }
        public string this[string sAttributeName]
        {
            get { return m_Node.get_Attribute(sAttributeName); }
            set { m_Node.set_Attribute(sAttributeName, value); }
        }
    }
}
