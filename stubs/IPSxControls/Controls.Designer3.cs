// Stands in for the product controls IPSxControls: the members that the wizard of the project designer (026) calls, written from its calls (the designer runs only on Windows; members hold values, methods no job here runs throw).
using System;

namespace IPSxControls
{
    public partial class ErrorBoxControl
    {
        public dynamic Message { get; set; }
    }
    public partial class FieldDescriptorControl
    {
        public dynamic Descriptor { get; set; }
    }
    public partial class MaskControl
    {
        public dynamic HasError { get; set; }
        public dynamic Mask { get; set; }
    }
    public partial class MultipleSelectionTreeView
    {
    }
    public partial class WizardChoice
    {
        public WizardChoice() { }
        public WizardChoice(params object[] args) { }
        public dynamic Name { get; set; }
    }
    public partial class ZoneProperties
    {
        public ZoneProperties() { }
        public ZoneProperties(params object[] args) { }
        public dynamic Set(params object[] args) { throw new NotImplementedException(); }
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
        public dynamic CurrentTemporaryZone { get; set; }
    }
}
namespace IPSxControls
{
    public partial class ImageViewer
    {
        public dynamic CurrentZone { get; set; }
        public dynamic Set(params object[] args) { throw new NotImplementedException(); }
    }
}
