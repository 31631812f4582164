using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;

using Zendelor.LibDGraph2.Interop;

namespace DContextEngine.Finders
{
    /// <summary>
    /// Description of CNode.
    /// </summary>
    [ComVisible(false)]
    public class CNode
    {
        public DNode BaseNode;

        public CNode(DNode Base)
        {
            BaseNode = Base;
        }//end CNode();

        public string GetValueString()
        {
            return BaseNode.GetValueString();
        }

        /// <summary>
        /// Only a null Value gives the default; a value that is present is converted without a
        /// fallback.
        /// </summary>
        public string GetValueString(string ErrorDefault)
        {
            if (BaseNode.Value == null) return ErrorDefault;
            return BaseNode.GetValueString();
        }//end GetValueString();

        public void SetValueString(string Value)
        {
            BaseNode.SetValueString(Value);
        }//end SetValueString();

        /// <summary>
        /// Returns ErrorDefault when the value is null or cannot be converted, for example text
        /// that is not a number or a number too large for int.
        /// </summary>
        public int GetValueInt(int ErrorDefault)
        {
            if (BaseNode.Value == null) return ErrorDefault;
            try
            {
                return Convert.ToInt32(BaseNode.Value);
            }
            catch
            {
                return ErrorDefault;
            }
        }//end GetValueString();

        /// <summary>
        /// Throws if the value cannot be converted. A null value gives 0 by Convert.ToInt32 rules.
        /// </summary>
        public int GetValueInt()
        {
            return Convert.ToInt32(BaseNode.Value);
        }//end GetValueString();

        /// <summary>
        /// The int default is widened to double.
        /// </summary>
        public double GetValueDouble(int ErrorDefault)
        {
            if (BaseNode.Value == null) return ErrorDefault;
            try
            {
                return Convert.ToDouble(BaseNode.Value);
            }
            catch
            {
                return ErrorDefault;
            }
        }//end GetValueString();

        public double GetValueDouble()
        {
            return Convert.ToDouble(BaseNode.Value);
        }//end GetValueString();

        public void SetValueInt(int Value)
        {
            BaseNode.SetValueInt(Value);
        }//set SetValueString();

        /// <summary>
        /// Returns a node below (direct or indirect descendants) root 
        /// with the given path (separated with slashes (/).
        /// </summary>
        /// <param name="Path"></param>
        /// <returns></returns>
        public CNode GetExistingDescendant(string Path)
        {
            var N = BaseNode.GetDescendant(Path);
            if (N == null) return null;
            return new CNode(N);
        }//end GetDescendant();

        public bool HasDescendant(string Path)
        {
            return BaseNode.GetDescendant(Path) != null;
        }//end HasDescendant();

        /// <summary>
        /// Creates a node below (direct or indirect descendants) root with the given path 
        /// (separated with slashes (/). An existing node at that path is removed first.
        /// </summary>
        /// <param name="Path"></param>        
        /// <returns></returns>
        public CNode CreateDescendant(string Path)
        {
            // Removing first means the returned node is always fresh and any earlier subtree at
            // Path is lost.
            BaseNode.RemoveDescendant(Path);
            return new CNode(BaseNode.CreateDescendant(Path));
        }//end CreateDescendant();

        /// <summary>
        /// Returns an array of nodes belonging to this DNode at path Path.
        /// </summary>
        /// <param name="Path"></param>
        /// <returns></returns>
        public List<CNode> GetDescendants(string Path)
        {
            var IDescendants = BaseNode.GetDescendants(Path);
            List<CNode> Result = new List<CNode>();
            foreach (DNode ND in IDescendants) Result.Add(new CNode(ND));
            return Result;
        }//end GetDescendants();

        /// <summary>
        /// Returns an array of children of this node.
        /// </summary>        
        public List<CNode> Children
        {
            get
            {
                List<CNode> Result = new List<CNode>();
                foreach (DNode N in BaseNode.Children) Result.Add(new CNode(N));
                return Result;
            }
        }//end GetDescendants();

        /// <summary>
        /// Removes the subtree of non - existing nodes error (!).
        /// </summary>
        /// <param name="Path"></param>
        public void RemoveDescendant(string Path)
        {
            BaseNode.RemoveDescendant(Path);
        }//end RemoveDescendant();

        /// <summary>
        /// Copies children of the given node including children into this node as new children.
        /// The node's value is not copied. 
        /// </summary>
        /// <param name="Graph"></param>
        public void AppendSubGraph(CGraph Graph)
        {
            BaseNode.MergeDescendants(Graph.BaseGraph);
        }//end AppendSubGraph();

        /// <summary>
        /// returns a copy of subgraph below this node.
        /// </summary>
        /// <returns></returns>
        public CGraph CloneSubGraph()
        {
            return new CGraph(BaseNode.CloneSubGraph());
        }//end CloneSubGraph();

        public object Value { get { return BaseNode.Value; } set { BaseNode.Value = value; } }
    }//end CNode;
}
