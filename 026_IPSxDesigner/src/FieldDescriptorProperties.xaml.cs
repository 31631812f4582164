/*
 * A user control that shows a FieldDescriptorControl and deletes the field descriptors selected in
 * the project tree, then selects a neighbouring item so the tree keeps a selection.
 */
using IPSxControls;
using IPSxCore;
using System.Windows.Controls;

namespace IPSxDesigner
{
    /// <summary>
    /// Interaction logic for FieldDescriptorProperties.xaml
    /// </summary>
    public partial class FieldDescriptorProperties : UserControl
    {
        public FieldDescriptorControl DescriptorProperties
        {
            get
            {
                return (this.descriptorProperties);
            }
        }

        public FieldDescriptorProperties()
        {
            InitializeComponent();
            // The inner control gets a descriptor at construction, before any tree item is chosen.
            this.descriptorProperties.Descriptor = new FieldDescriptor("null", null);
        }

        public void DeleteFieldDescriptors()
        {
            int index = -1;
            FieldDescriptorCollection parent = null;
            foreach (IHierarchicalData item in DesignerHelper.ProjectTree.SelectedItems)
            {
                if (item is FieldDescriptor)
                {
                    FieldDescriptor descriptor = (FieldDescriptor)item;
                    parent = descriptor.Parent as FieldDescriptorCollection;
                    // Parent and index are overwritten on each deletion, so only the last deleted
                    // descriptor decides what gets selected next.
                    index = parent.IndexOf(descriptor);
                    parent.Remove(descriptor);
                }
            }
            if (parent == null)
            {
                return;
            }
            // Clamps to the new last item: deleting the third of three leaves Count 2, so index 2
            // becomes 1.
            if (index >= parent.Count)
            {
                index = parent.Count - 1;
            }
            // An emptied collection gives index -1, so the collection itself is selected.
            if (index < 0)
            {
                DesignerHelper.ProjectTree.Tree.SelectItem(parent);
            }
            else
            {
                IHierarchicalData desc = parent[index];
                DesignerHelper.ProjectTree.Tree.SelectItem(desc);
            }
        }
    }
}
