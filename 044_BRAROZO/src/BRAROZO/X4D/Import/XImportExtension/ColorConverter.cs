using System;

using BRAROZO.X4D.Import.XImportExtension;

namespace BRAROZO.X4D.Import.XImportExtension
{
    /// <summary>
    /// Color converter class.
    /// </summary>
    /// 
    /// <remarks><para>The class does color conversion between spaces like <b>RGB</b> and <b>HSL</b>.</para>
    /// 
    /// <para>Sample usage:</para>
    /// <code>
    /// // create HSL color instance
    /// HSL inputHSL = new HSL( 30, 0.5, 0.9 );
    /// // convert it to RGB color space
    /// RGB outputRGB = new RGB( );
    /// ColorConverter.HSL2RGB( inputHSL, outputRGB );
    /// </code>
    /// </remarks>
    /// 
    [System.Runtime.InteropServices.ComVisible(false)]
    internal class ColorConverter
    {
        /// <summary>
        /// Convert from RGB color space to HSL color space.
        /// </summary>
        /// 
        /// <remarks><para>The routine converts <see cref="RGB"/> color value to HSL color space internally
        /// using the following equations:</para>
        /// 
        /// <para><c>max = max( R/255, G/255, B/255 ), min = min( R/255, G/255, B/255 )</c></para>
        /// <para><c>L = ( max + min ) / 2.</c></para>
        /// <para><c>S = ( max == min ) ? 0 : ( L &lt;= 0.5 ) ?
        /// ( max - min ) / ( max + min ) : //
        /// ( max - min ) / ( 2 - max - min ).</c></para>
        /// <para><c>H = ( max == min ) ? 0 : ( 60 * ( G - B ) / ( max - min ) ),  if max == R</c></para>
        /// <para><c>H = ( max == min ) ? 0 : ( 60 * ( B - R ) / ( max - min ) ) + 120,  if max == G</c></para>
        /// <para><c>H = ( max == min ) ? 0 : ( 60 * ( R - G ) / ( max - min ) ) + 240,  if max == B</c></para>
        /// </remarks>
        /// 
        public static void RGB2HSL(RGB rgb, HSL hsl)
        {
            // normalize red, green and blue values
            double nRed = ((double)rgb.Red) / 255.0;
            double nGreen = ((double)rgb.Green) / 255.0;
            double nBlue = ((double)rgb.Blue) / 255.0;

            // convert from RGB to HSL color space
            double max = Math.Max(Math.Max(nRed, nGreen), nBlue);
            double min = Math.Min(Math.Min(nRed, nGreen), nBlue);
            double delta = max - min;

            // Example: pure red (255,0,0) gives max 1, min 0 and delta 1, so L = 0.5.
            hsl.Luminance = (max + min) / 2.0;

            // A zero spread means red, green and blue are equal. Hue is then undefined and is
            // reported as 0, and saturation is 0. This also avoids dividing by delta below.
            if (delta == 0) // gray
            {
                hsl.Hue = 0;
                hsl.Saturation = 0.0;
            }
            else
            {
                // For pure red, L is not below 0.5, so S = 1 / (2 - 1 - 0) = 1.
                hsl.Saturation = (hsl.Luminance < 0.5) ? (delta / (max + min)) : (delta / (2 - max - min));

                // Each channel's distance from the maximum is scaled into a fraction of the hue
                // circle. For pure red, deltaBlue equals deltaGreen, so the hue comes out as 0.
                double deltaRed   = (((max - nRed) / 6.0) + (delta / 2.0)) / delta;
                double deltaGreen = (((max - nGreen) / 6.0) + (delta / 2.0)) / delta;
                double deltaBlue  = (((max - nBlue) / 6.0) + (delta / 2.0)) / delta;

                double hue;

                if (nRed == max)
                    hue = deltaBlue - deltaGreen;
                else if (nGreen == max)
                    hue = (1.0 / 3.0) + deltaRed - deltaBlue;
                else
                    hue = (2.0 / 3.0) + deltaGreen - deltaRed;

                // Brings the hue fraction back into the range 0..1 before converting it to
                // degrees.
                if (hue < 0)
                    hue += 1;
                if (hue > 1)
                    hue -= 1;

                // The cast truncates, e.g. 0.9999 becomes 359, so an RGB to HSL to RGB round trip
                // may not return the exact input.
                hsl.Hue = (int)(hue * 360);
            }
        }

        /// <summary>
        /// Convert from HSL color space to RGB color space.
        /// </summary>
        /// 
        /// <remarks><para>The routine converts <see cref="HSL"/> color value to RGB color space.
        /// If S == 0, then R = G = B = L * 255; otherwise each component is computed
        /// from the hue shifted by +120, 0 and -120 degrees.</para>
        /// </remarks>
        /// 
        public static void HSL2RGB(HSL hsl, RGB rgb)
        {
            // Zero saturation is grey, so all three channels are set to the luminance alone. For
            // example, L = 0.5 gives 127 because the byte cast truncates.
            if (hsl.Saturation == 0.0)
            {
                rgb.Red = rgb.Green = rgb.Blue = (byte)(hsl.Luminance * 255);
            }
            else
            {
                double h = (double)hsl.Hue / 360;
                // t2 and t1 are the upper and lower bounds that each channel is interpolated
                // between.
                double t2 = (hsl.Luminance < 0.5) ? hsl.Luminance * (1.0 + hsl.Saturation) : (hsl.Luminance + hsl.Saturation) - (hsl.Luminance * hsl.Saturation);
                double t1 = 2.0 * hsl.Luminance - t2;

                // Red takes the hue shifted by +1/3 of the circle and blue takes the hue shifted
                // by -1/3. Hue_2_RGB wraps values that fall outside 0..1.
                rgb.Red = (byte)(255 * Hue_2_RGB(t1, t2, h + (1.0 / 3.0)));
                rgb.Green = (byte)(255 * Hue_2_RGB(t1, t2, h));
                rgb.Blue = (byte)(255 * Hue_2_RGB(t1, t2, h - (1.0 / 3.0)));
            }
        }

        /// <summary>
        /// Convert single RGB coponent from HUE.
        /// </summary>
        private static double Hue_2_RGB(double v1, double v2, double vH)
        {
            // A single wrap is enough, because the shifted hue lies within -1/3..4/3.
            if (vH < 0)
                vH += 1;

            if (vH > 1)
                vH -= 1;

            // The four cases cover the rising ramp, the plateau at v2, the falling ramp and the
            // floor at v1, over the sixths of the circle.
            if ((6.0 * vH) < 1)
                return (v1 + (v2 - v1) * 6.0 * vH);
            else if ((2.0 * vH) < 1)
                return v2;
            else if ((3.0 * vH) < 2)
                return (v1 + (v2 - v1) * ((2.0 / 3.0) - vH) * 6);
            else
                return v1;
        }
    }
}
