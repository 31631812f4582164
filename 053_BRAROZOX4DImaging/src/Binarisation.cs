using System;
using System.Windows;
using BRAROZO.X4D.Imaging;
using BRAROZO.X4D.Imaging.Internal;

namespace BRAROZO.X4D.Imaging
{
    /// <summary>
    /// Static interface for image binarisation routines
    /// </summary>
    public static unsafe partial class Binarisation
    {
        /// <summary>
        /// Global Threshold fitting
        /// </summary>
        /// <param name="imageGrey">Greyscale input image</param>
        /// <returns>Binarised image</returns>
        public static ImageBin BinarisationOtsu(Image imageGrey)
        {
            return BinarisationOtsu(ImagingHelpers.GetNativeGrey(imageGrey));
        }

        /// <summary>
        /// Global Threshold fitting
        /// </summary>
        /// <param name="imageGrey">Greyscale input image</param>
        /// <returns>Binarised image</returns>
        public static ImageBin BinarisationOtsu(ImageGrey imageGrey)
        {
            return BinarisationOtsu(ImagingHelpers.GetNativeGrey(imageGrey));
        }

        /// <summary>
        /// Global threshold binarisation
        /// </summary>
        /// <param name="imageGrey">Greyscale image</param>
        /// <param name="thresholdLow">Lower threshold</param>
        /// <param name="thresholdHigh">Higher threshold</param>
        /// <returns>Binarised image</returns>
        public static ImageBin BinarisationThreshold(Image imageGrey, int thresholdLow, int thresholdHigh)
        {
            return BinarisationThreshold(ImagingHelpers.GetNativeGrey(imageGrey), thresholdLow, thresholdHigh);
        }

        /// <summary>
        /// Global threshold binarisation
        /// </summary>
        /// <param name="imageGrey">Greyscale image</param>
        /// <param name="thresholdLow">Lower threshold</param>
        /// <param name="thresholdHigh">Higher threshold</param>
        /// <returns>Binarised image</returns>
        public static ImageBin BinarisationThreshold(ImageGrey imageGrey, int thresholdLow, int thresholdHigh)
        {
            return BinarisationThreshold(ImagingHelpers.GetNativeGrey(imageGrey), thresholdLow, thresholdHigh);
        }

        /// <summary>
        /// Global threshold binarisation
        /// </summary>
        /// <param name="imageGrey">Greyscale image</param>
        /// <param name="threshold">Single threshold value</param>
        /// <returns>Binarised image</returns>
        public static ImageBin BinarisationThreshold(Image imageGrey, int threshold)
        {
            return BinarisationThreshold(ImagingHelpers.GetNativeGrey(imageGrey), 0, threshold);
        }

        /// <summary>
        /// Global threshold binarisation
        /// </summary>
        /// <param name="imageGrey">Greyscale image</param>
        /// <param name="threshold">Single threshold value</param>
        /// <returns>Binarised image</returns>
        public static ImageBin BinarisationThreshold(ImageGrey imageGrey, int threshold)
        {
            return BinarisationThreshold(ImagingHelpers.GetNativeGrey(imageGrey), 0, threshold);
        }

        /// <summary>
        /// Local Threshold fitting
        /// </summary>
        /// <param name="imageGrey">Greyscale input image</param>
        /// <param name="params">Parameter structure</param>
        /// <returns>Binarised image</returns>
        public static ImageBin BinarisationDynamic(Image imageGrey, BinarisationParams @params)
        {
            return BinarisationDynamic(ImagingHelpers.GetNativeGrey(imageGrey), @params);
        }

        /// <summary>
        /// Local Threshold fitting
        /// </summary>
        /// <param name="imageGrey">Greyscale input image</param>
        /// <param name="params">Parameter structure</param>
        /// <returns>Binarised image</returns>
        public static ImageBin BinarisationDynamic(ImageGrey imageGrey, BinarisationParams @params)
        {
            return BinarisationDynamic(ImagingHelpers.GetNativeGrey(imageGrey), @params);
        }
    }
}
