using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;

using Zendelor.DRID.Interop;
using Zendelor.LibDGraph2.Interop;

namespace DContextEngine.Finders
{
    /// <summary>
    /// Description of CGraph.
    /// </summary>
    [ComVisible(false)]
    public class CGraph
    {
        private CNode MyRoot;
        public DGraph BaseGraph;

        public CNode Root
        {
            get { return MyRoot; }
        }

        public CGraph(DGraph Base)
        {
            this.BaseGraph = Base;
            this.MyRoot = new CNode(BaseGraph.Root);
        }//end CGraph();

        /// <summary>
        /// Copies the RID through a UTF-8 buffer into a new graph, so later changes do not reach
        /// BaseRID.
        /// </summary>
        public CGraph(RID BaseRID)
        {
            byte[] Buffer = BaseRID.SaveToBuffer(EPersistFormat.encUTF8);
            this.BaseGraph = new DGraphClass();
            BaseGraph.LoadFromBuffer(Buffer);
            this.MyRoot = new CNode(this.BaseGraph.Root);
        }//end CGraph(RID);

        /// <summary>
        /// Returns a node below (direct or indirect descendants) root 
        /// with the given path (separated with slashes (/).
        /// </summary>
        /// <param name="Path"></param>
        /// <returns></returns>
        public CNode GetExistingDescendant(string Path)
        {
            return MyRoot.GetExistingDescendant(Path);
        }//end GetDescendant();

        /// <summary>
        /// Returns a node below (direct or indirect descendants) root 
        /// with the given path (separated with slashes (/). 
        /// If the node is not existing, it is created.
        /// </summary>
        /// <param name="Path"></param>
        /// <returns></returns>
        public CNode GetDescendant(string Path)
        {
            // Creates the node only when it is missing. CreateDescendant on its own would first
            // remove an existing subtree.
            CNode Result = MyRoot.GetExistingDescendant(Path);
            if (Result == null)
                return MyRoot.CreateDescendant(Path);
            return Result;
        }//end GetDescendant();

        /// <summary>
        /// Creates a node below (direct or indirect descendants) root with the given path 
        /// (separated with slashes (/). An existing node at that path is removed first.
        /// </summary>
        /// <param name="Path"></param>        
        /// <returns></returns>
        public CNode CreateDescendant(string Path)
        {
            return Root.CreateDescendant(Path);
        }//end CreateDescendant();

        /// <summary>
        /// Returns an array of nodes belonging to this DNode at path Path.
        /// </summary>
        /// <param name="Path"></param>
        /// <returns></returns>
        public List<CNode> GetDescendants(string Path)
        {
            // Wraps the current root on each call instead of using MyRoot; the result is the same
            // because both wrap BaseGraph.Root.
            return new CNode(BaseGraph.Root).GetDescendants(Path);
        }//end GetDescendants();

        /// <summary>
        /// Removes the subtree of non - existing nodes error (!).
        /// </summary>
        /// <param name="Path"></param>
        public void RemoveDescendant(string Path)
        {
            BaseGraph.RemoveDescendant(Path);
        }//end RemoveDescendant();

        /// <summary>
        /// creates a copy of this graph but as a Zendelor.DRID.RID.
        /// </summary>
        /// <returns></returns>
        public RID CloneAsRID()
        {
            // The copy goes through an XML buffer, so it is independent of this graph.
            byte[] Buffer = BaseGraph.SaveToXMLBuffer();
            RID NewRID = new RIDClass();
            NewRID.LoadFromBuffer(Buffer, EPersistFormat.encXMLBuffer);
            return NewRID;
        }//end Clone();

    }//end Graph;
}
