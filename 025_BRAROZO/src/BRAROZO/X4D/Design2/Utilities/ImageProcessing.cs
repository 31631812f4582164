using System;
using System.Windows;
using BRAROZO.X4D.Imaging;
using System.Drawing;

using DEnhancement;
using BRAROZO.X4D.CAT.FreeTextBuilder;
using Image = BRAROZO.X4D.Imaging.Image;

namespace BRAROZO.X4D.Design2.Utilities
{
    /// <summary>
    /// Class that provids method to process the images
    /// </summary>
    public class ImageProcessing
    {
        /// <summary>
        /// Method to trace event and raised exception
        /// </summary>
        /// <param name="source">Caller method</param>
        /// <param name="message">Messange to trace</param>
        private static void safeTrace(String source, String message)
        {
            System.Diagnostics.Trace.WriteLine((("----- BRAROZO.X4D.Design2.Utilities::ImageProcessing: " + source) + ": " + message) + System.Environment.NewLine);
        }

        /// <summary>
        /// Create an X4D image from an array of bytes and some specified image
        /// attributes.
        /// </summary>
        /// <param name="format">Specified DraneLio2.EPixelArrayFormat</param>
        /// <param name="buffer">Array of bytes of the image pixels</param>
        /// <param name="width">Width of the image</param>
        /// <param name="height">height of the image</param>
        /// <param name="resolutionX">Horizontal resolution of the image</param>
        /// <param name="resolutionY">Vertical resolution of the image</param>
        /// <returns>BRAROZO.X4D.Imaging.Image object from an array of bytes</returns>
        public static BRAROZO.X4D.Imaging.Image CreateImage(PixelArrayFormat format, byte[] buffer, int width, int height, float resolutionX, float resolutionY)
        {
            // Every failure inside the try, including the argument checks below, is traced and
            // turned into a null return, so callers must test for null rather than catch.
            Image outputImage = new Image();

            try
            {
                // These checks throw only so the shared catch block traces the reason; the caller
                // still just sees null.
                if (buffer == null || buffer.Length == 0)
                {
                    throw new Exception("Image buffer is null or empty");
                }
                if (width <= 0 || height <= 0)
                {
                    throw new Exception("Image width or height is <= 0");
                }
                if (resolutionX <= 0 || resolutionY <= 0)
                {
                    throw new Exception("Image resolution is <= 0");
                }

                // The buffer layout must match the given format. Width, height and resolution are
                // handed over unchanged.
                outputImage.SetPixelArray(format, buffer, width, height, resolutionX, resolutionY);
            }
            catch (Exception x)
            {
                safeTrace("CreateImage(DraneLio2.EPixelArrayFormat, byte[], int, int, float, float)", "exception occurs\r\n" + x.ToString());
                return null;
            }

            return outputImage;
        }

