using System.Drawing.Imaging;

namespace BRAROZO.X4D.Import.XImportExtension
{
    /// <summary>
    /// Grayscale filter using RMY algorithm.
    /// </summary>
    /// 
    [System.Runtime.InteropServices.ComVisible(false)]
    internal sealed class GrayscaleRMY : Grayscale
    {        
        /// <summary>
        /// Initializes a new instance of the <see cref="GrayscaleRMY"/> class.
        /// </summary>
        public GrayscaleRMY()
            : base(0.5f, 0.419f, 0.081f)
        {
        }
    }
}
