// Stands in for the product controls IPSxControls: the members that the wizard of the project designer (026) calls, written from its calls (the designer runs only on Windows).
using System;

namespace IPSxControls
{
    public partial class ErrorBoxControl
    {
        /// <summary>The error shown.</summary>
        public string Message { get { return _text.Text; } set { _text.Text = value; } }
        private readonly System.Windows.Controls.TextBlock _text = new System.Windows.Controls.TextBlock { TextWrapping = System.Windows.TextWrapping.Wrap };
        public ErrorBoxControl() { Content = _text; }
    }
    public partial class FieldDescriptorControl
    {
        /// <summary>The field definition the control shows.</summary>
        public IPSxCore.FieldDescriptor Descriptor { get; set; }
    }
    public partial class MaskControl
    {
        /// <summary>Whether the mask typed is not one the filter can use.</summary>
        public bool HasError { get; set; }
        /// <summary>The mask a blob's text must match (typed in the control's box).</summary>
        public string Mask { get { return _box.Text; } set { _box.Text = value; } }
        private readonly System.Windows.Controls.TextBox _box = new System.Windows.Controls.TextBox();
        public MaskControl() { Content = _box; }
    }
    public partial class MultipleSelectionTreeView
    {
    }
    public partial class WizardChoice
    {
        public WizardChoice() { }
        /// <summary>A choice of the wizard's choice page: its name (what the page dispatches on), text and image key.</summary>
        public WizardChoice(string name, string text, string image) { Name = name; Text = text; Image = image; }
        public string Name { get; set; }
        public string Text { get; set; }
        public string Image { get; set; }
        public override string ToString() { return Text; }
    }
    public partial class ZoneProperties
    {
        public ZoneProperties() { }
        public ZoneProperties(IPSxCore.Zone zone, bool create) { Set(zone, create); }
        /// <summary>Whether the page edits a zone it creates (else one that exists).</summary>
        public bool IsCreating { get; private set; }
        /// <summary>Takes the zone the page edits.</summary>
        public void Set(IPSxCore.Zone zone, bool create) { Zone = zone; IsCreating = create; }
    }
}
namespace IPSxControls
{
    /// <summary>The item last cut or copied in the designer's tree.</summary>
    public partial class SimpleClipBoard
    {
        public static SimpleClipBoard Instance { get; } = new SimpleClipBoard();
        public object ClippedItem { get; set; }
    }
    /// <summary>The zone selection of the image viewer (the zone being drawn).</summary>
    public partial class Selection
    {
        public static Selection Instance { get; } = new Selection();
        /// <summary>The zone being drawn, not yet named and kept.</summary>
        public IPSxCore.Zone CurrentTemporaryZone { get; set; }
    }
}
namespace IPSxControls
{
    public partial class ImageViewer
    {
        /// <summary>The zone selected on the image.</summary>
        public IPSxCore.Zone CurrentZone { get; set; }
        /// <summary>The node whose image is shown.</summary>
        public IPSxCore.Node Node { get; private set; }
        /// <summary>Shows the node's image (or the image given) and, unless keepZones, no zones.</summary>
        public void Set(IPSxCore.Node node, System.Windows.Media.ImageSource image, bool keepZones, bool fit)
        {
            Node = node;
            if (!keepZones) Zones = null;
            Content = new System.Windows.Controls.Image { Source = image ?? (node?.Item as IPSxCore.Image)?.GetBitmapSource(), Stretch = fit ? System.Windows.Media.Stretch.Uniform : System.Windows.Media.Stretch.None };
            ImageChanged?.Invoke(this);
        }
    }
}