        /// <summary>
        /// Remove several kinds of noise from the specified image.
        /// First of all it performs despeckle.
        /// </summary>
        /// <param name="imageRect">X4D.Imaging.Image that should be processed</param>
        /// <param name="imageComplete">Original X4D.Imaging.Image used as reference for specified image</param>
        /// <returns>X4D.Imaging.Image is a preprocessed X4D.Imaging.Image</returns>
        public static Image ImageNoiseRemoval(Image imageRect, Image imageComplete)
        {

            // Noise thresholds are tuned at the reference resolution (300 dpi) in both directions.
            int MAX_IMAGE_DPI_X = Parameters.REFERENCE_DPI_X;
            int MAX_IMAGE_DPI_Y = Parameters.REFERENCE_DPI_Y;
            int NumPixelNoiseRemoval = Parameters.MAX_NUMBER_PIXEL_NOISE_REMOVAL;

            Array arrayPixel;
            Array arrayPixel_retrieved;
            int _img_width;
            int _img_height;

            float _res_sq_x;
            float _res_sq_y;

            byte[] temp;

            try
            {
                // The resolution comes from the complete image, not the cropped one. Fractional
                // dpi is truncated before scaling.
                int ResolutionX = (int)imageComplete.XResolution;
                int ResolutionY = (int)imageComplete.YResolution;

                // The scale factor is taken per axis, so speck area grows with the product of both
                // ratios.
                double ratio_x = (double)ResolutionX / (double)MAX_IMAGE_DPI_X;
                double ratio_y = (double)ResolutionY / (double)MAX_IMAGE_DPI_Y;
                // For example, at 600x600 dpi the factor is 2 * 2 = 4 and 25 pixels become 100. At
                // 200x200 dpi it is 25 * 0.444 = 11.1, rounded to 11.
                NumPixelNoiseRemoval = (int)Math.Round(NumPixelNoiseRemoval * ratio_x * ratio_y);

                DEnhancement.DespecklePar despeckPar = new DEnhancement.DespeckleParClass(); // the class registered under CLSID BDE3C992-CF90-11D6-B487-0001021FE4AE; Type.GetTypeFromCLSID does not exist under Mono
                // The height and width limits span the whole page, so in practice only the pixel
                // count limit decides what counts as a speck.
                despeckPar.ObjectHeightMax = imageComplete.Height;
                despeckPar.ObjectHeightMin = 0;
                despeckPar.ObjectWidthMax = imageComplete.Width;
                despeckPar.ObjectWidthMin = 0;
                // Connected objects up to this many pixels, including the scaled limit above, are
                // treated as specks.
                despeckPar.ObjectPixelCountMax = NumPixelNoiseRemoval;
                despeckPar.ObjectPixelCountMin = 0;
                despeckPar.ReferenceResolutionX = (int)imageRect.XResolution;//imageRect has same resolution of imageComplete
                despeckPar.ReferenceResolutionY = (int)imageRect.YResolution;//imageRect has same resolution of imageComplete
                // The enhancement object is fed the black-as-one layout, and its result is read
                // back into that same layout below.
                arrayPixel = imageRect.GetPixelArray(PixelArrayFormat.DraneLio2_PixelArrayFormat_BlackAsOne);
                DEnhancement.Enhancement x = new DEnhancement.EnhancementClass(); // the class registered under CLSID 2904DB7E-2BA9-11D6-9B71-00105A3BEAF7
                x.SetPixelArray(ref arrayPixel, imageRect.Width, imageRect.Height, (float)imageRect.XResolution, (float)imageRect.YResolution);
                x.Despeckle(despeckPar);
                // The returned size and resolution replace those of imageRect when the pixels are
                // written back.
                x.GetPixelArray(out arrayPixel_retrieved, out _img_width, out _img_height, out _res_sq_x, out _res_sq_y);

                temp = (byte[])arrayPixel_retrieved;//Array[] ------> byte[]
                // imageRect is changed in place and then returned. Callers that keep a reference
                // to it see the despeckled pixels even if they ignore the return value.
                imageRect.SetPixelArray(PixelArrayFormat.DraneLio2_PixelArrayFormat_BlackAsOne, temp, _img_width, _img_height, _res_sq_x, _res_sq_y);
            }
            catch (Exception x)
            {
                safeTrace("ImageNoiseRemoval(Image, Image)", "exception occurs\r\n" + x.ToString());
                return null;
            }

            return imageRect;
        }

        /// <summary>
        /// Remove the black noise from the specified image.
        /// </summary>
        /// <param name="imageComplete">X4D.Imaging.Image that should be processed</param>
        /// <param name="abstractFreeText">The result of page separation in a list of pages each with a list of fuzzy blocks</param>
        /// <returns>X4D.Imaging.Image is a preprocessed X4D.Imaging.Image</returns>
        public static Image ImagePreProcessing(Image imageComplete, AbstractFreeText abstractFreeText)
        {
            // Only the copy is modified, so imageComplete keeps its recognised text.
            Image outputImage = new Image();
            Int32Rect rect = new Int32Rect();
            int p = 0;
            Rectangle tempRect = new Rectangle();
            try
            {
                //copy of BRAROZO.X4D.Imaging.Image
                outputImage = (Image)imageComplete.Copy();

                // Only the block list at index 0 of page 0 is blanked. If that page or list is
                // absent, the indexer throws and the method returns null.
                for (int i = 0; i < abstractFreeText[0][p].Count; i++)
                {
                    tempRect = abstractFreeText[0][p][i].BoundingBox;
                    // The bounding box is converted to an Int32Rect only because FillRectWhite
                    // takes the WPF type.
                    rect = new Int32Rect(tempRect.X, tempRect.Y, tempRect.Width, tempRect.Height);
                    outputImage.FillRectWhite(rect);
                }
            }
            catch (Exception x)
            {
                safeTrace("ImagePreProcessing(Image, AbstractFreeText)", "exception occurs\r\n" + x.ToString());
                return null;
            }
            return outputImage;
        }

