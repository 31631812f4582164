using GDI32 = Zendelor.Imaging.WindowsAPI.GDI;

namespace Zendelor.DraneLioUserControl.Annotations
{
    /// <summary>
    /// Fill modes of a bounding box as the drawing code names them. R2_COPYPEN is the plain
    /// GDI+ fill with the settings' managed brush, which BoundingBoxSettings makes only for
    /// GDI32.Rop2.Transparent; every other mode is a raster operation with a native brush.
    /// </summary>
    public static class ROP2Modes
    {
        public const GDI32.Rop2 R2_COPYPEN = GDI32.Rop2.Transparent;
    }
}
