/*
 * Decides whether a page bitmap is blank by counting dark pixels and comparing their share of all
 * pixels with a percentage threshold from a DetectionParameter. With CountAllPixel the whole image
 * is counted. Otherwise a mask built at construction from the parameter's Document and
 * MaskDataArray takes part in the count, after being rescaled and converted to match the input
 * where needed. The engine owns the mask bitmaps and, only when it created the parameter itself,
 * the parameter too; Dispose releases them once.
 */
using System;
using System.Diagnostics;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Imaging;

using ObdaRia;

namespace Zendelor.BlankPageDetection
{
    using DraneLio = ObdaRia.DraneLio;
    /// <summary>
    /// Rückseitenerkennung über die Auszählung schwarzer Pixel.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(false)]
    public class Engine : IDisposable
    {
        // const
        private const int maxAllowDifferenceX = 10; // range for finding mask size
        /// <summary>
        /// Mask and image count as the same size when width and height each differ by at most 10
        /// pixels. E.g. 2475x3500 against 2480x3508 is kept, while a height of 3520 against 3508
        /// (12 apart) triggers rescaling.
        /// </summary>
        private const int maxAllowDifferenceY = 10; // range for finding mask size
        private const string ModuleName = "ReverseSideDetection::Engine::"; // Debug

        // members
        private DetectionParameter _detectionParameter;
        /// <summary>
        /// The mask as built from the parameter data, and its 1-bit copy. Both stay null unless the
        /// parameter has Document and MaskDataArray. Only the 1-bit copy is used during detection.
        /// </summary>
        private System.Drawing.Bitmap _bitmapMask;
        private System.Drawing.Bitmap _oneBitmapMask;

        private bool _disposed;
        /// <summary>
        /// True only for the default constructor, whose parameter object belongs to this engine; a
        /// parameter passed in is left to its caller and not cleared here.
        /// </summary>
        private bool _disposeParameter = true; // beim Aufräumen muss detectionParameter automatisch freigegeben werden

        /// <summary>
        /// Standardkonstruktor.
        /// </summary>
        public Engine()
        {
            _detectionParameter = new DetectionParameter();
        }
     
        /// <summary>
        /// Konstruktor mit übergebenen Parametern.
        /// </summary>
        /// <param name="parameter"></param>
        public Engine(DetectionParameter parameter)
        {
            if (_detectionParameter != null)
            {
                _detectionParameter.Clear();
            }
            // The passed parameter is used directly; the mask is only built when both Document and
            // MaskDataArray are set.
            _detectionParameter = parameter;
            if (_detectionParameter.Document != null && _detectionParameter.MaskDataArray != null)
            {
                _bitmapMask = DraneLio.CreateBitmapFromArray(_detectionParameter.Document, _detectionParameter.MaskDataArray);
                _oneBitmapMask = DraneLio.BitmapTo1BitBitmap(_bitmapMask);
            }
            _disposeParameter = false;
        }

        #region IDisposable Support
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Bereinigt alle von der Klasse belegten Ressourcen.
        /// </summary>
        /// <param name="disposing"></param>
        private void Dispose(bool disposing)
        {
            if (!_disposed)
            {
                // The _disposed flag makes every call after the first do nothing.
                clear();

                _disposed = true;
            }
        }
        #endregion IDisposable Support

        private void clear()
        {
            if (_bitmapMask != null)
            {
                _bitmapMask.Dispose();
                _bitmapMask = null;
            }
            if (_oneBitmapMask != null)
            {
                _oneBitmapMask.Dispose();
                _oneBitmapMask = null;
            }

            if (_disposeParameter && _detectionParameter != null)
            {
                _detectionParameter.Clear();
                _detectionParameter = null;
            }
        }

        /// <summary>
        /// Writes to the Trace listeners, prefixed with the module name.
        /// </summary>
        private void myDebug(string function, string message)
        {
            System.Diagnostics.Trace.WriteLine(ModuleName + function + " " + message);
        }
    
