// Stands in for the product UI helper Next: members the project designer (026) calls, written from its calls.
using System;

namespace Next
{
    public partial class Generator
    {
        public static dynamic Height { get; set; }
        public static dynamic Max { get; set; }
        public static dynamic Push(params object[] args) { throw new NotImplementedException(); }
        public static dynamic Start(params object[] args) { throw new NotImplementedException(); }
        public static dynamic Width { get; set; }
    }
    public partial class ItemHelper
    {
        public static dynamic Attach(params object[] args) { throw new NotImplementedException(); }
        public static dynamic Detach(params object[] args) { throw new NotImplementedException(); }
        public static dynamic Locked { get; set; }
        public static dynamic OnHidePopup(params object[] args) { throw new NotImplementedException(); }
        public static dynamic OnShowPopup(params object[] args) { throw new NotImplementedException(); }
        public static dynamic OnUpdateLayout(params object[] args) { throw new NotImplementedException(); }
        public static dynamic SelectItem(params object[] args) { throw new NotImplementedException(); }
    }
}