        /// <summary>
        /// Given an image the method shrinks it to its black pixel boundary.
        /// </summary>
        /// <param name="imageRect">The input image to be shrinked.</param>
        /// <returns>The shrinked image.</returns>
        public static Image ImageShrinkToBlackPixelBoundary(Image imageRect)
        {
            System.Windows.Int32Rect sourceRect = new Int32Rect();

            try
            {
                // The boundary is measured on a binary copy, so the image itself is cropped only
                // once, by CopyRect.
                sourceRect = imageRect.CreateImageBinCopy().GetBlackPixelBoundary();

                // When there is no ink, a 1x1 crop at the origin is returned instead of an empty
                // image, so later code always gets an image with width and height of at least one.
                if (!sourceRect.IsEmpty)
                    imageRect = (Image)imageRect.CopyRect(sourceRect);
                else if (sourceRect.IsEmpty)
                    imageRect = (Image)imageRect.CopyRect(new Int32Rect(0, 0, 1, 1));
            }
            catch (Exception x)
            {
                safeTrace("ImageShrinkToBlackPixelBoundary(Image)", "exception occurs\r\n" + x.ToString());
                return null;
            }

            return imageRect;
        }

        /// <summary>
        /// Method to build the final image comparing the rect image and the complete image after do pre processing image.
        /// </summary>
        /// <param name="referenceImage">Image rect (same resolution)</param>
        /// <param name="singleZoneImage">Image whole (same resolution)</param>
        /// <returns>Final image after rect union</returns>
        public static Image LayerImagesMain(Image referenceImage, Image singleZoneImage)
        {
            // The result is always the output of LayerImages, which has the reference image's
            // size. Any null from it is passed straight on.
            Image outputImage = new Image();
            Image tempImage = new Image();
            Int32Rect temp = new Int32Rect();
            try
            {
                //case both contain
                if (singleZoneImage.Width >= referenceImage.Width && singleZoneImage.Height >= referenceImage.Height)
                {
                    outputImage = LayerImages(referenceImage, singleZoneImage);
                    if (outputImage == null) { return null; }
                }
                //case width is contained in the other image and height doesn't
                else if (singleZoneImage.Width < referenceImage.Width && singleZoneImage.Height >= referenceImage.Height)
                {
                    // The zone is narrower than the reference. It is first re-cropped with a
                    // rectangle that starts 3 pixels left of its origin and is 5 pixels wider than
                    // the reference, before the search.
                    temp = new Int32Rect(0 - 3, 0, (int)(referenceImage.Width) + 5, (int)(singleZoneImage.Height));
                    tempImage = (Image)singleZoneImage.CopyRect(temp);
                    outputImage = LayerImages(referenceImage, tempImage);
                    if (outputImage == null) { return null; }
                }
                //case height is contained in the other image and width doesn't
                else if (singleZoneImage.Width >= referenceImage.Width && singleZoneImage.Height < referenceImage.Height)
                {
                    // The zone is shorter than the reference. The crop rectangle starts 3 pixels
                    // above the origin and is 5 pixels taller than the zone.
                    temp = new Int32Rect(0, 0 - 3, (int)(referenceImage.Width), (int)(singleZoneImage.Height) + 5);
                    tempImage = (Image)singleZoneImage.CopyRect(temp);
                    outputImage = LayerImages(referenceImage, tempImage);
                    if (outputImage == null) { return null; }
                }
                //case neither contain
                else
                {
                    // Neither dimension fits, so the crop rectangle is shifted by 3 pixels on both
                    // axes and widened or heightened by 5.
                    temp = new Int32Rect(0 - 3, 0 - 3, (int)(referenceImage.Width) + 5, (int)(singleZoneImage.Height) + 5);
                    tempImage = (Image)singleZoneImage.CopyRect(temp);
                    outputImage = LayerImages(referenceImage, tempImage);
                    if (outputImage == null) { return null; }
                }
            }
            catch (Exception x)
            {
                safeTrace("LayerImagesMain(Image, Image)", "exception occurs\r\n" + x.ToString());
                return null;
            }
            return outputImage;
        }

