/*
 * Finds horizontal and vertical lines in a 0-1 image, read as bytes of 8 pixels, and returns their
 * boxes ordered by top, then left, and numbered from 1. LineSearch pads the size to a multiple of
 * 32 pixels and builds a bit-count table. It then runs a horizontal pass, and a vertical pass on
 * the image turned 90 degrees. Each pass marks bytes with all 8 bits set, turns vertical runs of
 * them into contour marks, traces each run's upper and lower edge to the right, and widens the box
 * pixel by pixel at both ends. Boxes collect in per-direction instance lists, where close ones are
 * merged under length and thickness limits, before being sorted into the returned list.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using BRAROZO.X4D.Imaging;
using System.Runtime.InteropServices;
using System.IO;
using System.Windows;
using System.Drawing.Imaging;
using System.Threading.Tasks;

namespace BRAROZO.X4D.LineDetection  // LineDetection General Namespace
{
    /// <summary>
    /// Keeps the working lists of one search as instance state, so every call to LineSearch starts
    /// by clearing them, and the list LineSearch returns is the instance's own list that changes on
    /// the next call. Apart from the two trace helpers, each method catches its own exceptions,
    /// writes them to the trace and returns a fallback value (null, false, -1, a (-1, -1) point) or
    /// nothing instead of throwing.
    /// </summary>
    [Serializable]
    public class LineDetection // helper class
    {
        /// <summary>
        /// write trace, if an exception occurs (private trace method)
        /// </summary>
        /// <param name="source"> name of the function, in which the trace is called </param>
        /// <param name="message"> trace message to print to the console </param>
        private void safeTrace(string source, string message)
        {
            // Sends the text to the System.Diagnostics.Trace listeners, so it only appears where a
            // listener is attached; the class and caller name form the prefix, and the extra
            // Environment.NewLine leaves a blank line after each entry because WriteLine already
            // ends the line.
            System.Diagnostics.Trace.WriteLine("BRAROZO.X4D.LineDetection::LineDetection: " + source + ": " + message + Environment.NewLine);
        }

        /// <summary>
        /// write trace, if an exception occurs (private, static trace method)
        /// </summary>
        /// <param name="source"> name of the function, in which the trace is called </param>
        /// <param name="message"> trace message to print to the console </param>
        private static void safeTraceStatic(string source, string message)
        {
            // Same output as safeTrace, but static so that the static BitmapTo1BitBitmap can
            // report its failures without an instance.
            System.Diagnostics.Trace.WriteLine("BRAROZO.X4D.LineDetection::LineDetection: " + source + ": " + message + Environment.NewLine);
        }

        /// <summary>
        /// compares 2 lines wether they are equal or not
        /// </summary>
        /// <param name="line1"> first line </param>
        /// <param name="line2"> second line </param>
        /// <returns> true, if the 2 lines are equal, false otherwise </returns>
        public bool IsEqual(Line line1, Line line2)
        {
            // Compares every field of the two structs, number and isSet included, so two lines
            // with the same box are unequal when their numbers differ, for example a stored box
            // compared with its copy after CreateFinalNumeration has run. Line is a struct, so
            // neither argument can be null.
            bool isEqual = false;

            try
            {
                if (line1.bottom == line2.bottom && line1.isSet == line2.isSet && line1.left == line2.left && line1.number == line2.number && line1.right == line2.right && line1.top == line2.top)
                    isEqual = true;
            }
            catch (Exception e)
            {
                safeTrace("IsEqual(Line, Line)", "exception occurs\r\n" + e.ToString());
                return false;
            }
            return isEqual;
        }

        /// <summary>
        /// search for horizontal and vertical lines
        /// </summary>
        /// <param name="imageBin"> 0-1-bitmap image, in which the lines should be searched </param>
        /// <param name="parameters"> parameters for line detection </param>
        /// <returns> list with coordinates of the boundings of the lines </returns>
        public List<Line> LineSearch(ImageBin imageBin, LineDetectionParameters parameters)
        {
            // The five parameters are copied into locals once, so the search steps below receive
            // plain ints and booleans and never read the parameters object again.
            bool searchHorizontalLines;
            bool searchVerticalLines;
            int maxLineThickness;
            int minLineLength;
            int lineOffset;

            try
            {
                // A null image returns null before the lists are touched, so the previous result
                // in _LineListAll stays as it was; a null parameters object throws at the reads
                // below, after the lists were cleared, and the catch also returns null.
                if (imageBin == null) return null;
                // Clearing all three lists keeps lines of an earlier call out of this result; it
                // also empties the list object a caller may still hold from that call, since
                // LineSearch hands out that same object.
                _LineListHorizontal.Clear();
                _LineListVertical.Clear();
                _LineListAll.Clear();

                searchHorizontalLines = parameters.SearchHorizontalLines;
                searchVerticalLines = parameters.SearchVerticalLines;
                maxLineThickness = parameters.MaxLineThickness;
                minLineLength = parameters.MinLineLength;
                lineOffset = parameters.LineOffset;

                // Holds the image object's monitor during both passes, so other code locking the
                // same ImageBin waits until the pixel work is done; the sorting and numbering
                // below run after the lock is released.
                lock (imageBin)
                {
                    int newWidth = imageBin.Width;
                    int newHeight = imageBin.Height;

                    // Rounds the width up to the next multiple of 32 pixels: for a width of 1000,
                    // 1000 % 32 is 8, so newWidth becomes 32 * (31 + 1) = 1024 and nWidthByte is
                    // 1024 / 8 = 128 bytes per row, which is also the number of cells per row in
                    // the compressed image. A width already divisible by 32 is kept as it is.
                    if (newWidth % 32 != 0)
                        newWidth = 32 * ((imageBin.Width / 32) + 1);

                    int nWidthByte = newWidth / 8;

                    // The height is padded the same way because the vertical pass works on the
                    // image turned by 90 degrees, where the original height becomes the row width;
                    // a height of 700 gives newHeight 704 and nHeightByte 88.
                    if (newHeight % 32 != 0)
                        newHeight = 32 * ((imageBin.Height / 32) + 1);

                    int nHeightByte = newHeight / 8;
                    // One table serves both passes; it maps a byte to its number of set bits and
                    // is only read, so the parallel loops inside the passes can share it.
                    int[] LUT = Create256BitLUT();

                    // Each pass writes only its own direction's list, so running horizontal before
                    // vertical does not change which lines are found; both lists just have to be
                    // complete before they are sorted together below.
                    if (searchHorizontalLines)
                        SearchHorizontalLines(imageBin, LUT, newWidth, nWidthByte, minLineLength, maxLineThickness, lineOffset);
                    if (searchVerticalLines)
                        SearchVerticalLines(imageBin, LUT, newHeight, nHeightByte, minLineLength, maxLineThickness, lineOffset);
                }

                // CombineLineLists fills _LineListAll ordered by top and then left, and the
                // numbering then follows that order, so the first box in the returned list gets
                // number 1.
                CombineLineLists();
                CreateFinalNumeration(_LineListAll);
            }
            catch (Exception e)
            {
                safeTrace("LineSearch(DraneLio2.ImageBin, LineDetectionParameters)", "exception occurs\r\n" + e.ToString());
                return null;
            }
            return _LineListAll;
        }

        /// <summary>
        /// adds a line to the list of all lines
        /// </summary>
        /// <param name="direction"> direction of the line (horizontal or vertical) </param>
        /// <param name="newLine"> new line </param>
        private void AddLineToList(Line_Direction direction, Line newLine, int minLineLength, int maxLineThickness)
        {
            int indexOfLine;
            try
            {
                // Routes the new box to the list for its direction. When it overlaps or touches a
                // stored box it is merged into the first such box instead of being added, and when
                // that merge fails the length and thickness test of CombineConnectedLines, the new
                // box is dropped and the stored one stays unchanged.
                if (direction == Line_Direction.horizontal)
                {
                    // lineList is empty
                    if (_LineListHorizontal.Count == 0)
                        _LineListHorizontal.Add(newLine);
                    // lineList is not empty
                    else
                    {
                        // check if new line already exists in _LineList
                        // if no, add new line
                        if (!IsLineAlreadyInList(_LineListHorizontal, newLine))
                            _LineListHorizontal.Add(newLine);
                        // if yes, combine
                        else
                        {
                            // IsLineAlreadyInList and GetIndexOfLineInList test the same clauses
                            // in the same order, so this finds the same first overlapping box that
                            // made the test above true; -1 comes back here only when the scan
                            // itself throws.
                            indexOfLine = GetIndexOfLineInList(_LineListHorizontal, newLine);

                            if (indexOfLine != -1)
                                CombineConnectedLines(Line_Direction.horizontal, _LineListHorizontal, newLine, indexOfLine, minLineLength, maxLineThickness);
                        }
                    }
                }
                else if (direction == Line_Direction.vertical)
                {
                    // lineList is empty
                    if (_LineListVertical.Count == 0)
                        _LineListVertical.Add(newLine);
                    // lineList is not empty
                    else
                    {
                        // check if new line already exists in _LineList
                        // if no, add new line
                        if (!IsLineAlreadyInList(_LineListVertical, newLine))
                            _LineListVertical.Add(newLine);
                        // if yes, combine
                        else
                        {
                            // Same merge as in the horizontal branch; passing the direction makes
                            // CombineConnectedLines measure length as bottom - top and thickness
                            // as right - left.
                            indexOfLine = GetIndexOfLineInList(_LineListVertical, newLine);

                            if (indexOfLine != -1)
                                CombineConnectedLines(Line_Direction.vertical, _LineListVertical, newLine, indexOfLine, minLineLength, maxLineThickness);
                        }
                    }
                }
            }
            catch (Exception e)
            {
                safeTrace("AddLineToList(Line_Direction, Line, int, int)", "exception occurs\r\n" + e.ToString());
            }
        }

        /// <summary>
        /// follows a found line bit by bit to the left in the image array
        /// </summary>
        /// <param name="image"> image </param>
        /// <param name="direction"> direction of the line (horizontal or vertical) </param>
        /// <param name="imageArray"> pixel array of the image </param>
        /// <param name="LUT"> 256 bit lookup table </param>
        /// <param name="positionRect"> boundings of the line
        ///     1. top
        ///     2. left
        ///     3. bottom
        ///     4. right</param>
        /// <param name="nWidthByte"> width of image in bytes </param>
        /// <param name="gradient"> vertical offset of the contour </param>
        /// <param name="step"> length of the contour </param>
        /// <returns> extended boundings of the line </returns>
        private unsafe int[] AdvancedSearchGoLeft(ImageBin image, Line_Direction direction, Byte[] imageArray, int[] LUT, int[] positionRect, int nWidthByte, int gradient, int step)
        {
            // Extends a traced box to the left at pixel level. From the row found below the box's
            // top and the byte left of its left edge, it walks one pixel at a time, at each step
            // taking the first set pixel among the row above, the same row and the row below, and
            // widens top, left and bottom as it goes. The row above or below is only tried while
            // its step counter, derived from the contour's slope, is positive, so the walk can
            // drift only a limited number of rows.
            bool cont = true;
            bool found;
            bool isInImageTop;
            bool isInImageBottom;
            int height;
            int top;
            int left;
            int bottom;
            int right;
            int currentRow;
            int currentColumn;
            int rowPos;
            int rowPosTemp;
            int bytePos;
            int pos;
            int pixelTop;
            int pixelMiddle;
            int pixelBottom;
            int counterForPyramidsTop;
            int counterForPyramidsBottom;
            int[] position;

            try
            {
                // For vertical lines the pixel array is the rotated image, whose row count is the
                // original width, so height is the number of rows in the array being walked.
                height = image.Height;

                if (direction == Line_Direction.vertical)
                    height = image.Width;

                top = positionRect[0];
                left = positionRect[1];
                bottom = positionRect[2];
                right = positionRect[3];

                currentRow = top;
                currentColumn = left;

                pixelTop = 0;
                pixelMiddle = 0;
                pixelBottom = 0;

                // rowPos is the byte offset of a row start: row r begins at r * nWidthByte, so row
                // 10 with 128 bytes per row starts at byte 1280, and rowPos / nWidthByte turns an
                // offset back into a row number.
                rowPos = top * nWidthByte;
                rowPosTemp = rowPos;

                isInImageTop = true;
                isInImageBottom = true;

                counterForPyramidsTop = 0;
                counterForPyramidsBottom = 0;

                // A negative gradient means the upper contour ended lower than it started, so the
                // line rises towards the left and upward steps are allowed. The count is
                // ceil(|gradient| / step); with the values the search methods pass, step is the
                // rounded-down length of the traced contour and never below |gradient|, so any
                // nonzero gradient gives exactly 1, e.g. gradient -3 and step 40 give ceil(0.075)
                // = 1.
                if (gradient < 0)
                    counterForPyramidsTop = (int)Math.Ceiling((double)(Math.Abs(gradient)) / (double)step);

                if (gradient > 0)
                    counterForPyramidsBottom = (int)Math.Ceiling((double)(gradient) / (double)step);

                // search downwards for a completely black byte
                bytePos = left / 8;
                // Starting at the box's top row, moves down one row at a time in byte column left
                // / 8 (left 80 gives byte 10) until a byte with all 8 bits set is found or the
                // last row was checked, and rowPos, the row the pixel walk reads, moves to that
                // row. When no such byte exists, rowPos goes back to the top row.
                found = false;

                do
                {
                    pos = rowPos + bytePos;

                    // Taking &imageArray[pos] checks the index first, so a position outside the
                    // array throws before anything is pinned and the catch turns the whole walk
                    // into a null result.
                    fixed (byte* pixel = &imageArray[pos])
                    {
                        if (LUT[*pixel] == 8)
                            found = true;
                    }

                    if (found)
                        break;

                    rowPos += nWidthByte;
                } while (rowPos / nWidthByte <= height - 1);

                if (!found)
                    rowPos = rowPosTemp;

                // isInImageTop turns off at row 0 and isInImageBottom from row height - 2 on, so
                // the rows one above and one below that the walk reads stay inside the array.
                if (rowPos / nWidthByte < 1)
                    isInImageTop = false;
                if (rowPos / nWidthByte >= height - 2)
                    isInImageBottom = false;

                pixelTop = 0;
                pixelMiddle = 0;
                pixelBottom = 0;

                // The walk starts in the byte just left of the one holding the left edge, testing
                // its bit 0 first and then bits 1 to 7; the mask is 1 shifted left by the bit
                // number (bit 3 gives 8), and LUT of a masked byte is 1 exactly when that single
                // bit is set.
                bytePos = left / 8 - 1;

                // Each pass of this loop handles one byte column: the first test uses bit 0 and
                // the inner loop goes on with bits 1 to 7. Another pass happens only when the
                // inner loop reaches bit 7 without breaking.
                while (cont)
                {
                    cont = false;

                    if (isInImageTop && counterForPyramidsTop > 0)
                    {
                        // The row above lies one row length back in the array and the row below
                        // one row length ahead, at the same byte column.
                        rowPosTemp = rowPos - nWidthByte;
                        pos = rowPosTemp + bytePos;

                        fixed (byte* pixel = &imageArray[pos])
                        {
                            if (LUT[*pixel & 1] == 1)
                                pixelTop = 1;
                        }
                    }

                    rowPosTemp = rowPos;
                    pos = rowPosTemp + bytePos;

                    fixed (byte* pixel = &imageArray[pos])
                    {
                        if (LUT[*pixel & 1] == 1)
                            pixelMiddle = 1;
                    }

                    if (isInImageBottom && counterForPyramidsBottom > 0)
                    {
                        rowPosTemp = rowPos + nWidthByte;
                        pos = rowPosTemp + bytePos;

                        fixed (byte* pixel = &imageArray[pos])
                        {
                            if (LUT[*pixel & 1] == 1)
                                pixelBottom = 1;
                        }
                    }

                    // The row above wins over the same row, which wins over the row below. An
                    // upward move spends one of the allowed upward steps and re-enables the row
                    // below; a downward move does the same the other way round.
                    if (pixelTop == 1)
                    {
                        currentColumn--;
                        currentRow--;
                        rowPos -= nWidthByte;
                        counterForPyramidsTop--;

                        isInImageBottom = true;
                        if (rowPos / nWidthByte < 1)
                            isInImageTop = false;
                    }
                    else if (pixelMiddle == 1)
                    {
                        currentColumn--;
                    }
                    else if (pixelBottom == 1)
                    {
                        currentColumn--;
                        currentRow++;
                        rowPos += nWidthByte;
                        counterForPyramidsBottom--;

                        isInImageTop = true;
                        if (rowPos / nWidthByte >= height - 2)
                            isInImageBottom = false;
                    }

                    // bytePos is recomputed from the updated left, one byte to its left, for the
                    // bit loop that follows.
                    bytePos = left / 8;
                    bytePos--;

                    // For each bit the loop first records the previous move into the box, then
                    // tests this bit in up to three rows and moves. It breaks when the previous
                    // test found nothing in any row, which ends the walk, or when left drops below
                    // 1 at the image edge.
                    for (int bit = 1; bit < 8; bit++)
                    {
                        if (pixelTop == 1)
                        {
                            if (currentRow < top)
                                top = currentRow;

                            if (currentColumn < left)
                                left = currentColumn;
                        }
                        else if (pixelMiddle == 1)
                        {
                            if (currentColumn < left)
                                left = currentColumn;
                        }
                        else if (pixelBottom == 1)
                        {
                            if (currentColumn < left)
                                left = currentColumn;

                            if (currentRow > bottom)
                                bottom = currentRow;
                        }
                        else
                        {
                            break;
                        }

                        pixelTop = 0;
                        pixelMiddle = 0;
                        pixelBottom = 0;

                        if (isInImageTop && counterForPyramidsTop > 0)
                        {
                            rowPosTemp = rowPos - nWidthByte;
                            pos = rowPosTemp + bytePos;

                            fixed (byte* pixel = &imageArray[pos])
                            {
                                if (LUT[*pixel & (byte)Math.Pow(2, bit)] == 1)
                                    pixelTop = 1;
                            }
                        }

                        rowPosTemp = rowPos;
                        pos = rowPosTemp + bytePos;

                        fixed (byte* pixel = &imageArray[pos])
                        {
                            if (LUT[*pixel & (byte)Math.Pow(2, bit)] == 1)
                                pixelMiddle = 1;
                        }

                        if (isInImageBottom && counterForPyramidsBottom > 0)
                        {
                            rowPosTemp = rowPos + nWidthByte;
                            pos = rowPosTemp + bytePos;

                            fixed (byte* pixel = &imageArray[pos])
                            {
                                if (LUT[*pixel & (byte)Math.Pow(2, bit)] == 1)
                                    pixelBottom = 1;
                            }
                        }

                        if (pixelTop == 1)
                        {
                            currentColumn--;
                            currentRow--;
                            rowPos -= nWidthByte;
                            counterForPyramidsTop--;

                            isInImageBottom = true;
                            if (rowPos / nWidthByte < 1)
                                isInImageTop = false;
                        }
                        else if (pixelMiddle == 1)
                        {
                            currentColumn--;
                        }
                        else if (pixelBottom == 1)
                        {
                            currentColumn--;
                            currentRow++;
                            rowPos += nWidthByte;
                            counterForPyramidsBottom--;

                            isInImageTop = true;
                            if (rowPos / nWidthByte >= height - 2)
                                isInImageBottom = false;
                        }

                        // These checks use the box's top rather than the walk's current row,
                        // turning the upward read off once the box reaches row 0 and the downward
                        // read once its top passes height - 2.
                        if (top < 1)
                            isInImageTop = false;
                        if (top > height - 2)
                            isInImageBottom = false;

                        if (left < 1)
                            break;

                        // Reaching bit 7 means the whole byte was walked without a gap, so the
                        // outer loop runs again for the next byte column to the left.
                        if (bit == 7)
                            cont = true;
                    }
                }

                // right passes through unchanged; only top, left and bottom can grow here,
                // returned in the same order as positionRect.
                position = new int[] { top, left, bottom, right };
            }
            catch (Exception e)
            {
                safeTrace("AdvancedSearchGoLeft(ImageBin, Line_Direction, byte[], int[], int[], int, int, int)", "exception occurs\r\n" + e.ToString());
                return null;
            }
            return position;
        }

        /// <summary>
        /// follows a found line bit by bit to the right in the image array
        /// </summary>
        /// <param name="image"> image </param>
        /// <param name="direction"> direction of the line (horizontal or vertical) </param>
        /// <param name="imageArray"> pixel array of the image </param>
        /// <param name="LUT"> 256 bit lookup table </param>
        /// <param name="positionRect"> boundings of the line
        ///     1. top
        ///     2. left
        ///     3. bottom
        ///     4. right</param>
        /// <param name="nWidthByte"> width of image in bytes </param>
        /// <param name="gradient"> vertical offset of the contour </param>
        /// <param name="step"> length of the contour </param>
        /// <returns> extended boundings of the line </returns>
        private unsafe int[] AdvancedSearchGoRight(ImageBin image, Line_Direction direction, Byte[] imageArray, int[] LUT, int[] positionRect, int nWidthByte, int gradient, int step)
        {
            // Mirror of AdvancedSearchGoLeft for the right end: it starts in the byte holding the
            // right edge, tests bit 7 first and then bits 6 down to 0, and widens top, right and
            // bottom. A positive gradient, a contour that ended higher than it started, allows
            // upward steps here. The byte is recomputed from currentColumn / 8 on each pass, and
            // the walk stops once currentColumn passes width - 2.
            bool cont = true;
            bool found;
            bool isInImageTop;
            bool isInImageBottom;
            int width;
            int height;
            int top;
            int left;
            int bottom;
            int right;
            int currentRow;
            int currentColumn;
            int rowPos;
            int rowPosTemp;
            int bytePos;
            int pos;
            int pixelTop;
            int pixelMiddle;
            int pixelBottom;
            int counterForPyramidsTop;
            int counterForPyramidsBottom;
            int[] position;

            try
            {
                width = image.Width;
                height = image.Height;

                // For vertical lines the array is the rotated image, so rows and columns swap:
                // height becomes the original width and width the original height, and width
                // bounds the rightward walk.
                if (direction == Line_Direction.vertical)
                {
                    height = image.Width;
                    width = image.Height;
                }

                top = positionRect[0];
                left = positionRect[1];
                bottom = positionRect[2];
                right = positionRect[3];

                currentRow = top;
                currentColumn = right;

                pixelTop = 0;
                pixelMiddle = 0;
                pixelBottom = 0;

                rowPos = top * nWidthByte;
                rowPosTemp = rowPos;

                isInImageTop = true;
                isInImageBottom = true;

                counterForPyramidsTop = 0;
                counterForPyramidsBottom = 0;

                // A positive gradient means the line rises to the right, so upward steps are
                // allowed; a negative one allows downward steps. With step from FollowUpperContour
                // each counter starts at 0 or 1, as in the left walk.
                if (gradient < 0)
                    counterForPyramidsBottom = (int)Math.Ceiling((double)(Math.Abs(gradient)) / (double)step);

                if (gradient > 0)
                    counterForPyramidsTop = (int)Math.Ceiling((double)(gradient) / (double)step);

                // search downwards for a completely black byte
                bytePos = right / 8 - 1;
                // Same downward search as in the left walk, but in byte column right / 8 - 1, the
                // last byte inside the box (right 88 gives byte 10), and currentRow moves together
                // with rowPos, so the box updates later start from the row that was found.
                found = false;

                do
                {
                    pos = rowPos + bytePos;

                    fixed (byte* pixel = &imageArray[pos])
                    {
                        if (LUT[*pixel] == 8)
                            found = true;
                    }

                    if (found)
                        break;

                    rowPos += nWidthByte;
                    currentRow++;
                }
                while (rowPos / nWidthByte <= height - 1);

                if (!found)
                    rowPos = rowPosTemp;

                if (rowPos / nWidthByte < 1)
                    isInImageTop = false;
                if (rowPos / nWidthByte >= height - 2)
                    isInImageBottom = false;

                pixelTop = 0;
                pixelMiddle = 0;
                pixelBottom = 0;

                // The rightward walk begins in byte column right / 8, for right 88 that is byte
                // 11, whose bit 7 is tested first; the mask Math.Pow(2, 7) is 128.
                bytePos = right / 8;

                while (cont)
                {
                    cont = false;

                    if (isInImageTop && counterForPyramidsTop > 0)
                    {
                        rowPosTemp = rowPos - nWidthByte;
                        pos = rowPosTemp + bytePos;

                        fixed (byte* pixel = &imageArray[pos])
                        {
                            if (LUT[*pixel & (byte)Math.Pow(2, 7)] == 1)
                                pixelTop = 1;
                        }
                    }

                    rowPosTemp = rowPos;
                    pos = rowPosTemp + bytePos;

                    fixed (byte* pixel = &imageArray[pos])
                    {
                        if (LUT[*pixel & (byte)Math.Pow(2, 7)] == 1)
                            pixelMiddle = 1;
                    }

                    if (isInImageBottom && counterForPyramidsBottom > 0)
                    {
                        rowPosTemp = rowPos + nWidthByte;
                        pos = rowPosTemp + bytePos;

                        fixed (byte* pixel = &imageArray[pos])
                        {
                            if (LUT[*pixel & (byte)Math.Pow(2, 7)] == 1)
                                pixelBottom = 1;
                        }
                    }

                    if (pixelTop == 1)
                    {
                        currentColumn++;
                        currentRow--;
                        rowPos -= nWidthByte;
                        counterForPyramidsTop--;

                        isInImageBottom = true;
                        if (rowPos / nWidthByte < 1)
                            isInImageTop = false;
                    }
                    else if (pixelMiddle == 1)
                    {
                        currentColumn++;
                    }
                    else if (pixelBottom == 1)
                    {
                        currentColumn++;
                        currentRow++;
                        rowPos += nWidthByte;
                        counterForPyramidsBottom--;

                        isInImageTop = true;
                        if (rowPos / nWidthByte > (height - 2))
                            isInImageBottom = false;
                    }

                    // Byte column for the bit loop, taken from the column reached after the first
                    // move; currentColumn / 8 turns a pixel column into its byte, e.g. column 97
                    // into byte 12.
                    bytePos = currentColumn / 8;

                    // Walks bits 6 down to 0 of that byte, the order opposite to the left walk;
                    // each step first records the previous move into top, right or bottom, and
                    // breaks when the previous test found nothing.
                    for (int bit = 6; bit >= 0; bit--)
                    {
                        if (pixelTop == 1)
                        {
                            if (currentRow < top)
                                top = currentRow;

                            if (currentColumn > right)
                                right = currentColumn;
                        }
                        else if (pixelMiddle == 1)
                        {
                            if (currentColumn > right)
                                right = currentColumn;
                        }
                        else if (pixelBottom == 1)
                        {
                            if (currentColumn > right)
                                right = currentColumn;

                            if (currentRow > bottom)
                                bottom = currentRow;
                        }
                        else
                        {
                            break;
                        }

                        pixelTop = 0;
                        pixelMiddle = 0;
                        pixelBottom = 0;

                        if (isInImageTop && counterForPyramidsTop > 0)
                        {
                            rowPosTemp = rowPos - nWidthByte;
                            pos = rowPosTemp + bytePos;

                            fixed (byte* pixel = &imageArray[pos])
                            {
                                if (LUT[*pixel & (byte)Math.Pow(2, bit)] == 1)
                                    pixelTop = 1;
                            }
                        }

                        rowPosTemp = rowPos;
                        pos = rowPosTemp + bytePos;

                        fixed (byte* pixel = &imageArray[pos])
                        {
                            if (LUT[*pixel & (byte)Math.Pow(2, bit)] == 1)
                                pixelMiddle = 1;
                        }

                        if (isInImageBottom && counterForPyramidsBottom > 0)
                        {
                            rowPosTemp = rowPos + nWidthByte;
                            pos = rowPosTemp + bytePos;

                            fixed (byte* pixel = &imageArray[pos])
                            {
                                if (LUT[*pixel & (byte)Math.Pow(2, bit)] == 1)
                                    pixelBottom = 1;
                            }
                        }

                        if (pixelTop == 1)
                        {
                            currentColumn++;
                            currentRow--;
                            rowPos -= nWidthByte;
                            counterForPyramidsTop--;

                            isInImageBottom = true;
                            // Inside the bit loop the row limits are checked on currentRow, the
                            // walk's own row, instead of on rowPos or the box's top.
                            if (currentRow < 1)
                                isInImageTop = false;
                        }
                        else if (pixelMiddle == 1)
                        {
                            currentColumn++;
                        }
                        else if (pixelBottom == 1)
                        {
                            currentColumn++;
                            currentRow++;
                            rowPos += nWidthByte;
                            counterForPyramidsBottom--;

                            isInImageTop = true;
                            if (currentRow >= height - 2)
                                isInImageBottom = false;
                        }

                        // Ends the walk once currentColumn passes width - 2, before it reaches the
                        // last column of the array's width.
                        if (currentColumn > (width - 2))
                            break;

                        // As in the left walk, finishing bit 0 without a gap continues with the
                        // next byte to the right.
                        if (bit == 0)
                            cont = true;
                    }
                }

                // left passes through unchanged, so calling GoLeft and then GoRight grows the same
                // box on both sides.
                position = new int[] { top, left, bottom, right };
            }
            catch (Exception e)
            {
                safeTrace("AdvancedSearchGoRight(ImageBin, Line_Direction, byte[], int[], int[], int, int, int)", "exception occurs\r\n" + e.ToString());
                return null;
            }
            return position;
        }

        /// <summary>
        /// checks wether 2 lines are close to each other
        /// </summary>
        /// <param name="line_i"> first line </param>
        /// <param name="line_j"> second line </param>
        /// <returns> true, if the lines are horizontal and close to each other or vertical and close to each other, false otherwise </returns>
        private bool AreLinesCloseToEachOther(Line line_i, Line line_j, int lineOffset)
        {
            // Two boxes count as close when their column ranges overlap, one contains the other,
            // or the gap between them is at most lineOffset, and the same holds for their row
            // ranges. Example with lineOffset 10: columns 10..50 and 55..90 have a gap of 5, so
            // cond_left_3 holds; rows 100..103 and 101..104 overlap, so cond_top_1 holds and the
            // result is true. A gap of 11 on either axis makes it false.
            bool result = false;
            int left_i;
            int left_j;
            int right_i;
            int right_j;
            int top_i;
            int top_j;
            int bottom_i;
            int bottom_j;

            bool cond_left_1;
            bool cond_left_2;
            bool cond_left_3;
            bool cond_left_4;
            bool cond_left_5;
            bool cond_left_6;
            bool condition_left;

            bool cond_top_1;
            bool cond_top_2;
            bool cond_top_3;
            bool cond_top_4;
            bool cond_top_5;
            bool cond_top_6;
            bool condition_top;

            try
            {
                left_i = line_i.left;
                right_i = line_i.right;
                left_j = line_j.left;
                right_j = line_j.right;

                cond_left_1 = (left_i <= left_j) && (left_j <= right_i) && (right_i <= right_j);
                cond_left_2 = (left_j <= left_i) && (left_i <= right_j) && (right_j <= right_i);
                // The gap tests use <=, so boxes whose edges share a coordinate are close even
                // with lineOffset 0.
                cond_left_3 = (right_i <= left_j) && ((left_j - right_i) <= lineOffset);
                cond_left_4 = (right_j <= left_i) && ((left_i - right_j) <= lineOffset);
                cond_left_5 = (left_i <= left_j) && (right_j <= right_i);
                cond_left_6 = (left_j <= left_i) && (right_i <= right_j);

                condition_left = cond_left_1 || cond_left_2 || cond_left_3 || cond_left_4 || cond_left_5 || cond_left_6;

                if (condition_left)
                {
                    // top_* holds the box's bottom row and bottom_* its top row here, so in each
                    // row condition bottom_* is the low end and top_* the high end, and the six
                    // tests read exactly like their column counterparts.
                    top_i = line_i.bottom;
                    bottom_i = line_i.top;
                    top_j = line_j.bottom;
                    bottom_j = line_j.top;

                    cond_top_1 = (bottom_i <= bottom_j) && (bottom_j <= top_i) && (top_i <= top_j);
                    cond_top_2 = (bottom_j <= bottom_i) && (bottom_i <= top_j) && (top_j <= top_i);
                    cond_top_3 = (top_i <= bottom_j) && ((bottom_j - top_i) <= lineOffset);
                    cond_top_4 = (top_j <= bottom_i) && ((bottom_i - top_j) <= lineOffset);
                    cond_top_5 = (bottom_i <= bottom_j) && (top_j <= top_i);
                    cond_top_6 = (bottom_j <= bottom_i) && (top_i <= top_j);

                    condition_top = cond_top_1 || cond_top_2 || cond_top_3 || cond_top_4 || cond_top_5 || cond_top_6;

                    if (condition_top)
                    { result = true; }
                }
            }
            catch (Exception e)
            {
                safeTrace("AreLinesCloseToEachOther(Line, Line, int)", "exception occurs\r\n" + e.ToString());
                return false;
            }

            return result;
        }

        /// <summary>
        /// converts a bitmap image to a 1 bit bitmap (only 0 or 1 per pixel)
        /// </summary>
        /// <param name="bmp"> image </param>
        /// <returns> 0-1-bitmap image </returns>
        private static unsafe System.Drawing.Bitmap BitmapTo1BitBitmap(System.Drawing.Bitmap bmp)
        {
            try
            {
                // A null bitmap gives null and a 1-bit bitmap comes back as the same object, not a
                // copy, so a caller keeping the result must not dispose the input; every other
                // format yields a new bitmap owned by the caller.
                if (bmp == null) return null;
                if (bmp.PixelFormat == PixelFormat.Format1bppIndexed) return bmp;

                // The result keeps the source's size and resolution; a set bit marks a source
                // pixel brighter than the threshold of its format.
                System.Drawing.Bitmap res = new System.Drawing.Bitmap(bmp.Width, bmp.Height, System.Drawing.Imaging.PixelFormat.Format1bppIndexed);

                res.SetResolution(bmp.HorizontalResolution, bmp.VerticalResolution);

                int h = bmp.Height, w = bmp.Width;
                // Both bitmaps are locked so their rows can be read and written through pointers;
                // stride is the byte length of one locked row including padding, so rows are
                // advanced by stride, not by width.
                BitmapData srcData = res.LockBits(new System.Drawing.Rectangle(0, 0, res.Width, res.Height), ImageLockMode.WriteOnly, res.PixelFormat);
                byte* dst = (byte*)srcData.Scan0.ToPointer();
                BitmapData data = bmp.LockBits(new System.Drawing.Rectangle(0, 0, bmp.Width, bmp.Height), ImageLockMode.ReadOnly, bmp.PixelFormat);
                byte* scan = (byte*)data.Scan0.ToPointer();
                GCHandle gch = GCHandle.Alloc(srcData, GCHandleType.Pinned);
                int stride1 = data.Stride;
                int stride2 = srcData.Stride;


                // Only the three pixel layouts below are read directly; any other format is first
                // drawn into a 24-bit bitmap.
                switch (bmp.PixelFormat)
                {
                    case PixelFormat.Format8bppIndexed:
                        for (int y = 0; y < h; y++)
                        {
                            byte* pix = scan;
                            for (int x = 0; x < w; x++)
                            {
                                // For 8-bit indexed images the raw byte, the palette index, is
                                // compared with 70. The bit for column x lands in byte x >> 3
                                // under mask 0x80 >> (x & 7), most significant bit first: column
                                // 10 sets mask 0x20 in byte 1.
                                if (*pix++ > 70) dst[x >> 3] |= (byte)(0x80 >> (x & 7));
                            }
                            scan += stride1;
                            dst += stride2;
                        }
                        break;
                    case PixelFormat.Format24bppRgb:
                        for (int y = 0; y < h; y++)
                        {
                            byte* pix = scan;
                            for (int x = 0; x < w; x++)
                            {
                                // C# evaluates the three *pix++ arguments left to right, so this
                                // reads the three colour bytes of one pixel and leaves pix on the
                                // next; a pixel is set when its brightest channel is above 128.
                                if (Math.Max(Math.Max(*pix++, *pix++), *pix++) > 128) dst[x >> 3] |= (byte)(0x80 >> (x & 7));
                            }
                            scan += stride1;
                            dst += stride2;
                        }
                        break;
                    case PixelFormat.Format32bppArgb:
                        for (int y = 0; y < h; y++)
                        {
                            byte* pix = scan;
                            for (int x = 0; x < w; x++)
                            {
                                if (Math.Max(Math.Max(*pix++, *pix++), *pix++) > 128) dst[x >> 3] |= (byte)(0x80 >> (x & 7));
                                // The fourth byte of each 32-bit pixel is skipped without being
                                // tested.
                                pix++;
                            }
                            scan += stride1;
                            dst += stride2;
                        }
                        break;
                    default:
                        // Other formats are drawn onto a new 24-bit bitmap, the source is
                        // unlocked, and the loop below reads three bytes per pixel into the same
                        // destination rows.
                        System.Drawing.Bitmap result = new System.Drawing.Bitmap(bmp.Width, bmp.Height, PixelFormat.Format24bppRgb);
                        result.SetResolution(bmp.VerticalResolution, bmp.HorizontalResolution);
                        System.Drawing.Graphics g = System.Drawing.Graphics.FromImage(result);
                        g.DrawImage(bmp, new System.Drawing.Point(0, 0));
                        g.Dispose();
                        bmp.UnlockBits(data);
                        data = result.LockBits(new System.Drawing.Rectangle(0, 0, bmp.Width, bmp.Height), ImageLockMode.ReadOnly, bmp.PixelFormat);
                        scan = (byte*)data.Scan0.ToPointer();
                        stride1 = data.Stride;

                        for (int y = 0; y < h; y++)
                        {
                            byte* pix = scan;
                            for (int x = 0; x < w; x++)
                            {
                                if (Math.Max(Math.Max(*pix++, *pix++), *pix++) > 128) dst[x >> 3] |= (byte)(0x80 >> (x & 7));
                            }
                            scan += stride1;
                            dst += stride2;
                        }
                        break;
                }

                gch.Free();
                bmp.UnlockBits(data);
                res.UnlockBits(srcData);
                return res;
            }
            catch (Exception e)
            {
                safeTraceStatic("BitmapTo1BitBitmap(Bitmap)", "exception occurs\r\n" + e.ToString());
                return null;
            }
        }

        /// <summary>
        /// combines lines in list of horizontal/vertical lines, if they are close to each other
        /// </summary>
        /// <param name="lineList"> list of lines </param>
        /// <param name="direction"> direction of the lines in the list </param>
        private void CombineNearLinesInList(List<Line> lineList, Line_Direction direction, int minLineLength, int maxLineThickness, int lineOffset)
        {
            // Merges close boxes within one list in place. For each box i it scans every other box
            // j; the first j that is close and whose union with i passes the length and thickness
            // test replaces i with the union and is removed. When j lies after i, i-- makes the
            // scan revisit the merged box at the same index; when j lies before i, the merged box
            // shifts to i - 1 and the scan goes on with the box that followed it.
            Line line_i = new Line();
            Line line_j = new Line();

            try
            {
                for (int i = 0; i < lineList.Count; i++)
                {
                    line_i = lineList[i];
                    for (int j = 0; j < lineList.Count; j++)
                    {
                        line_j = lineList[j];
                        if (i != j)
                        {
                            // Line is a struct, so line_i and line_j are copies; the union reaches
                            // the list only through CombineConnectedLines, which writes it back at
                            // index i.
                            if (AreLinesCloseToEachOther(line_i, line_j, lineOffset))
                            {
                                if (CombineConnectedLines(direction, lineList, line_j, i, minLineLength, maxLineThickness))
                                {
                                    lineList.RemoveAt(j);
                                    i--;
                                    break;
                                }
                            }
                        }
                    }
                }
            }
            catch (Exception e)
            {
                safeTrace("CombineNearLinesInList(List<Line>, Line_Direction, int, int, int)", "exception occurs\r\n" + e.ToString());
            }
        }

        /// <summary>
        /// combines lines from 2 lists if they are close to each other
        /// </summary>
        /// <param name="lineList_i"> first list of lines </param>
        /// <param name="lineList_j"> second list of lines </param>
        /// <param name="direction"> direction of the lines (horizontal or vertical) </param>
        private void CombineNearLinesInLists(List<Line> lineList_i, List<Line> lineList_j, Line_Direction direction, int minLineLength, int maxLineThickness, int lineOffset)
        {
            // Merges boxes of the second list into close boxes of the first. Each merged box is
            // removed from the second list, and i-- lets the grown box i scan the remaining
            // second-list boxes again. Boxes of the second list that merge with nothing stay
            // there; none is ever added to the first list on its own.
            Line line_i = new Line();
            Line line_j = new Line();

            try
            {
                for (int i = 0; i < lineList_i.Count; i++)
                {
                    line_i = lineList_i[i];
                    for (int j = 0; j < lineList_j.Count; j++)
                    {
                        line_j = lineList_j[j];
                        if (AreLinesCloseToEachOther(line_i, line_j, lineOffset))
                        {
                            if (CombineConnectedLines(direction, lineList_i, line_j, i, minLineLength, maxLineThickness))
                            {
                                lineList_j.RemoveAt(j);
                                i--;
                                break;
                            }
                        }
                    }
                }
            }
            catch (Exception e)
            {
                safeTrace("CombineNearLinesInList(List<Line>, List<Line>, Line_Direction, int, int, int)", "exception occurs\r\n" + e.ToString());
            }
        }

        /// <summary>
        /// combines 2 lines to a bigger line
        /// </summary>
        /// <param name="direction"> direction of the lines in the list (horizontal or vertical) </param>
        /// <param name="list"> list, that contains one line already </param>
        /// <param name="line"> newly found line, that should be combined with line in list </param>
        /// <param name="index"> index of the line,(which was found to be in list already) in the list </param>
        /// <returns> true, if combination was successful, false otherwise </returns>
        private bool CombineConnectedLines(Line_Direction direction, List<Line> list, Line line, int index, int minLineLength, int maxLineThickness)
        {
            // Replaces list[index] with the smallest box holding both boxes, but only if the union
            // still passes as a line: longer than minLineLength along the direction and thinner
            // than maxLineThickness across it. Horizontal example with 50 and 10: left 10, top
            // 100, right 60, bottom 103 and left 55, top 101, right 120, bottom 104 give left 10,
            // right 120, top 100, bottom 104; 110 > 50 and 4 < 10, so the union is stored.
            // Otherwise the list stays unchanged and false is returned.
            bool isCombined = false;
            // The replacement starts as a default Line, so a stored union has number 0 and isSet
            // false whatever the merged boxes had; numbers are assigned later by
            // CreateFinalNumeration.
            Line tmp = new Line();
            try
            {
                int left;
                int right;
                int bottom;
                int top = Math.Min(line.top, list[index].top);
                left = Math.Min(line.left, list[index].left);
                right = Math.Max(line.right, list[index].right);
                bottom = Math.Max(line.bottom, list[index].bottom);
                if (direction == Line_Direction.horizontal)
                {
                    if ((right - left) > minLineLength && (bottom - top) < maxLineThickness)
                    {
                        tmp.top = top;
                        tmp.left = left;
                        tmp.right = right;
                        tmp.bottom = bottom;

                        // List<Line> holds structs by value, so the entry is replaced by removing
                        // it and inserting the new value at the same index, which leaves every
                        // other index where it was.
                        list.RemoveAt(index);
                        list.Insert(index, tmp);

                        isCombined = true;
                    }
                }
                else if (direction == Line_Direction.vertical)
                {
                    // Vertical boxes measure length as bottom - top and thickness as right - left,
                    // the opposite axes of the horizontal test.
                    if (((bottom - top) > minLineLength) && ((right - left) < maxLineThickness))
                    {
                        tmp.top = top;
                        tmp.left = left;
                        tmp.right = right;
                        tmp.bottom = bottom;
                        list.RemoveAt(index);
                        list.Insert(index, tmp);

                        isCombined = true;
                    }
                }
            }
            catch (Exception e)
            {
                safeTrace("CombineConnectedLines(Line_Direction, List<Line>, Line, int, int, int)", "exception occurs\r\n" + e.ToString());
                return false;
            }
            return isCombined;
        }

        /// <summary>
        /// combine the 2 lists of horizontal and vertical lines to one list of all lines
        /// </summary>
        private void CombineLineLists()
        {
            try
            {
                // Inserts every horizontal box and then every vertical box into _LineListAll
                // through SortLineInList, which keeps that list ordered by top and then left; the
                // per-direction lists keep their boxes. Each insert scans the sorted list, so n
                // boxes cost up to about n * n / 2 comparisons.
                for (int i = 0; i < _LineListHorizontal.Count; i++) SortLineInList(_LineListHorizontal[i]);
                for (int j = 0; j < _LineListVertical.Count; j++) SortLineInList(_LineListVertical[j]);
            }
            catch (Exception e)
            {
                safeTrace("CombineLineLists()", "exception occurs\r\n" + e.ToString());
            }
        }

        /// <summary>
        /// create 256 bit lookup table
        /// </summary>
        /// <returns> 256 bit lookup table </returns>
        private int[] Create256BitLUT()
        {
            // LUT[i] is the number of set bits in i, built by adding bit j of i for j = 0 to 7:
            // LUT[0] is 0, LUT[0x81] is 2 and LUT[255] is 8. The search methods use LUT[b] == 8 to
            // find a byte with every bit set and LUT[b & mask] == 1 to test a single bit.
            int[] LUT = new int[256];
            try
            {
                for (int i = 0; i < 256; i++)
                {
                    for (int j = 0; j < 8; j++)
                    {
                        LUT[i] += (i >> j) & 1;
                    }
                }
            }
            catch (Exception e)
            {
                safeTrace("Create256BitLUT()", "exception occurs\r\n" + e.ToString());
                return null;
            }
            return LUT;
        }

        /// <summary>
        /// creates the final line numbers at the end of the line searching process
        /// </summary>
        /// <param name="list"> list of all line boundings </param>
        private void CreateFinalNumeration(List<Line> list)
        {
            try
            {
                Line line;
                // Numbers the boxes 1, 2, 3 and so on in list order. Line is a struct, so each
                // element is copied, changed and written back by removing and inserting at the
                // same index, which keeps the order.
                for (int i = 0; i < list.Count; i++)
                {
                    line = list[i];
                    line.number = i + 1;

                    list.RemoveAt(i);
                    list.Insert(i, line);
                }
            }
            catch (Exception e)
            {
                safeTrace("CreateFinalNumeration(List<Line>)", "exception occurs\r\n" + e.ToString());
            }
        }

        /// <summary>
        /// create contour image
        /// </summary>
        /// <param name="imgComContour"> image </param>
        /// <param name="imagePath"> image path</param>
        private void CreateCompressedImageTiffFile(int[,] imgComContour, string imagePath)
        {
            // Packs the array's cells, row after row, into bytes of eight cells and writes them as
            // a black-and-white TIFF at a fixed 300 dpi. m counts down from 7, so the first cell
            // of a group becomes bit 7 and the eighth bit 0: cells 1,0,0,0,0,0,0,1 give 128 + 1 =
            // 129. m is not reset at a row end, so with a width that is not a multiple of 8 a
            // group spans two rows.
            byte bit;
            byte[] byte_array;
            ImageBin imageBin = new ImageBin();

            int black;
            int k;
            int width;
            int height;
            int xResolution;
            int yResolution;
            int m;
            int bitSum;
            int[] tmp = new int[8]; // eindimensionales Array

            try
            {
                height = imgComContour.GetLength(0);
                width = imgComContour.GetLength(1);
                xResolution = 300;
                yResolution = 300;

                byte_array = new byte[width * height];

                k = 0;
                m = 7;
                for (int i = 0; i < height; i++)
                {
                    for (int j = 0; j < width; j++)
                    {
                        black = imgComContour[i, j];
                        tmp[m] = black;
                        // A byte is stored only when the eighth cell of its group arrives; cells
                        // of an incomplete last group are not written.
                        if (m == 0)
                        {
                            bitSum = 0;

                            for (int l = 7; l >= 0; l--)
                            {
                                bitSum += tmp[l] * (int)Math.Pow(2, (double)l);
                            }
                            bit = (byte)bitSum;

                            byte_array[k] = bit;
                            k++;
                        }
                        m--;
                        if (m == -1)
                        {
                            m = 7;
                        }
                    }
                }

                imageBin.Create(width, height);
                imageBin.SetPixelArray(PixelArrayFormat.BlackWhite, byte_array, width, height, (double)xResolution, (double)yResolution);
                imageBin.WriteToTiffFile(imagePath, new TiffParams());
            }
            catch (Exception e)
            {
                safeTrace("CreateContourImageTiffFile(int[,], string)", "exception occurs\r\n" + e.ToString());
            }
        }

        /// <summary>
        /// create contour image
        /// </summary>
        /// <param name="imgComContour"> image </param>
        /// <param name="imagePath"> image path </param>
        private void CreateContourImageTiffFile(int[,] imgComContour, string imagePath)
        {
            // Writes one grey byte per cell, so the TIFF has the array's width and height at a
            // fixed 300 dpi; the values 1, 0 and -1 that GetImageContour produces become black,
            // white and mid grey.
            byte bit = 255;
            byte[] byte_array;

            Image img = new Image();

            int[] tmp = new int[8]; // eindimensionales Array

            try
            {
                int k;
                int height = imgComContour.GetLength(0);
                int xResolution;
                int yResolution;
                int black;
                int width = imgComContour.GetLength(1);

                xResolution = 300;
                yResolution = 300;

                byte_array = new byte[width * height];

                k = 0;
                for (int i = 0; i < height; i++)
                {
                    for (int j = 0; j < width; j++)
                    {
                        black = imgComContour[i, j];

                        if (black == 1)
                        {
                            bit = 0;    // Black
                        }
                        else if (black == 0)
                        {
                            bit = 255;  // White
                        }
                        else if (black == -1)
                        {
                            bit = 127;  // Grey points of border
                        }
                        else
                        {
                            bit = 20; // Dark Grey points around border
                        }

                        byte_array[k] = bit;
                        k++;
                    }
                }

                img.Create(width, height, ImageType.GrayScale);

                img.SetPixelArray(PixelArrayFormat.GrayScale2, byte_array, width, height, (double)xResolution, (double)yResolution);
                img.WriteToTiffFile(imagePath, new TiffParams());
            }
            catch (Exception e)
            {
                safeTrace("CreateContourImageTiffFile(int[,], string)", "exception occurs\r\n" + e.ToString());
            }
        }

        /// <summary>
        /// follow lower contour
        /// </summary>
        /// <param name="imgComContour"> compressed image with contours </param>
        /// <param name="positionNeighbours"> positions to look at </param>
        /// <param name="positionRect"> 
        ///     1. horizontal minimum
        ///     2. vertical minimum
        ///     3. horizontal maximum
        ///     4. vertical maximum
        /// </param>
        /// <param name="pos"> possible starting points (lined up horizontally) </param>
        /// <param name="newWidth"> new width (previously was new height) </param>
        /// <returns> following contour coordinates </returns>
        private int[] FollowLowerContour(ImageBin image, Line_Direction direction, int[,] imgComContour, int[] positionNeighbours, int[] positionRect, int[] pos, int newWidth, int i, int j)
        {
            // Traces the lower edge of a run of full cells found by the scan, moving right one
            // byte column at a time, and grows the box's bottom, top and right end. It first finds
            // the run's bottom row at the start column from the contour mark below the start cell,
            // then steps right, preferring the cell down-right, then right, then up-right, and
            // clears every cell it leaves so the scan does not start there again. It returns {top
            // row, left column, bottom row, right column, run height}.
            bool topInImage;
            bool bottomInImage;

            int horizontalPointHorizontalMin;
            int horizontalPointHorizontalMax;
            int horizontalPointVerticalMin;

            int verticalPointVerticalMin;

            int horizontalMin;
            int horizontalMax;
            int vMin;
            int vMax;
            int startRow;
            int horizontalPos;
            int verticalPos;
            int verticalPoint;
            int pos2;
            int pos3;
            int pos4;
            int height;

            int[] position;

            try
            {
                height = image.Height;

                if (direction == Line_Direction.vertical)
                    height = image.Width;

                // Of the caller's array {0, upperLeft, 0, current, right, 0, lower, lowerRight}
                // only indexes 1, 4, 6 and 7 are read; lower decides how the start column's run
                // ends, and the other three are overwritten before use.
                horizontalPointHorizontalMin = positionNeighbours[1];
                horizontalPointVerticalMin = positionNeighbours[4];
                verticalPointVerticalMin = positionNeighbours[6];
                horizontalPointHorizontalMax = positionNeighbours[7];

                horizontalMin = positionRect[0];
                vMin = positionRect[1];
                horizontalMax = positionRect[2];
                vMax = positionRect[3];

                // The caller passes pos = {k, m, k, m} with i = m and j = k, so startRow,
                // verticalPos and pos2 are the start row, and horizontalPos and verticalPoint the
                // start byte column.
                startRow = pos[0];
                horizontalPos = pos[1];
                verticalPos = pos[2];
                pos2 = pos[2];
                verticalPoint = pos[3];

                pos3 = 0;
                pos4 = 0;

                topInImage = true;
                bottomInImage = true;

                // GetImageContour marks a run's first and last cells 1 and the cells between -1,
                // so lower = -1 means the run is three or more cells high. The loops walk down the
                // -1 cells at the start column and at the column (vMax - vMin) / 2 further right,
                // counting steps in pos3 and pos4, and the shorter run sets the bottom: starting
                // at row 100, runs ending at rows 104 and 106 give horizontalMax 104 with pos3 =
                // 4.
                if (verticalPointVerticalMin == -1)
                {
                    do
                    {
                        if (verticalPos >= height - 2)
                            break;

                        verticalPos += 1;
                        pos3 += 1;

                    } while (imgComContour[verticalPos, horizontalPos] == -1);


                    do
                    {
                        if (pos2 >= height - 2)
                            break;

                        pos2 += 1;
                        pos4 += 1;

                    } while (imgComContour[pos2, horizontalPos + (vMax - vMin) / 2] == -1);

                    // Only a bottom below the current one is taken, so horizontalMax never shrinks
                    // here.
                    if (Math.Min(verticalPos, pos2) > horizontalMax)
                        horizontalMax = Math.Min(verticalPos, pos2);

                    if (Math.Min(verticalPos, pos2) >= height - 2)
                        bottomInImage = false;

                    verticalPoint = i;
                }
                else if (verticalPointVerticalMin == 1)
                {
                    // lower = 1 means a run exactly two cells high, so its bottom is the next row
                    // and its height 2.
                    verticalPos = j + 1;
                    pos3 = 2;
                    if (verticalPos > horizontalMax)
                        horizontalMax = verticalPos;

                    if (verticalPos >= height - 2)
                        bottomInImage = false;

                    verticalPoint = i;
                }
                else if (verticalPointVerticalMin == 0)
                {
                    // lower = 0 means a single-cell run, so the bottom row is the start row
                    // itself.
                    verticalPos = j;
                    pos3 = 1;
                    if (verticalPos >= height - 2)
                        bottomInImage = false;

                    verticalPoint = i;
                }

                horizontalPointHorizontalMin = 0;
                horizontalPointVerticalMin = 0;
                horizontalPointHorizontalMax = 0;

                // Reads the next column's cells one row up, on the same row and one row down from
                // the bottom point; a side whose flag is off keeps the value 0.
                if (topInImage)
                    horizontalPointHorizontalMin = imgComContour[verticalPos - 1, verticalPoint + 1];

                horizontalPointVerticalMin = imgComContour[verticalPos, verticalPoint + 1];

                if (bottomInImage)
                    horizontalPointHorizontalMax = imgComContour[verticalPos + 1, verticalPoint + 1];

                // Downward moves win over straight ones and straight over upward, the reverse of
                // FollowUpperContour, so the trace keeps to the lowest path; the cell being left
                // is cleared first.
                if (horizontalPointHorizontalMax == 1)
                {
                    imgComContour[verticalPos, verticalPoint] = 0;

                    verticalPoint += 1;

                    verticalPos += 1;
                    topInImage = true;

                }
                else if (horizontalPointVerticalMin == 1)
                {
                    imgComContour[verticalPos, verticalPoint] = 0;
                    verticalPoint += 1;

                }
                else if (horizontalPointHorizontalMin == 1)
                {
                    imgComContour[verticalPos, verticalPoint] = 0;
                    verticalPoint += 1;

                    verticalPos -= 1;

                    bottomInImage = true;
                }

                // The step-by-step trace runs only when the start row is at least 2, the column is
                // left of the last two byte columns (newWidth / 32 * 4 is the bytes per row, so
                // 1024 gives 128 and columns up to 125 qualify) and the bottom row is above height
                // - 2.
                if (startRow >= 2 && verticalPoint < newWidth / 32 * 4 - 2 && verticalPos < height - 2)
                {
                    do
                    {
                        // Each branch handles the move just made: it clears the cell reached,
                        // widens the box (a down move can raise the bottom, an up move can lower
                        // the top, every move extends the right end), then reads the next column's
                        // three cells and moves again. The loop ends when none of them is 1 or a
                        // limit is hit.
                        if (horizontalPointHorizontalMax == 1)
                        {
                            imgComContour[verticalPos, verticalPoint] = 0;

                            if (verticalPoint > vMax)
                                vMax = verticalPoint;

                            if (verticalPos > horizontalMax)
                                horizontalMax = verticalPos;

                            horizontalPointHorizontalMin = 0;
                            horizontalPointVerticalMin = 0;
                            horizontalPointHorizontalMax = 0;

                            if (bottomInImage)
                                horizontalPointHorizontalMax = imgComContour[verticalPos + 1, verticalPoint + 1];

                            horizontalPointVerticalMin = imgComContour[verticalPos, verticalPoint + 1];

                            if (topInImage)
                                horizontalPointHorizontalMin = imgComContour[verticalPos - 1, verticalPoint + 1];

                            if (horizontalPointHorizontalMax == 1)
                            {
                                verticalPoint += 1;

                                verticalPos += 1;
                                topInImage = true;

                                if (verticalPos >= height - 2)
                                    bottomInImage = false;
                            }
                            else if (horizontalPointVerticalMin == 1)
                            {
                                verticalPoint += 1;
                            }
                            else if (horizontalPointHorizontalMin == 1)
                            {
                                verticalPoint += 1;

                                verticalPos -= 1;

                                bottomInImage = true;
                                if (verticalPos < 1)
                                    topInImage = false;
                            }

                            // The column and row limits of the entry test are checked again after
                            // every move, so the next reads stay within the grid.
                            if (startRow < 2 || verticalPoint >= newWidth / 32 * 4 - 2)
                                break;

                            if (verticalPos >= height - 2)
                                break;

                        }
                        else if (horizontalPointVerticalMin == 1)
                        {
                            imgComContour[verticalPos, verticalPoint] = 0;

                            if (verticalPoint > vMax)
                                vMax = verticalPoint;

                            horizontalPointHorizontalMin = 0;
                            horizontalPointVerticalMin = 0;
                            horizontalPointHorizontalMax = 0;

                            if (bottomInImage)
                                horizontalPointHorizontalMax = imgComContour[verticalPos + 1, verticalPoint + 1];

                            horizontalPointVerticalMin = imgComContour[verticalPos, verticalPoint + 1];

                            if (topInImage)
                                horizontalPointHorizontalMin = imgComContour[verticalPos - 1, verticalPoint + 1];

                            if (horizontalPointHorizontalMax == 1)
                            {
                                verticalPoint += 1;

                                verticalPos += 1;
                                topInImage = true;

                                if (verticalPos >= height - 2)
                                    bottomInImage = false;
                            }
                            else if (horizontalPointVerticalMin == 1)
                            {
                                verticalPoint += 1;
                            }
                            else if (horizontalPointHorizontalMin == 1)
                            {
                                verticalPoint += 1;

                                verticalPos -= 1;

                                bottomInImage = true;
                                if (verticalPos < 1)
                                    topInImage = false;
                            }

                            if (startRow < 2 || verticalPoint >= newWidth / 32 * 4 - 2)
                                break;

                            if (verticalPos >= height - 2)
                                break;

                        }
                        else if (horizontalPointHorizontalMin == 1)
                        {
                            imgComContour[verticalPos, verticalPoint] = 0;

                            if (verticalPos < horizontalMin)
                                horizontalMin = verticalPos;

                            if (verticalPoint > vMax)
                                vMax = verticalPoint;

                            horizontalPointHorizontalMin = 0;
                            horizontalPointVerticalMin = 0;
                            horizontalPointHorizontalMax = 0;

                            if (bottomInImage)
                                horizontalPointHorizontalMax = imgComContour[verticalPos + 1, verticalPoint + 1];

                            horizontalPointVerticalMin = imgComContour[verticalPos, verticalPoint + 1];

                            if (topInImage)
                                horizontalPointHorizontalMin = imgComContour[verticalPos - 1, verticalPoint + 1];

                            if (horizontalPointHorizontalMax == 1)
                            {
                                verticalPoint += 1;

                                verticalPos += 1;
                                topInImage = true;

                                if (verticalPos >= height - 2)
                                    bottomInImage = false;
                            }
                            else if (horizontalPointVerticalMin == 1)
                            {
                                verticalPoint += 1;
                            }
                            else if (horizontalPointHorizontalMin == 1)
                            {
                                verticalPoint += 1;

                                verticalPos -= 1;

                                bottomInImage = true;
                                if (verticalPos < 1)
                                    topInImage = false;
                            }

                            if (startRow < 2 || verticalPoint >= newWidth / 32 * 4 - 2 || verticalPos >= height - 2)
                                break;

                        }
                    }
                    while (horizontalPointHorizontalMin == 1 || horizontalPointVerticalMin == 1 || horizontalPointHorizontalMax == 1);
                }

                // vMin comes back as passed in, since the trace only moves right; the last value
                // is the run height at the start, the larger of the two counts.
                position = new int[] { horizontalMin, vMin, horizontalMax, vMax, Math.Max(pos3, pos4) };

            }
            catch (Exception e)
            {
                safeTrace("FollowLowerContour(ImageBin, Line_Direction, int[,], int[], int[], int[], int, int, int)", "exception occurs\r\n" + e.ToString());
                return null;
            }
            return position;
        }

        /// <summary>
        /// follow upper contour
        /// </summary>
        /// <param name="imgComContour"> compressed image with contours </param>
        /// <param name="positionNeighbours"> positions to look at </param>
        /// <param name="positionRect">
        ///     1. horizontal minimum
        ///     2. vertical minimum
        ///     3. horizontal maximum
        ///     4. vertical maximum
        /// </param>
        /// <param name="pos"> possible starting points (lined up horizontally) </param>
        /// <param name="newWidth"> new width (previously was new height) </param>
        /// <returns> following contour coordinates </returns>
        private int[] FollowUpperContour(ImageBin image, Line_Direction direction, int[,] imgComContour, int[] positionNeighbours, int[] positionRect, int[] pos, int newWidth)
        {
            // Traces the upper edge of the run that starts at the scan's cell, moving right one
            // byte column at a time and preferring up-right, then right, then down-right, so the
            // trace keeps to the highest path. Each cell it leaves is cleared. Besides the box it
            // returns the net rise gradient = start row - end row, the rounded-down straight
            // length step, and the number of column moves.
            bool topInImage;
            bool bottomInImage;

            int horizontalPointHorizontalMin;
            int horizontalPointHorizontalMax;
            int horizontalPointVerticalMin;

            int verticalPointHorizontalMin;
            int verticalPointHorizontalMax;
            int verticalPointVerticalMin;
            int verticalPointVerticalMax;

            int horizontalMin;
            int vMin;
            int horizontalMax;
            int vMax;
            int height;
            int verticalPoint;
            int horizontalPoint;
            int verticalPos;
            int horizontalPos;
            int startPos;
            int pos2;
            int pos3;
            int pointsHorizontalLeftRight;

            int[] position;

            try
            {

                height = image.Height;

                if (direction == Line_Direction.vertical)
                    height = image.Width;

                horizontalPointHorizontalMin = positionNeighbours[0];
                horizontalPointVerticalMin = positionNeighbours[1];
                horizontalPointHorizontalMax = positionNeighbours[2];

                verticalPointHorizontalMin = positionNeighbours[3];
                verticalPointHorizontalMax = positionNeighbours[4];
                verticalPointVerticalMin = positionNeighbours[5];
                verticalPointVerticalMax = positionNeighbours[6];
                verticalPointVerticalMax = positionNeighbours[7];

                horizontalMin = positionRect[0];
                vMin = positionRect[1];
                horizontalMax = positionRect[2];
                vMax = positionRect[3];

                // horizontalPoint is the trace's current row and verticalPoint its current byte
                // column; startPos keeps the start row, and horizontalPos follows every row
                // change, so their difference is the net rise.
                horizontalPoint = pos[0];

                verticalPos = pos[2];

                verticalPoint = pos[3];

                startPos = horizontalPoint;
                horizontalPos = startPos;
                pointsHorizontalLeftRight = 0;

                pos2 = 0;
                pos3 = 0;

                topInImage = true;
                bottomInImage = true;

                // No row above exists at row 0 and the row below is not read from height - 2 on; a
                // side that is switched off reads as 0.
                if (horizontalPoint < 1)
                    topInImage = false;

                if (verticalPos >= height - 2)
                    bottomInImage = false;

                horizontalPointHorizontalMin = 0;
                horizontalPointHorizontalMax = 0;
                horizontalPointVerticalMin = 0;

                if (topInImage)
                    horizontalPointHorizontalMin = imgComContour[horizontalPoint - 1, verticalPoint + 1];

                horizontalPointVerticalMin = imgComContour[horizontalPoint, verticalPoint + 1];

                if (bottomInImage)
                    horizontalPointHorizontalMax = imgComContour[horizontalPoint + 1, verticalPoint + 1];

                // The first move is taken here from the start cell, and the loop below repeats the
                // same choice from each new cell; every move adds 1 to pointsHorizontalLeftRight,
                // and an up move lowers horizontalPos by 1.
                if (horizontalPointHorizontalMin == 1)
                {
                    imgComContour[horizontalPoint, verticalPoint] = 0;
                    verticalPoint += 1;
                    pointsHorizontalLeftRight += 1;
                    horizontalPoint -= 1;
                    horizontalPos -= 1;
                    bottomInImage = true;

                    if (horizontalPoint < 1)
                        topInImage = false;
                }
                else if (horizontalPointVerticalMin == 1)
                {
                    imgComContour[horizontalPoint, verticalPoint] = 0;
                    verticalPoint += 1;
                    pointsHorizontalLeftRight += 1;

                }
                else if (horizontalPointHorizontalMax == 1)
                {
                    imgComContour[horizontalPoint, verticalPoint] = 0;
                    verticalPoint += 1;
                    pointsHorizontalLeftRight += 1;

                    horizontalPoint += 1;
                    horizontalPos += 1;
                    topInImage = true;

                    if (horizontalPoint >= height - 2)
                        bottomInImage = false;
                }

                // The loop runs only from row 2 downward and left of the last two byte columns;
                // with 128 byte columns it stops once the column reaches 126.
                if (horizontalPoint >= 2 && verticalPoint < newWidth / 32 * 4 - 2 && verticalPos < height - 2)
                {
                    do
                    {
                        // Branching follows the last move: an up move may lower horizontalMin, a
                        // down move may raise horizontalMax, and every move raises vMax. The cell
                        // reached is cleared before the next three cells are read, so the caller's
                        // scan skips the traced edge.
                        if (horizontalPointHorizontalMin == 1)
                        {
                            imgComContour[horizontalPoint, verticalPoint] = 0;

                            if (horizontalPoint < horizontalMin)
                                horizontalMin = horizontalPoint;

                            if (verticalPoint > vMax)
                                vMax = verticalPoint;

                            horizontalPointHorizontalMin = 0;
                            horizontalPointVerticalMin = 0;
                            horizontalPointHorizontalMax = 0;

                            if (topInImage)
                                horizontalPointHorizontalMin = imgComContour[horizontalPoint - 1, verticalPoint + 1];

                            horizontalPointVerticalMin = imgComContour[horizontalPoint, verticalPoint + 1];

                            if (bottomInImage)
                                horizontalPointHorizontalMax = imgComContour[horizontalPoint + 1, verticalPoint + 1];

                            if (horizontalPointHorizontalMin == 1)
                            {
                                imgComContour[horizontalPoint, verticalPoint] = 0;
                                verticalPoint += 1;
                                pointsHorizontalLeftRight += 1;
                                horizontalPoint -= 1;
                                horizontalPos -= 1;
                                bottomInImage = true;
                                if (horizontalPoint < 1)
                                    topInImage = false;
                            }
                            else if (horizontalPointVerticalMin == 1)
                            {
                                imgComContour[horizontalPoint, verticalPoint] = 0;
                                verticalPoint += 1;
                                pointsHorizontalLeftRight += 1;
                            }
                            else if (horizontalPointHorizontalMax == 1)
                            {
                                imgComContour[horizontalPoint, verticalPoint] = 0;
                                verticalPoint += 1;
                                pointsHorizontalLeftRight += 1;
                                horizontalPoint += 1;
                                horizontalPos += 1;
                                topInImage = true;
                                if (horizontalPoint >= height - 2)
                                    bottomInImage = false;
                            }

                            if (horizontalPoint < 2 || verticalPoint >= newWidth / 32 * 4 - 2)
                                break;

                            if (verticalPos >= height - 2)
                                break;

                        }
                        else if (horizontalPointVerticalMin == 1)
                        {
                            imgComContour[horizontalPoint, verticalPoint] = 0;

                            if (verticalPoint > vMax)
                                vMax = verticalPoint;

                            horizontalPointHorizontalMin = 0;
                            horizontalPointVerticalMin = 0;
                            horizontalPointHorizontalMax = 0;

                            if (topInImage)
                                horizontalPointHorizontalMin = imgComContour[horizontalPoint - 1, verticalPoint + 1];

                            horizontalPointVerticalMin = imgComContour[horizontalPoint, verticalPoint + 1];

                            if (bottomInImage)
                                horizontalPointHorizontalMax = imgComContour[horizontalPoint + 1, verticalPoint + 1];

                            if (horizontalPointHorizontalMin == 1)
                            {
                                imgComContour[horizontalPoint, verticalPoint] = 0;
                                verticalPoint += 1;
                                pointsHorizontalLeftRight += 1;
                                horizontalPoint -= 1;
                                horizontalPos -= 1;
                                bottomInImage = true;
                                if (horizontalPoint < 1)
                                    topInImage = false;
                            }
                            else if (horizontalPointVerticalMin == 1)
                            {
                                imgComContour[horizontalPoint, verticalPoint] = 0;
                                verticalPoint += 1;
                                pointsHorizontalLeftRight += 1;
                            }
                            else if (horizontalPointHorizontalMax == 1)
                            {
                                imgComContour[horizontalPoint, verticalPoint] = 0;
                                verticalPoint += 1;
                                pointsHorizontalLeftRight += 1;
                                horizontalPoint += 1;
                                horizontalPos += 1;
                                topInImage = true;
                                if (horizontalPoint >= height - 2)
                                    bottomInImage = false;
                            }

                            if (horizontalPoint < 2 || verticalPoint >= newWidth / 32 * 4 - 2)
                                break;

                            if (verticalPos >= height - 2)
                                break;

                        }
                        else if (horizontalPointHorizontalMax == 1)
                        {
                            imgComContour[horizontalPoint, verticalPoint] = 0;

                            if (verticalPoint > vMax)
                                vMax = verticalPoint;

                            if (horizontalPoint > horizontalMax)
                                horizontalMax = horizontalPoint;

                            horizontalPointHorizontalMin = 0;
                            horizontalPointVerticalMin = 0;
                            horizontalPointHorizontalMax = 0;

                            if (topInImage)
                                horizontalPointHorizontalMin = imgComContour[horizontalPoint - 1, verticalPoint + 1];

                            horizontalPointVerticalMin = imgComContour[horizontalPoint, verticalPoint + 1];

                            if (bottomInImage)
                                horizontalPointHorizontalMax = imgComContour[horizontalPoint + 1, verticalPoint + 1];

                            if (horizontalPointHorizontalMin == 1)
                            {
                                imgComContour[horizontalPoint, verticalPoint] = 0;
                                verticalPoint += 1;
                                pointsHorizontalLeftRight += 1;
                                horizontalPoint -= 1;
                                horizontalPos -= 1;
                                bottomInImage = true;
                                if (horizontalPoint < 1)
                                    topInImage = false;
                            }
                            else if (horizontalPointVerticalMin == 1)
                            {
                                imgComContour[horizontalPoint, verticalPoint] = 0;
                                verticalPoint += 1;
                                pointsHorizontalLeftRight += 1;
                            }
                            else if (horizontalPointHorizontalMax == 1)
                            {
                                imgComContour[horizontalPoint, verticalPoint] = 0;
                                verticalPoint += 1;
                                pointsHorizontalLeftRight += 1;
                                horizontalPoint += 1;
                                horizontalPos += 1;
                                topInImage = true;
                                if (horizontalPoint >= height - 2)
                                    bottomInImage = false;
                            }

                            if (horizontalPoint < 2 || verticalPoint >= newWidth / 32 * 4 - 2)
                                break;

                            if (verticalPos >= height - 2)
                                break;
                        }
                    }
                    while (horizontalPointHorizontalMin == 1 || horizontalPointVerticalMin == 1 || horizontalPointHorizontalMax == 1);
                }

                // gradient = start row - end row, positive when the edge ended higher; step is the
                // traced length rounded down. Start row 100 and end row 97 after 40 column moves
                // give gradient 3 and step = (int)sqrt(9 + 1600) = 40. step is never below
                // |gradient|, so the step counters of the pixel walks start at 0 or 1.
                pos2 = startPos - horizontalPos;
                pos3 = (int)Math.Sqrt(Math.Pow((double)pos2, 2) + Math.Pow((double)pointsHorizontalLeftRight, 2));

                position = new int[] { horizontalMin, vMin, horizontalMax, vMax, pos2, pos3, pointsHorizontalLeftRight };
            }
            catch (Exception e)
            {
                safeTrace("FollowUpperContour(ImageBin, Line_Direction, int[,], int[], int[], int[], int)", "exception occurs\r\n" + e.ToString());
                return null;
            }
            return position;
        }

        /// <summary>
        /// image compression (vertical or horizontal)
        /// </summary>
        /// <param name="direction"> direction (horizontal or vertical) </param>
        /// <param name="LUT"> 256 bit lookup table </param>
        /// <param name="newWidth"> new width </param>
        /// <param name="nWidthByte"> imagewidth in bytes </param>
        /// <returns> compressed image in boolean encoding </returns>
        private unsafe int[,] ImageCompression(ImageBin image, Line_Direction direction, byte[] imageArray, int[] LUT, int newWidth, int nWidthByte)
        {
            // Reduces each row of the byte array to one cell per byte: a cell is 1 when its byte
            // has all 8 bits set and 0 otherwise, so a row with bytes FF FF 7F becomes 1, 1, 0.
            // The result has newWidth / 32 * 4 = newWidth / 8 columns, which equals nWidthByte as
            // the callers pass it, and one row per image row; the array must hold at least rows *
            // nWidthByte bytes.
            int[,] imgCompressed;
            try
            {
                int newHeight = image.Height;

                if (direction == Line_Direction.vertical)
                {
                    newHeight = image.Width;
                }

                imgCompressed = new int[newHeight, newWidth / 32 * 4];

                // Rows are processed in parallel; each task writes only its own row of
                // imgCompressed and only reads imageArray and LUT, so no two tasks write the same
                // cell. An exception in a task arrives as an AggregateException and ends in the
                // catch below.
                Parallel.ForEach(Enumerable.Range(0, newHeight).ToArray(), j =>
                {
                    int k = 0;
                    int helper = j * nWidthByte;

                    do
                    {
                        int pos = helper;
                        pos += k;

                        fixed (byte* pixel = &imageArray[pos])
                        {
                            if (LUT[*pixel] == 8)
                            {
                                imgCompressed[j, k] = 1;
                            }
                        }
                        k++;

                    } while (k < nWidthByte);
                });
            }
            catch (Exception e)
            {
                safeTrace("ImageCompression(ImageBin, Line_Direction, byte[], int[], int, int)", "exception occurs\r\n" + e.ToString());
                return null;
            }
            return imgCompressed;
        }

        /// <summary>
        /// calculates the contour of the compressed image
        /// </summary>
        /// <param name="direction"> direction of the lines (horizontal or vertical) </param>
        /// <param name="imgCompressed"> compressed image, for which contour should be computed </param>
        /// <param name="newWidth"> new width </param>
        /// <returns> image contour </returns>
        private int[,] GetImageContour(ImageBin image, Line_Direction direction, int[,] imgCompressed, int newWidth)
        {
            // Turns every vertical run of 1-cells in each column into contour marks: the run's
            // first and last cell become 1, cells between them -1, everything else 0. Runs of one
            // or two cells are all 1 and a run of three is 1, -1, 1. Rows 0 and height - 1 and
            // column 0 are never marked. The follow methods read these values to tell a run's
            // height from the cell below its top.
            int[,] imgComContour;

            try
            {
                int height = image.Height;

                if (direction == Line_Direction.vertical)
                    height = image.Width;

                imgComContour = new int[height, newWidth / 32 * 4];
                // Columns run in parallel, and each task writes only its own column of
                // imgComContour.
                Parallel.ForEach(Enumerable.Range(1, newWidth / 32 * 4 - 1).ToArray(), (i) =>
                {
                    for (int j = 1; j < height - 1; j++)
                    {
                        if (imgCompressed[j, i] == 1)
                        {
                            imgComContour[j, i] = 1;
                            int k = j + 1;
                            // The run is followed at most down to row height - 2, so a run
                            // touching the bottom limit is closed there.
                            while (imgCompressed[k, i] == 1)
                            {
                                imgComContour[k, i] = -1;
                                k++;
                                if (k >= height - 1)
                                    break;
                            }

                            // Writing 1 at k - 1 closes the run on its last cell; for a one-cell
                            // run k - 1 is the start cell itself, which is already 1.
                            imgComContour[k - 1, i] = 1;

                            // j = k followed by the loop's j++ moves past the cell that ended the
                            // run, which is 0 unless the run was cut at the bottom limit.
                            j = k;

                        }
                    }
                });
            }
            catch (Exception e)
            {
                safeTrace("GetImageContour(ImageBin, Line_Direction, int[,], int)", "exception occurs\r\n" + e.ToString());
                return null;
            }
            return imgComContour;
        }

        /// <summary>
        /// get index of the line in a list
        /// </summary>
        /// <param name="list"> list of lines </param>
        /// <param name="line"> line, that should be searched </param>
        /// <returns> index of the line in list </returns>
        private int GetIndexOfLineInList(List<Line> list, Line line)
        {
            try
            {
                // The sixteen clauses pair four column cases (the new box overlaps the stored
                // box's left end, overlaps its right end, lies inside it, or covers it) with the
                // same four row cases. Together they hold exactly when the closed boxes share at
                // least one row and one column, touching edges included, provided left <= right
                // and top <= bottom. The first matching index is returned, and -1 when none
                // matches.
                for (int i = 0; i < list.Count; i++)
                {
                    if ((line.left <= list[i].left && line.right >= list[i].left && line.right <= list[i].right && line.top <= list[i].top && line.bottom >= list[i].top && line.bottom <= list[i].bottom) ||
                        (line.left <= list[i].left && line.right >= list[i].left && line.right <= list[i].right && line.top >= list[i].top && line.top <= list[i].bottom && line.bottom >= list[i].bottom) ||
                        (line.left >= list[i].left && line.left <= list[i].right && line.right >= list[i].right && line.top >= list[i].top && line.top <= list[i].bottom && line.bottom >= list[i].bottom) ||
                        (line.left >= list[i].left && line.left <= list[i].right && line.right >= list[i].right && line.top <= list[i].top && line.bottom >= list[i].top && line.bottom <= list[i].bottom) ||
                        (line.left >= list[i].left && line.left <= list[i].right && line.right >= list[i].left && line.right <= list[i].right && line.top <= list[i].top && line.bottom >= list[i].top && line.bottom <= list[i].bottom) ||
                        (line.left >= list[i].left && line.left <= list[i].right && line.right >= list[i].left && line.right <= list[i].right && line.top >= list[i].top && line.top <= list[i].bottom && line.bottom >= list[i].bottom) ||
                        (line.left <= list[i].left && line.right >= list[i].right && line.top <= list[i].top && line.bottom >= list[i].top && line.bottom <= list[i].bottom) ||
                        (line.left <= list[i].left && line.right >= list[i].right && line.top >= list[i].top && line.top <= list[i].bottom && line.bottom >= list[i].bottom) ||
                        (line.left <= list[i].left && line.right >= list[i].right && line.top <= list[i].top && line.bottom >= list[i].bottom) ||
                        (line.left >= list[i].left && line.left <= list[i].right && line.right >= list[i].left && line.right <= list[i].right && line.top >= list[i].top && line.top <= list[i].bottom && line.bottom >= list[i].top && line.bottom <= list[i].bottom) ||
                        (line.left <= list[i].left && line.right >= list[i].right && line.top >= list[i].top && line.top <= list[i].bottom && line.bottom >= list[i].top && line.bottom <= list[i].bottom) ||
                        (line.left >= list[i].left && line.left <= list[i].right && line.right >= list[i].left && line.right <= list[i].right && line.top <= list[i].top && line.bottom >= list[i].bottom) ||
                        (line.left <= list[i].left && line.right >= list[i].left && line.right <= list[i].right && line.top >= list[i].top && line.top <= list[i].bottom && line.bottom >= list[i].top && line.bottom <= list[i].bottom) ||
                        (line.left >= list[i].left && line.left <= list[i].right && line.right >= list[i].right && line.top >= list[i].top && line.top <= list[i].bottom && line.bottom >= list[i].top && line.bottom <= list[i].bottom) ||
                        (line.left >= list[i].left && line.left <= list[i].right && line.right >= list[i].right && line.top <= list[i].top && line.bottom >= list[i].bottom) ||
                        (line.left <= list[i].left && line.right >= list[i].left && line.right <= list[i].right && line.top <= list[i].top && line.bottom >= list[i].bottom))
                        return i;
                }
            }
            catch (Exception e)
            {
                safeTrace("GetIndexOfLineInList(List<Line>, Line)", "exception occurs\r\n" + e.ToString());
                return -1;
            }
            return -1;
        }

        /// <summary>
        /// get intersection point of 2 given line segments
        /// </summary>
        /// <param name="P1"> point 1 of line 1 </param>
        /// <param name="P2"> point 2 of line 1</param>
        /// <param name="Q1"> point 1 of line 2 </param>
        /// <param name="Q2"> point 2 of line 2 </param>
        /// <param name="height"> height of the image</param>
        /// <param name="width"> width of the image </param>
        /// <returns> point of intersection (x-value = -1 and y-value = -1, if there is no intersection point in the image) </returns>
        private Point GetIntersectionPoint(Point P1, Point P2, Point Q1, Point Q2, int height, int width)
        {
            int a1, a2, b1, b2, c1, c2;
            int d;
            int x, y;

            // Writes each line through its two points as a·x + b·y = c and solves the pair by
            // Cramer's rule, with d the determinant and 0 for parallel lines; coordinates are cast
            // to int first. Example: (0,0)-(10,10) and (0,10)-(10,0) give a1 10, b1 -10, c1 0, a2
            // -10, b2 -10, c2 -100, d -200, so x = -1000 / -200 = 5 and y = 5. A point outside the
            // width × height image gives (-1, -1).
            Point pointOfIntersection = new Point(-1, -1);

            try
            {
                // Convert points to line segments.
                a1 = (int)(P2.Y - P1.Y);
                b1 = (int)(P1.X - P2.X);
                c1 = a1 * (int)P1.X + b1 * (int)P1.Y;

                a2 = (int)(Q2.Y - Q1.Y);
                b2 = (int)(Q1.X - Q2.X);
                c2 = a2 * (int)Q1.X + b2 * (int)Q1.Y;

                d = a1 * b2 - a2 * b1;

                // intersection point found
                if (d != 0)
                {
                    // Math.Round with 0 digits rounds halves to the even neighbour, so 2.5 becomes
                    // 2 and 3.5 becomes 4.
                    x = (int)(Math.Round((double)(b2 * c1 - b1 * c2) / (double)d, 0));
                    y = (int)(Math.Round((double)(a1 * c2 - a2 * c1) / (double)d, 0));

                    // if intersection is in image, return it
                    if ((x >= 0) && (x < width) && (y >= 0) && (y < height))
                    {
                        pointOfIntersection = new Point(x, y);
                        return pointOfIntersection;
                    }
                }
                // paralell lines -> no intersection point found
                else
                {
                    pointOfIntersection = new Point(-1, -1);
                    return pointOfIntersection;
                }
            }
            catch (Exception e)
            {
                safeTrace("GetIntersectionPoint(Point, Point, Point, Point, int, int)", "exception occurs\r\n" + e.ToString());
                return new Point(-1, -1);
            }
            return pointOfIntersection;
        }

        /// <summary>
        /// checks wether a new line already exists in the stored list of lines
        /// </summary>
        /// <param name="list"> stored list of lines </param>
        /// <param name="line"> new line </param>
        /// <returns> true, if the new line is already in list, false otherwise </returns>
        private bool IsLineAlreadyInList(List<Line> list, Line line)
        {
            try
            {
                // Same sixteen clauses as GetIndexOfLineInList, reporting whether any stored box
                // shares a row and a column with the new one; AddLineToList relies on both methods
                // agreeing.
                for (int i = 0; i < list.Count; i++)
                {
                    if ((line.left <= list[i].left && line.right >= list[i].left && line.right <= list[i].right && line.top <= list[i].top && line.bottom >= list[i].top && line.bottom <= list[i].bottom) ||
                        (line.left <= list[i].left && line.right >= list[i].left && line.right <= list[i].right && line.top >= list[i].top && line.top <= list[i].bottom && line.bottom >= list[i].bottom) ||
                        (line.left >= list[i].left && line.left <= list[i].right && line.right >= list[i].right && line.top >= list[i].top && line.top <= list[i].bottom && line.bottom >= list[i].bottom) ||
                        (line.left >= list[i].left && line.left <= list[i].right && line.right >= list[i].right && line.top <= list[i].top && line.bottom >= list[i].top && line.bottom <= list[i].bottom) ||
                        (line.left >= list[i].left && line.left <= list[i].right && line.right >= list[i].left && line.right <= list[i].right && line.top <= list[i].top && line.bottom >= list[i].top && line.bottom <= list[i].bottom) ||
                        (line.left >= list[i].left && line.left <= list[i].right && line.right >= list[i].left && line.right <= list[i].right && line.top >= list[i].top && line.top <= list[i].bottom && line.bottom >= list[i].bottom) ||
                        (line.left <= list[i].left && line.right >= list[i].right && line.top <= list[i].top && line.bottom >= list[i].top && line.bottom <= list[i].bottom) ||
                        (line.left <= list[i].left && line.right >= list[i].right && line.top >= list[i].top && line.top <= list[i].bottom && line.bottom >= list[i].bottom) ||
                        (line.left <= list[i].left && line.right >= list[i].right && line.top <= list[i].top && line.bottom >= list[i].bottom) ||
                        (line.left >= list[i].left && line.left <= list[i].right && line.right >= list[i].left && line.right <= list[i].right && line.top >= list[i].top && line.top <= list[i].bottom && line.bottom >= list[i].top && line.bottom <= list[i].bottom) ||
                        (line.left <= list[i].left && line.right >= list[i].right && line.top >= list[i].top && line.top <= list[i].bottom && line.bottom >= list[i].top && line.bottom <= list[i].bottom) ||
                        (line.left >= list[i].left && line.left <= list[i].right && line.right >= list[i].left && line.right <= list[i].right && line.top <= list[i].top && line.bottom >= list[i].bottom) ||
                        (line.left <= list[i].left && line.right >= list[i].left && line.right <= list[i].right && line.top >= list[i].top && line.top <= list[i].bottom && line.bottom >= list[i].top && line.bottom <= list[i].bottom) ||
                        (line.left >= list[i].left && line.left <= list[i].right && line.right >= list[i].right && line.top >= list[i].top && line.top <= list[i].bottom && line.bottom >= list[i].top && line.bottom <= list[i].bottom) ||
                        (line.left >= list[i].left && line.left <= list[i].right && line.right >= list[i].right && line.top <= list[i].top && line.bottom >= list[i].bottom) ||
                        (line.left <= list[i].left && line.right >= list[i].left && line.right <= list[i].right && line.top <= list[i].top && line.bottom >= list[i].bottom))
                        return true;
                }
            }
            catch (Exception e)
            {
                safeTrace("IsLineAlreadyInList(List<Line>, Line)", "exception occurs\r\n" + e.ToString());
                return false;
            }
            return false;
        }

        /// <summary>
        /// search for horizontal lines
        /// </summary>
        /// <param name="imageBin"> image </param>
        /// <param name="LUT"> 256 bit lookup table </param>
        /// <param name="newWidth"> new width </param>
        /// <param name="nWidthByte"> width of image in bytes </param>
        private void SearchHorizontalLines(ImageBin imageBin, int[] LUT, int newWidth, int nWidthByte, int minLineLength, int maxLineThickness, int lineOffset)
        {
            try
            {
                byte[] imageArray;
                // Runs the three horizontal steps on the pixel array of the ImageBin that CopyRect
                // returns for the full image: ImageCompression marks full bytes, GetImageContour
                // marks their vertical runs, and the scan turns runs into boxes. The array is read
                // with nWidthByte bytes per row.
                Int32Rect rectToCopy = new Int32Rect(0, 0, imageBin.Width, imageBin.Height);

                // The parameter is reassigned, so every later read in this method uses the
                // ImageBin from CopyRect, not the caller's object.
                imageBin = (ImageBin)imageBin.CopyRect(rectToCopy);
                imageArray = imageBin.GetPixelArray(PixelArrayFormat.GrayScale);

                // The lock is taken on the array obtained just above, so it only excludes other
                // code locking that same array object.
                lock (imageArray)
                {
                    // image compression
                    int[,] imgCompressed = ImageCompression(imageBin, Line_Direction.horizontal, imageArray, LUT, newWidth, nWidthByte);

                    // get image contour
                    int[,] imgComContour = GetImageContour(imageBin, Line_Direction.horizontal, imgCompressed, newWidth);

                    // search for lines using compressed image
                    SearchHorizontalLinesInCompressedImg(imageBin, imgComContour, imageArray, LUT, newWidth, nWidthByte, minLineLength, maxLineThickness, lineOffset);                          
                }
            }
            catch (Exception e)
            {
                safeTrace("SearchHorizontalLines(ImageBin, int[], int, int, int, int, int)", "exception occurs\r\n" + e.ToString());
            }
        }

        /// <summary>
        /// search for horizontal lines in already compressed image
        /// </summary>
        /// <param name="image"> image </param>
        /// <param name="imgComContour"> compressed image with contours </param>
        /// <param name="LUT"> 256 bit lookup table </param>
        /// <param name="newWidth"> new width </param>
        /// <param name="nWidthByte"> width in bytes </param>
        private void SearchHorizontalLinesInCompressedImg(ImageBin image, int[,] imgComContour, byte[] imageArray, int[] LUT, int newWidth, int nWidthByte, int minLineLength, int maxLineThickness, int lineOffset)
        {
            // Scans the contour grid column by column and, within each column, row by row; every
            // cell still marked 1 starts a trace. The upper and lower contour traces give a box in
            // byte columns, which is converted to pixel columns and widened bit by bit to the left
            // and right. Long, thin boxes go to _LineListHorizontal, other long ones to a local
            // open list, and the lists are then merged.
            int upperLeft;
            int current;
            int right;
            int lower;
            int lowerRight;
            int height;
            int gradient;
            int step;
            int horizontalMin;
            int vMin;
            int horizontalMax;
            int vMax;
            int[,] imgComContourTemp;
            int[] position;
            int[] positionNeighbours;
            int[] positionRect;
            int[] pos;
            Line newLine = new Line();
            List<Line> openLineList = new List<Line>();

            try
            {
                height = image.Height;

                upperLeft = 0;
                current = 0;
                right = 0;
                lower = 0;
                lowerRight = 0;

                imgComContourTemp = new int[height, newWidth / 32 * 4];

                // The traces clear cells as they go, so they work on a copy; Clone on an int array
                // copies the values, so the caller's contour stays intact.
                imgComContourTemp = (int[,])imgComContour.Clone();

                // for each verticalPoint
                for (int m = 1; m < newWidth / 32 * 4 - 1; m++)
                {
                    // for each horizontalPoint
                    for (int k = 1; k < height - 1; k++)
                    {
                        // Neighbours are read before this cell's own trace changes the grid; rows
                        // 0 and height - 1 and the first and last columns are never start cells.
                        upperLeft = imgComContourTemp[k - 1, m - 1];
                        current = imgComContourTemp[k, m];
                        right = imgComContourTemp[k, m + 1];
                        lower = imgComContourTemp[k + 1, m];
                        lowerRight = imgComContourTemp[k + 1, m + 1];

                        if (current == 1)
                        {
                            horizontalMin = k;
                            vMin = m;
                            horizontalMax = k;
                            vMax = m;
                            positionNeighbours = new int[] { 0, upperLeft, 0, current, right, 0, lower, lowerRight };
                            positionRect = new int[] { horizontalMin, vMin, horizontalMax, vMax };
                            pos = new int[] { k, m, k, m };
                            // The upper trace runs first because its gradient and step feed both
                            // pixel walks and its box is the input of the lower trace, which only
                            // widens it.
                            position = FollowUpperContour(image, Line_Direction.horizontal,
                                                                    imgComContourTemp, positionNeighbours,
                                                                    positionRect, pos, newWidth); // FollowUpperContour

                            // A null result from any trace step throws at this read, and the catch
                            // below then ends the whole scan for this direction, skipping the
                            // merges at the end.
                            horizontalMin = position[0];
                            vMin = position[1];
                            horizontalMax = position[2];
                            vMax = position[3];
                            gradient = position[4];
                            step = position[5];
                            positionNeighbours = new int[] { 0, upperLeft, 0, current, right, 0, lower, lowerRight };
                            positionRect = new int[] { horizontalMin, vMin, horizontalMax, vMax };
                            pos = new int[] { k, m, k, m };
                            position = FollowLowerContour(image, Line_Direction.horizontal,
                                                                        imgComContourTemp, positionNeighbours,
                                                                        positionRect, pos, newWidth,
                                                                        m, k); // FollowLowerContour
                            horizontalMin = position[0];
                            vMin = position[1];
                            horizontalMax = position[2];
                            vMax = position[3];
                            // Byte columns become pixel columns: the left end is vMin * 8 and the
                            // right end (vMax + 1) * 8, the first pixel after the last byte, so
                            // byte columns 3 to 10 give pixels 24 to 88.
                            vMin = (vMin * 8);
                            vMax = ((vMax + 1) * 8);
                            positionRect = new int[] { horizontalMin, vMin, horizontalMax, vMax };
                            // The pixel walks then extend the box beyond its first and last full
                            // byte, into bytes where only some bits are set.
                            position = AdvancedSearchGoLeft(image, Line_Direction.horizontal, imageArray,
                                                                            LUT, positionRect, nWidthByte, gradient, step); // AdvancedSearchGoLeft
                            horizontalMin = position[0];
                            vMin = position[1];
                            horizontalMax = position[2];
                            vMax = position[3];
                            positionRect = new int[] { horizontalMin, vMin, horizontalMax, vMax };
                            position = AdvancedSearchGoRight(image, Line_Direction.horizontal, imageArray, LUT,
                                                                            positionRect, nWidthByte, gradient, step); // AdvancedSearchGoRight
                            horizontalMin = position[0];
                            vMin = position[1];
                            horizontalMax = position[2];
                            vMax = position[3];

                            // search for lines on both sides of contour
                            if (vMax - vMin > minLineLength && horizontalMax - horizontalMin < maxLineThickness)
                            {
                                // A box is stored directly when it is longer than minLineLength
                                // and thinner than maxLineThickness, e.g. with 100 and 10 a box
                                // 240 wide and 4 high. bottom is stored one past the last row, so
                                // a one-row line has bottom = top + 1.
                                newLine = new Line();
                                newLine.top = horizontalMin;
                                newLine.left = vMin;
                                newLine.bottom = horizontalMax + 1;
                                newLine.right = vMax;
                                AddLineToList(Line_Direction.horizontal, newLine, minLineLength, maxLineThickness);

                            }
                            // search for lines on one side of contour (maybe other side is out of image)
                            else if (vMax - vMin > minLineLength)
                            {
                                // A box long enough but not thin enough goes to the open list
                                // instead of the result list.
                                newLine = new Line();
                                newLine.top = horizontalMin;
                                newLine.left = vMin;
                                newLine.bottom = horizontalMax + 1;
                                newLine.right = vMax;
                                openLineList.Add(newLine);
                            }
                        }
                    }
                }

                // look for close lines, that were on both sides of contour
                CombineNearLinesInList(openLineList, Line_Direction.horizontal, minLineLength, maxLineThickness, lineOffset);
                // The open boxes are first merged among themselves, then into close boxes of
                // _LineListHorizontal, and finally the main list is merged within itself; every
                // merge must pass the length and thickness test of CombineConnectedLines. Open
                // boxes left over are dropped with the local list.
                CombineNearLinesInLists(_LineListHorizontal, openLineList, Line_Direction.horizontal, minLineLength, maxLineThickness, lineOffset);
                CombineNearLinesInList(_LineListHorizontal, Line_Direction.horizontal, minLineLength, maxLineThickness, lineOffset);
            }
            catch (Exception e)
            {
                safeTrace("SearchHorizontalLinesInCompressedImg(ImageBin, int[,], byte[], int[], int, int, int, int, int)", "exception occurs\r\n" + e.ToString());
            }
        }

        /// <summary>
        /// search for vertical lines
        /// </summary>
        /// <param name="image"> image </param>
        /// <param name="LUT"> 256 bit lookup table </param>
        /// <param name="newHeight"> new height </param>
        /// <param name="nHeightByte"> heights in bytes </param>
        private void SearchVerticalLines(ImageBin image, int[] LUT, int newHeight, int nHeightByte, int minLineLength, int maxLineThickness, int lineOffset)
        {
            // Finds vertical lines by turning the image 90 degrees and running the horizontal
            // steps on the rotated pixels, where vertical lines lie along rows. The rotation goes
            // through the grayscale pixel array and an Image object and back to an ImageBin, with
            // CropToInk off and RotateInBox on. The compression, contour and scan calls get the
            // original image with direction vertical, so they take the original width as the row
            // count of the rotated array.
            byte[] imageArray;
            ImageBin imageBin;
            ImageRotationParams Rotation_Params = new ImageRotationParams();

            try
            {
                imageArray = image.GetPixelArray(PixelArrayFormat.GrayScale);

                Image tempImg = new Image();
                // The pixel array, size and resolutions of the original image are handed over,
                // with the resolutions passed as float.
                tempImg.SetPixelArray(PixelArrayFormat.GrayScale, imageArray, image.Width, image.Height, (float)image.XResolution, (float)image.YResolution);


                Rotation_Params.CropToInk = false;
                Rotation_Params.RotateInBox = true;
                Image outputImage = (Image)tempImg.GetRotatedImage(90, Rotation_Params);
                imageBin = new ImageBin();
                imageBin = outputImage.CreateImageBinCopy();

                Int32Rect rectToCopy;
                rectToCopy = new Int32Rect();
                rectToCopy.X = 0;
                rectToCopy.Y = 0;
                rectToCopy.Width = imageBin.Width;
                rectToCopy.Height = imageBin.Height;

                imageBin = (ImageBin)imageBin.CopyRect(rectToCopy);

                imageArray = imageBin.GetPixelArray(PixelArrayFormat.GrayScale);

                // newHeight, the padded original height, serves as the padded row width of the
                // rotated image and nHeightByte as its byte count per row.
                lock (imageArray)
                {
                    // image compression
                    int[,] imgCompressed = ImageCompression(image, Line_Direction.vertical, imageArray, LUT, newHeight, nHeightByte);

                    // get image contour
                    int[,] imgComContour = GetImageContour(image, Line_Direction.vertical, imgCompressed, newHeight);

                    // search for lines using compressed image
                    SearchVerticalLinesInCompressedImg(image, imgComContour, imageArray, LUT, newHeight, nHeightByte, minLineLength, maxLineThickness, lineOffset);
                }
            }
            catch (Exception e)
            {
                safeTrace("SearchVerticalLines(ImageBin, int[], int, int, int, int, int)", "exception occurs\r\n" + e.ToString());
            }
        }

        /// <summary>
        /// search for vertical lines in already compressed image
        /// </summary>
        /// <param name="image"> image </param>
        /// <param name="imgComContour"> compressed image </param>
        /// <param name="LUT"> 256 bit lookup table </param>
        /// <param name="newWidth"> new width </param>
        /// <param name="nWidthByte"> width in bytes </param>
        private void SearchVerticalLinesInCompressedImg(ImageBin image, int[,] imgComContour, byte[] imageArray, int[] LUT, int newWidth, int nWidthByte, int minLineLength, int maxLineThickness, int lineOffset)
        {
            // Same scan and traces as the horizontal version, on the rotated image whose rows
            // number the original width. Found boxes are mapped back to original coordinates
            // before storage, and the open list collects a different set of boxes.
            int upperLeft;
            int current;
            int right;
            int lower;
            int lowerRight;
            int width;
            int gradient;
            int step;
            int horizontalMin;
            int vMin;
            int horizontalMax;
            int vMax;
            int[,] imgComContourTemp;
            int[] position;
            int[] positionNeighbours;
            int[] positionRect;
            int[] pos;
            Line newLine = new Line();
            List<Line> openLineList = new List<Line>();

            try
            {
                width = image.Width;

                upperLeft = 0;
                current = 0;
                right = 0;
                lower = 0;
                lowerRight = 0;

                imgComContourTemp = new int[width, newWidth / 32 * 4];

                // As in the horizontal scan, the traces clear cells of this copy only.
                imgComContourTemp = (int[,])imgComContour.Clone();

                // for each verticalPoint
                for (int m = 1; m < newWidth / 32 * 4 - 1; m++)
                {
                    // for each horizontalPoint
                    for (int k = 1; k < width - 1; k++)
                    {
                        upperLeft = imgComContourTemp[k - 1, m - 1];
                        current = imgComContourTemp[k, m];
                        right = imgComContourTemp[k, m + 1];
                        lower = imgComContourTemp[k + 1, m];
                        lowerRight = imgComContourTemp[k + 1, m + 1];

                        if (current == 1)
                        {
                            horizontalMin = k;
                            vMin = m;
                            horizontalMax = k;
                            vMax = m;
                            positionNeighbours = new int[] { 0, upperLeft, 0, current, right, 0, lower, lowerRight };
                            positionRect = new int[] { horizontalMin, vMin, horizontalMax, vMax };
                            pos = new int[] { k, m, k, m };
                            position = FollowUpperContour(image, Line_Direction.vertical, imgComContourTemp, positionNeighbours, positionRect, pos, newWidth); // FollowUpperContour

                            horizontalMin = position[0];
                            vMin = position[1];
                            horizontalMax = position[2];
                            vMax = position[3];
                            gradient = position[4];
                            step = position[5];
                            positionNeighbours = new int[] { 0, upperLeft, 0, current, right, 0, lower, lowerRight };
                            positionRect = new int[] { horizontalMin, vMin, horizontalMax, vMax };
                            pos = new int[] { k, m, k, m };
                            position = FollowLowerContour(image, Line_Direction.vertical, imgComContourTemp, positionNeighbours, positionRect, pos, newWidth, m, k); // FollowLowerContour
                            horizontalMin = position[0];
                            vMin = position[1];
                            horizontalMax = position[2];
                            vMax = position[3];
                            vMin = (vMin * 8);
                            vMax = ((vMax + 1) * 8);
                            positionRect = new int[] { horizontalMin, vMin, horizontalMax, vMax };
                            position = AdvancedSearchGoLeft(image, Line_Direction.vertical, imageArray, LUT, positionRect, nWidthByte, gradient, step); // AdvancedSearchGoLeft
                            horizontalMin = position[0];
                            vMin = position[1];
                            horizontalMax = position[2];
                            vMax = position[3];
                            positionRect = new int[] { horizontalMin, vMin, horizontalMax, vMax };
                            position = AdvancedSearchGoRight(image, Line_Direction.vertical, imageArray, LUT, positionRect, nWidthByte, gradient, step); // AdvancedSearchGoRight
                            horizontalMin = position[0];
                            vMin = position[1];
                            horizontalMax = position[2];
                            vMax = position[3];

                            // search for lines on both sides of contour
                            if (vMax - vMin > minLineLength && horizontalMax - horizontalMin < maxLineThickness)
                            {
                                // Rotated columns become original rows and rotated rows are
                                // mirrored into original columns: with width 1000, rotated rows
                                // 200 to 203 give left = 1000 - 204 = 796 and right = 1000 - 200 =
                                // 800, while pixel columns 24 to 264 become top 24 and bottom 264.
                                newLine = new Line();
                                newLine.top = vMin;
                                newLine.left = width - (horizontalMax + 1);
                                newLine.bottom = vMax;
                                newLine.right = width - horizontalMin;
                                AddLineToList(Line_Direction.vertical, newLine, minLineLength, maxLineThickness);
                            }
                            // search for lines on one side of contour (maybe other side is out of image)
                            else if (0.75 * minLineLength < (vMax - vMin) && (vMax - vMin) <= minLineLength && horizontalMax - horizontalMin < maxLineThickness)
                            {
                                // Open boxes here are thin ones just short of the length limit,
                                // longer than 0.75 * minLineLength and at most minLineLength, so
                                // with 100 they are 76 to 100 pixels long. They can reach the
                                // result when a merge with a close box gives a union longer than
                                // minLineLength.
                                newLine = new Line();
                                newLine.top = vMin;
                                newLine.left = width - (horizontalMax + 1);
                                newLine.bottom = vMax;
                                newLine.right = width - horizontalMin;
                                openLineList.Add(newLine);
                            }
                        }
                    }
                }

                // look for close lines, that were on both sides of contour
                CombineNearLinesInList(openLineList, Line_Direction.vertical, minLineLength, maxLineThickness, lineOffset);
                // The merges run in the same order as for horizontal lines, with length measured
                // from top to bottom.
                CombineNearLinesInLists(_LineListVertical, openLineList, Line_Direction.vertical, minLineLength, maxLineThickness, lineOffset);
                CombineNearLinesInList(_LineListVertical, Line_Direction.vertical, minLineLength, maxLineThickness, lineOffset);
            }
            catch (Exception e)
            {
                safeTrace("SearchVerticalLinesInCompressedImg(ImageBin, int[,], byte[], int[], int, int, int, int, int)", "exception occurs\r\n" + e.ToString());
            }
        }

        /// <summary>
        /// sorts a found line by position (top->left) in list
        /// </summary>
        /// <param name="line"> found line </param>
        private void SortLineInList(Line line)
        {
            bool insert;

            try
            {
                // list is empty
                if (_LineListAll.Count == 0)
                {
                    _LineListAll.Add(line);
                }
                // list is not empty
                else
                {
                    insert = false;
                    for (int i = 0; i < _LineListAll.Count; i++)
                    {
                        // line is higher in image than lines in list
                        if (line.top < _LineListAll[i].top)
                        {
                            _LineListAll.Insert(i, line);
                            insert = true;
                            break;
                        }
                        // line is more to left than lines in list
                        if ((line.top == _LineListAll[i].top) && (line.left < _LineListAll[i].left))
                        {
                            _LineListAll.Insert(i, line);
                            insert = true;
                            break;
                        }
                    }
                    // add line to end of list
                    if (!insert)
                        _LineListAll.Add(line);
                }
            }
            catch (Exception e)
            {
                safeTrace("SortLineInList(Line)", "exception occurs\r\n" + e.ToString());
            }
        }

        /// <summary>
        /// enum for line direction (horizontal or vertical)
        /// </summary>
        public enum Line_Direction
        {
            /// <summary>
            /// Selects the branch in the shared methods; vertical also makes them take the row
            /// count of the rotated image from the original width.
            /// </summary>
            horizontal = 0,
            vertical = 1,
        }

        /// <summary>
        /// List of vertical lines and horizontal lines
        /// </summary>
        private List<Line> _LineListHorizontal = new List<Line>();
        /// <summary>
        /// Filled by the vertical pass; CombineLineLists copies its boxes into _LineListAll without
        /// emptying it, and the horizontal list is handled the same way.
        /// </summary>
        private List<Line> _LineListVertical = new List<Line>();
        /// <summary>
        /// The list LineSearch returns; it is the same object across calls and is cleared at the
        /// start of each one, so a caller keeping a reference sees its content replaced.
        /// </summary>
        private List<Line> _LineListAll = new List<Line>();

        private object _ThisLock = new object();

        /// <summary>
        /// struct for a line
        /// </summary>
        public struct Line
        {
            #region instance fields
            /// <summary>
            /// Box edges in pixel coordinates of the original image; for boxes from the horizontal
            /// pass, bottom is one past the last row.
            /// </summary>
            public int left;
            public int top;
            public int right;
            public int bottom;
            /// <summary>
            /// Set to the 1-based position in the returned list by CreateFinalNumeration; boxes
            /// produced by a merge carry 0 until then.
            /// </summary>
            public int number;

            public bool isSet;
            #endregion

        }
    }
}
