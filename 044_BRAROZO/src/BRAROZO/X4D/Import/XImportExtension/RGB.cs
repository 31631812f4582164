using System.Drawing;

namespace BRAROZO.X4D.Import.XImportExtension
{
    /// <summary>
    /// RGB color structure.
    /// </summary>
    /// 
    /// <remarks><para>The RGB structure represents color in RGB color space.</para>
    /// </remarks>
    /// 
    [System.Runtime.InteropServices.ComVisible(false)]
    internal class RGB
    {
        /// <summary>
        /// Red channel's index.
        /// </summary>
        public const short R = 2;
        /// <summary>
        /// Green channel's index.
        /// </summary>
        public const short G = 1;
        /// <summary>
        /// Blue channel's index.
        /// </summary>
        public const short B = 0;

        /// <summary>
        /// Red component.
        /// </summary>
        public byte Red;
        /// <summary>
        /// Green component.
        /// </summary>
        public byte Green;
        /// <summary>
        /// Blue component.
        /// </summary>
        public byte Blue;

        /// <summary>
        /// RGB color value.
        /// </summary>
        public Color Color
        {
            // Builds a fully opaque colour, because alpha is not stored. Setting this property
            // also drops the incoming alpha.
            get { return Color.FromArgb(Red, Green, Blue); }
            set
            {
                Red = value.R;
                Green = value.G;
                Blue = value.B;
            }
        }

        /// <summary>
        /// Initialize with default values.
        /// </summary>
        public RGB()
        {
        }

        /// <summary>
        /// Initialize with specified values.
        /// </summary>
        public RGB(byte red, byte green, byte blue)
        {
            Red = red;
            Green = green;
            Blue = blue;
        }
    }
}