        /// <summary>
        /// Resize rect image if subscriber properties dpi are different from those used in baseline
        /// </summary>
        /// <param name="referenceImage">Image rect (same resolution of images in baseline)</param>
        /// <param name="parameters">Dpi factor and sizeOrigin</param>
        /// <returns>Image rect with defined resolution</returns>
        public static Image ResizeReferenceImage(Image referenceImage, ScalingOffsetParameters parameters)
        {
            try
            {
                // Each factor is used as a divisor, so every factor must be non-zero. For example,
                // DpiFactor_x = 2 halves the width, and 0.5 doubles it.
                double dpiFactor_hor = parameters.DpiFactor_x;
                double dpiFactor_ver = parameters.DpiFactor_y;

                double scalingFactor_hor = parameters.ScalingFactor_x;
                double scalingFactor_ver = parameters.ScalingFactor_y;

                //Resizing rect image to produce the correct dpi version
                referenceImage = referenceImage.GetScaledImage(1 / dpiFactor_hor, 1 / dpiFactor_ver, ScaleType.DraneLio2_ScaleType_Nearest);

                //Resizing the same image to produce now the correct size version
                referenceImage = referenceImage.GetScaledImage(1 / scalingFactor_hor, 1 / scalingFactor_ver, ScaleType.DraneLio2_ScaleType_Nearest);
            }
            catch (Exception x)
            {
                safeTrace("ResizeReferenceImage(Image, ScalingOffsetParameters)", "exception occurs\r\n" + x.ToString());
                return null;
            }

            return referenceImage;
        }

        /// <summary>
        /// This method compare two pixel bi array and return a point.
        /// </summary>
        /// <param name="array1">first array</param>
        /// <param name="array2">second array</param>
        /// <returns>Punteggio where:
        ///                      -1 is unmatching value
        ///                      >= 0 is the number of matching values</returns>
        private static int ComparePixelArrays(int[] array1, int[] array2)
        {
            int punteggio = -1;
            try
            {
                //if arrays lenghts are equal
                if (array1.Length == array2.Length)
                {
                    punteggio = 0;
                }
                else
                {
                    return -1;
                }
                //calculate Punteggio
                for (int i = 0; i < array1.Length; i++)
                {
                    if (array1[i] == 1 && array2[i] == 1)
                    {
                        punteggio++;
                    }
                }
            }
            catch (Exception x)
            {
                safeTrace("ComparePixelArrays(int[], int[])", "exception occurs\r\n" + x.ToString());
                return -1;
            }
            return punteggio;
        }

