// Stands in for the product WPF control library IPSxControls: the members that the project designer (026) calls, written from its calls (runs only on Windows): the drag adorner, drop targets, the field dialog, the list and date controls of the field-entry panel, the image viewer.
using System;
using System.Linq;
using System.Windows;
using IPSxCore;

namespace IPSxControls
{
    public partial class ContentDialog
    {
        /// <summary>
        /// A dialog around an editing control: the description line above, the content in a scroll viewer, and OK/Cancel buttons
        /// (options: whether each is shown, OK first; the product's further window options are not used here). OK ends the edit of
        /// an EditableControl that accepts; Cancel cancels it.
        /// </summary>
        public ContentDialog(object content, string title, System.Windows.Controls.ScrollBarVisibility horizontal, System.Windows.Controls.ScrollBarVisibility vertical, params object[] options)
        {
            Title = title;
            var editable = content as EditableControl;
            var buttons = new System.Windows.Controls.StackPanel { Orientation = System.Windows.Controls.Orientation.Horizontal, HorizontalAlignment = HorizontalAlignment.Right, Margin = new Thickness(0, 8, 0, 0) };
            if (options.Length < 1 || !Equals(options[0], false))
            {
                var ok = new System.Windows.Controls.Button { Content = WPFLocalizeExtension.Engine.Babl.GetString("OK"), IsDefault = true, MinWidth = 75, Margin = new Thickness(4, 0, 0, 0) };
                ok.Click += (s, e) => { if (editable != null && !editable.CanAccept()) return; editable?.EndEdit(); DialogResult = true; };
                buttons.Children.Add(ok);
            }
            if (options.Length < 2 || !Equals(options[1], false))
            {
                var cancel = new System.Windows.Controls.Button { Content = WPFLocalizeExtension.Engine.Babl.GetString("Cancel"), IsCancel = true, MinWidth = 75, Margin = new Thickness(4, 0, 0, 0) };
                cancel.Click += (s, e) => { if (editable != null && !editable.CanCancel()) return; editable?.CancelEdit(); DialogResult = false; };
                buttons.Children.Add(cancel);
            }
            var panel = new System.Windows.Controls.DockPanel { Margin = new Thickness(10) };
            System.Windows.Controls.DockPanel.SetDock(_description, System.Windows.Controls.Dock.Top);
            System.Windows.Controls.DockPanel.SetDock(buttons, System.Windows.Controls.Dock.Bottom);
            panel.Children.Add(_description);
            panel.Children.Add(buttons);
            panel.Children.Add(new System.Windows.Controls.ScrollViewer { Content = content, HorizontalScrollBarVisibility = horizontal, VerticalScrollBarVisibility = vertical });
            Content = panel;
            editable?.BeginEdit();
        }
        /// <summary>The line above the content (a hint, or what is wrong with the input).</summary>
        public string Description { get { return _description.Text; } set { _description.Text = value; _description.Visibility = string.IsNullOrEmpty(value) ? Visibility.Collapsed : Visibility.Visible; } }
        private readonly System.Windows.Controls.TextBlock _description = new System.Windows.Controls.TextBlock { Visibility = Visibility.Collapsed, TextWrapping = TextWrapping.Wrap };
        /// <summary>The dialog's icon.</summary>
        public System.Windows.Media.ImageSource UserIcon { get { return Icon; } set { Icon = value; } }
    }
    public partial class DateControl
    {
        // A date box: the text typed, or a date picked in its drop-down calendar.
        private readonly System.Windows.Controls.DatePicker _picker = new System.Windows.Controls.DatePicker();
        public DateControl() { Content = _picker; }
        public Field Field { get; set; }
        public Node Node { get; set; }
        public bool IsOpen { get { return _picker.IsDropDownOpen; } set { _picker.IsDropDownOpen = value; } }
        public DateTime? SelectedDate { get { return _picker.SelectedDate; } set { _picker.SelectedDate = value; } }
        public string SelectedText { get { return _picker.Text; } set { _picker.Text = value; } }
    }
    /// <summary>The picture that follows the mouse while items of a view are dragged: the view's AdornerBitmap, half transparent.</summary>
    public partial class DragDropAdorner : System.Windows.Documents.Adorner
    {
        private readonly System.Windows.Media.Imaging.BitmapSource _bitmap;
        public DragDropAdorner(UIElement view) : base(view)
        {
            _bitmap = view.GetType().GetProperty("AdornerBitmap")?.GetValue(view) as System.Windows.Media.Imaging.BitmapSource;
            IsHitTestVisible = false;
        }
        /// <summary>Where the picture's top left corner is, in the view's coordinates.</summary>
        public Point Offset { get; set; }
        protected override void OnRender(System.Windows.Media.DrawingContext drawingContext)
        {
            if (_bitmap == null) return;
            drawingContext.PushOpacity(0.6);
            drawingContext.DrawImage(_bitmap, new Rect(Offset, new Size(_bitmap.Width, _bitmap.Height)));
            drawingContext.Pop();
        }
    }
    /// <summary>The drag of items between the list and tree views: its state and the picture under the mouse.</summary>
    public static partial class DragDropHelper
    {
        private static DragDropAdorner _adorner;
        /// <summary>Set when the user cancelled the drag (Escape); the next mouse move starts none.</summary>
        public static bool CancelDrag { get; set; }
        public static bool IsDragging { get; set; }
        /// <summary>Where the mouse was pressed (the drag's start).</summary>
        public static Point Position { get; set; }
        /// <summary>Shows the adorner on its view's adorner layer (one at a time).</summary>
        public static void ShowAdorner(DragDropAdorner adorner)
        {
            HideAdorner();
            var layer = System.Windows.Documents.AdornerLayer.GetAdornerLayer(adorner.AdornedElement);
            if (layer == null) return;
            layer.Add(adorner);
            _adorner = adorner;
            IsDragging = true;
        }
        /// <summary>Moves the adorner to the mouse position of the drag event.</summary>
        public static void MoveAdorner(DragEventArgs e)
        {
            if (_adorner == null) return;
            _adorner.Offset = e.GetPosition(_adorner.AdornedElement);
            _adorner.InvalidateVisual();
        }
        public static void HideAdorner()
        {
            var adorner = _adorner;
            _adorner = null;
            IsDragging = false;
            if (adorner == null) return;
            System.Windows.Documents.AdornerLayer.GetAdornerLayer(adorner.AdornedElement)?.Remove(adorner);
        }
    }
    public partial class ExpressionControl
    {
        /// <summary>The expression the control offers to go back to.</summary>
        public string DefaultValue { get; set; }
    }
    public partial class FieldDialog
    {
        /// <summary>
        /// Edits the field's name and label in a dialog (a new field with the title for a new one); true when the user accepted, in
        /// which case the descriptor takes the name (made unique among its siblings) and the label.
        /// </summary>
        public static bool? Edit(FieldDescriptor descriptor, bool isNew = false)
        {
            var name = new System.Windows.Controls.TextBox { Text = descriptor.Name };
            var label = new System.Windows.Controls.TextBox { Text = descriptor.Label };
            var ok = new System.Windows.Controls.Button { Content = WPFLocalizeExtension.Engine.Babl.GetString("OK"), IsDefault = true, MinWidth = 75 };
            var cancel = new System.Windows.Controls.Button { Content = WPFLocalizeExtension.Engine.Babl.GetString("Cancel"), IsCancel = true, MinWidth = 75 };
            var panel = new System.Windows.Controls.StackPanel { Margin = new Thickness(10), MinWidth = 260 };
            panel.Children.Add(new System.Windows.Controls.Label { Content = WPFLocalizeExtension.Engine.Babl.GetString("Name") });
            panel.Children.Add(name);
            panel.Children.Add(new System.Windows.Controls.Label { Content = WPFLocalizeExtension.Engine.Babl.GetString("Label") });
            panel.Children.Add(label);
            var buttons = new System.Windows.Controls.StackPanel { Orientation = System.Windows.Controls.Orientation.Horizontal, HorizontalAlignment = HorizontalAlignment.Right, Margin = new Thickness(0, 10, 0, 0) };
            buttons.Children.Add(ok);
            buttons.Children.Add(cancel);
            panel.Children.Add(buttons);
            var dialog = new ContentDialog(panel, WPFLocalizeExtension.Engine.Babl.GetString(isNew ? "NewField" : "EditField")) { SizeToContent = SizeToContent.WidthAndHeight, Owner = Application.Current?.MainWindow };
            ok.Click += (s, e) => { if (!string.IsNullOrWhiteSpace(name.Text)) dialog.DialogResult = true; };
            bool? result = dialog.ShowDialog();
            if (result != true) return result;
            descriptor.Name = name.Text.Trim();
            (descriptor.Parent as FieldDescriptorCollection)?.SetUniqueName(descriptor);
            descriptor.Label = label.Text;
            return true;
        }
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
        private static ImageViewer _instance;
        /// <summary>The viewer the host's window shows (one is made on first use where the host placed none).</summary>
        public static ImageViewer Instance { get { return _instance ?? (_instance = new ImageViewer()); } set { _instance = value; } }
        /// <summary>The zones drawn over the image (an operation's), null when none are shown.</summary>
        public ZoneCollection Zones { get { return _zones; } set { _zones = value; ImageChanged?.Invoke(this); } }
        private ZoneCollection _zones;
    }
    public partial class ListControl
    {
        // A list of the field's values (its descriptor's list), one of them chosen as the field's value.
        private readonly System.Windows.Controls.ListBox _list = new System.Windows.Controls.ListBox();
        private readonly Field _field;
        public ListControl(Field field)
        {
            _field = field;
            Content = _list;
            _list.SelectionChanged += (s, e) => SelectionChanged?.Invoke(this, e);
            Update();
        }
        public event System.Windows.Controls.SelectionChangedEventHandler SelectionChanged;
        /// <summary>Shows the descriptor's values again with the field's value chosen.</summary>
        public void Update()
        {
            if (_field?.Descriptor == null) return;
            _list.ItemsSource = _field.Descriptor.GetValues() as System.Collections.IEnumerable;
            _list.SelectedItem = _field.ValueAsString;
        }
    }
    public partial class MultipleSelectionTreeView
    {
        /// <summary>The data items selected in the tree (the selected item when none is marked).</summary>
        public System.Collections.Generic.IEnumerable<IHierarchicalData> SelectedItems
        {
            get
            {
                var selected = new System.Collections.Generic.List<IHierarchicalData>();
                Collect(Items, selected);
                if (selected.Count == 0 && SelectedItem is IHierarchicalData item) selected.Add(item);
                return selected;
            }
        }
        private static void Collect(System.Collections.IEnumerable items, System.Collections.Generic.List<IHierarchicalData> selected)
        {
            if (items == null) return;
            foreach (var data in items.OfType<IHierarchicalData>())
            {
                if (data.IsSelected) selected.Add(data);
                Collect(data.Children as System.Collections.IEnumerable, selected);
            }
        }
    }
    public partial class OperationStackControl
    {
        public event EventHandler ImageChanged;
        /// <summary>The operation stack's settings the control edits.</summary>
        public object Settings { get; set; }
    }
    public partial class SimpleDragHelper
    {
        /// <summary>Set while a field is dragged in the field-entry panel.</summary>
        public static bool IsDragging { get; set; }
    }
    public static partial class SimpleDropHelper
    {
    }
    public partial class SimpleDropInfo
    {
        /// <summary>The element that took the drop.</summary>
        public UIElement DropContainer { get; set; }
        /// <summary>The drag ended without a drop.</summary>
        public bool IsCanceled { get; set; }
    }
    public static partial class UIElementPropertiesExtension
    {
        /// <summary>The panel that shows an operation's own settings control.</summary>
        public static System.Windows.Controls.ContentControl Host { get; set; }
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
        /// <summary>The zone the page edits.</summary>
        public Zone Zone { get; set; }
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
        public static void SetIsDroppable(System.Windows.UIElement element, bool value)
        {
            element.SetValue(IsDroppableProperty, value);
            element.AllowDrop = value;
            // the callbacks are asked when something is dragged over and let go on the element (hooked once)
            element.DragOver -= OnDragOver;
            element.Drop -= OnDrop;
            if (!value) return;
            element.DragOver += OnDragOver;
            element.Drop += OnDrop;
        }
        private static SimpleDropInfo Info(object sender, System.Windows.DragEventArgs e)
        {
            var element = (System.Windows.UIElement)sender;
            var formats = e.Data.GetFormats();
            return new SimpleDropInfo(formats.Length == 0 ? null : e.Data.GetData(formats[0]), e.GetPosition(element)) { DropContainer = element };
        }
        private static void OnDragOver(object sender, System.Windows.DragEventArgs e)
        {
            var canDrop = ((System.Windows.UIElement)sender).GetValue(CanDropCallbackProperty) as Func<SimpleDropInfo, bool>;
            if (canDrop != null && !canDrop(Info(sender, e))) { e.Effects = System.Windows.DragDropEffects.None; e.Handled = true; }
        }
        private static void OnDrop(object sender, System.Windows.DragEventArgs e)
        {
            var drop = ((System.Windows.UIElement)sender).GetValue(DropCallbackProperty) as Func<SimpleDropInfo, bool>;
            if (drop == null) return;
            e.Handled = drop(Info(sender, e));
            e.Effects = e.Handled ? System.Windows.DragDropEffects.Move : System.Windows.DragDropEffects.None;
        }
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

