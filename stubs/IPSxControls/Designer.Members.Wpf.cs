// Stands in for the product WPF control library IPSxControls: members the project designer (026) calls, written from its calls.
using System;

namespace IPSxControls
{
    public partial class ContentDialog
    {
        public ContentDialog(params object[] args) { }
        public ContentDialog() { }
        public dynamic Description { get; set; }
        public dynamic UserIcon { get; set; }
    }
    public partial class DateControl
    {
        public static dynamic Field { get; set; }
        public dynamic IsOpen { get; set; }
        public static dynamic Node { get; set; }
        public dynamic SelectedDate { get; set; }
        public static dynamic SelectedText { get; set; }
        public virtual dynamic SetFocus(params object[] args) { throw new NotImplementedException(); }
    }
    public partial class ErrorBoxControl
    {
        public dynamic Message { get; set; }
    }
    public partial class ExpressionControl
    {
        public dynamic DefaultValue { get; set; }
        public dynamic Expression { get; set; }
        public dynamic Samples { get; set; }
        public dynamic WizardObject { get; set; }
    }
    public partial class ExpressionExtension
    {
        public static dynamic AddExpressions(params object[] args) { throw new NotImplementedException(); }
    }
    public partial class FieldDescriptorControl
    {
        public dynamic Descriptor { get; set; }
    }
    public partial class ImageViewer
    {
        public dynamic Instance { get; set; }
        public dynamic Zones { get; set; }
    }
    public partial class ListControl
    {
        public ListControl(params object[] args) { }
        public ListControl() { }
        public virtual dynamic SetFocus(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic Update(params object[] args) { throw new NotImplementedException(); }
    }
    public partial class MaskControl
    {
        public dynamic HasError { get; set; }
        public dynamic Mask { get; set; }
    }
    public partial class MultipleSelectionTreeView
    {
        public virtual dynamic ExpandItem(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic RemoveItem(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic RemoveSelectedItems(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic SelectItem(params object[] args) { throw new NotImplementedException(); }
        public dynamic SelectedItems { get; set; }
        public virtual dynamic SetIsDraggable(params object[] args) { throw new NotImplementedException(); }
    }
    public partial class WizardChoice
    {
        public WizardChoice(params object[] args) { }
        public WizardChoice() { }
        public dynamic Name { get; set; }
    }
    public partial class ZoneProperties
    {
        public ZoneProperties(params object[] args) { }
        public ZoneProperties() { }
        public virtual dynamic Set(params object[] args) { throw new NotImplementedException(); }
        public dynamic Zone { get; set; }
    }
}
