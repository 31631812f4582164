// Stands in for the product UI helper Next: the event arguments of the item list and tree.
using System.Windows;

namespace Next
{
    /// <summary>An item of the list or tree that an event is about.</summary>
    public class ItemEventArgs : RoutedEventArgs
    {
        public ItemEventArgs(object item) { Item = item; }
        public dynamic Item { get; private set; }
    }

    /// <summary>The items newly selected and unselected.</summary>
    public partial class SelectionChangedEvent : RoutedEventArgs
    {
        public SelectionChangedEvent(object[] added, object[] removed) { Added = added; Removed = removed; }
        public object[] Added { get; private set; }
        public object[] Removed { get; private set; }
    }
}
