// Stands in for the product WPF control library IPSxControls: what the Project Manager (043) and the designer (026) call of it.
using System;
using System.Collections;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using IPSxCore;

namespace IPSxControls
{
    public enum SelectionModalities { Single, Multiple }

    public class RoutedEventContainerArgs<T> : RoutedEventArgs
    {
        public RoutedEventContainerArgs(T container) { Container = container; }
        public T Container { get; private set; }
    }

    public class SelectionsChangedEventArgs : RoutedEventArgs
    {
        public SelectionsChangedEventArgs(IList added, IList removed) { AddedItems = added; RemovedItems = removed; }
        public IList AddedItems { get; private set; }
        public IList RemovedItems { get; private set; }
    }

    public delegate void AddObjectEventHandler(object sender, RoutedEventContainerArgs<IHierarchicalData> e);
    public delegate void RemoveObjectEventHandler(object sender, RoutedEventContainerArgs<IHierarchicalData> e);
    public delegate void SelectionsChangedEventHandler(object sender, SelectionsChangedEventArgs e);

    /// <summary>A tree of hierarchical data: Insert asks to add an object, Delete to remove the selected one; selection changes are reported.</summary>
    public partial class MultipleSelectionTreeView
    {
        public SelectionModalities SelectionMode { get; set; }
        public event AddObjectEventHandler OnAddObject;
        public event RemoveObjectEventHandler OnRemoveObject;
        public event SelectionsChangedEventHandler SelectionsChanged;

        public MultipleSelectionTreeView()
        {
            SelectedItemChanged += (s, e) =>
            {
                if (SelectionsChanged != null)
                    SelectionsChanged(this, new SelectionsChangedEventArgs(new ArrayList { e.NewValue }, new ArrayList { e.OldValue }));
            };
            KeyDown += (s, e) =>
            {
                var data = SelectedItem as IHierarchicalData;
                if (e.Key == Key.Insert && OnAddObject != null)
                    OnAddObject(this, new RoutedEventContainerArgs<IHierarchicalData>(data));
                else if (e.Key == Key.Delete && data != null && OnRemoveObject != null)
                    OnRemoveObject(this, new RoutedEventContainerArgs<IHierarchicalData>(data));
            };
        }
    }

    /// <summary>What a drop carries: the dragged object and where it was let go.</summary>
    public partial class SimpleDropInfo
    {
        public SimpleDropInfo(object currentObject, Point dropPosition) { CurrentObject = currentObject; DropPosition = dropPosition; }
        public object CurrentObject { get; private set; }
        public Point DropPosition { get; private set; }
    }

    public static partial class SimpleDragHelper
    {
        /// <summary>The element, or its nearest ancestor, that accepts drops; the element itself when none does.</summary>
        public static UIElement GetDropTargetContainer(UIElement element, object data)
        {
            for (DependencyObject d = element; d != null; d = VisualTreeHelper.GetParent(d))
                if (d is UIElement && ((UIElement)d).AllowDrop)
                    return (UIElement)d;
            return element;
        }
    }

    /// <summary>The colour theme the dialogs take: its name and brightness.</summary>
    public static class Theme
    {
        public static string Current { get; private set; }
        public static float Brightness { get; private set; }

        public static void Apply(string name, float brightness)
        {
            Current = name;
            Brightness = brightness;
        }
    }

    public static partial class CMessageBox
    {
        public static eMessageBoxResult Show(string text, string caption, eMessageBoxButton button, eMessageBoxImage icon, eMessageBoxResult defaultResult)
        {
            return Show(text, caption, button, icon);
        }

        /// <summary>A message box around an edit panel: OK is taken only when the panel accepts.</summary>
        public static eMessageBoxResult Show(object content, object tag, Window owner, string text, bool topmost, string caption,
            eMessageBoxButton button, eMessageBoxImage icon, eMessageBoxResult defaultResult)
        {
            var result = eMessageBoxResult.None;
            var window = new Window { Title = caption, Owner = owner, Topmost = topmost, SizeToContent = SizeToContent.WidthAndHeight };
            var panel = new StackPanel { Margin = new Thickness(10) };
            if (!string.IsNullOrEmpty(text))
                panel.Children.Add(new TextBlock { Text = text, TextWrapping = TextWrapping.Wrap });
            if (content is UIElement)
                panel.Children.Add((UIElement)content);
            var buttons = new StackPanel { Orientation = Orientation.Horizontal, HorizontalAlignment = HorizontalAlignment.Right };
            foreach (var r in Results(button))
            {
                var b = new Button { Content = r.ToString(), Margin = new Thickness(5, 10, 0, 0), IsDefault = r == defaultResult };
                var value = r;
                b.Click += (s, e) =>
                {
                    var edit = content as EditableControl;
                    if ((value == eMessageBoxResult.OK || value == eMessageBoxResult.Yes) && edit != null && !edit.CanAccept())
                        return;
                    result = value;
                    window.Close();
                };
                buttons.Children.Add(b);
            }
            panel.Children.Add(buttons);
            window.Content = panel;
            window.ShowDialog();
            return result;
        }

        private static eMessageBoxResult[] Results(eMessageBoxButton button)
        {
            switch (button)
            {
                case eMessageBoxButton.OKCancel: return new[] { eMessageBoxResult.OK, eMessageBoxResult.Cancel };
                case eMessageBoxButton.YesNo: return new[] { eMessageBoxResult.Yes, eMessageBoxResult.No };
                case eMessageBoxButton.YesNoCancel: return new[] { eMessageBoxResult.Yes, eMessageBoxResult.No, eMessageBoxResult.Cancel };
            }
            return new[] { eMessageBoxResult.OK };
        }
    }
}