        /// <summary>
        /// This method return the byte value in binary mode (High to low).
        /// </summary>
        /// <param name="byteValue">byte value to translate</param>
        /// <returns>Byte value in Binary: binArray[7]-> 128</returns>
        private static int[] GetPixelArray(byte byteValue)
        {
            // Index 0 holds the least significant bit and index 7 the most significant, so 160
            // gives ones at indexes 7 and 5.
            int[] binArray = new int[8];
            try
            {
                if (byteValue < 0 || byteValue > 255)
                {
                    return (null);
                }
                // Each bit weight is subtracted once its bit is set, so the remaining value always
                // stays below the next weight tested.
                for (int i = 7; i >= 0; i--)
                {
                    if (i == 7 && byteValue >= 128)
                    {
                        binArray[i] = 1;
                        byteValue = (byte)(byteValue - 128);
                    }
                    else if (i == 6 && byteValue >= 64)
                    {
                        binArray[i] = 1;
                        byteValue = (byte)(byteValue - 64);
                    }
                    else if (i == 5 && byteValue >= 32)
                    {
                        binArray[i] = 1;
                        byteValue = (byte)(byteValue - 32);
                    }
                    else if (i == 4 && byteValue >= 16)
                    {
                        binArray[i] = 1;
                        byteValue = (byte)(byteValue - 16);
                    }
                    else if (i == 3 && byteValue >= 8)
                    {
                        binArray[i] = 1;
                        byteValue = (byte)(byteValue - 8);
                    }
                    else if (i == 2 && byteValue >= 4)
                    {
                        binArray[i] = 1;
                        byteValue = (byte)(byteValue - 4);
                    }
                    else if (i == 1 && byteValue >= 2)
                    {
                        binArray[i] = 1;
                        byteValue = (byte)(byteValue - 2);
                    }
                    else if (i == 0 && byteValue >= 1)
                    {
                        binArray[i] = 1;
                        byteValue = (byte)(byteValue - 1);
                    }
                }

            }
            catch (Exception x)
            {
                safeTrace("GetPixelArray(byte)", "exception occurs\r\n" + x.ToString());
                return null;
            }
            return binArray;
        }

