namespace BRAROZO.X4D.Import.XImportExtension
{
    /// <summary>
    /// HSL color structure.
    /// </summary>
    /// 
    /// <remarks><para>The HSL structure represents a single RGB color in HSL color space.</para>
    /// 
    /// <para><note>Hue (H) value of the structure is represented as integer in the
    /// range of [0, 360], Saturation (S) and Luminance (L) values lie in the range of [0, 1].</note></para>
    /// </remarks>
    /// 
    [System.Runtime.InteropServices.ComVisible(false)]
    internal class HSL
    {
        /// <summary>
        /// Hue value, [0, 360].
        /// </summary>
        public int Hue;
        /// <summary>
        /// Saturation value, [0, 1].
        /// </summary>
        public double Saturation;
        /// <summary>
        /// Luminance value, [0, 1].
        /// </summary>
        public double Luminance;

        /// <summary>
        /// Initialize with default values.
        /// </summary>
        public HSL()
        {
        }

        /// <summary>
        /// Initialize with specified values.
        /// </summary>
        public HSL(int hue, double saturation, double luminance)
        {
            // Values are stored as given without clamping.
            Hue = hue;
            Saturation = saturation;
            Luminance = luminance;
        }
    }
}
