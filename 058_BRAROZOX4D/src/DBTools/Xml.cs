/*
 * Thin wrapper over System.Xml. Document is an XmlDocument that starts with an XML declaration and
 * an empty Root element, loads from bytes or strings, and saves as UTF-8 without a byte order
 * mark. Node pairs one XmlNode with its owning Document, which it needs to create elements and
 * attributes. Document.Root hands out the first Node, and lookup or create calls return new
 * wrappers over the same tree, so edits through any wrapper show in the document.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using System.Xml;

namespace BRAROZO.X4D.DBTools
{
    public class Xml
    {
        #region Document

        public class Document : XmlDocument
        {
            public Document()
            {
                // A null resolver stops Load from fetching external resources such as DTDs.
                XmlResolver = null;
                // A fresh Document already has a Root element, so Root and CreateChild work
                // without loading anything.
                Init();
            }

            /// <summary>
            /// Load replaces any existing content, including the default Root from the constructor.
            /// </summary>
            public void LoadFromBuffer(byte[] oBuf)
            {
                Load(new MemoryStream(oBuf));
                if(!HasChildNodes)
                    Init();         // need init to get things going properly
            }
            public void LoadFromString(string sXml)
            {
                LoadXml(sXml);
                if(!HasChildNodes)
                    Init();         // need init to get things going properly
            }

            public byte[] SaveToBuffer()
            {
                MemoryStream oMem = new MemoryStream();
                Save(oMem);

                // The first three bytes are dropped only when Save wrote a UTF-8 byte order mark.
                // The Seek has no effect on ToArray.
                oMem.Seek(3, SeekOrigin.Begin); // skip UTF-8 sig.
                byte[] oAll = oMem.ToArray();
                // E.g. output starting EF BB BF '<' loses its first three bytes; output without
                // that mark is copied whole.
                int iSkip = (oAll.Length >= 3 && oAll[0] == 0xEF && oAll[1] == 0xBB && oAll[2] == 0xBF) ? 3 : 0;
                byte[] oTrim = new byte[oAll.Length - iSkip];
                Array.Copy(oAll, iSkip, oTrim, 0, oTrim.Length);

                return oTrim;
            }

            public string SaveToString()
            {
                // Decodes as UTF-8, matching the encoding in the declaration Init writes.
                return Encoding.UTF8.GetString(SaveToBuffer());
            }

            public void Print()
            {
                Console.WriteLine(SaveToString());
            }

            /// <summary>
            /// Each call makes a new wrapper over the document's last top-level node. That is the
            /// root element unless a comment or processing instruction follows it.
            /// </summary>
            public Node Root
            {
                get { return new Node(this); }
            }

            void Init()     // need init to get things going properly
            {
                // Version 1.0, encoding UTF-8, and an empty standalone value, so no standalone
                // attribute is written.
                XmlDeclaration oXmlDecl = CreateXmlDeclaration("1.0", "UTF-8", "");
                AppendChild(oXmlDecl);

                XmlElement oRoot = CreateElement("Root");
                AppendChild(oRoot);
            }
        }
        #endregion

        #region Node

        /// <summary>
        /// A Node holds references only; several Nodes may wrap the same XmlNode, and nothing is
        /// copied.
        /// </summary>
        public class Node
        {
            Document _oDoc;
            XmlNode _oNode;

            public Node(Document oDoc)
            {
                _oDoc = oDoc;
                // Same starting point as Document.Root.
                _oNode = oDoc.LastChild;
            }

            /// <summary>
            /// Get-or-create: returns the first existing child with that name, so repeated calls
            /// never add duplicates. CreateNewChild always appends.
            /// </summary>
            public Node CreateChild(string sName)
            {
                Node oChild = GetChild(sName);
                if (oChild != null)
                    return oChild;

                return CreateNewChild(sName);
            }

            public Node CreateNewChild(string sName)
            {
                XmlElement oElem = _oDoc.CreateElement(sName);
                // AppendChild returns the node it added, which the new wrapper then holds.
                return new Node(_oDoc, _oNode.AppendChild(oElem));
            }

            public Node CreateNewStringChild(string sName, string sVal)
            {
                Node oChild = CreateNewChild(sName);

                // Null becomes empty text, so the element is still created with no content.
                if (sVal == null)
                    sVal = "";

                // Setting InnerText replaces any children with a single text node and escapes
                // markup characters.
                oChild._oNode.InnerText = sVal;
                return oChild;
            }

            public Node[] GetChildren(string sName)
            {
                List<Node> oAll = new List<Node>();

                foreach (XmlNode oNode in _oNode.ChildNodes)
                {
                    // Exact, case-sensitive match on the qualified name including any prefix; text
                    // and comment nodes have names like "#text" and so never match element names.
                    if (oNode.Name == sName)
                        oAll.Add(new Node(_oDoc, oNode));
                }

                return oAll.ToArray();
            }

            /// <summary>
            /// Only the first match is returned; no match gives null, whereas GetChildren gives an
            /// empty array.
            /// </summary>
            public Node GetChild(string sName)
            {
                foreach (XmlNode oNode in _oNode.ChildNodes)
                {
                    if (oNode.Name == sName)
                        return new Node(_oDoc, oNode);
                }

                return null;
            }

            public Node[] SelectNodes(string sXPath)
            {
                List<Node> oAll = new List<Node>();

                // The XPath is evaluated relative to this node.
                foreach (XmlNode oNode in _oNode.SelectNodes(sXPath))
                {
                    oAll.Add(new Node(_oDoc, oNode));
                }

                return oAll.ToArray();
            }

            public string GetAttribute(string sName)
            {
                foreach (XmlAttribute oAttr in _oNode.Attributes)
                {
                    if (oAttr.Name == sName)
                        return oAttr.Value;
                }

                // Null means the attribute is absent, distinct from an empty value.
                return null;
            }

            /// <summary>
            /// An existing attribute is changed in place; otherwise a new one is appended after the
            /// others.
            /// </summary>
            public void SetAttribute(string sName, string sVal)
            {
                foreach (XmlAttribute oAttr in _oNode.Attributes)
                {
                    if (oAttr.Name == sName)
                    {
                        oAttr.Value = sVal;
                        return;
                    }
                }

                XmlAttribute oNew = _oDoc.CreateAttribute(sName);
                oNew.Value = sVal;
                _oNode.Attributes.Append(oNew);
            }

            /// <summary>
            /// oChild must be a direct child of this node, or XmlNode.RemoveChild throws.
            /// </summary>
            public void RemoveChild(Node oChild)
            {
                _oNode.RemoveChild(oChild._oNode);
            }

            public void RemoveChild(string sName)
            {
                foreach (XmlNode oChild in _oNode.ChildNodes)
                {
                    if (oChild.Name == sName)
                    {
                        _oNode.RemoveChild(oChild);
                        // Returning right after the removal stops the foreach from continuing over
                        // a collection that has just changed.
                        return;
                    }
                }
            }

            public void RemoveChildren(string sName)
            {
                // Walks backwards so removing a child does not shift the children still to be
                // visited; with three children it checks indexes 2, 1, 0.
                for (int i = _oNode.ChildNodes.Count; i-- > 0; )
                {
                    XmlNode oChild = _oNode.ChildNodes[i];
                    if (oChild.Name == sName)
                        _oNode.RemoveChild(oChild);
                }
            }

            public void RemoveAllChildren()
            {
                for (int i = _oNode.ChildNodes.Count; i-- > 0; )
                {
                    _oNode.RemoveChild(_oNode.ChildNodes[i]);
                }
            }

            /// <summary>
            /// Reading joins the text of all descendants; writing replaces every child with one
            /// text node.
            /// </summary>
            public string Value
            {
                get { return _oNode.InnerText; }
                set { _oNode.InnerText = value; }
            }

            public  Document Document
            {
                get { return _oDoc; }
            }

            //  private
            Node(Document oDoc, XmlNode oNode)
            {
                _oDoc = oDoc;
                _oNode = oNode;
            }
        }
        #endregion
    }
}
