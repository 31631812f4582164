/*
 * Turns a bitmap into a 1-bit image by Sauvola local thresholding: each pixel is compared with a
 * value derived from the mean and standard deviation of the window around it. Apply clones 1-bit
 * input, sends non-gray input through GrayscaleRMY, and copies a gray image holding only 0 and 255
 * through a fixed cut. Otherwise it builds integral images of values and of squared values, so
 * each window sum costs four lookups, and sets one destination bit per pixel. Apply keeps working
 * values in instance fields, so one instance serves one call at a time.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.Runtime.InteropServices;

namespace BRAROZO.X4D.Import.XImportExtension
{
    /// <summary>
    /// SAUVOLA
    /// </summary>
    /// 
    /// 

    [ComVisible(false)]
    internal class Sauvola : IFilter 
    {
        /// <summary>
        /// Written by Apply on both paths: 128 for input that is already binary, otherwise
        /// recomputed for each pixel and left holding the last pixel's value.
        /// </summary>
        private double threshold;
        /// <summary>
        /// Half the window width, set from w at the start of each Apply; w = 40 gives 20, so
        /// interior windows span 41 pixels each way.
        /// </summary>
        private int whalf;
        /// <summary>
        /// Bit masks for 1bpp rows, most significant bit first: column 10 lands in byte 1 and uses
        /// ORmask[2] = 0x20 to set its bit.
        /// </summary>
        private byte[] ORmask = { 0x80, 0x40, 0x20, 0x10, 0x08, 0x04, 0x02, 0x01 };
        /// <summary>
        /// Each entry is the complement of the ORmask entry at the same index and clears only that
        /// pixel's bit.
        /// </summary>
        private byte[] ANDmask = { 0x7F, 0xBF, 0xDF, 0xEF, 0xF7, 0xFB, 0xFD, 0xFE };

        /// <summary>
        /// Weight of the standard deviation term; Apply throws for values outside 0.05 to 0.95.
        /// </summary>
        public float k = 0.3f;
        /// <summary>
        /// Window width in pixels; Apply throws unless it lies between 1 and 999.
        /// </summary>
        public int  w = 40;

        /// <summary>
        /// Initializes a new instance of the <see cref="Sauvola"/> class.
        /// </summary>        
        public Sauvola() { }

        /// <summary>
        /// Process the filter on the specified image.
        /// </summary>
        /// 
        /// <param name="srcImg">Source image data.</param>
        /// <returns>
        /// Sauvola thresholded image.
        /// </returns>
        /// 
        public unsafe Bitmap Apply(Bitmap srcImg)
        {
            whalf = w >> 1;    
            
            if (!((k >= 0.05) && (k <= 0.95)))     throw new System.ArgumentException("Illegal value of k");            
            if (!((w > 0) && (w < 1000 )))         throw new System.ArgumentException("Illegal value of w"); 
            
            // 1-bit input is returned as a clone, not the same object, so every path hands the
            // caller a new bitmap that it owns.
            if (srcImg.PixelFormat == PixelFormat.Format1bppIndexed) return (Bitmap)srcImg.Clone();
            // ==========================
            // Convert to grayscale first
            // ==========================
            int  width = srcImg.Width; int  height = srcImg.Height;
            // Saved before any conversion so that the gray intermediate and the output both keep
            // the source's resolution.
            float horizontalRes = srcImg.HorizontalResolution;  float verticalRes = srcImg.VerticalResolution;
            
            bool converted = false;
            // Only the converted bitmap is disposed later; the bitmap passed in is never disposed
            // here.
            if (!Image.IsGrayscale(srcImg))
            {
                converted = true; 
                IFilter grayscaleFilter = new GrayscaleRMY();  //use RMY
                srcImg = grayscaleFilter.Apply(srcImg);
                srcImg.SetResolution(horizontalRes, verticalRes);
            }
            // ==========================

            BitmapData srcData = srcImg.LockBits(new Rectangle(0, 0, width, height), ImageLockMode.ReadOnly,PixelFormat.Format8bppIndexed);

            Bitmap dstImg = Image.CreateBinaryImage(width, height);
            dstImg.SetResolution(horizontalRes, verticalRes);
            //Sets the resolution for this Image.
            BitmapData dstData = dstImg.LockBits(new Rectangle(0, 0, width, height), ImageLockMode.ReadWrite, PixelFormat.Format1bppIndexed);            
            // Rows are addressed by stride, which can exceed the width when rows are padded; in
            // 8bpp data one byte is one pixel.
            int srcStride = srcData.Stride;

            Byte* src = (Byte*)srcData.Scan0.ToPointer();                   // pointers into input data array
            Byte* dst = (Byte*)dstData.Scan0.ToPointer();                   // pointers into output data array
            
            // When every gray value is 0 or 255, the window statistics are skipped: 255 exceeds
            // 128 and sets its bit, while 0 clears it.
            if (contains_only(srcData, 0, 255))                             //handle special case when input is already binary
            {
                threshold = 128;
                for (int row = 0; row < height; row++)
                {
                    Byte* dstRow = dst + row * dstData.Stride;
                    Byte* srcRow = src + row * srcData.Stride;
                    for (int col = 0; col < width; col++)
                    {
                        Byte* dstByte = dstRow + (col / 8);
                        if (*srcRow++ > threshold)
                        {
                            *dstByte |= ORmask[col % 8];
                        }
                        else
                        {
                            *dstByte &= ANDmask[col % 8];
                        }
                    }
                }
                dstImg.UnlockBits(dstData);
                srcImg.UnlockBits(srcData);
                //Releases the lock previously set on the pixel data of this bitmap
                //Performs the conversion at the current memory location level
                if (converted)
                    srcImg.Dispose();
                return dstImg;
            }

            // create new array with size: (x,y)
            long[][] IntegralArray = new long[width][];        
            // Together with IntegralArray these are four width-by-height arrays of long, so a 2000
            // by 3000 image needs 6,000,000 × 4 × 8 bytes, about 192 MB.
            long[][] sumimage2 = new long[width][];
            long[][] integralImage = new long[width][];
            long[][] integralImage2 = new long[width][];

            for (int x = 0; x < width; x++)
            {
                IntegralArray[x] = new long[height];
                sumimage2[x] = new long[height];
                integralImage[x] = new long[height];
                integralImage2[x] = new long[height];
            }

            // evaluate the first row
            for (int y = 0; y < height; y++)
            {
                // Seeds the running sums along each row at column 0: sumimage2 holds pixel values
                // and integralImage2 holds their squares.
                sumimage2[0][y] = *(src + y * srcStride);                   //Convert Pointer to value
                integralImage2[0][y] = *(src + y * srcStride) * *(src + y * srcStride);
            }
            // sumimage2[x][y] becomes the sum of row y from column 0 to x; for a row of 10, 20, 30
            // it holds 10, 30, 60.
            for (int x = 1; x < width; x++)
            {
                for (int y = 0; y < height; y++)
                {
                    int pixelCoord = y * srcStride;
                    //evaluate the norm x[index]
                    sumimage2[x][y] = sumimage2[x - 1][y] + (long)(*(src + x + pixelCoord));
                    // The product of two bytes is at most 65025, so it fits in an int before it is
                    // added to the long sum.
                    integralImage2[x][y] = integralImage2[x - 1][y] + *(src + x + pixelCoord) * *(src + x + pixelCoord);

                }
            }

            // evaluate the first column
            for (int x = 0; x < width; x++)
            {
                IntegralArray[x][0] = sumimage2[x][0];
                integralImage[x][0] = integralImage2[x][0];
            }

            // evaluate the rest of the image
            for (int x = 0; x < width; x++)
            {
                for (int y = 1; y < height; y++)
                {
                    // Adding row sums down each column makes IntegralArray[x][y] the sum over
                    // columns 0..x and rows 0..y; integralImage does the same for squares.
                    IntegralArray[x][y] = IntegralArray[x][y - 1] + sumimage2[x][y];

                    //calculate variances of upper right square
                    integralImage[x][y] = integralImage[x][y - 1] + integralImage2[x][y];
                }
            }


            for (int x = 0; x < width; x++)
            {
                for (int y = 0; y < height; y++)
                {
                    // The window is clipped to the image, so edge pixels use smaller windows; with
                    // whalf 20, pixel (0,0) uses columns and rows 0 to 20.
                    int xmin = Math.Max(0, x - whalf);
                    int ymin = Math.Max(0, y - whalf);
                    int xmax = Math.Min(width - 1, x + whalf);
                    int ymax = Math.Min(height - 1, y + whalf);
                    double area;
                    double intG, intG2;
                    double mean, std;

                    // Pixel count of the clipped window; for pixel (0,0) above it is 21 × 21 =
                    // 441.
                    area = (xmax - xmin + 1) * (ymax - ymin + 1);
                    

                    // The four branches apply inclusion-exclusion and drop any term whose index
                    // would be -1 at the left or top edge.
                    if ((xmin == 0) && (ymin == 0))   //upper left
                    {
                        intG = IntegralArray[xmax][ymax];
                        intG2 = integralImage[xmax][ymax];
                    }
                    else if ((xmin == 0) && (ymin != 0))    //left
                    {
                        intG = IntegralArray[xmax][ymax] - IntegralArray[xmax][ymin - 1];
                        intG2 = integralImage[xmax][ymax] - integralImage[xmax][ymin - 1];
                    }
                    else if ((xmin != 0) && (ymin == 0))    //upper
                    {
                        intG = IntegralArray[xmax][ymax] - IntegralArray[xmin - 1][ymax];
                        intG2 = integralImage[xmax][ymax] - integralImage[xmin - 1][ymax];
                    }
                    else                                    //center...bottom
                    {
                        // Window sum = S(xmax,ymax) + S(xmin-1,ymin-1) - S(xmax,ymin-1) -
                        // S(xmin-1,ymax), where S is the integral image.
                        double intGT1 = IntegralArray[xmax][ymax] + IntegralArray[xmin - 1][ymin - 1];
                        double intGT2 = IntegralArray[xmax][ymin - 1] + IntegralArray[xmin - 1][ymax];
                        intG = intGT1 - intGT2;

                        double intGT3 = integralImage[xmax][ymax] + integralImage[xmin - 1][ymin - 1];
                        double intGT4 = integralImage[xmax][ymin - 1] + integralImage[xmin - 1][ymax];
                        intG2 = intGT3 - intGT4;
                    }

                    mean = intG / area;                                           // middle mean
                    // Sample deviation from the sum identity: variance = (sum of squares - sum² /
                    // n) / (n - 1).
                    std = Math.Sqrt((intG2 - intG * intG / area) / (area - 1));   // standard derivation
                    // With dynamic range 128, mean 200, std 64 and k 0.3 give 200 × (1 + 0.3 ×
                    // (0.5 - 1)) = 170, so a pixel of 160 is cleared; at std 128 the threshold
                    // equals the mean.
                    threshold = mean * (1 + k * ((std / 128) - 1));            // thresholding function calculation on basis of mean and standard derivation

                    // Strictly below the threshold clears the bit, so a pixel equal to the
                    // threshold is set.
                    if (*(src + x + y * srcStride) < threshold)             //copy black pixel
                    { 
                        // Output rows are addressed by dstData.Stride, and column x lives in byte
                        // x / 8 at bit x % 8 counted from the top.
                        byte* dstByte = dst + (x / 8) + dstData.Stride * y;  //new line for BINARY Segmentation
                        *dstByte &= ANDmask[x % 8];
                    }
                    else                                                    //copy white pixel
                    {
                        byte* dstByte = dst + (x / 8) + dstData.Stride * y;  //new line for BINARY Segmentation
                        *dstByte |= ORmask[x % 8];                
                    }
                }
            }

            dstImg.UnlockBits(dstData);
            srcImg.UnlockBits(srcData);
            //Releases the lock previously set on the pixel data of this bitmap
            //Performs the conversion at the current memory location level

            if (converted)
                srcImg.Dispose();
            return dstImg;
        }
        

        /// <summary>
        /// Reads only the first Width bytes of each row, so stride padding is not checked, and
        /// returns false at the first value that matches neither argument.
        /// </summary>
        private unsafe bool contains_only(BitmapData data, byte value1, byte value2)
        {
            Byte*   start = (Byte*)data.Scan0.ToPointer();
            //get point to the begin of the original data
            for (int row = 0; row < data.Height; row++)
            {
                Byte* pixel = start + row * data.Stride;
                for (int col = 0; col < data.Width; col++)
                {
                    if (*(pixel) != value1 && *(pixel) != value2)
                        return false;
                    pixel++;
                }
            }
            return true;
        }
    }
}