        /// <summary>
        /// Calculate if exist image e in image2 considering the offset (max average distance error allowed in pixels) 
        /// </summary>
        /// <param name="referenceImage">Image rect (same resolution)</param>
        /// <param name="singleZoneImage">Image whole (same resolution)</param>
        /// <returns>Image with common pixels between Image rect and Image whole</returns>
        private static Image LayerImages(Image referenceImage, Image singleZoneImage)
        {
            bool skipRow = false;
            bool useTwoStepSearch = false;
            bool skipColumn = false;
            byte temp;
            Image resultImage = new Image();
            ImageBin inputImageBinSingleZoneImage;
            Int32Rect sourceRectRef = new Int32Rect();
            Int32Rect sourceRectSingleZoneImage = new Int32Rect();
            //actual max punteggio
            int maxPunteggio = 0;
            //actuale punteggio
            int punteggio;
            //vertical and horizontal shift of the best punteggio
            int bestShiftY = 0;
            int bestShiftX = 0;

            try
            {
                // Only the zone uses a shared binary image. Each candidate window is copied out of
                // it, and the reference pixels are read once before the search.
                inputImageBinSingleZoneImage = singleZoneImage.CreateSharedImageBin();

                // With no black pixels in the zone, no search is done and the offset stays at (0,
                // 0), so the top-left window is returned.
                if (inputImageBinSingleZoneImage.BlackPixelCount > 0)
                {
                    //we can't evaluate all shifts: the computation time becomes too big: 
                    //if the difference of the images dimensions is more the 500 pixel the time is too high;
                    //in this case we find the best shift with a two steps procedure
                    useTwoStepSearch = ((inputImageBinSingleZoneImage.Height - referenceImage.Height + 1) * (inputImageBinSingleZoneImage.Width - referenceImage.Width + 1) > 500);

                    //single zone image: avoid creation of a shared pixelArray
                    // (we faced a strange error about not safety when we used
                    // the shared pixelArray);

                    Array temp_array = ((ImageBin)referenceImage.CreateSharedImageBin()).GetPixelArray(PixelArrayFormat.DraneLio2_PixelArrayFormat_White);
                    byte[] zoned_image_array;

                    int comp_single;
                    int[] binary_rep_ref;
                    int[] binary_rep_image;
                    //-------------------------------------------------
                    if (!useTwoStepSearch)
                        for (int i = 0; i < (inputImageBinSingleZoneImage.Height - referenceImage.Height + 1); i++)//max differenece between heights/max possible vertical shift
                        {
                            for (int j = 0; j < (inputImageBinSingleZoneImage.Width - referenceImage.Width + 1); j++)//as above but with widths/horizontal

                            {
                                sourceRectSingleZoneImage = new Int32Rect(j, i, referenceImage.Width, referenceImage.Height);
                                zoned_image_array=((ImageBin)inputImageBinSingleZoneImage.CopyRect(sourceRectSingleZoneImage)).GetPixelArray(PixelArrayFormat.DraneLio2_PixelArrayFormat_White);
                                punteggio = 0;

                                // The score is the number of bits set in both packed bytes,
                                // counted bit by bit through GetPixelArray and ComparePixelArrays.
                                for (int k = 0; k < temp_array.Length; k++)
                                {
                                    temp = (byte)temp_array.GetValue(k);
                                    byte temp_image = (byte)zoned_image_array.GetValue(k);

                                    binary_rep_ref = GetPixelArray(temp);
                                    if (binary_rep_ref == null) { return null; }
                                    binary_rep_image = GetPixelArray(temp_image);
                                    if (binary_rep_image == null) { return null; }

                                    comp_single = ComparePixelArrays(binary_rep_ref, binary_rep_image);
                                    if (comp_single == -1) { return null; }
                                    punteggio = punteggio + comp_single;
                                }

                                // A strict comparison keeps the first offset reached, scanning
                                // rows then columns, when scores tie. An all-zero score leaves the
                                // offset at (0, 0).
                                if (punteggio > maxPunteggio)
                                {
                                    maxPunteggio = punteggio;
                                    bestShiftY = i;
                                    bestShiftX = j;
                                }
                            }
                        }
                    else if (useTwoStepSearch)
                    {
                        //two steps procedure
                        skipRow = false;
                        skipColumn = false;
                        //we do the same loop with bigger steps
                        for (int i = 0; i < (inputImageBinSingleZoneImage.Height - referenceImage.Height + 1); i++)
                        {
                            if (!skipRow)
                            {
                                for (int j = 0; j < (inputImageBinSingleZoneImage.Width - referenceImage.Width + 1); j++)
                                {
                                    // skipColumn toggles on every column and is not reset per row. With
                                    // an odd number of column offsets, the evaluated column parity
                                    // alternates from one evaluated row to the next.
                                    if (!skipColumn)
                                    {
                                        sourceRectSingleZoneImage = new Int32Rect(j, i, referenceImage.Width, referenceImage.Height);
                                        zoned_image_array = ((ImageBin)inputImageBinSingleZoneImage.CopyRect(sourceRectSingleZoneImage)).GetPixelArray(PixelArrayFormat.DraneLio2_PixelArrayFormat_White);
                                        punteggio = 0;

                                        for (int k = 0; k < temp_array.Length; k++)
                                        {
                                            temp = (byte)temp_array.GetValue(k);
                                            byte temp_image = (byte)zoned_image_array.GetValue(k);

                                            binary_rep_ref = GetPixelArray(temp);
                                            if (binary_rep_ref == null) { return null; }
                                            binary_rep_image = GetPixelArray(temp_image);
                                            if (binary_rep_image == null) { return null; }

                                            comp_single = ComparePixelArrays(binary_rep_ref, binary_rep_image);
                                            if (comp_single == -1) { return null; }
                                            punteggio = punteggio + comp_single;
                                        }

                                        if (punteggio > maxPunteggio)
                                        {
                                            maxPunteggio = punteggio;
                                            bestShiftY = i;
                                            bestShiftX = j;
                                        }
                                        skipColumn = true;
                                    }
                                    else if (skipColumn)
                                    {
                                        skipColumn = false;
                                    }
                                }

                                skipRow = true;
                            }
                            else if (skipRow)
                            {
                                skipRow = false;
                            }
                        }
                    }

                }

                // Rows map to i and columns to j, so the rectangle takes bestShiftX as X and
                // bestShiftY as Y. The result is the zone pixels under the best placement, with
                // the reference's size.
                sourceRectRef = new Int32Rect(bestShiftX, bestShiftY, referenceImage.Width, referenceImage.Height);
                resultImage = new Image((ImageBin)inputImageBinSingleZoneImage.CopyRect(sourceRectRef));
            }
            catch (Exception x)
            {
                safeTrace("LayerImages(Image, Image)", "exception occurs\r\n" + x.ToString());
                return null;
            }

            return resultImage;
        }

    }
}
