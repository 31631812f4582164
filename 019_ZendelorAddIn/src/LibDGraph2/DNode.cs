/*
 * Wraps a LibDGraph2 interop node so add-in code can read and edit one graph node: its type,
 * value, attributes, children, parent and descendants. Each member forwards to the interop object
 * in m_InternalCOMObject. Any interop node, collection or graph that comes back is wrapped in a
 * new DNode, DNodeCollection or DGraph, and null is returned as null. Wrapper arguments are
 * unwrapped the other way, and a null wrapper is sent as a null interop object. Since each
 * navigation call builds a new wrapper, comparing two wrappers by reference does not tell whether
 * they wrap the same node.
 */
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.LibDGraph2
{
    [System.CLSCompliant(true)]
    [ComVisible(false)]
    public class DNode
    {
        /// <summary>
        /// The wrapped interop node. It is internal so that methods taking another DNode can pass
        /// that node's wrapped object on, as CreateReference, Equals and SetValueReference do.
        /// </summary>
        internal Zendelor.LibDGraph2.Interop.DNode m_InternalCOMObject;
        /// <summary>
        /// Created once in each constructor, so Attribute returns the same indexer every time for a
        /// given wrapper.
        /// </summary>
        internal AttributeIndexer m_AttributeIndexer;

        /// <summary>
        /// Takes the interop interface. The overload below takes the coclass, which converts to the
        /// same interface type, so both constructors leave the wrapper in the same state.
        /// </summary>
        [System.CLSCompliant(false)]
        public DNode(Zendelor.LibDGraph2.Interop.DNode value)
        {
            m_InternalCOMObject = value;
            m_AttributeIndexer = new AttributeIndexer(this);
        }

        [System.CLSCompliant(false)]
        public DNode(Zendelor.LibDGraph2.Interop.DNodeClass value)
        {
            m_InternalCOMObject = value;
            m_AttributeIndexer = new AttributeIndexer(this);
        }
		
		
        /// <summary>
        /// Lets callers read and write attributes by name through the nested indexer, as
        /// node.Attribute["name"].
        /// </summary>
        public AttributeIndexer Attribute
        {
            get
            {
                return m_AttributeIndexer;
            }
        }

        /// <summary>
        /// Gives DNode a named indexer. It keeps only its owner and reads the owner's wrapped
        /// object on every access.
        /// </summary>
        public class AttributeIndexer
        {
            private DNode m_Owner;

            public AttributeIndexer(DNode Owner)
            {
                m_Owner = Owner;
            }

            /// <summary>
            /// Get maps to the interop get_Attribute and set maps to set_Attribute. What a missing
            /// name does is decided by the interop object.
            /// </summary>
            public string this[string sAttributeName]
            {
                get
                {
                    return m_Owner.m_InternalCOMObject.get_Attribute(sAttributeName);
                }
                set
                {
                    m_Owner.m_InternalCOMObject.set_Attribute(sAttributeName, value);
                }
            }
        }

        public int AttributeCount
        {
            get
            {
                return m_InternalCOMObject.AttributeCount;
            }
        }

        public DNodeCollection Children
        {
            get
            {
                // The interop Children property is read twice: once for the null test and once to
                // wrap it. A null from the interop is returned as null, not as an empty
                // collection.
                if (m_InternalCOMObject.Children == null)
                {
                    return null;
                }
                else
                {
                    return new DNodeCollection(m_InternalCOMObject.Children);
                }
            }
        }

        public string DataType
        {
            get
            {
                return m_InternalCOMObject.DataType;
            }
        }

        public int Index
        {
            get
            {
                return m_InternalCOMObject.Index;
            }
        }

        public DNode Parent
        {
            get
            {
                // A node whose interop Parent is null yields null here instead of a wrapper.
                if (m_InternalCOMObject.Parent == null)
                {
                    return null;
                }
                else
                {
                    return new DNode(m_InternalCOMObject.Parent);
                }
            }
        }

        public string Type
        {
            get
            {
                return m_InternalCOMObject.Type;
            }
        }

        public object Value
        {
            get
            {
                return m_InternalCOMObject.Value;
            }
            set
            {
                // The assigned value passes through Converter.EnsureAllowedObjectType before it
                // reaches the interop object. The getter returns the interop value with no
                // conversion.
                m_InternalCOMObject.Value = Converter.EnsureAllowedObjectType(value);
            }
        }
		
		 public EDatatypes DataTypeEnum
        {
            get
            {
                // The cast converts by number, so it relies on the interop enum and EDatatypes
                // having matching numeric values.
                return (Zendelor.AddIn.LibDGraph2.EDatatypes)m_InternalCOMObject.DataTypeEnum;
            }
        }
		
		public void ClearValue()
        {
             m_InternalCOMObject.ClearValue();
        }
		
		public DGraph CloneSubGraph()
        {
            Zendelor.LibDGraph2.Interop.DGraph temp;
            // The copied subgraph comes back as an interop graph and is wrapped in DGraph; null
            // stays null.
            temp = m_InternalCOMObject.CloneSubGraph();
            if (temp == null)
                return null;
            return new DGraph(temp);
        }
		
		/// <summary>
		/// realloc_existing is marked Optional, so callers may leave it out and false is passed.
		/// Its effect is decided by the interop CreateChild.
		/// </summary>
		public DNode CreateChild(
            string sType,
           [System.Runtime.InteropServices.Optional]bool realloc_existing)
        {
            Zendelor.LibDGraph2.Interop.DNode temp;
            temp = m_InternalCOMObject.CreateChild(
                sType,
                realloc_existing);
            if (temp == null)
                return null;
            return new DNode(temp);
        }

        public DNode CreateDescendant(string sPath)
        {
            Zendelor.LibDGraph2.Interop.DNode temp;
            temp = m_InternalCOMObject.CreateDescendant(
                sPath);
            if (temp == null)
                return null;
            return new DNode(temp);
        }

        public void CreateReference(
            string sType,
            DNode pNode)
        {
            // A null target node is passed on as a null interop object instead of failing here.
            m_InternalCOMObject.CreateReference(
                sType,
                pNode == null ? null : pNode.m_InternalCOMObject);
        }

        /// <summary>
        /// Overloads Equals for DNode only and does not override object.Equals(object). It calls
        /// Equals on the wrapped object with pNode's wrapped object, or with null when pNode is
        /// null.
        /// </summary>
        public bool Equals(DNode pNode)
        {
            return m_InternalCOMObject.Equals(
                pNode == null ? null : pNode.m_InternalCOMObject);
        }

        public string GetAbsolutePath()
        {
            return m_InternalCOMObject.GetAbsolutePath();
        }

        public void GetAttributeByIndex(
            int Index,
            out string vAttributeName,
            out string vAttributeValue)
        {
            // The interop method takes ref object parameters, so two object locals receive the
            // results before the casts. A null result stays null; a non-string result makes the
            // cast throw InvalidCastException.
            object _vAttributeName = null;
            object _vAttributeValue = null;
            m_InternalCOMObject.GetAttributeByIndex(
                Index,
                ref _vAttributeName,
                ref _vAttributeValue);
            vAttributeName = (string)_vAttributeName;
            vAttributeValue = (string)_vAttributeValue;
        }

        public DNodeCollection GetChildrenOfType(string sType)
        {
            Zendelor.LibDGraph2.Interop.DNodeCollection temp;
            temp = m_InternalCOMObject.GetChildrenOfType(sType);
            if (temp == null)
                return null;
            return new DNodeCollection(temp);
        }
		
		public DNode GetDescendant(string sNodePath)
        {
            Zendelor.LibDGraph2.Interop.DNode temp;
            temp = m_InternalCOMObject.GetDescendant(
                sNodePath);
            if (temp == null)
                return null;
            return new DNode(temp);
        }

        public DNodeCollection GetDescendants(string sPath)
        {
            Zendelor.LibDGraph2.Interop.DNodeCollection temp;
            temp = m_InternalCOMObject.GetDescendants(
                sPath);
            if (temp == null)
                return null;
            return new DNodeCollection(temp);
        }

        public byte[] GetValueBlob()
        {
            return m_InternalCOMObject.GetValueBlob();
        }

        public bool GetValueBool()
        {
            return m_InternalCOMObject.GetValueBool();
        }

        public byte GetValueChar()
        {
            // Whatever the interop call returns is converted to byte for callers.
            return (byte)m_InternalCOMObject.GetValueChar();
        }

        public double GetValueDouble()
        {
            return m_InternalCOMObject.GetValueDouble();
        }

        public float GetValueFloat()
        {
            return m_InternalCOMObject.GetValueFloat();
        }

        public int GetValueInt()
        {
            return m_InternalCOMObject.GetValueInt();
        }

        public DNode GetValueReference()
        {
            Zendelor.LibDGraph2.Interop.DNode temp;
            temp = m_InternalCOMObject.GetValueReference();
            if (temp == null)
                return null;
            return new DNode(temp);
        }

        public string GetValueString()
        {
            return m_InternalCOMObject.GetValueString();
        }

        public bool HasChildren()
        {
            return m_InternalCOMObject.HasChildren();
        }
		
		 public void MergeDescendants(DGraph pGraph)
        {
             // A null graph is sent as a null interop graph; otherwise the graph's wrapped object
             // is passed.
             m_InternalCOMObject.MergeDescendants(pGraph == null ? null : pGraph.m_InternalCOMObject);
        }

        public void RemoveAllAttributes()
        {
            m_InternalCOMObject.RemoveAllAttributes();
        }

        public void RemoveAllChildren()
        {
            m_InternalCOMObject.RemoveAllChildren();
        }

        public void RemoveAttribute(string sName)
        {
            m_InternalCOMObject.RemoveAttribute(sName);
        }

        public void RemoveDescendant(string sPath)
        {
            m_InternalCOMObject.RemoveDescendant(sPath);
        }

        /// <summary>
        /// compress is Optional and defaults to false when omitted. The interop result is returned
        /// unchanged.
        /// </summary>
        public int RemoveDescendants(
            string sPath,
            [System.Runtime.InteropServices.Optional]bool compress)
        {
            return m_InternalCOMObject.RemoveDescendants(
                sPath,
                compress);
        }
		
		 /// <summary>
		 /// compress is Optional; leaving it out passes false.
		 /// </summary>
		 public void RemoveFromGraph(
            [System.Runtime.InteropServices.Optional]bool compress)
        {
             m_InternalCOMObject.RemoveFromGraph(
                compress);
        }
		
		public void SetValueBlob(byte[] blobBuffer)
        {
             // The interop signature takes the array by ref. Only this method's own parameter is
             // passed, so the caller's variable keeps its array even if the interop call replaces
             // the reference.
             m_InternalCOMObject.SetValueBlob(ref blobBuffer);
        }

        public void SetValueBool(bool Value)
        {
            m_InternalCOMObject.SetValueBool(Value);
        }

        public void SetValueChar(char Value)
        {
            // Narrows the UTF-16 char to sbyte for the interop call. Without overflow checking
            // only the low 8 bits survive: 'A' (65) passes as 65, and 200 wraps to -56.
            m_InternalCOMObject.SetValueChar((sbyte)(Value));
        }

        public void SetValueDouble(double Value)
        {
            m_InternalCOMObject.SetValueDouble(Value);
        }
        public void SetValueFloat(float Value)
        {
            m_InternalCOMObject.SetValueFloat(Value);
        }
		
		public void SetValueInt(int Value)
        {
             m_InternalCOMObject.SetValueInt(Value);
        }

        public void SetValueReference(DNode pNode)
        {
            m_InternalCOMObject.SetValueReference(
                pNode == null ? null : pNode.m_InternalCOMObject);
        }
		
		public void SetValueString(string Value)
        {
             m_InternalCOMObject.SetValueString(Value);
        }

        /// <summary>
        /// The date-time value travels as a double in both directions, with no conversion in this
        /// class.
        /// </summary>
        public double GetValueDateTime()
        {
            return this.m_InternalCOMObject.GetValueDateTime();
        }

        public void SetValueDateTime(double Value)
        {
            this.m_InternalCOMObject.SetValueDateTime(Value);
        }
    }
}
