// Stands in for the product core IPSxCore: the nodes selected in the designer's project views, in the order they were selected.
using System.Collections.Generic;
using System.Linq;

namespace IPSxCore
{
    public static partial class NodeSelection
    {
        public static List<Node> Nodes { get; } = new List<Node>();

        /// <summary>Selects the node's item and adds it; clear drops the earlier selection first.</summary>
        public static void Add(Node node, bool clear = true)
        {
            if (clear) Clear();
            if (node == null || Nodes.Contains(node)) return;
            Nodes.Add(node);
            if (node.Item is HierarchicalData item) item.IsSelected = true;
        }

        public static void Remove(Node node)
        {
            Nodes.Remove(node);
        }

        /// <summary>Unselects the items of the selected nodes and empties the selection.</summary>
        public static void Clear()
        {
            foreach (var node in Nodes)
                if (node.Item is HierarchicalData item) item.IsSelected = false;
            Nodes.Clear();
        }

        public static List<Node> GetNodes() { return Nodes.ToList(); }

        public static List<Item> GetItems() { return Nodes.Select(n => n.Item as Item).Where(i => i != null).ToList(); }

        /// <summary>Turns the selection's order round (a range selected upwards runs from its anchor).</summary>
        public static void Reverse() { Nodes.Reverse(); }

        public static bool IsFirst(Node node) { return Nodes.Count > 0 && ReferenceEquals(Nodes[0], node); }
    }
}
