// Stands in for the product WPF control library IPSxControls: the members that the project designer (026) calls, written from its calls (runs only on Windows; members hold values, methods no job here runs throw).
using System;
using IPSxCore;

namespace IPSxControls
{
    public partial class ContentDialog
    {
        public ContentDialog(params object[] args) { }
        public dynamic Description { get; set; }
        public dynamic UserIcon { get; set; }
    }
    public partial class DateControl
    {
        public dynamic Field { get; set; }
        public dynamic IsOpen { get; set; }
        public dynamic Node { get; set; }
        public dynamic SelectedDate { get; set; }
        public dynamic SelectedText { get; set; }
    }
    public partial class DragDropAdorner
    {
        public DragDropAdorner(params object[] args) { }
    }
    public static partial class DragDropHelper
    {
        public static dynamic CancelDrag { get; set; }
        public static dynamic HideAdorner(params object[] args) { throw new NotImplementedException(); }
        public static dynamic IsDragging { get; set; }
        public static dynamic MoveAdorner(params object[] args) { throw new NotImplementedException(); }
        public static dynamic Position { get; set; }
        public static dynamic ShowAdorner(params object[] args) { throw new NotImplementedException(); }
    }
    public partial class ExpressionControl
    {
        public dynamic DefaultValue { get; set; }
    }
    public partial class FieldDialog
    {
        public static dynamic Edit(params object[] args) { throw new NotImplementedException(); }
    }
    public static partial class FieldsetCommands
    {
        public static readonly System.Windows.Input.RoutedUICommand CreateField = new System.Windows.Input.RoutedUICommand("CreateField", "CreateField", typeof(FieldsetCommands));
        public static readonly System.Windows.Input.RoutedUICommand DeleteField = new System.Windows.Input.RoutedUICommand("DeleteField", "DeleteField", typeof(FieldsetCommands));
        public static readonly System.Windows.Input.RoutedUICommand NextLine = new System.Windows.Input.RoutedUICommand("NextLine", "NextLine", typeof(FieldsetCommands));
        public static readonly System.Windows.Input.RoutedUICommand OverruleValidation = new System.Windows.Input.RoutedUICommand("OverruleValidation", "OverruleValidation", typeof(FieldsetCommands));
        public static readonly System.Windows.Input.RoutedUICommand PreviousLine = new System.Windows.Input.RoutedUICommand("PreviousLine", "PreviousLine", typeof(FieldsetCommands));
        public static readonly System.Windows.Input.RoutedUICommand TableAddField = new System.Windows.Input.RoutedUICommand("TableAddField", "TableAddField", typeof(FieldsetCommands));
        public static readonly System.Windows.Input.RoutedUICommand TableDeleteField = new System.Windows.Input.RoutedUICommand("TableDeleteField", "TableDeleteField", typeof(FieldsetCommands));
        public static readonly System.Windows.Input.RoutedUICommand TableInsertAfter = new System.Windows.Input.RoutedUICommand("TableInsertAfter", "TableInsertAfter", typeof(FieldsetCommands));
        public static readonly System.Windows.Input.RoutedUICommand TableInsertBefore = new System.Windows.Input.RoutedUICommand("TableInsertBefore", "TableInsertBefore", typeof(FieldsetCommands));
        public static readonly System.Windows.Input.RoutedUICommand TableMoveDown = new System.Windows.Input.RoutedUICommand("TableMoveDown", "TableMoveDown", typeof(FieldsetCommands));
        public static readonly System.Windows.Input.RoutedUICommand TableMoveUp = new System.Windows.Input.RoutedUICommand("TableMoveUp", "TableMoveUp", typeof(FieldsetCommands));
        public static readonly System.Windows.Input.RoutedUICommand UpdateField = new System.Windows.Input.RoutedUICommand("UpdateField", "UpdateField", typeof(FieldsetCommands));
    }
    public partial class ImageViewer
    {
        public event Action<object> ImageChanged;
        public static ImageViewer Instance { get; set; }
        public dynamic Zones { get; set; }
    }
    public partial class ListControl
    {
        public ListControl(params object[] args) { }
        public event EventHandler SelectionChanged;
        public dynamic Update(params object[] args) { throw new NotImplementedException(); }
    }
    public partial class MultipleSelectionTreeView
    {
        public dynamic SelectedItems { get; set; }
    }
    public partial class OperationStackControl
    {
        public event EventHandler ImageChanged;
        public dynamic Settings { get; set; }
    }
    public partial class SimpleDragHelper
    {
        public static dynamic IsDragging { get; set; }
    }
    public static partial class SimpleDropHelper
    {
    }
    public partial class SimpleDropInfo
    {
        public dynamic DropContainer { get; set; }
        public dynamic IsCanceled { get; set; }
    }
    public static partial class UIElementPropertiesExtension
    {
        public static dynamic Host { get; set; }
    }
    public static partial class ViewerCommands
    {
        public static readonly System.Windows.Input.RoutedUICommand MoveLeft = new System.Windows.Input.RoutedUICommand("MoveLeft", "MoveLeft", typeof(ViewerCommands));
        public static readonly System.Windows.Input.RoutedUICommand MoveRight = new System.Windows.Input.RoutedUICommand("MoveRight", "MoveRight", typeof(ViewerCommands));
    }
    public static partial class ZoneCommands
    {
        public static readonly System.Windows.Input.RoutedUICommand AssignValue = new System.Windows.Input.RoutedUICommand("AssignValue", "AssignValue", typeof(ZoneCommands));
    }
    public partial class ZoneProperties
    {
        public dynamic Zone { get; set; }
    }
}
namespace IPSxControls
{
    public partial class EditableControl : System.ComponentModel.INotifyPropertyChanged
    {
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        protected void OnPropertyChanged([System.Runtime.CompilerServices.CallerMemberName] string name = null) { PropertyChanged?.Invoke(this, new System.ComponentModel.PropertyChangedEventArgs(name)); }
    }
    public partial class CustomControl : System.ComponentModel.INotifyPropertyChanged
    {
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        protected void OnPropertyChanged([System.Runtime.CompilerServices.CallerMemberName] string name = null) { PropertyChanged?.Invoke(this, new System.ComponentModel.PropertyChangedEventArgs(name)); }
    }
    public static class RoutedCommandExtensions
    {
        /// <summary>Runs the command on the element that has the keyboard focus.</summary>
        public static void Execute(this System.Windows.Input.RoutedCommand command, object parameter) { command.Execute(parameter, System.Windows.Input.Keyboard.FocusedElement); }
    }
}
namespace IPSxControls
{
    public partial class OperationStackControl : System.Windows.Controls.UserControl { }
    /// <summary>Drop targets of the field-entry panel: whether an element takes drops and the callbacks that test and take them.</summary>
    public static partial class SimpleDropHelper
    {
        public static readonly System.Windows.DependencyProperty IsDroppableProperty = System.Windows.DependencyProperty.RegisterAttached("IsDroppable", typeof(bool), typeof(SimpleDropHelper));
        public static readonly System.Windows.DependencyProperty DropCallbackProperty = System.Windows.DependencyProperty.RegisterAttached("DropCallback", typeof(Func<SimpleDropInfo, bool>), typeof(SimpleDropHelper));
        public static readonly System.Windows.DependencyProperty CanDropCallbackProperty = System.Windows.DependencyProperty.RegisterAttached("CanDropCallback", typeof(Func<SimpleDropInfo, bool>), typeof(SimpleDropHelper));
        public static void SetIsDroppable(System.Windows.UIElement element, bool value) { element.SetValue(IsDroppableProperty, value); element.AllowDrop = value; }
        public static void SetDropCallback(System.Windows.UIElement element, Func<SimpleDropInfo, bool> callback) { element.SetValue(DropCallbackProperty, callback); }
        public static void SetCanDropCallback(System.Windows.UIElement element, Func<SimpleDropInfo, bool> callback) { element.SetValue(CanDropCallbackProperty, callback); }
    }
}
namespace IPSxControls
{
    public static partial class UIElementPropertiesExtension
    {
        /// <summary>Hands the mouse wheel of the element on to its parent, so that a list inside a scrolled panel does not swallow it.</summary>
        public static void PropagateMouseWheel(this System.Windows.UIElement element)
        {
            element.PreviewMouseWheel += (s, e) =>
            {
                if (e.Handled) return;
                var parent = System.Windows.Media.VisualTreeHelper.GetParent(element) as System.Windows.UIElement;
                if (parent == null) return;
                e.Handled = true;
                parent.RaiseEvent(new System.Windows.Input.MouseWheelEventArgs(e.MouseDevice, e.Timestamp, e.Delta) { RoutedEvent = System.Windows.UIElement.MouseWheelEvent, Source = element });
            };
        }
    }
}
namespace IPSxControls
{
    /// <summary>A designer command; the panels bind its Command.</summary>
    public class DesignerCommand : System.Windows.Input.RoutedUICommand
    {
        public DesignerCommand(string text, string name, Type ownerType) : base(text, name, ownerType) { }
        public System.Windows.Input.RoutedUICommand Command { get { return this; } }
    }
}

