/*
 * Lets the sparse array keep its per-item bookkeeping on each UltraTreeNode through
 * SparseArrayOwnerData; items must be nodes, or access throws NullReferenceException.
 */
using Infragistics.Shared;

namespace Infragistics.Win.UltraWinTree
{
    internal class NodeSparseArray : SparseArray
    {
        protected override void SetOwnerData(object item, object ownerData)
        {
            UltraTreeNode node = item as UltraTreeNode;
            node.SparseArrayOwnerData = ownerData;
        }

        protected override object GetOwnerData(object item)
        {
            UltraTreeNode node = item as UltraTreeNode;
            return node.SparseArrayOwnerData;
        }
    }
}
