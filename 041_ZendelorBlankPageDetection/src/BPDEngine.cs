namespace Zendelor.BlankPageDetection
{
    using System;
    using System.Drawing;
    using System.Drawing.Imaging;
    using System.IO;
    using System.Runtime.InteropServices;
    using System.Diagnostics;
    using System.Security;

    using ObdaRia;

    using DXImage;

    /// <summary>
    /// Blank page contents detection engine
    /// </summary>
    [ComVisible(false)]
    public class BPDEngine
    {
        // All engines must be able to work relative to this geometry tolerance
        private const double geometryTolerance = 0.1;

        // Scaling factors within this limit in 10'ths of a percent will be ignored
        private const int scaleTolerance = 0;

        private BlankPagePar _blankPagePar;
        private Bitmap _mask1bpp;
        private Bitmap _inputImage;
        private bool _calculated;
        private bool _isBlankPage;

        private void ResetResults()
        {
            _calculated = false;
            _isBlankPage = false;
        }

        // BPDEngine
        public void SetBlankPagePar(BlankPagePar blankPagePar)
        {
            _blankPagePar = blankPagePar;

            // Drop the mask built from the previous parameters
            if (_mask1bpp != null)
            {
                _mask1bpp.Dispose();
                _mask1bpp = null;
            }

            // Reset latest results
            ResetResults();
        }

        private Bitmap GetMask1bpp()
        {
            // Return mask if already created
            if (_mask1bpp != null)
            {
                return _mask1bpp;
            }

            // Get Tiff/G4 from the parameters and split them up into a mask

            if (_blankPagePar == null)
            {
                throw new Exception("Invalid Blank Page Detection parameters.");
            }

            if (_blankPagePar.maskTiffG4 == null)
            {
                throw new Exception("Invalid mask image.");
            }

            MemoryStream stream = new MemoryStream(_blankPagePar.maskTiffG4);
            _mask1bpp = new Bitmap(stream);

            return _mask1bpp;
        }

        public void SetImage(Bitmap inputImage)
        {
            _inputImage = inputImage;

            // Reset latest results
            ResetResults();
        }

        public bool IsBlankPage()
        {
            // Return results if already calculated
            if (_calculated == true)
            {
                return _isBlankPage;
            }

            // This definiton is not enabled?
            if (_blankPagePar == null)
            {
                throw new Exception("Invalid Blank Page Detection parameters.");
            }

            if (_blankPagePar.enabled == false)
            {
                _isBlankPage = false;
                _calculated = true;

                return _isBlankPage;
            }

            // There should have been an input image
            if (_inputImage == null)
            {
                throw new Exception("Invalid input image.");
            }
            else if ((_inputImage.Width == 0) || (_inputImage.Height == 0))
            {
                throw new Exception("Invalid empty image.");
            }

            // Get the mask
            Bitmap mask = GetMask1bpp();
            if (mask == null)
            {
                throw new Exception("Invalid binary mask image.");
            }
            else if ((mask.HorizontalResolution <= 0) || (mask.VerticalResolution <= 0))
            {
                throw new Exception("Invalid mask image resolution.");
            }

            // Check the geometries first if required
            double hScaleMask = _inputImage.HorizontalResolution / mask.HorizontalResolution;
            double vScaleMask = _inputImage.VerticalResolution / mask.VerticalResolution;

            double maskWidthScaled = Math.Floor(mask.Width * hScaleMask + 0.5);
            double minWidthScaled = maskWidthScaled * (1.0 - geometryTolerance);
            double maxWidthScaled = maskWidthScaled * (1.0 + geometryTolerance);

            double maskHeightScaled = Math.Floor(mask.Height * vScaleMask + 0.5);
            double minHeightScaled = maskHeightScaled * (1.0 - geometryTolerance);
            double maxHeightScaled = maskHeightScaled * (1.0 + geometryTolerance);

            if (_blankPagePar.detectionGeometry == DetectionGeometry.ApplyOnlyOnSameGeometry)
            {
                if (minWidthScaled > _inputImage.Width || _inputImage.Width > maxWidthScaled ||
                    minHeightScaled > _inputImage.Height || _inputImage.Height > maxHeightScaled)
                {
                    _isBlankPage = false;
                    _calculated = true;

                    return _isBlankPage;
                }
            }

            Decimal darkPixel = new Decimal(0);

            // Analyze according to parameters
            if (_blankPagePar.method == DetectionMethod.DetectWhitePage)
            {
                // Count the dark pixels of the whole input image
                darkPixel = DraneLio.CountThresholdedPixel(_inputImage, _blankPagePar.luminanceThreshold);

                // Get the ratio relative to the image size
                darkPixel = darkPixel / (_inputImage.Width * _inputImage.Height);

                // Multiply by 100 to get a number between 100.0 and 0.0 (relative scale in per cent)
                // as the threshold value is already normalized to 100
                darkPixel *= new Decimal(1000, 0, 0, false, 1);
            }
            else
            {
                // Count the dark pixels of the image within the masked area
                // Rescale the mask to the geometry of the input image if needed
                Bitmap compareMask = mask;
                if ((Math.Abs(_inputImage.Width - mask.Width) > scaleTolerance) || (Math.Abs(_inputImage.Height - mask.Height) > scaleTolerance))
                {
                    Bitmap rescaledMask = RescaleBitmap(mask, _inputImage);
                    compareMask = DraneLio.BitmapTo1BitBitmap(rescaledMask);                    
                    rescaledMask.Dispose();
                }
                darkPixel = DraneLio.CountMaskedThresholdedPixel(_inputImage, compareMask, _blankPagePar.luminanceThreshold);

                // Get the ratio relative to the image size
                darkPixel = darkPixel / (_inputImage.Width * _inputImage.Height);

                // Multiply by 100 to get a number between 100.0 and 0.0 (relative scale in per cent)
                // as the threshold value is already normalized to 100
                darkPixel *= new Decimal(1000, 0, 0, false, 1);
            }

            string traceString = "Blank page detection: Black pixel: " + darkPixel.ToString("0.##") + "% (reference: " + _blankPagePar.threshold.ToString() + ")";
            Trace.WriteLine(traceString);

            if (darkPixel <= _blankPagePar.threshold)
            {
                _isBlankPage = true;
            }
            else
            {
                _isBlankPage = false;
            }

            _calculated = true;

            return _isBlankPage;
        }

        private Bitmap RescaleBitmap(Bitmap source, Bitmap destination)
        {
            // Create a compatible output image
            Bitmap bitmapMask = new Bitmap(destination.Width, destination.Height, PixelFormat.Format24bppRgb);
            bitmapMask.SetResolution(destination.HorizontalResolution, destination.VerticalResolution);

            // Copy a proper scaled version of the original input image into the mask

            // Source rectangle
            Rectangle r1 = new Rectangle(0, 0, source.Width, source.Height);

            const int offset = 0;
            // Destination rectangle
            Rectangle r2 = new Rectangle(offset, offset, destination.Width, destination.Height);

            // Create a new graphics on this image
            Graphics graphics = Graphics.FromImage(bitmapMask);
            graphics.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.Low;
            graphics.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.HighSpeed;

            // Clear in white
            graphics.FillRectangle(System.Drawing.Brushes.White, r2);

            // Now copy into the image with correct transformations
            graphics.DrawImage(source, r2, r1, GraphicsUnit.Pixel);
            graphics.Dispose();

            return bitmapMask;
        }

        // Helper functions for writing back a "converted" mask to 1 bit G4 TIF image file
        private ImageCodecInfo GetEncoderInfo(string mimeType)
        {
            int j;
            ImageCodecInfo[] encoders;
            
            encoders = ImageCodecInfo.GetImageEncoders();
            
            for (j = 0; j < encoders.Length; ++j)
            {
                if (encoders[j].MimeType == mimeType)
                {
                    return encoders[j];
                }
            }

            return null;
        }

        private void WriteTiffG4(Bitmap bitmap, string fileName)
        {
            // Get one encoder
            ImageCodecInfo encoder = GetEncoderInfo("image/tiff");

            // Encoder parameters
            var encoderParameter = System.Drawing.Imaging.Encoder.Compression;
            EncoderParameters encoderParameters = new EncoderParameters(1);

            EncoderParameter encoderParam = new EncoderParameter(encoderParameter, (long) EncoderValue.CompressionCCITT4);
            encoderParameters.Param[0] = encoderParam;

            // Write
            FileStream fileStream = new FileStream(fileName, FileMode.Create);
            bitmap.Save(fileStream, encoder, encoderParameters);
            fileStream.Close();
        }
    }
}
