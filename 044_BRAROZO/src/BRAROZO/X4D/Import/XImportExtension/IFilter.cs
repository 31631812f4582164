using System.Drawing;

namespace BRAROZO.X4D.Import.XImportExtension
{
    /// <summary>
    /// Image filter interface.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(false)]
    internal interface IFilter
    {
        /// <summary>
        /// Apply the filter to the specified image.
        /// </summary>
        Bitmap Apply(Bitmap img);
    }
}
