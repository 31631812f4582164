/*
 * Holds a summary and an optional storage tree, and finds image nodes in that tree by their
 * one-based position in depth-first order.
 */
using IPSxCore;

namespace IPSxDesigner
{
    public class AutoLearningContext
    {
        public Node Storage { get; }
        public Summary Summary { get; }

        public AutoLearningContext(Summary summary, Node storage)
        {
            Summary = summary;
            Storage = storage;
        }

        public Node GetImage(ref int imageIndex)
        {
            return Storage != null ? GetImage(Storage, ref imageIndex) : null;
        }

        private static Node GetImage(Node root, ref int imageIndex)
        {
            if (root.Type == ItemType.Image)
                return --imageIndex <= 0 ? root : null;

            if (!root.HasChildren()) return null;
            foreach (var child in root.Children)
            {
                var image = GetImage(child, ref imageIndex);
                if (image != null) return image;
            }
            return null;
        }
    }
}
