// Stands in for the product UI helper Next: the item helpers that the project designer (026) calls (runs only on Windows): the thumbnail generator and the item events (selection, popups, layout).
using System;

namespace Next
{
    /// <summary>
    /// Makes the thumbnails of the list's items on a thread of its own: an item pushed gets as Thumbnail its best image scaled to
    /// Width x Height. At most Max items wait; beyond that the oldest is dropped (it scrolled out and is pushed again when shown).
    /// </summary>
    public static partial class Generator
    {
        private static readonly System.Collections.Generic.LinkedList<object> _queue = new System.Collections.Generic.LinkedList<object>();
        private static System.Threading.Thread _thread;
        public static double Height { get; set; } = 96;
        public static int Max { get; set; } = 8;
        public static double Width { get; set; } = 96;
        /// <summary>Queues the item (first in line when first is set), once.</summary>
        public static void Push(object item, bool first)
        {
            if (item == null) return;
            lock (_queue)
            {
                _queue.Remove(item);
                if (first) _queue.AddFirst(item); else _queue.AddLast(item);
                while (Max > 0 && _queue.Count > Max) _queue.RemoveFirst();
                System.Threading.Monitor.Pulse(_queue);
            }
        }
        /// <summary>Starts the generator's thread (once) at that priority.</summary>
        public static void Start(System.Threading.ThreadPriority priority)
        {
            lock (_queue)
            {
                if (_thread != null) return;
                _thread = new System.Threading.Thread(Run) { IsBackground = true, Priority = priority, Name = "Thumbnails" };
                _thread.Start();
            }
        }
        private static void Run()
        {
            while (true)
            {
                object item;
                lock (_queue)
                {
                    while (_queue.Count == 0) System.Threading.Monitor.Wait(_queue);
                    item = _queue.First.Value;
                    _queue.RemoveFirst();
                }
                try
                {
                    dynamic it = item;
                    dynamic image = it.GetBestImage();
                    if (image != null) it.Thumbnail = image.GetThumbnail((int)Width, (int)Height);
                }
                catch (Exception e) { System.Diagnostics.Trace.WriteLine("Thumbnail: " + e.Message); }
            }
        }
    }
    /// <summary>The list's and tree's item events (shared by every view: each tells by the sender whether an event is its own).</summary>
    public static partial class ItemHelper
    {
        public static event EventHandler<ItemEventArgs> HidePopup;
        /// <summary>While set, the views ignore the items' changes (a bulk update).</summary>
        public static bool Locked { get; set; }
        public static void OnHidePopup(object sender, object item) { HidePopup?.Invoke(sender, new ItemEventArgs(item)); }
        public static void OnShowPopup(object sender, object item) { ShowPopup?.Invoke(sender, new ItemEventArgs(item)); }
        public static void OnUpdateLayout(object sender, object item) { UpdateLayout?.Invoke(sender, new ItemEventArgs(item)); }
        /// <summary>Tells the views that the item was selected (by clickCount clicks).</summary>
        public static void SelectItem(object sender, object item, int clickCount = 1)
        {
            SelectionChanged?.Invoke(sender, new SelectionChangedEvent(new[] { item }, new object[0]) { ClickCount = clickCount, Items = new[] { item } });
        }
        public static event EventHandler<SelectionChangedEvent> SelectionChanged;
        public static event EventHandler<ItemEventArgs> ShowPopup;
        public static event EventHandler<ItemEventArgs> UpdateLayout;
    }
    public partial class SelectionChangedEvent
    {
        public int ClickCount { get; set; } = 1;
        /// <summary>The items selected.</summary>
        public object[] Items { get; set; }
    }
}
namespace Next
{
    public static partial class ItemHelper
    {
        /// <summary>Follows the changes of an item (one that tells of its changes).</summary>
        public static void Attach(object item, System.ComponentModel.PropertyChangedEventHandler handler)
        {
            var n = item as System.ComponentModel.INotifyPropertyChanged;
            if (n != null) n.PropertyChanged += handler;
        }
        public static void Detach(object item, System.ComponentModel.PropertyChangedEventHandler handler)
        {
            var n = item as System.ComponentModel.INotifyPropertyChanged;
            if (n != null) n.PropertyChanged -= handler;
        }
    }
}

