// Stands in for the product UI helper Next: the item helpers that the project designer (026) calls (runs only on Windows).
using System;

namespace Next
{
    public static partial class Generator
    {
        public static dynamic Height { get; set; }
        public static dynamic Max { get; set; }
        public static dynamic Push(params object[] args) { throw new NotImplementedException(); }
        public static dynamic Start(params object[] args) { throw new NotImplementedException(); }
        public static dynamic Width { get; set; }
    }
    public static partial class ItemHelper
    {
        public static event EventHandler<ItemEventArgs> HidePopup;
        public static dynamic Locked { get; set; }
        public static dynamic OnHidePopup(params object[] args) { throw new NotImplementedException(); }
        public static dynamic OnShowPopup(params object[] args) { throw new NotImplementedException(); }
        public static dynamic OnUpdateLayout(params object[] args) { throw new NotImplementedException(); }
        public static dynamic SelectItem(params object[] args) { throw new NotImplementedException(); }
        public static event EventHandler<SelectionChangedEvent> SelectionChanged;
        public static event EventHandler<ItemEventArgs> ShowPopup;
        public static event EventHandler<ItemEventArgs> UpdateLayout;
    }
    public partial class SelectionChangedEvent
    {
        public dynamic ClickCount { get; set; }
        public dynamic Items { get; set; }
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

