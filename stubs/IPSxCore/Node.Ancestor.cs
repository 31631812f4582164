// Stands in for the product's missing core IPSxCore: a node's nearest ancestor of an item type (the batch a document lies in).
namespace IPSxCore
{
    public partial class Node
    {
        /// <summary>The nearest node above this one whose Type is <paramref name="itemType"/> (an ItemType value); null if there is none.</summary>
        public Node GetAncestor(int itemType)
        {
            for (var node = Parent as Node; node != null; node = node.Parent as Node)
                if (node.Type is int && (int)node.Type == itemType) return node;
            return null;
        }
    }
}
