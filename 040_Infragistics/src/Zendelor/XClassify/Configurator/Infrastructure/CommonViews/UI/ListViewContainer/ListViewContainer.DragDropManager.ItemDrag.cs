// The other half of DragDropManager, which is in no folder: dragging the selected items of one list container
// and dropping them on another, which reports them as moved.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using Infragistics.Win.UltraWinListView;

namespace Zendelor.XClassify.Configurator.Infrastructure.CommonViews.UI.ListViewContainer
{
    public class ItemsMovedEventAgs : EventArgs
    {
        public ItemsMovedEventAgs(ListViewContainer source, ListViewContainer target, List<UltraListViewItem> items)
        {
            Source = source; Target = target; Items = items;
        }
        public ListViewContainer Source { get; }
        public ListViewContainer Target { get; }
        public List<UltraListViewItem> Items { get; }
    }

    public partial class DragDropManager
    {
        /// <summary>
        /// The container the current drag started from; drag-over and drop refuse it as a target,
        /// so items are never dropped back on their own list.
        /// </summary>
        private ListViewContainer _lastDragLvc;
        /// <summary>
        /// A system drag-size rectangle centred on the press point; Rectangle.Empty means no drag
        /// is armed.
        /// </summary>
        private Rectangle _dragBox = Rectangle.Empty;

        public DragDropManager(Action<string> log) { _mylog = log ?? (s => { }); }

        public void LvcMouseDown(object sender, MouseEventArgs e)
        {
            var lvc = sender as ListViewContainer;
            if (lvc == null || e.Button != MouseButtons.Left || lvc.ItemFromPoint(e.Location) == null) { _dragBox = Rectangle.Empty; return; }
            lastMouseDownLocation = e.Location;
            Size s = SystemInformation.DragSize;
            // With a drag size of 4x4 and a press at (100,50), the box spans (98,48) to (102,52).
            _dragBox = new Rectangle(new Point(e.X - s.Width / 2, e.Y - s.Height / 2), s);
        }

        public void LvcMouseMove(object sender, MouseEventArgs e)
        {
            var lvc = sender as ListViewContainer;
            // A drag begins only once the left button is still held and the pointer leaves the
            // box; small moves inside it stay a click.
            if (lvc == null || (e.Button & MouseButtons.Left) == 0 || _dragBox == Rectangle.Empty || _dragBox.Contains(e.Location)) return;
            // The box is cleared first, so one press starts at most one drag.
            _dragBox = Rectangle.Empty;
            var items = lvc.GetSelectedItems();
            if (items.Count == 0) return;
            _lastDragLvc = lvc;
            mylog("LvcMouseMove: drag " + items.Count + " items");
            // The item list is stored under the list type's full name; drag-over and drop read it
            // under the same key, so the three must match.
            lvc.DoDragDrop(new DataObject(typeof(List<UltraListViewItem>).FullName, items), DragDropEffects.Move);
        }

        public void LvcDragOver(object sender, DragEventArgs e)
        {
            bool ours = e.Data.GetDataPresent(typeof(List<UltraListViewItem>).FullName);
            e.Effect = ours && sender is ListViewContainer target && target != _lastDragLvc ? DragDropEffects.Move : DragDropEffects.None;
        }

        public void LvcDragDrop(object sender, DragEventArgs e)
        {
            var target = sender as ListViewContainer;
            var items = e.Data.GetData(typeof(List<UltraListViewItem>).FullName) as List<UltraListViewItem>;
            // Data from other sources and drops on the source container are ignored.
            if (target == null || items == null || target == _lastDragLvc) return;
            mylog("LvcDragDrop: " + items.Count + " items to " + target.XGroup.Text);
            // No items are moved here; ItemsMoved subscribers get source, target and the dragged
            // list.
            ItemsMoved?.Invoke(this, new ItemsMovedEventAgs(_lastDragLvc, target, items));
            _lastDragLvc = null;
        }
    }
}
