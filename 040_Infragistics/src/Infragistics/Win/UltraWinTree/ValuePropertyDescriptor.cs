/*
 * Property descriptor that reports IsReadOnly as true; SetValue stores a value into the data list
 * of the node's parent collection at the node's ListIndex.
 */
using System;

namespace Infragistics.Win.UltraWinTree
{
    internal class ValuePropertyDescriptor : ValuePropertyDescriptorBase
    {
        private TreeNodesCollection nodes;

        internal ValuePropertyDescriptor(Type type, TreeNodesCollection nodes, string name)
            : base(type, name)
        {
            this.nodes = nodes;
        }

        public override bool IsReadOnly
        {
            get
            {
                return true;
            }
        }

        public override void SetValue(object nodeObject, object value)
        {
            // The item must be an UltraTreeNode, or the cast throws InvalidCastException.
            UltraTreeNode node = (UltraTreeNode)nodeObject;
            node.ParentNodesCollection.DataList[node.ListIndex] = value;
        }
    }
}