        /// <summary>
        /// Erkennung der Rückseite.
        /// Weichen die Größen von Bild und Maske zu stark ab, wird die Maske skaliert.
        /// </summary>
        /// <param name="inputBitmap">Variable für Testimage</param>
        /// <returns>Result</returns>
        public Result DetectReverseSide(ref System.Drawing.Bitmap inputBitmap)
        {
            // An invalid bitmap gives BitmapError with 0 percent and not-blank, without timing.
            if (inputBitmap == null)
            {
                return new Result(false, 0.0M, ErrorCode.BitmapError);
            }
            if (inputBitmap.Width == 0 | inputBitmap.Height == 0)
            {
                return new Result(false, 0.0M, ErrorCode.BitmapError);
            }

            long start = Environment.TickCount;

            // Stays 0 when the method is not CountAllPixel and no mask was built, so such a page
            // is reported blank whenever Threshold is at least 0.
            decimal averageBlack = 0.0M;

            // The count becomes a percentage of width times height: 87,000 dark pixels on a
            // 2480x3508 page (8,699,840 pixels) give about 1.0 percent.
            if (_detectionParameter.Method == DetectionMethod.CountAllPixel)
            {
                averageBlack = DraneLio.CountThresholdedPixel(inputBitmap, _detectionParameter.LuminanceThreshold);
                myDebug("DetectReverseSide", "Counted Pixel (all): " + averageBlack.ToString());
                averageBlack = (averageBlack / (inputBitmap.Width * inputBitmap.Height)) * 100.0M;                                    
            }
            else if (_bitmapMask != null)
            {
                // Starts from the engine's 1-bit mask, which is never disposed here.
                System.Drawing.Bitmap maskBitmap = _oneBitmapMask;
                // Set once a rescaled copy exists, so that copy is released after counting.
                bool deleteMask = false;

                // check size
                int minHeight = Math.Min(inputBitmap.Size.Height, maskBitmap.Height);
                int minWidth = Math.Min(inputBitmap.Size.Width, maskBitmap.Width);

                int maxHeight = Math.Max(inputBitmap.Size.Height, maskBitmap.Height);
                int maxWidth = Math.Max(inputBitmap.Size.Width, maskBitmap.Width);

                myDebug("DetectReverseSide", "Input bitmap size=" + inputBitmap.Size.ToString());
                myDebug("DetectReverseSide", "Input bitmap mask size=" + maskBitmap.Size.ToString());

                if ((maxHeight - minHeight) > maxAllowDifferenceY || (maxWidth - minWidth) > maxAllowDifferenceX)
                {                    
                    // resize mask
                    myDebug("DetectReverseSide", "Resize need!");
                    deleteMask = true;
                    // The rescaled copy takes the exact input width and height.
                    maskBitmap = DraneLio.RescaleBitmap(maskBitmap, inputBitmap.Width, inputBitmap.Height);
                }
                
                bool deleteMaskConverted = false;
                // The mask is brought to the input's kind: 1-bit for a 1bppIndexed input, 8-bit
                // gray indexed for any other input format.
                if (inputBitmap.PixelFormat == PixelFormat.Format1bppIndexed)
                {
                    if (maskBitmap.PixelFormat != PixelFormat.Format1bppIndexed)
                    {
                        myDebug("DetectReverseSide", "Convert maskbitmap to 1bppIndexed");
                        System.Drawing.Bitmap oldBitmap = maskBitmap;
                        maskBitmap = DraneLio.BitmapTo1BitBitmap(oldBitmap);
                        // A rescaled intermediate is freed at once after conversion; the engine's
                        // own mask is not.
                        if (deleteMask)
                        {
                            oldBitmap.Dispose();
                        }
                        deleteMaskConverted = true;
                    }
                }
                else if (maskBitmap.PixelFormat != PixelFormat.Format8bppIndexed)
                {
                    myDebug("DetectReverseSide", "Convert maskbitmap to 8BitGrayBitmap");
                    System.Drawing.Bitmap oldBitmap = maskBitmap;
                    maskBitmap = DraneLio.BitmapTo8BitGrayBitmap(oldBitmap);
                    if (deleteMask)
                    {
                        oldBitmap.Dispose();
                    }
                    deleteMaskConverted = true;
                }

                averageBlack = DraneLio.CountMaskedThresholdedPixel(inputBitmap, maskBitmap, _detectionParameter.LuminanceThreshold);
                Trace.WriteLine("Counted Pixel (masked): " + averageBlack.ToString());
                averageBlack = (averageBlack / (inputBitmap.Width * inputBitmap.Height)) * 100.0M;
                // Frees whichever temporary copy is current: the converted one, or else the
                // rescaled one.
                if (deleteMaskConverted || deleteMask)
                {
                    maskBitmap.Dispose();
                }
            }            

            // A page is blank when its percentage is at or below Threshold, e.g. 1.0 against 5;
            // elapsed milliseconds come from Environment.TickCount.
            return new Result(averageBlack <= _detectionParameter.Threshold, averageBlack, ErrorCode.Ok, Environment.TickCount - start);
        }
    }
}
