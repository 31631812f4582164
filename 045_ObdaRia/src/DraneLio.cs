/*
 * Static helpers for System.Drawing bitmaps. They convert images to 8 bit gray (the brightest of
 * the R, G and B bytes) or to 1 bit (a threshold), build a gray bitmap from a byte mask array,
 * count pixels at or below a threshold with or without a mask, draw an image onto a white canvas,
 * and compute plain and cumulated gray histograms. Most methods lock the pixel memory and walk it
 * row by row with unsafe pointers, advancing by Stride. They handle 1, 8, 24 and 32 bit formats
 * directly, and any other format is first drawn into a temporary 24 bit bitmap. The masked count
 * converts its mask through the two converters, and the histograms reuse BitmapTo8BitGrayBitmap.
 * Because the converters hand back the input itself when it already has the target format, callers
 * cannot assume they got a new object.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.Runtime.InteropServices;

namespace ObdaRia
{
    /// <summary>
    /// Holds only static methods and no fields, so calls share no state apart from the bitmaps
    /// passed in.
    /// </summary>
    public class DraneLio
    {
        /// <summary>
        /// Converts a color bitmap to a 8 bit grayvalue bitmap.
        /// </summary>
        /// <param name="bmp"></param>
        /// <returns>An 8 bit grayvalue bitmap containg the maximum of the R, G and B color values except in the case of a 8 bit grayvalue input in which case the input itself will be returned.</returns>
        public static Bitmap BitmapTo8BitGrayBitmap(Bitmap bmp)
        {
            // A null bitmap yields null rather than an exception.
            if (bmp == null) return null;

            // check if bitmap already has a 8 bit gray pixel format
            if (bmp.PixelFormat == PixelFormat.Format8bppIndexed)
            {
                // set palette colors to gray
                ColorPalette p = bmp.Palette;
                // The palette is rewritten so that index i shows gray level i. This changes the
                // caller's own bitmap, which is then returned as is, and its pixel index bytes are
                // left untouched.
                for (int pIndex = 0; pIndex < 256; pIndex++)
                {
                    p.Entries[pIndex] = Color.FromArgb(pIndex, pIndex, pIndex);
                }
                // The fetched palette is a copy, so the edits take effect only once it is assigned
                // back.
                bmp.Palette = p;
                // The same instance comes back here, so a caller that disposes both the input and
                // the result would dispose it twice.
                return bmp;
            }

            // initialize new 8 bits gray bitmap and get lock bits
            Bitmap rescaleBmp = new Bitmap(bmp.Width, bmp.Height, PixelFormat.Format8bppIndexed);
            // Copying the resolution keeps the physical size equal to the source's.
            rescaleBmp.SetResolution(bmp.HorizontalResolution, bmp.VerticalResolution);

            // set the palette of the rescaled bitmap to an 8 bit gray palette
            ColorPalette rescalePalette = rescaleBmp.Palette;
            // For a 1 bit source only the values 0 and 255 are ever written, so the lower half of
            // the palette is made black and the upper half white.
            if (bmp.PixelFormat == PixelFormat.Format1bppIndexed)
            {
                for (int bIndex = 0; bIndex < 128; bIndex++)
                {
                    rescalePalette.Entries[bIndex] = Color.FromArgb(0, 0, 0);
                    rescalePalette.Entries[bIndex + 128] = Color.FromArgb(255, 255, 255);
                }
            }
            else
            {
                // A linear ramp lets each written byte, the maximum channel value, display as that
                // gray level.
                for (int cIndex = 0; cIndex < 256; cIndex++)
                {
                    rescalePalette.Entries[cIndex] = Color.FromArgb(cIndex, cIndex, cIndex);
                }
            }
            rescaleBmp.Palette = rescalePalette;

            // get a gray value image from the bitmap
            int imageHeight = bmp.Height;
            // Both dimensions come from the source; the new bitmap has the same size, so the loops
            // are valid for both buffers.
            int imageWidth = bmp.Width;

            // Pointer access needs the assembly to be built with unsafe code enabled.
            unsafe
            {
                // get locks for the bitmaps
                BitmapData rescaleData = rescaleBmp.LockBits(new Rectangle(0, 0, rescaleBmp.Width, rescaleBmp.Height), ImageLockMode.WriteOnly, rescaleBmp.PixelFormat);
                // Scan0 points at the first row. Rows are Stride bytes apart, and Stride can
                // exceed the bytes a row really uses because of padding.
                byte* rescalePBar = (byte*)rescaleData.Scan0.ToPointer();

                // The source is locked in its own format, so the bytes read are its raw stored
                // layout.
                BitmapData bmpData = bmp.LockBits(new Rectangle(0, 0, bmp.Width, bmp.Height), ImageLockMode.ReadOnly, bmp.PixelFormat);
                byte* sourcePBar = (byte*)bmpData.Scan0.ToPointer();

                // The byte layout depends on the format, so each supported format has its own
                // loop, with a draw-and-convert fallback for the rest.
                switch (bmp.PixelFormat)
                {
                    case PixelFormat.Format1bppIndexed:
                        // In these loops x counts rows and y counts columns.
                        for (int x = 0; x < imageHeight; x++)
                        {
                            byte* psource = sourcePBar;
                            byte* prescale = rescalePBar;
                            // Up to eight output bytes are written per source byte; positions past
                            // the row's width are skipped when the width is not a multiple of 8.
                            for (int y = 0; y < imageWidth; y += 8)
                            {
                                // The source byte is inverted, so a cleared bit in currentPixel
                                // means the original bit was set. Set source bits, where the most
                                // significant bit is the leftmost pixel, become 255. Example:
                                // source 160 (10100000) gives 95 (01011111), so output pixels 0
                                // and 2 of this group get 255 and the other six are not written.
                                int currentPixel = (255 - (*psource++));
                                if ((currentPixel & 128) != 128) *prescale = 255;
                                // The output pointer moves even when nothing is written, which
                                // keeps each output byte aligned with its bit.
                                prescale++;
                                if (y + 1 < imageWidth && (currentPixel & 64) != 64) *prescale = 255;
                                prescale++;
                                if (y + 2 < imageWidth && (currentPixel & 32) != 32) *prescale = 255;
                                prescale++;
                                if (y + 3 < imageWidth && (currentPixel & 16) != 16) *prescale = 255;
                                prescale++;
                                if (y + 4 < imageWidth && (currentPixel & 8) != 8) *prescale = 255;
                                prescale++;
                                if (y + 5 < imageWidth && (currentPixel & 4) != 4) *prescale = 255;
                                prescale++;
                                if (y + 6 < imageWidth && (currentPixel & 2) != 2) *prescale = 255;
                                prescale++;
                                if (y + 7 < imageWidth && (currentPixel & 1) != 1) *prescale = 255;
                                prescale++;
                            }
                            // Both pointers advance by their own stride, since a 1 bit row and an
                            // 8 bit row have different pitches.
                            sourcePBar += bmpData.Stride;
                            rescalePBar += rescaleData.Stride;
                        }
                        break;
                    // Windows stores 24 bit pixels as B, G, R, and taking the maximum does not
                    // depend on that order. Example: B=10, G=200, R=50 gives 200.
                    case PixelFormat.Format24bppRgb:
                        for (int x = 0; x < imageHeight; x++)
                        {
                            byte* psource = sourcePBar;
                            byte* prescale = rescalePBar;
                            for (int y = 0; y < imageWidth; y++)
                            {
                                *prescale++ = Math.Max((Math.Max((*psource++), (*psource++))), (*psource++));
                            }
                            sourcePBar += bmpData.Stride;
                            rescalePBar += rescaleData.Stride;
                        }
                        break;
                    // Same as 24 bit, but each pixel has a fourth alpha byte that is skipped after
                    // the three color bytes. Transparency is ignored, so a fully transparent pixel
                    // still yields its color maximum.
                    case PixelFormat.Format32bppArgb:
                        for (int x = 0; x < imageHeight; x++)
                        {
                            byte* psource = sourcePBar;
                            byte* prescale = rescalePBar;
                            for (int y = 0; y < imageWidth; y++)
                            {
                                *prescale++ = Math.Max((Math.Max((*psource++), (*psource++))), (*psource++));
                                psource++;
                            }
                            sourcePBar += bmpData.Stride;
                            rescalePBar += rescaleData.Stride;
                        }
                        break;
                    // Other formats, such as 8 bit indexed color or 16 bit, are first rendered to
                    // 24 bit RGB so the three-byte maximum can be used.
                    default:
                        Bitmap tmp32Bitmap = new Bitmap(bmp.Width, bmp.Height, PixelFormat.Format24bppRgb);
                        // DrawImage at a point sizes the image by its resolution. Giving the
                        // temporary bitmap the source's resolution keeps the drawing one source
                        // pixel per target pixel.
                        tmp32Bitmap.SetResolution(bmp.HorizontalResolution, bmp.VerticalResolution);
                        Graphics g = Graphics.FromImage(tmp32Bitmap);
                        g.DrawImage(bmp, new Point(0, 0));
                        g.Dispose();
                        BitmapData tmp32Data = tmp32Bitmap.LockBits(new Rectangle(0, 0, tmp32Bitmap.Width, tmp32Bitmap.Height), ImageLockMode.ReadOnly, tmp32Bitmap.PixelFormat);
                        byte* ptmp32 = (byte*)tmp32Data.Scan0.ToPointer();
                        // These dimensions equal the source's, so the output buffer is still
                        // covered exactly.
                        imageHeight = tmp32Bitmap.Height;
                        imageWidth = tmp32Bitmap.Width;
                        for (int x = 0; x < imageHeight; x++)
                        {
                            byte* ptmp32bits = ptmp32;
                            byte* prescale = rescalePBar;
                            for (int y = 0; y < imageWidth; y++)
                            {
                                *prescale++ = Math.Max((Math.Max((*ptmp32bits++), (*ptmp32bits++))), (*ptmp32bits++));
                            }
                            ptmp32 += tmp32Data.Stride;
                            rescalePBar += rescaleData.Stride;
                        }
                        // The temporary bitmap is unlocked and freed here. The source lock taken
                        // before the switch is released after the switch, like in the other cases.
                        tmp32Bitmap.UnlockBits(tmp32Data);
                        tmp32Bitmap.Dispose();
                        break;
                }
                // Both locks must be released before the bitmaps are used or returned, or later
                // GDI+ calls on them fail.
                bmp.UnlockBits(bmpData);
                rescaleBmp.UnlockBits(rescaleData);
            }

            // A newly created bitmap that the caller owns and must dispose.
            return rescaleBmp;
        }

        /// <summary>
        /// Converts any bitmap to a 1 bit bitmap by thesholding (threshold 70 for 8 bit input, 128 otherwise).
        /// </summary>
        /// <param name="bmp"></param>
        /// <returns></returns>
        public static Bitmap BitmapTo1BitBitmap(Bitmap bmp)
        {
            // A null bitmap yields null.
            if (bmp == null) return null;

            // check if bitmap already has a 1 bit pixel format
            if (bmp.PixelFormat == PixelFormat.Format1bppIndexed)
                return bmp;

            // initialize new 1 bit bitmap and get lock bits
            Bitmap rescaleBmp = new Bitmap(bmp.Width, bmp.Height, PixelFormat.Format1bppIndexed);
            // Keeps the source resolution so the 1 bit copy has the same physical size.
            rescaleBmp.SetResolution(bmp.HorizontalResolution, bmp.VerticalResolution);

            // get a thresholded gray value image from the bitmap
            int imageHeight = bmp.Height;
            int imageWidth = bmp.Width;
            
            // Pointer code as above; each output row packs 8 pixels per byte.
            unsafe
            {
                // get locks for the bitmaps
                BitmapData rescaleData = rescaleBmp.LockBits(new Rectangle(0, 0, rescaleBmp.Width, rescaleBmp.Height), ImageLockMode.WriteOnly, rescaleBmp.PixelFormat);
                // Output bits are only ever ORed in and never cleared by this method.
                byte* rescalePBar = (byte*)rescaleData.Scan0.ToPointer();

                // Locked in its native format so the raw bytes can be inspected per case.
                BitmapData bmpData = bmp.LockBits(new Rectangle(0, 0, bmp.Width, bmp.Height), ImageLockMode.ReadOnly, bmp.PixelFormat);
                byte* sourcePBar = (byte*)bmpData.Scan0.ToPointer();
                GCHandle gch = GCHandle.Alloc(rescaleData, GCHandleType.Pinned); // lock the data in memory to prevent it from being moved, not sure if this is necessary

                // Kept in locals because the fallback case swaps in the temporary bitmap's stride.
                int bitSource = bmpData.Stride;
                int bitRescale = rescaleData.Stride;
                switch (bmp.PixelFormat)
                {
                    // For 8 bit input the raw index byte is compared with 70 and the palette is
                    // not consulted, so a non-gray palette is not taken into account.
                    case PixelFormat.Format8bppIndexed:
                        for (int x = 0; x < imageHeight; x++)
                        {
                            byte* psource = sourcePBar;
                            for (int y = 0; y < imageWidth; y++)
                            {   
                                // Pixel y goes to byte y/8 of the row and bit 7-(y%8), with the
                                // most significant bit first. Example: y=13 sets bit value 4
                                // (128>>5) in byte 1.
                                if (*psource++ > 70)
                                {
                                    byte* prescale = rescalePBar + (y >> 3); // (>> 3) = / 8, (& 7) = % 8
                                    (*prescale) |= (byte)(128 >> (y & 0x7));
                                }
                            }
                            sourcePBar += bitSource;
                            rescalePBar += bitRescale;
                        }
                        break;
                    // The maximum of B, G and R must be strictly above 128 for the output bit to
                    // be set; exactly 128 stays unset.
                    case PixelFormat.Format24bppRgb:
                        for (int x = 0; x < imageHeight; x++)
                        {
                            byte* psource = sourcePBar;
                            for (int y = 0; y < imageWidth; y++)
                            {
                                if (Math.Max(Math.Max((*psource++), (*psource++)), (*psource++)) > 128)
                                {
                                    byte* prescale = rescalePBar + (y >> 3); // (>> 3) = / 8, (& 7) = % 8
                                    (*prescale) |= (byte)(128 >> (y & 0x7));
                                }
                            }
                            sourcePBar += bitSource;
                            rescalePBar += bitRescale;
                        }
                        break;
                    // Same test as 24 bit; the fourth, alpha byte is skipped, so transparency does
                    // not affect the result.
                    case PixelFormat.Format32bppArgb:
                        for (int x = 0; x < imageHeight; x++)
                        {
                            byte* psource = sourcePBar;
                            for (int y = 0; y < imageWidth; y++)
                            {
                                if (Math.Max(Math.Max((*psource++), (*psource++)), (*psource++)) > 128)
                                {
                                    byte* prescale = rescalePBar + (y >> 3); // (>> 3) = / 8, (& 7) = % 8
                                    (*prescale) |= (byte)(128 >> (y & 0x7));
                                }
                                psource++;
                            }
                            sourcePBar += bitSource;
                            rescalePBar += bitRescale;
                        }
                        break;
                    // Unsupported formats are drawn into a 24 bit bitmap and thresholded like 24
                    // bit input.
                    default:
                        Bitmap tmp32Bitmap = new Bitmap(bmp.Width, bmp.Height, PixelFormat.Format24bppRgb);
                        tmp32Bitmap.SetResolution(bmp.HorizontalResolution, bmp.VerticalResolution);
                        Graphics g = Graphics.FromImage(tmp32Bitmap);
                        g.DrawImage(bmp, new Point(0, 0));
                        g.Dispose();
                        BitmapData tmp32Data = tmp32Bitmap.LockBits(new Rectangle(0, 0, tmp32Bitmap.Width, tmp32Bitmap.Height), ImageLockMode.ReadOnly, tmp32Bitmap.PixelFormat);
                        // The source pointer is redirected to the temporary buffer. The original
                        // source stays locked through bmpData and is unlocked after the switch.
                        sourcePBar = (byte*)tmp32Data.Scan0.ToPointer();
                        // The temporary 24 bit stride replaces the source stride for the row step.
                        bitSource = tmp32Data.Stride;
                        // The source dimensions are used, which equal the temporary bitmap's.
                        for (int x = 0; x < imageHeight; x++)
                        {
                            byte* psource = sourcePBar;
                            for (int y = 0; y < imageWidth; y++)
                            {
                                if (Math.Max(Math.Max((*psource++), (*psource++)), (*psource++)) > 128)
                                {
                                    byte* prescale = rescalePBar + (y >> 3); // (>> 3) = / 8, (& 7) = % 8
                                    (*prescale) |= (byte)(128 >> (y & 0x7));
                                }
                            }
                            sourcePBar += bitSource;
                            rescalePBar += bitRescale;
                        }
                        // Unlocked and disposed inside the case, because it exists only here.
                        tmp32Bitmap.UnlockBits(tmp32Data);
                        tmp32Bitmap.Dispose();
                        break;
                }
                gch.Free(); // unlock the memory for the bitmap
                bmp.UnlockBits(bmpData);
                rescaleBmp.UnlockBits(rescaleData);
            }
            // A new 1 bit bitmap owned by the caller.
            return rescaleBmp;
        }

        /// <summary>
        /// Create a grayvalue bitmap from an array containing every 8 bits a pixel value (assumed the bytes are in order x1y1,x2y1,x3y1,...,x1y2,x2y2....)
        /// </summary>
        /// <param name="musterBitmap"></param>
        /// <param name="maskDataArray"></param>
        /// <returns>A bitmap created from the array</returns>
        public static Bitmap CreateBitmapFromArray(Bitmap musterBitmap, byte[] maskDataArray)
        {
            // The template bitmap is locked only to read its Stride, Height and Width; it is
            // unlocked again at once.
            BitmapData musterData = musterBitmap.LockBits(new Rectangle(0, 0, musterBitmap.Width, musterBitmap.Height), ImageLockMode.ReadOnly, musterBitmap.PixelFormat);
            // This stride belongs to the template's own pixel format. It is reused below both as
            // the row pitch of the 8 bit result and as the row pitch for reading maskDataArray.
            int stride = musterData.Stride;
            int height = musterData.Height;
            int width = musterData.Width;
            // Example: stride 12 and height 3 give a 36-byte buffer.
            int size = stride * height;
            musterBitmap.UnlockBits(musterData);

            // create a new bitmap
            byte[] res = new byte[size];
            // The byte array backs this bitmap only while it is filled; a copy is returned and the
            // handle freed.
            GCHandle gch = GCHandle.Alloc(res, GCHandleType.Pinned); 
            // This bitmap uses res directly as its pixel memory, so writes into res appear as its
            // pixels. No palette is assigned here.
            Bitmap resultBitmap = new Bitmap(width, height, stride, PixelFormat.Format8bppIndexed, Marshal.UnsafeAddrOfPinnedArrayElement(res,0));
            resultBitmap.SetResolution(musterBitmap.HorizontalResolution, musterBitmap.VerticalResolution);

            // Row start offsets are computed once. Example: with stride 12, rows start at 0, 12
            // and 24.
            int[] hstride = new int[height];
            for (int i = 0; i < height; i++)
            {
                hstride[i] = i * stride;
            }

            // The mask array is read with the same padded pitch as the output. Its length must
            // reach at least (height-1)*stride+width, or an IndexOutOfRangeException is thrown.
            // Padding bytes between rows are neither read nor written.
            for (int x = 0; x < height; x++)
            {
                int y = hstride[x];
                for (int z = 0; z < width; z++)
                {
                    // Only the exact value 1 becomes 0; every other value, including 0, becomes
                    // 255.
                    if (maskDataArray[y] == 1)
                    {
                        res[y] = 0;
                    }
                    else
                    {
                        res[y] = 255;
                    }
                    y++;
                }
            }
            // Clone copies the pixels into a bitmap that owns its own memory, so the result no
            // longer depends on res.
            Bitmap copy = resultBitmap.Clone(new Rectangle(0, 0, width, height), resultBitmap.PixelFormat);
            resultBitmap.Dispose();
            // The array is unpinned only after the bitmap built over it has been disposed, so no
            // live bitmap points at memory the collector may move.
            gch.Free();
            return copy;
        }

        /// <summary>
        /// Counts amount of pixel which have a gray value less than or equal to the threshold.
        /// </summary>
        /// <param name="bmp"></param>
        /// <param name="threshold"></param>
        /// <returns></returns>
        public static int CountThresholdedPixel(Bitmap bmp, byte threshold)
        {
            // Locked read-only in the native format. For 1 bit images the threshold argument is
            // not used at all.
            BitmapData bmpData = bmp.LockBits(new Rectangle(0, 0, bmp.Width, bmp.Height), ImageLockMode.ReadOnly, bmp.PixelFormat);

            int thPixelCount = 0;

            // Create a Lookup Table for bit counting
            unsafe
            {
                byte* sourcePBar = (byte*)bmpData.Scan0.ToPointer();

                // lookupTable[i] holds the number of zero bits in byte i, counted as the set bits
                // of 255-i. Example: i=240 (11110000) gives 255-240=15, which has 4 set bits.
                int[] lookupTable = new int[256];
                int lookup = 0;
                for (int i = 0; i < 256; i++)
                {
                    lookup = 255 - i;
                    lookupTable[i] = 0;
                    // Four bits are tested per pass, and the loop ends early once no set bits
                    // remain.
                    while (lookup != 0)
                    {
                        if ((lookup & 0x1) == 0x1) lookupTable[i]++;
                        if ((lookup & 0x2) == 0x2) lookupTable[i]++;
                        if ((lookup & 0x4) == 0x4) lookupTable[i]++;
                        if ((lookup & 0x8) == 0x8) lookupTable[i]++;
                        lookup >>= 4;
                    }
                }

                int imageWidth = bmp.Width;
                int imageHeight = bmp.Height;
                switch (bmp.PixelFormat)
                {
                    case PixelFormat.Format1bppIndexed:
                        for (int h = 0; h < imageHeight; h++)
                        {
                            byte* psource = sourcePBar;
                            // Each row is scanned in whole bytes, including a partly used last
                            // byte.
                            for (int w = 0; w < imageWidth; w += 8)
                            {
                                thPixelCount += lookupTable[(*psource)];
                                psource++;
                            }
                            sourcePBar += bmpData.Stride;
                        }
                        // Unused bits at the end of each row's last byte count as clear in the
                        // table, so they are subtracted for every row. Example: width 13 leaves
                        // remainder 5, so 3 bits per row are removed.
                        int remainder = bmp.Width - ((bmp.Width / 8) * 8);
                        if (remainder != 0) thPixelCount -= (8 - remainder) * bmp.Height;
                        break;
                    // The raw index byte is compared with the threshold; the palette is ignored.
                    case PixelFormat.Format8bppIndexed:
                        for (int h = 0; h < imageHeight; h++)
                        {
                            byte* psource = sourcePBar;
                            for (int w = 0; w < imageWidth; w++)
                            {
                                if ((*psource++) <= threshold) thPixelCount++;
                            }
                            sourcePBar += bmpData.Stride;
                        }
                        break;
                    // A pixel counts when its largest color byte is at or below the threshold, the
                    // same measure the gray conversion uses.
                    case PixelFormat.Format24bppRgb:
                        for (int h = 0; h < imageHeight; h++)
                        {
                            byte* psource = sourcePBar;
                            for (int w = 0; w < imageWidth; w++)
                            {
                                if (Math.Max((Math.Max((*psource++), (*psource++))), (*psource++)) <= threshold) thPixelCount++;
                            }
                            sourcePBar += bmpData.Stride;
                        }
                        break;
                    // The alpha byte is skipped after each pixel's three color bytes.
                    case PixelFormat.Format32bppArgb:
                        for (int h = 0; h < imageHeight; h++)
                        {
                            byte* psource = sourcePBar;
                            for (int w = 0; w < imageWidth; w++)
                            {
                                if (Math.Max((Math.Max((*psource++), (*psource++))), (*psource++)) <= threshold) thPixelCount++;
                                psource++;
                            }
                            sourcePBar += bmpData.Stride;
                        }
                        break;
                    // Other formats are rendered to 24 bit and counted with the same maximum rule.
                    default:
                        Bitmap tmp32Bitmap = new Bitmap(bmp.Width, bmp.Height, PixelFormat.Format24bppRgb);
                        tmp32Bitmap.SetResolution(bmp.HorizontalResolution, bmp.VerticalResolution);
                        Graphics g = Graphics.FromImage(tmp32Bitmap);
                        g.DrawImage(bmp, new Point(0, 0));
                        g.Dispose();
                        BitmapData tmp32Data = tmp32Bitmap.LockBits(new Rectangle(0, 0, tmp32Bitmap.Width, tmp32Bitmap.Height), ImageLockMode.ReadOnly, tmp32Bitmap.PixelFormat);
                        byte* ptmp32 = (byte*)tmp32Data.Scan0.ToPointer();
                        // These match the source size, because the temporary bitmap was created
                        // with it.
                        imageHeight = tmp32Bitmap.Height;
                        imageWidth = tmp32Bitmap.Width;
                        for (int x = 0; x < imageHeight; x++)
                        {
                            byte* ptmp32bits = ptmp32;
                            for (int y = 0; y < imageWidth; y++)
                            {
                                if (Math.Max((Math.Max((*ptmp32bits++), (*ptmp32bits++))), (*ptmp32bits++)) <= threshold) thPixelCount++;
                            }
                            ptmp32 += tmp32Data.Stride;
                        }
                        tmp32Bitmap.UnlockBits(tmp32Data);
                        tmp32Bitmap.Dispose();
                        break;
                }
                // The source stays locked until every case is done, including the fallback.
                bmp.UnlockBits(bmpData);
            }
            return thPixelCount;
        }

        /// <summary>
        /// Counts amount of pixel which have a gray value less than or equal to the threshold.
        /// </summary>
        /// <param name="bmp">Grayvalue Bitmap which gray values are counted</param>
        /// <param name="mask">1Bit Bitmap with the mask.</param>
        /// <param name="threshold">The pixel limit.</param>
        /// <returns></returns>
        public static int CountMaskedThresholdedPixel(Bitmap bmp, Bitmap mask, byte threshold)
        {
            // check some conditions and convert masks if necessary

            bool localMask = false;
            // The mask is brought into a format matching the image: 1 bit for a 1 bit image so the
            // two can be combined byte by byte, otherwise 8 bit with one byte per pixel. localMask
            // records that a new mask bitmap was created and must be disposed here; the caller's
            // own mask is never disposed.
            if (bmp.PixelFormat == PixelFormat.Format1bppIndexed)
            {
                if (mask.PixelFormat != PixelFormat.Format1bppIndexed)
                {
                    mask = BitmapTo1BitBitmap(mask);
                    localMask = true;
                }
            }
            else
            {
                if (mask.PixelFormat != PixelFormat.Format8bppIndexed)
                {
                    mask = BitmapTo8BitGrayBitmap(mask);
                    localMask = true;
                }
            }

            // get mask and image as bitmaps

            int thPixelCount = 0;
            // The image is locked in its native format, which selects the loop below.
            BitmapData bmpData = bmp.LockBits(new Rectangle(0, 0, bmp.Width, bmp.Height), ImageLockMode.ReadOnly, bmp.PixelFormat);

            unsafe
            {
                byte* sourcePBar = (byte*)bmpData.Scan0.ToPointer();
                BitmapData maskData = mask.LockBits(new Rectangle(0, 0, mask.Width, mask.Height), ImageLockMode.WriteOnly, mask.PixelFormat);
                byte* maskPBar = (byte*)maskData.Scan0.ToPointer();

                // Only the overlapping area is counted, so a mask smaller than the image limits
                // the count to its size.
                int imageHeight = Math.Min(bmp.Height, maskData.Height);
                int imageWidth = Math.Min(bmp.Width, maskData.Width);

                switch (bmp.PixelFormat)
                {
                    // Counts pixels whose image bit is clear and whose mask bit is set; threshold
                    // plays no part. Example: image 11110000 is inverted to 00001111; ANDed with
                    // mask 00111100 this gives 00001100, which counts 2.
                    case PixelFormat.Format1bppIndexed:
                        int currentMaskedPixel = 0;
                        for (int y = 0; y < imageHeight; y++)
                        {
                            byte* psource = sourcePBar;
                            byte* pmask = maskPBar;
                            for (int x = 0; x < imageWidth; x += 8)
                            {
                                currentMaskedPixel = 255 - (*psource++);
                                currentMaskedPixel &= (*pmask++);
                                while (currentMaskedPixel != 0)
                                {
                                    if ((currentMaskedPixel & 0x1) == 0x1) thPixelCount++;
                                    if ((currentMaskedPixel & 0x2) == 0x2) thPixelCount++;
                                    if ((currentMaskedPixel & 0x4) == 0x4) thPixelCount++;
                                    if ((currentMaskedPixel & 0x8) == 0x8) thPixelCount++;
                                    currentMaskedPixel >>= 4;
                                }
                            }
                            sourcePBar += bmpData.Stride;
                            maskPBar += maskData.Stride;
                        }
                        break;
                    // A mask byte counts as inside when it is nonzero. The image's raw index byte
                    // is compared with the threshold.
                    case PixelFormat.Format8bppIndexed:
                        for (int y = 0; y < imageHeight; y++)
                        {
                            byte* psource = sourcePBar;
                            byte* pmask = maskPBar;
                            for (int x = 0; x < imageWidth; x++)
                            {
                                if ((*pmask++) > 0 && (*psource) <= threshold) thPixelCount++;
                                psource++;
                            }
                            sourcePBar += bmpData.Stride;
                            maskPBar += maskData.Stride;
                        }
                        break;
                    // The image pointer skips the three color bytes when the mask is zero, so it
                    // stays aligned with the mask pointer.
                    case PixelFormat.Format24bppRgb:
                        for (int y = 0; y < imageHeight; y++)
                        {
                            byte* psource = sourcePBar;
                            byte* pmask = maskPBar;
                            for (int x = 0; x < imageWidth; x++)
                            {
                                if ((*pmask++) > 0)
                                {
                                    if (Math.Max(Math.Max((*(psource++)), (*(psource++))), (*(psource++))) <= threshold) thPixelCount++;
                                }
                                else psource += 3;
                            }
                            sourcePBar += bmpData.Stride;
                            maskPBar += maskData.Stride;
                        }
                        break;
                    // Four bytes are consumed per pixel on both branches, the color bytes and
                    // alpha, so the pointers stay in step.
                    case PixelFormat.Format32bppArgb:
                        for (int y = 0; y < imageHeight; y++)
                        {
                            byte* psource = sourcePBar;
                            byte* pmask = maskPBar;
                            for (int x = 0; x < imageWidth; x++)
                            {
                                if ((*pmask++) > 0)
                                {
                                    if (Math.Max(Math.Max((*(psource++)), (*(psource++))), (*(psource++))) <= threshold) thPixelCount++;
                                    psource++;
                                }
                                else psource += 4;
                            }
                            sourcePBar += bmpData.Stride;
                            maskPBar += maskData.Stride;
                        }
                        break;
                    default:
                        // In the fallback the loop bounds are again the overlap of the image and
                        // the mask.
                        Bitmap tmp32Bitmap = new Bitmap(bmp.Width, bmp.Height, PixelFormat.Format24bppRgb);
                        tmp32Bitmap.SetResolution(bmp.HorizontalResolution, bmp.VerticalResolution);
                        Graphics g = Graphics.FromImage(tmp32Bitmap);
                        g.DrawImage(bmp, new Point(0, 0));
                        g.Dispose();

                        BitmapData tmp32Data = tmp32Bitmap.LockBits(new Rectangle(0, 0, tmp32Bitmap.Width, tmp32Bitmap.Height), ImageLockMode.ReadOnly, tmp32Bitmap.PixelFormat);
                        byte* ptmp32 = (byte*)tmp32Data.Scan0.ToPointer();
                        imageHeight = Math.Min(tmp32Bitmap.Height, maskData.Height);
                        imageWidth = Math.Min(tmp32Bitmap.Width, maskData.Width);
                        for (int y = 0; y < imageHeight; y++)
                        {
                            byte* ptmp32bits = ptmp32;
                            byte* pmask = maskPBar;
                            for (int x = 0; x < imageWidth; x++)
                            {
                                if ((*pmask++) > 0)
                                {
                                    if (Math.Max(Math.Max((*(ptmp32bits++)), (*(ptmp32bits++))), (*(ptmp32bits++))) <= threshold) thPixelCount++;
                                }
                                else ptmp32bits += 3;
                            }
                            ptmp32 += tmp32Data.Stride;
                            maskPBar += maskData.Stride;
                        }
                        tmp32Bitmap.UnlockBits(tmp32Data);
                        tmp32Bitmap.Dispose();
                        break;
                }
                // Both locks are released before the temporary mask may be disposed.
                bmp.UnlockBits(bmpData);
                mask.UnlockBits(maskData);
            }
            if (localMask) mask.Dispose(); // get rid of the temporary mask if we had to convert
            return thPixelCount;
        }

        /// <summary>
        /// Rescales a bitmap. The resulting bitmap will have the desired width and hight.
        /// </summary>
        /// <param name="bmp">Bitmap to be rescaled.</param>
        /// <param name="width">Desired width of the bitmap.</param>
        /// <param name="height">Desired height of the bitmap.</param>
        /// <returns>Rescaled bitmap.</returns>
        public static Bitmap RescaleBitmap(Bitmap bmp, int width, int height)
        {
            // initialize new 24 bit color bitmap
            Bitmap rescaleBmp = new Bitmap(width, height, PixelFormat.Format24bppRgb);
            // With the source resolution copied, DrawImage at a point draws the source one pixel
            // per pixel.
            rescaleBmp.SetResolution(bmp.HorizontalResolution, bmp.VerticalResolution);

            // get a handle for the graphics of the bitmap
            Graphics g = Graphics.FromImage(rescaleBmp);
            // Low interpolation and high-speed smoothing favor speed over quality; with a
            // one-to-one draw little interpolation happens.
            g.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.Low;
            g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.HighSpeed;

            // draw image onto the rescale bitmap
            g.FillRectangle(Brushes.White, new Rectangle(0, 0, width, height));
            // The source is drawn at the top-left corner at its own size on a canvas first filled
            // white. Areas it does not cover, and its transparent parts, come out white, and
            // anything beyond width or height is cut off. The result is always 24 bit RGB.
            g.DrawImage(bmp, new Point(0, 0));
            // The Graphics object is released before the bitmap is returned.
            g.Dispose();

            return rescaleBmp;
        }

        /// <summary>
        /// Returns the gray value histogram of a bitmap.
        /// </summary>
        /// <param name="bmp">A bitmap.</param>
        /// <returns>An integer array containing the appearance of a gray values.</returns>
        public static unsafe int[] Get8BitHistogram(Bitmap bmp)
        {
            // Non-8-bit input is converted, so its bins count the maximum channel values. 8 bit
            // input is counted by raw index byte, with its palette left as it is.
            if (bmp.PixelFormat != PixelFormat.Format8bppIndexed) bmp = BitmapTo8BitGrayBitmap(bmp);

            // One bin per possible byte value, with the byte used directly as the index.
            int[] histValues = new int[256];

            BitmapData bmpData = bmp.LockBits(new Rectangle(0, 0, bmp.Width, bmp.Height), ImageLockMode.ReadOnly, bmp.PixelFormat);
            byte* pBitmap = (byte*)bmpData.Scan0.ToPointer();
            // Rows are walked by Stride so the padding bytes at the end of each row are not
            // counted.
            for (int y = 0; y < bmp.Height; y++)
            {
                byte* pBmp = pBitmap;
                for (int x = 0; x < bmp.Width; x++)
                {
                    histValues[(*pBmp)]++;
                    pBmp++;
                }
                pBitmap += bmpData.Stride;
            }
            bmp.UnlockBits(bmpData);
            // The bins add up to Width*Height.
            return histValues;
        }


        /// <summary>
        /// Returns the cumulated gray value histogram of an 8 bit bitmap.
        /// </summary>
        /// <param name="bmp">A 8 bit bitmap.</param>
        /// <returns>An integer array containing the appearance of a gray values.</returns>
        public static int[] Get8BitCumulatedHistogram(Bitmap bmp)
        {
            // After the loop, hist[i] holds the number of pixels with a value of at most i, and
            // hist[255] holds the total. Example: counts 2, 0, 3 become 2, 2, 5.
            int[] hist = Get8BitHistogram(bmp);
            for (int i = 1; i < 256; i++)
            {
                hist[i] += hist[i - 1];
            }
            return hist;
        }

        /// <summary>
        /// Returns a new, empty array; neither argument is read.
        /// </summary>
        public static int[] Get8BitMaskedCumulatedHistogram(Bitmap bmp, Bitmap mask)
        {
            return new int[0];
        }
    }
}
