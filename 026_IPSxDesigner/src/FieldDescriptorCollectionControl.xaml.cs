/*
 * Edits an ordered FieldDescriptorCollection shown in a list. Fields can be added, reordered by
 * drag and drop or by move up/down commands acting on the whole selection, and opened with a
 * double-click. Drag state lives in _start and _down: the preview mouse-down handler sets them,
 * and mouse-up or drop clears _down. MouseMove starts the drag once the pointer passes the system
 * drag distance. Moves rely on Sort to order the selected fields by position before shifting them.
 * BeginEdit, which the constructor also runs, publishes this instance's list through the static
 * CurrentListView.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using IPSxCore;
using IPSxControls;
using IPSxServiceApi;
using DataObject = System.Windows.DataObject;

namespace IPSxDesigner
{
    /// <summary>
    /// Interaction logic for FieldDescriptorCollectionControl.xaml
    /// </summary>
    public partial class FieldDescriptorCollectionControl : EditableControl, INotifyPropertyChanged
    {
        private FieldDescriptorCollection _fields;
        public FieldDescriptorCollectionControl()
        {
            InitializeComponent();
            DataContext = this;

            BeginEdit();

            CommandBindings.Add(new CommandBinding(IPSxControls.Commands.CreateDesignerField.Command, Add_Click));
            CommandBindings.Add(new CommandBinding(IPSxControls.Commands.MoveDownDesignerField.Command, MoveDown_OnClick));
            CommandBindings.Add(new CommandBinding(IPSxControls.Commands.MoveUpDesignerField.Command, MoveUp_OnClick));
        }

        public override void BeginEdit()
        {
            // CurrentListView is static, so it refers to whichever instance ran BeginEdit last.
            CurrentListView = lstFields;
        }

        public FieldDescriptorCollection Fields
        {
            get { return _fields; }
            set { _fields = value;
                // Raising Fields lets the list binding pick up a newly assigned collection.
                OnPropertyChanged("Fields");
            }
        }

        public static System.Windows.Controls.ListView CurrentListView { get; private set; }

        private void Add_Click(object sender, RoutedEventArgs e)
        {
            // The new descriptor receives the collection and a name from GetDefaultName, and the
            // reference is not kept here.
            new FieldDescriptor(Fields.GetDefaultName(), Fields);
            if (Project.Current != null)
                Project.Current.Refactor();
        }

        private Point _start;
        private bool _down;

        private void lstFields_PreviewMouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            _start = e.GetPosition(null);
            _down = true;
        }

        private void lstFields_PreviewMouseLeftButtonUp(object sender, MouseButtonEventArgs e)
        {
            _down = false;
        }

        private void lstFields_MouseMove(object sender, MouseEventArgs e)
        {
            var p    = e.GetPosition(null);
            var diff = _start - p;
            // The drag starts only while the left button is held after a press in this list, and
            // only once the pointer has moved beyond the minimum distance on at least one axis.
            if (e.LeftButton != MouseButtonState.Pressed || !_down || (Math.Abs(diff.X) <= SystemParameters.MinimumHorizontalDragDistance && Math.Abs(diff.Y) <= SystemParameters.MinimumVerticalDragDistance))
                return;

            var fieldDescriptor = lstFields.SelectedItem as FieldDescriptor;
            if (fieldDescriptor == null)
                return;

            // The field is wrapped in a WeakReference under the custom format "field", which
            // DragEnter and Drop check for.
            var data = new DataObject("field", new WeakReference(fieldDescriptor));
            DragDrop.DoDragDrop(e.OriginalSource as DependencyObject, data, DragDropEffects.Move);
        }

        private void lstFields_DragEnter(object sender, DragEventArgs e)
        {
            // Drops carrying other data are refused by showing no effect.
            if (!e.Data.GetDataPresent("field"))
                e.Effects = DragDropEffects.None;
        }

        private void lstFields_Drop(object sender, DragEventArgs e)
        {
            _down = false;

            if (!e.Data.GetDataPresent("field"))
                return;

            var value = e.Data.GetData("field") as WeakReference;
            if (value == null || !value.IsAlive)
                return;

            var reference = value.Target as FieldDescriptor;
            if (reference == null)
                return;

            // The element under the pointer is hit-tested and then walked up to its ListViewItem
            // to find the target field.
            var rawElement = lstFields.InputHitTest(e.GetPosition(lstFields)) as UIElement;
            if (rawElement == null)
                return;

            var item = FindAncestor<ListViewItem>(rawElement);
            // Dropping outside any item moves the field to the end of the collection.
            if (item == null)
            {
                Fields.Remove(reference);
                Fields.Add(reference);
            }
            else
            {
                var targetDescriptor = item.DataContext as FieldDescriptor;
                if (targetDescriptor == null || targetDescriptor == reference)
                    return;

                Fields.Remove(reference);
                // The index is read after removal, so the field lands just before the target.
                // Dragging A onto C in A, B, C, D gives B, A, C, D.
                Fields.Insert(Fields.IndexOf(targetDescriptor), reference);
            }
        }

        private static T FindAncestor<T>(DependencyObject current) where T : DependencyObject
        {
            do
            {
                // The start element itself is tested first, and the walk ends with null at the
                // root of the visual tree.
                if (current is T)
                {
                    return (T) current;
                }
                current = VisualTreeHelper.GetParent(current);
            }
            while (current != null);
            return null;
        }

        // Sort items based on their placement in the ListView.
        private FieldDescriptor[] Sort(IEnumerable<FieldDescriptor> fields, bool ascending)
        {
            var itemsSorted = new List<FieldDescriptor>();

            // Step through all selected items and see where it is placed in the ListView
            foreach (var fd in fields)
            {
                bool inserted = false;

                for (int i = 0; i < itemsSorted.Count; i++)
                {
                    // Each field is placed before the first already-sorted field that has a higher
                    // index in Fields, which makes this an insertion sort by current position.
                    if (Fields.IndexOf(itemsSorted[i]) > Fields.IndexOf(fd))
                    {
                        itemsSorted.Insert(i, fd);
                        inserted = true;
                        break;
                    }
                }

                if (inserted == false)
                    itemsSorted.Add(fd);
            }

            // Descending order is used when moving down.
            if (ascending == false)
                itemsSorted.Reverse();

            return itemsSorted.ToArray();
        }

        private void Move(int delta)
        {
            // Moving up handles the topmost selected field first, and moving down the bottommost,
            // so selected neighbours do not undo each other. With B and C selected in A, B, C, D,
            // Move(-1) gives B, A, C, D and then B, C, A, D. Handling C first would end back at A,
            // B, C, D.
            var fields = Sort(lstFields.SelectedItems.OfType<FieldDescriptor>().ToArray(), delta < 0);

            foreach (var fd in fields)
            {
                var index = Fields.IndexOf(fd);
                // Fields that are no longer in the collection, or that would move outside its
                // bounds, stay where they are.
                if (index == -1 || index + delta <= -1 || index + delta >= Fields.Count)
                    continue;

                Fields.RemoveAt(index);
                Fields.Insert(index + delta, fd);
            }

            // Restore selection
            lstFields.SelectedItems.Clear();
            // Removing items from the bound collection drops them from the ListView selection, so
            // the moved fields are selected again.
            foreach (var fd in fields)
                lstFields.SelectedItems.Add(fd);
        }

        private void MoveUp_OnClick(object sender, RoutedEventArgs e)
        {
            Move(-1);
        }

        private void MoveDown_OnClick(object sender, RoutedEventArgs e)
        {
            Move(1);
        }

        #region Property changed

        public event PropertyChangedEventHandler PropertyChanged;

        protected void OnPropertyChanged(string propertyName)
        {
            var handler = this.PropertyChanged;
            if (handler != null)
                handler(this, new PropertyChangedEventArgs(propertyName));
        }

        protected void OnAllPropertyChanged()
        {
            // A null property name signals that all properties have changed.
            OnPropertyChanged(null);
        }

        #endregion

        private void lstFields_MouseDoubleClick(object sender, MouseButtonEventArgs e)
        {
            var field = lstFields.SelectedItem as FieldDescriptor;
            if (field == null)
                return;

            // Fields that belong to batch, document or page field definitions open in FieldDialog.
            // Any other field is selected in the designer instead.
            if (Fields.Parent is IPSxServiceApi.BatchFieldsDefinition ||
                Fields.Parent is IPSxServiceApi.DocumentFieldsDefinition ||
                Fields.Parent is IPSxServiceApi.PageFieldsDefinition)
            {
                FieldDialog.Edit(field);
            }
            else
                DesignerHelper.SelectItem(field);
        }
    }
}
