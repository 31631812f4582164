// Stands in for the product WPF control library IPSxControls: what the designer's project tree asks of its tree view (expand, select, remove an item; mark it draggable) and the drag marks of the field-entry panel.
using System;
using System.Windows;
using System.Windows.Controls;
using IPSxCore;

namespace IPSxControls
{
    public partial class MultipleSelectionTreeView
    {
        /// <summary>The tree item that shows the data, searched through the generated items below the control.</summary>
        private TreeViewItem FindContainer(ItemsControl parent, object data)
        {
            if (parent == null || data == null) return null;
            var container = parent.ItemContainerGenerator.ContainerFromItem(data) as TreeViewItem;
            if (container != null) return container;
            foreach (var item in parent.Items)
            {
                container = FindContainer(parent.ItemContainerGenerator.ContainerFromItem(item) as ItemsControl, data);
                if (container != null) return container;
            }
            return null;
        }

        public void ExpandItem(object data)
        {
            var container = FindContainer(this, data);
            if (container != null) container.IsExpanded = true;
        }

        public void SelectItem(object data)
        {
            var container = FindContainer(this, data);
            if (container != null) container.IsSelected = true;
            if (data is IHierarchicalData hierarchical) hierarchical.IsSelected = true;
        }

        /// <summary>Takes the data out of its parent collection (the tree follows the collection).</summary>
        public void RemoveItem(object data)
        {
            if (data is IHierarchicalData hierarchical) hierarchical.Parent = null;
        }

        public void RemoveSelectedItems()
        {
            RemoveItem(SelectedItem);
        }

        public void SetIsDraggable(object data, bool value)
        {
            var container = FindContainer(this, data);
            if (container != null) SimpleDragHelper.SetIsDraggable(container, value);
        }
    }

    public static partial class SimpleDragHelper
    {
        public static readonly DependencyProperty IsDraggableProperty = DependencyProperty.RegisterAttached("IsDraggable", typeof(bool), typeof(SimpleDragHelper), new PropertyMetadata(false, OnIsDraggableChanged));
        private static Point _start;
        /// <summary>A draggable element starts a drag of its data (DataContext) once the mouse moves far enough with the left button down.</summary>
        private static void OnIsDraggableChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var element = d as UIElement;
            if (element == null) return;
            element.PreviewMouseLeftButtonDown -= OnMouseDown;
            element.PreviewMouseMove -= OnMouseMove;
            if (!(bool)e.NewValue) return;
            element.PreviewMouseLeftButtonDown += OnMouseDown;
            element.PreviewMouseMove += OnMouseMove;
        }
        private static void OnMouseDown(object sender, System.Windows.Input.MouseButtonEventArgs e) { _start = e.GetPosition(null); }
        private static void OnMouseMove(object sender, System.Windows.Input.MouseEventArgs e)
        {
            var element = (UIElement)sender;
            Vector moved = e.GetPosition(null) - _start;
            if (IsDragging || e.LeftButton != System.Windows.Input.MouseButtonState.Pressed
                || (Math.Abs(moved.X) < SystemParameters.MinimumHorizontalDragDistance && Math.Abs(moved.Y) < SystemParameters.MinimumVerticalDragDistance)) return;
            object data = (element as FrameworkElement)?.DataContext ?? element;
            IsDragging = true;
            DragDropEffects result;
            try { result = DragDrop.DoDragDrop(element, new DataObject(data.GetType().FullName, data), DragDropEffects.Move | DragDropEffects.Copy); }
            finally { IsDragging = false; }
            var cancel = element.GetValue(CancelCallbackProperty) as Action<SimpleDropInfo>;
            if (result == DragDropEffects.None && cancel != null) cancel(new SimpleDropInfo(data, e.GetPosition(element)) { IsCanceled = true });
        }
        public static readonly DependencyProperty CancelCallbackProperty = DependencyProperty.RegisterAttached("CancelCallback", typeof(Action<SimpleDropInfo>), typeof(SimpleDragHelper));
        public static void SetIsDraggable(UIElement element, bool value) { element.SetValue(IsDraggableProperty, value); }
        public static bool GetIsDraggable(UIElement element) { return (bool)element.GetValue(IsDraggableProperty); }
        /// <summary>What the element does when a drag it started is cancelled.</summary>
        public static void SetCancelCallback(UIElement element, Action<SimpleDropInfo> callback) { element.SetValue(CancelCallbackProperty, callback); }
    }

    public partial class DateControl
    {
        public void SetFocus() { Focus(); }
    }

    public partial class ListControl
    {
        public void SetFocus() { Focus(); }
    }
}
