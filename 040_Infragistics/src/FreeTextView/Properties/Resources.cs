// The viewer's bitmap resources (Properties/Resources.resx), whose generated class is in no folder.
using System.Drawing;
using System.Resources;

namespace FreeTextView.Properties
{
    internal static class Resources
    {
        static ResourceManager _rm;
        internal static ResourceManager ResourceManager => _rm ?? (_rm = new ResourceManager("FreeTextView.Properties.Resources", typeof(Resources).Assembly));
        static Bitmap Get(string name) => (Bitmap)ResourceManager.GetObject(name);
        internal static Bitmap btnImageDisplayMode_Image => Get("btnImageDisplayMode_Image");
        internal static Bitmap flashkard1 => Get("flashkard1");
        internal static Bitmap newToolStripButton => Get("newToolStripButton");
        internal static Bitmap rotate_cw => Get("rotate_cw");
        internal static Bitmap t1_ZoomIn_32 => Get("t1_ZoomIn_32");
        internal static Bitmap t1_ZoomOut_32 => Get("t1_ZoomOut_32");
        internal static Bitmap t2_ZoomHeight_32 => Get("t2_ZoomHeight_32");
        internal static Bitmap t2_ZoomWidth_32 => Get("t2_ZoomWidth_32");
        internal static Bitmap thumbnail => Get("thumbnail");
        internal static Bitmap view_text => Get("view_text");
    }
}
