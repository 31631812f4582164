/*
 * Draws annotation bounding boxes onto a Graphics and transforms bitmaps: rotation, cropping,
 * overlaying, re-encoding and pixel-format conversion. Box drawing resolves each setting from the
 * annotation, or from its list when the annotation defers to defaults. Plain copy fills go through
 * GDI+; other raster-operation fills go through a raw GDI device context when gdi32 is available,
 * and through FillRop2 otherwise. The pixel routines lock bitmap bits and walk rows by stride with
 * unsafe pointers. Three static lookup tables are built on first use and reused by the conversion
 * methods.
 */
using System;
using System.Runtime.InteropServices;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.IO;
using Zendelor.DraneLioUserControl.Annotations;
using GDI32 = Zendelor.Imaging.WindowsAPI.GDI;

namespace Zendelor.DraneLioUserControl.DGraphics {
    public static class Tools {
        /// <summary>
        /// Built on first use by ConvertTo32BitGraphicsBitmap: 256 entries, one per packed 1 bpp
        /// byte value, each expanding to eight ARGB pixels (32 bytes) that are written in one
        /// assignment.
        /// </summary>
        private static ARGBOCTUPLE[] BinaryToARGBLookup;
        /// <summary>
        /// Built on first use: entry i is the opaque grey ARGB (i, i, i, 255) made by the
        /// ARGB(byte) constructor.
        /// </summary>
        private static ARGB[] GreyToARGBLookup;
        /// <summary>
        /// Built on first use by ConvertTo8BitBitmap: entry i holds eight grey bytes, 255 where bit
        /// i has a 1 and 0 otherwise, most significant bit first.
        /// </summary>
        private static GREYOCTUPLE[] BinaryToGreyLookup;

        /// <summary>
        /// Draws one annotation's box, taking each setting from annBB unless that setting defers to
        /// the list defaults in annListBB. The fill is drawn only while the list is visible or the
        /// annotation is hot; in every other case, including fill being off, only the border is
        /// drawn.
        /// </summary>
        private static void DrawBB(Graphics device, BoundingBoxSettings annBB, BoundingBoxSettings annListBB, RectangleF rectToDraw, Annotation ann, AnnotationList annList) {
            Pen borderPen = null;
            // The pen and its width are chosen by the same flag, so the inset applied after the
            // border always matches the pen that drew it.
            borderPen = !annBB.UseDefaultPenSetting ? annBB.BorderPen : annListBB.BorderPen;
            float borderWidth = !annBB.UseDefaultPenSetting ? annBB.BorderWidth : annListBB.BorderWidth;
            // A hidden list still paints its hot annotation, so hover feedback works even when the
            // list is not shown.
            if ((annList.Visible) || ann.Hot) {
                // An annotation with its own Fill on always fills. If its fill was not set by the
                // user, the list's Fill flag decides instead.
                if (annBB.Fill || (!annBB.IsFilledByUser && annListBB.Fill)) {
                    // Takes the GDI+ path only when the chosen fill mode is plain copy: the
                    // annotation's mode when it has its own fill settings, the list's mode
                    // otherwise. Any other mode needs a GDI raster operation.
                    if (((!annBB.UseDefaultFillSettings) && (annBB.Rop2Mode == ROP2Modes.R2_COPYPEN)) || ((annListBB.Rop2Mode == ROP2Modes.R2_COPYPEN) && (annBB.UseDefaultFillSettings))) {
                        if (borderPen != null) {
                            device.DrawRectangle(borderPen, rectToDraw.Left, rectToDraw.Top, rectToDraw.Width, rectToDraw.Height);
                            // Shrinks by half the pen width on each side so the fill stays inside
                            // the stroke. A 4 px border on a 100x50 box leaves a 96x46 fill.
                            rectToDraw.Inflate(-(borderWidth / 2.0f), -(borderWidth / 2.0f));
                        }
                        Brush fillBrush = !annBB.UseDefaultFillSettings ? annBB.FillBrush : annListBB.FillBrush;
                        device.FillRectangle(fillBrush, rectToDraw);
                    }
                    else {
                        // GDI takes integer coordinates, so each float is rounded by
                        // Convert.ToInt32 before the border and fill are computed.
                        Rectangle rect = new Rectangle(Convert.ToInt32(rectToDraw.Left), Convert.ToInt32(rectToDraw.Top), Convert.ToInt32(rectToDraw.Width), Convert.ToInt32(rectToDraw.Height));
                        if (borderPen != null) {
                            device.DrawRectangle(borderPen, rect);
                            // Half the border width is truncated before insetting. With a 3 px
                            // border, a box at (10,10) sized 100x50 becomes (11,11) sized 98x48,
                            // and the offset below moves it to (12,12).
                            rect.Inflate((int)-(borderWidth / 2.0f), (int)-(borderWidth / 2.0f));
                            rect.Offset(1, 1);
                        }

                        // Without gdi32 the blended System.Drawing fill in FillRop2 stands in for
                        // the raster operation, and the method ends there.
                        if (!GDI32.Available) { FillRop2(device, (!annBB.UseDefaultFillSettings) ? annBB : annListBB, rect); return; }
                        // From GetHdc until ReleaseHdc the Graphics object must not be drawn on,
                        // so every step up to the release uses only GDI calls on hdc.
                        IntPtr hdc = device.GetHdc();
                        IntPtr hBrush = (!annBB.UseDefaultFillSettings) ? annBB.FillBrushGDI32 : annListBB.FillBrushGDI32;
                        IntPtr HOldBrush =GDI32.SelectObject(hdc, hBrush);
                        // With the stock null pen selected, GDI Rectangle paints only the brush
                        // interior, so the border already drawn by GDI+ is not drawn again.
                        IntPtr hNullPen = GDI32.GetStockObject((int)GDI32.GdiObjectTypes.NULL_PEN);
                        IntPtr HOldPen = GDI32.SelectObject(hdc, hNullPen);
                        // SetROP2 returns the previous mode, which is restored below so later
                        // drawing on this context is not combined with the fill's mode.
                        int oldMode = GDI32.SetROP2(hdc, (int)((!annBB.UseDefaultFillSettings) ? annBB.Rop2Mode : annListBB.Rop2Mode));
                        // GDI Rectangle takes right and bottom edges rather than a size, so they
                        // are computed as Left + Width and Top + Height.
                        GDI32.Rectangle(hdc, rect.Left, rect.Top, rect.Left + rect.Width, rect.Top + rect.Height);
                        GDI32.SetROP2(hdc, oldMode);
                        // The old pen and brush are put back before the context is released,
                        // undoing the selections in reverse order.
                        GDI32.SelectObject(hdc, HOldPen);
                        GDI32.SelectObject(hdc, HOldBrush);
                        GDI32.DeleteObject(hNullPen);
                        device.ReleaseHdc(hdc);
                    }
                    return;
                }
            }
            // Reached when the fill is off or neither visibility condition holds; a null pen means
            // nothing at all is drawn.
            if (borderPen != null) {
                device.DrawRectangle(borderPen, rectToDraw.Left, rectToDraw.Top, rectToDraw.Width, rectToDraw.Height);
            }
        }

        /// <summary>
        /// The System.Drawing path of the raster-operation fill where gdi32 is absent (Mono). GDI+
        /// only blends, so the fill colour is laid over half-transparent (opaque for CopyPen,
        /// nothing for Nop); like GDI's Rectangle with the null pen it leaves out the right and
        /// bottom edge.
        /// </summary>
        private static void FillRop2(Graphics device, BoundingBoxSettings bb, Rectangle rect) {
            if (bb.Rop2Mode == GDI32.Rop2.Nop) return;
            using (Brush brush = new SolidBrush(Color.FromArgb(bb.Rop2Mode == GDI32.Rop2.CopyPen ? 255 : 128, bb.FillColor)))
                device.FillRectangle(brush, rect.Left, rect.Top, rect.Width - 1, rect.Height - 1);
        }

        /// <summary>
        /// Picks the hot or normal settings pair by ann.Hot and passes the annotation's and the
        /// list's settings together, so DrawBB can fall back to the list defaults per setting.
        /// </summary>
        public static void DrawObjects(Graphics device, Annotation ann, AnnotationList annList, RectangleF rectToDraw) {
            if (ann.Hot) {
                DrawBB(device, ann.HotBoundingBoxSettings, annList.HotBoundingBoxSettings, rectToDraw, ann, annList);
            } else {
                DrawBB(device, ann.BoundingBoxSettings, annList.BoundingBoxSettings, rectToDraw, ann, annList);
            }
        }


        /// <summary>
        /// Single-annotation overload: every value comes from ann.BoundingBoxSettings, with no list
        /// fallback, no visibility check and no hot settings.
        /// </summary>
        public static void DrawObjects(Graphics device, Annotation ann, RectangleF rectToDraw) {
            float borderWidth = ann.BoundingBoxSettings.BorderWidth;
            Pen borderPen = ann.BoundingBoxSettings.BorderPen;
            // With Fill off, only the border is drawn, in the else branch at the end.
            if (ann.BoundingBoxSettings.Fill) {

                if (ann.BoundingBoxSettings.Rop2Mode == ROP2Modes.R2_COPYPEN) {
                    if (borderPen != null) {
                        device.DrawRectangle(borderPen, rectToDraw.Left, rectToDraw.Top, rectToDraw.Width, rectToDraw.Height);
                        // The fill is inset by half the pen width, as in DrawBB, so it sits inside
                        // the stroke.
                        rectToDraw.Inflate(-(borderWidth / 2.0f), -(borderWidth / 2.0f));
                    }
                    Brush fillBrush = ann.BoundingBoxSettings.FillBrush;
                    device.FillRectangle(fillBrush, rectToDraw);
                }
                else {
                    // Float edges are rounded to integers for GDI. Unlike DrawBB, this path does
                    // not move the rectangle one pixel after insetting.
                    Rectangle rect = new Rectangle(Convert.ToInt32(rectToDraw.Left), Convert.ToInt32(rectToDraw.Top), Convert.ToInt32(rectToDraw.Width), Convert.ToInt32(rectToDraw.Height));
                    if (borderPen != null) {
                        device.DrawRectangle(borderPen, rect);
                        // The half width is truncated, so a 3 px border insets by 1 on each side.
                        rect.Inflate((int)-(borderWidth / 2.0f), (int)-(borderWidth / 2.0f));
                    }

                    // Without gdi32, FillRop2 draws a blended fill in place of the raster
                    // operation and the method returns.
                    if (!GDI32.Available) { FillRop2(device, ann.BoundingBoxSettings, rect); return; }
                    // The GDI sequence matches DrawBB: select the brush and null pen, set the
                    // mode, fill, then restore the mode, pen and brush before releasing the
                    // context.
                    IntPtr hdc = device.GetHdc();
                    IntPtr hBrush = ann.BoundingBoxSettings.FillBrushGDI32;
                    IntPtr HOldBrush = GDI32.SelectObject(hdc, hBrush);
                    IntPtr hNullPen = GDI32.GetStockObject((int)GDI32.GdiObjectTypes.NULL_PEN);
                    IntPtr HOldPen = GDI32.SelectObject(hdc, hNullPen);
                    int oldMode = GDI32.SetROP2(hdc, (int)(ann.BoundingBoxSettings.Rop2Mode));
                    GDI32.Rectangle(hdc, rect.Left, rect.Top, rect.Left + rect.Width, rect.Top + rect.Height);
                    GDI32.SetROP2(hdc, oldMode);
                    GDI32.SelectObject(hdc, HOldPen);
                    GDI32.SelectObject(hdc, HOldBrush);
                    GDI32.DeleteObject(hNullPen);
                    device.ReleaseHdc(hdc);
                }
            }
            else {
                if (borderPen != null) {
                    device.DrawRectangle(borderPen, rectToDraw.Left, rectToDraw.Top, rectToDraw.Width, rectToDraw.Height);
                }
            }
        }

        /// <summary>
        /// Draws the image turned by angle degrees onto a bitmap sized to the turned bounds, then
        /// crops that bitmap to the size from calculateRotatedRect. A null image throws
        /// ArgumentNullException.
        /// </summary>
        public static Bitmap RotateImage(Image image, float angle) {
            if (image == null) throw new ArgumentNullException("image");

            int startTimeMs = Environment.TickCount;

            double width = image.Width;
            double height = image.Height;

            // Converts degrees to radians; 90 degrees becomes PI/2.
            double theta = (angle * Math.PI) / 180.0;
            // The copy is raised by 2*PI while negative, so -30 degrees is handled as 330. Angles
            // of 2*PI or more are not reduced and fall to the last branches below.
            double locked_theta = theta;

            while (locked_theta < 0.0) locked_theta += 2 * Math.PI;
            double new_width;
            double new_height;
            double side1;
            double side2;
            double outer_width;
            double outer_height;

            // In the first and third quadrants the cosine projects each side onto its own axis. In
            // the others, width and height trade places with sine and cosine swapped.
            if (((locked_theta >= 0.0) && (locked_theta < (Math.PI / 2.0))) ||
                ((locked_theta >= Math.PI) && (locked_theta < (Math.PI + (Math.PI / 2.0))))) {
                // For a 100x50 image at 30 degrees: new_width 86.6, side1 50, new_height 43.3,
                // side2 25. The outer bounds are therefore 111.6 by 93.3.
                new_width = Math.Abs(Math.Cos(locked_theta) * width);
                side1 = Math.Abs(Math.Sin(locked_theta) * width);

                new_height = Math.Abs(Math.Cos(locked_theta) * height);
                side2 = Math.Abs(Math.Sin(locked_theta) * height);
                outer_width = new_width + side2;
                outer_height = new_height + side1;
            }
            else {
                new_width = Math.Abs(Math.Sin(locked_theta) * height);
                side1 = Math.Abs(Math.Cos(locked_theta) * height);

                new_height = Math.Abs(Math.Sin(locked_theta) * width);
                side2 = Math.Abs(Math.Cos(locked_theta) * width);

                outer_width = new_width + side2;
                outer_height = new_height + side1;
            }

            // Rounding up keeps the whole turned image; the 111.6 by 93.3 example becomes a 112x94
            // bitmap.
            int int_new_width = (int)Math.Ceiling(outer_width);
            int int_new_height = (int)Math.Ceiling(outer_height);

            // This intermediate bitmap is returned itself when angle is 0, and is disposed after
            // cropping otherwise.
            Bitmap bmp = new Bitmap(int_new_width, int_new_height);
            using (Graphics g = Graphics.FromImage(bmp)) {
                Point[] points;

                // Each array gives the destination of the source's upper-left, upper-right and
                // lower-left corners, which is what DrawImage with three points expects. At 30
                // degrees these are (25,0), (112,50) and (0,43).
                if (locked_theta >= 0.0 && locked_theta < Math.PI / 2.0) {
                    points = new Point[] {
					new Point((int)side2,0),
					new Point(int_new_width,(int)side1),
					new Point(0,(int)new_height)};
                }
                else if (locked_theta >= Math.PI / 2.0 && locked_theta < Math.PI) {
                    // Between 90 and 180 degrees the source's upper-left corner lands on the right
                    // edge. Each later quadrant moves the three corners one place around the
                    // bounds.
                    points = new Point[] {
					new Point(int_new_width,(int)side1),
					new Point((int)new_width,int_new_height),
					new Point((int)side2,0)};
                }
                else if (locked_theta >= Math.PI && locked_theta < Math.PI + Math.PI / 2.0) {
                    points = new Point[] {
					new Point((int)new_width,int_new_height),
					new Point(0,(int)new_height),
					new Point(int_new_width,(int)side1)};
                }
                else {
                    points = new Point[] {
					new Point(0,(int)new_height),
					new Point((int)side2,0),
					new Point((int)new_width,int_new_height)};
                }

                // GDI+ maps the image onto the parallelogram given by the three points, which
                // performs the rotation and scaling in one call.
                g.DrawImage(image, points);
            }

            Bitmap dest = bmp;
            int endTimeMs = Environment.TickCount;

            // An angle of exactly zero skips cropping and returns the bitmap drawn above
            // unchanged.
            if (angle != 0) {
                // Only the Width and Height of this rectangle are used, as the size to crop to.
                Rectangle r0 = calculateRotatedRect(new Rectangle(0, 0, (int)width, (int)height), angle);
                // The crop is centred: each shift is half the size difference, truncated. A
                // difference of 3 gives a shift of 1, so the result is one pixel larger than r0.
                int shiftX = (bmp.Width - r0.Width) / 2;
                int shiftY = (bmp.Height - r0.Height) / 2;
                // The result is the intermediate size minus both shifts, so it matches the source
                // rectangle drawn into it one to one.
                dest = new Bitmap(bmp.Width - (shiftX * 2), bmp.Height - (shiftY * 2));
                using (Graphics graphics = Graphics.FromImage(dest)) {
                    Rectangle destRegion = new Rectangle(0, 0, dest.Width, dest.Height);
                    Rectangle srcRegion = new Rectangle(shiftX, shiftY, bmp.Width - (shiftX * 2), bmp.Height - (shiftY * 2));
                    graphics.DrawImage(bmp, destRegion, srcRegion, GraphicsUnit.Pixel);
                }

                // Only the intermediate bitmap is disposed. The caller's image is never disposed
                // here.
                bmp.Dispose();
            }

            return dest;
        }

        /// <summary>
        /// Resolves to the RectangleF overload, which turns the rectangle about its own centre.
        /// </summary>
        public static RectangleF RotateRectangle(RectangleF rect, float angle) {
            return calculateRotatedRect(rect, angle);
        }

        /// <summary>
        /// Rotates the four points about (Width/2, Height/2) with a GDI+ Matrix and returns the
        /// size of their bounding box. RotateImage reads only its Width and Height.
        /// </summary>
        private static System.Drawing.Rectangle calculateRotatedRect(System.Drawing.Rectangle r, float angle) {
            Point[] pts = { new Point(r.Left, r.Top) , new Point(r.Width, r.Top) , new Point(r.Left, r.Height) , new Point(r.Width, r.Height) };

            Matrix img = new Matrix();
            img.RotateAt(angle, new Point(r.Width / 2, r.Height / 2), MatrixOrder.Append);
            img.TransformPoints(pts);

            int minX = Math.Min(Math.Min(Math.Min(pts[0].X, pts[1].X), pts[2].X), pts[3].X);
            int maxY = Math.Max(Math.Max(Math.Max(pts[0].Y, pts[1].Y), pts[2].Y), pts[3].Y);
            int maxX = Math.Max(Math.Max(Math.Max(pts[0].X, pts[1].X), pts[2].X), pts[3].X);
            int minY = Math.Min(Math.Min(Math.Min(pts[0].Y, pts[1].Y), pts[2].Y), pts[3].Y);

            System.Drawing.Rectangle rect = new System.Drawing.Rectangle(new Point(minX, maxY), new Size(maxX - minX, maxY - minY));

            return rect;

        }

        /// <summary>
        /// Float version of the corner rotation above, taking the real corners and centre, so a
        /// rectangle that does not start at the origin turns about its own centre.
        /// </summary>
        private static System.Drawing.RectangleF calculateRotatedRect(System.Drawing.RectangleF r, float angle) {
            PointF[] pts = { new PointF(r.Left, r.Top) , new PointF(r.Right, r.Top) , new PointF(r.Left, r.Bottom) , new PointF(r.Right, r.Bottom) };

            Matrix img = new Matrix();
            // Appending RotateAt turns about the given centre instead of the origin. Positive
            // angles turn clockwise in the y-down space of GDI+.
            img.RotateAt(angle, new PointF(r.Left + r.Width / 2.0f, r.Top + r.Height / 2.0f), MatrixOrder.Append);
            img.TransformPoints(pts);

            float minX = Math.Min(Math.Min(Math.Min(pts[0].X, pts[1].X), pts[2].X), pts[3].X);
            float maxY = Math.Max(Math.Max(Math.Max(pts[0].Y, pts[1].Y), pts[2].Y), pts[3].Y);
            float maxX = Math.Max(Math.Max(Math.Max(pts[0].X, pts[1].X), pts[2].X), pts[3].X);
            float minY = Math.Min(Math.Min(Math.Min(pts[0].Y, pts[1].Y), pts[2].Y), pts[3].Y);

            // The result is the axis-aligned box of the four turned corners. Rectangle
            // (0,0,100,50) at 90 degrees gives (25,-25) with size 50x100.
            System.Drawing.RectangleF rect = new System.Drawing.RectangleF(new PointF(minX, minY), new SizeF(maxX - minX, maxY - minY));

            return rect;

        }

        /// <summary>
        /// Overlays one bitmap over another at a given position
        /// </summary>
        /// <param name="destBmp">the background bitmap</param>
        /// <param name="bmpToOverlay">the overlay image</param>
        /// <param name="overlayPoint">the position for the overlay image</param>
        /// <returns>returns the composite bitmap</returns>
        public static Bitmap OverlayBitmap(Bitmap destBmp, Bitmap bmpToOverlay, Point overlayPoint) {
            // The result starts as a copy of destBmp at the same size. Parts of the overlay that
            // fall outside it are clipped.
            Bitmap bmpNew = new Bitmap(destBmp.Size.Width, destBmp.Size.Height);

            using (Graphics g = Graphics.FromImage(bmpNew)) {
                g.DrawImage(destBmp, new Rectangle(0, 0, destBmp.Size.Width, destBmp.Size.Height), 0, 0, destBmp.Size.Width, destBmp.Size.Height, GraphicsUnit.Pixel);
                Bitmap bmpOverlay = new Bitmap(bmpToOverlay.Size.Width, bmpToOverlay.Size.Height);
                bmpOverlay.MakeTransparent(bmpOverlay.GetPixel(0, 0));
                Graphics g2 = Graphics.FromImage(bmpOverlay);
                var r = new Rectangle(0, 0, bmpToOverlay.Size.Width, bmpToOverlay.Size.Height);
                // MakeTransparent changes the caller's bmpToOverlay in place: every pixel with the
                // colour of its top-left pixel becomes transparent.
                bmpToOverlay.MakeTransparent(bmpToOverlay.GetPixel(0, 0));
                g2.DrawImage(bmpToOverlay, r, 0, 0, bmpToOverlay.Size.Width, bmpToOverlay.Size.Height, GraphicsUnit.Pixel);
                g2.Dispose();
                // The overlay is drawn at its own size with its top-left at overlayPoint, with no
                // scaling.
                g.DrawImage(bmpOverlay, new Rectangle(overlayPoint.X, overlayPoint.Y, bmpToOverlay.Width, bmpToOverlay.Height), r, GraphicsUnit.Pixel);
            }
            // A bitmap made with new Bitmap has the in-memory raw format. Unless destBmp shares
            // it, ConvertBitmap re-encodes the result to destBmp's format.
            return ConvertBitmap(bmpNew, destBmp.RawFormat);
        }

        /// <summary>
        /// Overlays one bitmap over another at a given position
        /// </summary>
        /// <param name="destBmp">the background bitmap</param>
        /// <param name="bmpToOverlay">the overlay image</param>
        /// <param name="overlayAlpha">the overlays alpha channel</param>
        /// <param name="overlayPoint">the position for the overlay image</param>
        /// <returns>returns the composite bitmap</returns>
        public static Bitmap OverlayBitmap(Bitmap destBmp, Bitmap bmpToOverlay, int overlayAlpha, Point overlayPoint) {
            // overlayAlpha is a percentage, so 100 gives full opacity and 50 gives 0.5.
            float alpha = overlayAlpha / 100f;

            Bitmap bmpNew = new Bitmap(destBmp.Size.Width, destBmp.Size.Height);
            Graphics g1 = Graphics.FromImage(bmpNew);
            g1.DrawImage(destBmp, new Rectangle(0, 0, destBmp.Size.Width, destBmp.Size.Height), 0, 0, destBmp.Size.Width, destBmp.Size.Height, GraphicsUnit.Pixel);

            Bitmap bmpOverlay = new Bitmap(bmpToOverlay.Size.Width, bmpToOverlay.Size.Height);
            bmpOverlay.MakeTransparent(bmpOverlay.GetPixel(0, 0));
            Graphics g2 = Graphics.FromImage(bmpOverlay);


            // An identity colour matrix except the alpha row, so only each pixel's alpha is
            // multiplied by the factor. Unlike the other overload, no colour is made transparent
            // here.
            var matrix = new float[][] {
            new float[]{1,0,0,0,0},
            new float[]{0,1,0,0,0},
            new float[]{0,0,1,0,0},
            new float[]{0,0,0,alpha,0},
            new float[]{0,0,0,0,1}};
            var colMatrix = new ColorMatrix(matrix);
            var att = new System.Drawing.Imaging.ImageAttributes();
            // ColorAdjustType.Bitmap applies the matrix when this bitmap is drawn with these
            // attributes in the DrawImage call below.
            att.SetColorMatrix(colMatrix, ColorMatrixFlag.Default, ColorAdjustType.Bitmap);

            var r = new Rectangle(0, 0, bmpToOverlay.Size.Width, bmpToOverlay.Size.Height);
            g2.DrawImage(bmpToOverlay, r, 0, 0, bmpToOverlay.Size.Width, bmpToOverlay.Size.Height, GraphicsUnit.Pixel, att);
            g2.Dispose();

            // The faded copy is laid over the background at overlayPoint at its own size.
            g1.DrawImage(bmpOverlay, new Rectangle(overlayPoint.X, overlayPoint.Y, bmpToOverlay.Width, bmpToOverlay.Height), r, GraphicsUnit.Pixel);
            g1.Dispose();

            return ConvertBitmap(bmpNew, destBmp.RawFormat);
        }

        /// <summary>
        /// This function is meant to overcome the problem, that nested annotations cannot be saved.
        /// we ensure the new bitmap to become the correct type.
        /// </summary>
        /// <param name="inputBmp">the bitmap to convert</param>
        /// <param name="destFormat">the format of the destiantion bitmap</param>
        /// <returns>returns the new bitmap or a clone the input bitmap if the formats match.</returns>
        public static Bitmap ConvertBitmap(Bitmap inputBmp, ImageFormat destFormat) {
            // A matching format returns a clone, so the caller always gets a new Bitmap and the
            // input stays untouched.
            if (inputBmp.RawFormat.Equals(destFormat))
                return (Bitmap)inputBmp.Clone();
            // The stream is not disposed: a Bitmap built from a stream needs that stream for as
            // long as the bitmap lives.
            System.IO.Stream outputStream = new MemoryStream();
            inputBmp.Save(outputStream, destFormat);
            outputStream.Position = 0;
            // Rewinding to position 0 is required, or the decoder would start reading at the end
            // of what was just written.
            return new Bitmap(outputStream);
        }

        /// <summary>
        /// Crops by drawing rect from the source onto a new bitmap of its size, with width and
        /// height truncated to whole pixels. The result has the default new-Bitmap pixel format,
        /// not the source's.
        /// </summary>
        public static Bitmap Cut(Image image, RectangleF rect) {
            Bitmap tmpBmp = new Bitmap((int)rect.Width, (int)rect.Height);
            using (Graphics g = Graphics.FromImage(tmpBmp)) {
                g.DrawImage(image, new RectangleF(0, 0, rect.Width, rect.Height), rect, GraphicsUnit.Pixel);
            }
            return tmpBmp;
        }

        /// <summary>
        /// Crops with Bitmap.Clone, keeping the source pixel format. Image must be a Bitmap or the
        /// cast throws.
        /// </summary>
        public static Bitmap Cut2(Image image, RectangleF rect) {
            return ((Bitmap)image).Clone(rect, ((Bitmap)image).PixelFormat);
        }

        /// <summary>
        /// Same crop as Cut2, with the copy converted to 32 bpp RGB.
        /// </summary>
        public static Bitmap Cut3(Image image, RectangleF rect) {
            return ((Bitmap)image).Clone(rect, PixelFormat.Format32bppRgb);
        }

        /// <summary>
        /// Draws bitmapToDraw onto mainBitmap at position without scaling, changing mainBitmap in
        /// place.
        /// </summary>
        public static void DrawBitmapInPosition(Bitmap mainBitmap, Bitmap bitmapToDraw, Point position) {
            using (Graphics gr = Graphics.FromImage(mainBitmap)) {
                gr.DrawImageUnscaled(bitmapToDraw, position.X, position.Y);
            }
        }

        /// <summary>
        /// Paints the whole bitmap blue, overwriting its contents.
        /// </summary>
        public static void SetBitmapBackColor(Bitmap mainBitmap) {
            using (Graphics gr = Graphics.FromImage(mainBitmap)) {
                gr.FillRectangle(Brushes.Blue, 0, 0, mainBitmap.Width, mainBitmap.Height);
            }
        }

        /// <summary>
        /// Builds a 1 bpp copy with the same resolution by setting a bit for each bright pixel.
        /// Null gives null, and a bitmap already in 1 bpp is returned as the same instance, not a
        /// copy.
        /// </summary>
        public static unsafe Bitmap BitmapTo1BitBitmap(Bitmap bmp) {
            if (bmp == null) return null;
            if (bmp.PixelFormat == PixelFormat.Format1bppIndexed) return bmp;

            // Bits in the new bitmap are only ever set, never cleared, so a pixel that fails its
            // threshold keeps whatever the locked buffer held.
            Bitmap b1 = new Bitmap(bmp.Width, bmp.Height, PixelFormat.Format1bppIndexed);
            b1.SetResolution(bmp.HorizontalResolution, bmp.VerticalResolution);

            int hgt = bmp.Height;
            int wid = bmp.Width;

            BitmapData bmD1 = b1.LockBits(new Rectangle(0, 0, b1.Width, b1.Height), ImageLockMode.WriteOnly, b1.PixelFormat);
            byte* scanline1 = (byte*)bmD1.Scan0.ToPointer();

            Bitmap lockedBmp = bmp;
            // lockedBmp tracks which bitmap is currently locked, because the default case swaps
            // the source for a 24 bpp copy.
            BitmapData bmD = bmp.LockBits(new Rectangle(0, 0, bmp.Width, bmp.Height), ImageLockMode.ReadOnly, bmp.PixelFormat);
            byte* scanline = (byte*)bmD.Scan0.ToPointer();

            GCHandle handle = GCHandle.Alloc(bmD1, GCHandleType.Pinned);
            // Rows are stepped by stride, not width, because locked rows are padded. For 1 bpp the
            // stride covers at least width/8 bytes rounded up.
            int byteOffset = bmD.Stride;
            int byteOffset1 = bmD1.Stride;

            switch (bmp.PixelFormat) {
                // 8 bpp input compares the raw palette index with 70, not the colour that index
                // refers to.
                case PixelFormat.Format8bppIndexed:
                    {
                        for (int yy = 0; yy < hgt; ++yy) {
                            byte* row = scanline;
                            for (int xx = 0; xx < wid; ++xx) {
                                byte pix = *row++;
                                // Pixel xx lands in byte xx>>3 under mask 128>>(xx&7), most
                                // significant bit first. Pixel 10 sets bit 0x20 of byte 1.
                                if (pix > 70) {
                                    *(scanline1 + (xx >> 3)) |= (byte)(128 >> (xx & 0x7));
                                }
                            }
                            scanline += byteOffset;
                            scanline1 += byteOffset1;
                        }
                        break;
                    }
                // 24 bpp: three bytes per pixel. The brightest channel is compared with 0x80, so
                // channel order does not affect the result.
                case PixelFormat.Format24bppRgb:
                    for (int yy = 0; yy < hgt; ++yy) {
                        byte* row = scanline;
                        for (int xx = 0; xx < wid; ++xx) {
                            byte r = *row++;
                            byte g = *row++;
                            byte b = *row++;

                            // (200,10,10) has maximum 200, which is above 128, so its bit is set.
                            byte newbyte = Math.Max(r, g);
                            if ((Math.Max(newbyte, b)) > 0x80) {
                                *(scanline1 + (xx >> 3)) |= (byte)(128 >> (xx & 0x7));
                            }
                        }
                        scanline += byteOffset;
                        scanline1 += byteOffset1;
                    }
                    break;
                // 32 bpp with alpha: the same test on the three colour bytes, with the fourth byte
                // stepped over below and ignored.
                case PixelFormat.Format32bppArgb:
                    for (int yy = 0; yy < hgt; ++yy) {
                        byte* row = scanline;
                        for (int xx = 0; xx < wid; ++xx) {
                            byte r = *row++;
                            byte g = *row++;
                            byte b = *row++;

                            byte newbyte = Math.Max(r, g);
                            if ((Math.Max(newbyte, b)) > 0x80) {
                                *(scanline1 + (xx >> 3)) |= (byte)(128 >> (xx & 0x7));
                            }
                            // Skips the alpha byte so the next pixel starts at a 4-byte boundary.
                            row++;
                        }
                        scanline += byteOffset;
                        scanline1 += byteOffset1;
                    }
                    break;
                // Any other format is first drawn onto a 24 bpp copy, then tested exactly as in
                // the 24 bpp case.
                default:
                    Bitmap tmpBmp = new Bitmap(bmp.Width, bmp.Height, PixelFormat.Format24bppRgb);
                    tmpBmp.SetResolution(bmp.VerticalResolution, bmp.HorizontalResolution);
                    Graphics gr = Graphics.FromImage(tmpBmp);
                    gr.DrawImage(bmp, new Point(0, 0));
                    gr.Dispose();
                    // The original must be unlocked before the copy is locked and read in its
                    // place.
                    bmp.UnlockBits(bmD);
                    bmD = tmpBmp.LockBits(new Rectangle(0, 0, bmp.Width, bmp.Height), ImageLockMode.ReadOnly, tmpBmp.PixelFormat);
                    // From here the final UnlockBits releases the temporary copy instead of the
                    // original.
                    lockedBmp = tmpBmp;
                    scanline = (byte*)bmD.Scan0.ToPointer();
                    byteOffset = bmD.Stride;
                    for (int yy = 0; yy < hgt; ++yy) {
                        byte* row = scanline;
                        for (int xx = 0; xx < wid; ++xx) {
                            byte r = *row++;
                            byte g = *row++;
                            byte b = *row++;

                            byte newbyte = Math.Max(r, g);
                            if ((Math.Max(newbyte, b)) > 0x080) {
                                *(scanline1 + (xx >> 3)) |= (byte)(128 >> (xx & 0x7));
                            }
                        }
                        scanline += byteOffset;
                        scanline1 += byteOffset1;
                    }
                    break;
            }
            // Releases the handle and both locks. The source lock goes through lockedBmp so the
            // right bitmap is unlocked.
            handle.Free();
            lockedBmp.UnlockBits(bmD);
            b1.UnlockBits(bmD1);
            return b1;
        }

        /// <summary>
        /// Encodes the image in the given format and returns the encoded bytes as an array.
        /// </summary>
        public static Array BildToByteArray(Image Bild, ImageFormat Bildformat) {
            MemoryStream pStream = new MemoryStream();
            Bild.Save(pStream, Bildformat);
            pStream.Flush();
            return pStream.ToArray();
        }

        /// <summary>
        /// Writes insertBmpt into bmp in place at insertLocation. A null bitmap or a pixel format
        /// mismatch returns without changes. The bit copy below is for 1 bpp formats.
        /// </summary>
        public static unsafe void InsertBitmap(Bitmap bmp, Point insertLocation, Image insertBmpt) {
            Bitmap insertBmp = (Bitmap)insertBmpt;
            if (bmp == null || insertBmp == null) return;
            if (bmp.PixelFormat != insertBmp.PixelFormat) return;

            // The insert is clipped to the target bounds, and the source is cropped to the part
            // that lies on the target.
            Rectangle rTarget = Rectangle.Intersect(new Rectangle(insertLocation.X, insertLocation.Y, insertBmp.Width, insertBmp.Height), new Rectangle(0, 0, bmp.Width, bmp.Height));
            if (rTarget.IsEmpty) return;
            // If only part of the insert lies on the target, the insert is cropped to that part.
            // An insert of 30x30 at (-10,80) on a 100x100 target becomes the 20x20 piece from
            // (10,0), placed at (0,80).
            if (rTarget.Size != insertBmp.Size) insertBmp = (Bitmap)BitmapFromBitmap(insertBmp, new Rectangle(rTarget.X - insertLocation.X, rTarget.Y - insertLocation.Y, rTarget.Width, rTarget.Height));
            #region
            // The target is locked ReadWrite because bits around the insert in partly covered
            // bytes must be read and kept.
            BitmapData bmpdata = bmp.LockBits(new Rectangle(0, 0, bmp.Width, bmp.Height), ImageLockMode.ReadWrite, bmp.PixelFormat); //Der alte wird verändert
            byte* scan0Target = (byte*)bmpdata.Scan0.ToPointer();
            int offsetTarget = bmpdata.Stride;

            BitmapData bmpdata2 = insertBmp.LockBits(new Rectangle(0, 0, insertBmp.Width, insertBmp.Height), ImageLockMode.ReadOnly, insertBmp.PixelFormat);
            byte* scan0Source = (byte*)bmpdata2.Scan0.ToPointer();
            int offsetSource = bmpdata2.Stride;


            int iPixelFormatSize = Image.GetPixelFormatSize(bmp.PixelFormat);
            switch (iPixelFormatSize) {
                case 1:
                    //shift left, right
                    byte l0, r0;
                    int width0;
                    byte andmask;
                    // l0 is the bit offset of the insert within its first target byte, and r0 is
                    // its complement. Left = 3 gives l0 = 3 and r0 = 5.
                    l0 = (byte)(rTarget.Left % 8);
                    r0 = (byte)(8 - l0);
                    width0 = rTarget.Width;
                    // ziel0 counts target bytes after the first one that are filled completely,
                    // and end0 counts bits in the last partial byte. Left = 3 with width 20 gives
                    // ziel0 = 1 and end0 = 7.
                    int ziel0 = ((width0 + l0) / 8) - 1;
                    byte end0;
                    end0 = (byte)((width0 + l0) % 8);
                    // andmask first marks the insert's bits in the first byte. For width 4 at l0 =
                    // 3, (0xF0 >> 3) gives 0x1E; otherwise it runs from bit l0 to the byte end.
                    if ((width0) <= 7)//rechte Maske
                        andmask = (byte)((byte)(0xff << 8 - width0) >> l0);
                    else
                        andmask = (byte)(0xff >> l0);
                    // Inverted, the mask keeps the target bits outside the insert. 0x1E becomes
                    // 0xE1.
                    andmask = (byte)~andmask;
                    // Moves to the byte that holds the first covered pixel in the first covered
                    // row. The source already begins at its own top-left after cropping.
                    scan0Target += rTarget.Top * offsetTarget + rTarget.Left / 8;		//shift rows
                    // Narrow inserts of up to 8 pixels touch at most two target bytes in each row.
                    if (width0 < 9) {
                        for (int y = 0; y < rTarget.Height; y++) {
                            *scan0Target = (byte)((*scan0Target & andmask) | (byte)(*scan0Source >> l0));
                            if (width0 + l0 > 8) {
                                // When the insert crosses into the next byte, spillmask keeps that
                                // byte's bits right of the insert. The source's low bits, shifted
                                // left by r0, fill the rest.
                                byte spillmask = (byte)(0xff >> end0);
                                *(scan0Target + 1) = (byte)((*(scan0Target + 1) & spillmask) | ((byte)(*scan0Source << r0) & ~spillmask));
                            }
                            scan0Target += offsetTarget;
                            scan0Source += offsetSource;
                        }
                    }
                    else {
                        // andmask0 keeps the target bits to the right of the insert in the last
                        // partial byte.
                        byte andmask0;
                        andmask0 = (byte)(0xff >> end0);
                        byte* ptr;
                        byte* ptr1;
                        for (int y = 0; y < rTarget.Height; y++) {
                            ptr = scan0Target;
                            ptr1 = scan0Source;
                            *ptr = (byte)((*ptr & andmask) | (byte)(*ptr1 >> l0));
                            ptr++;
                            int x;
                            // Each full byte joins the tail of one source byte with the head of
                            // the next, realigning the source by l0 bits.
                            for (x = ziel0; x > 0; x--) {
                                *ptr++ = (byte)((byte)((*(ptr1)) << r0) | (byte)((*(ptr1 + 1)) >> l0));
                                ptr1++;
                            }
                            // A partial last byte is written only when end0 is not zero, keeping
                            // the target bits to its right.
                            if (end0 > 0)
                                *ptr = (byte)((*ptr & andmask0) | (byte)((*(ptr1)) << r0) | (byte)((*(ptr1 + 1)) >> l0));
                            scan0Target += offsetTarget;
                            scan0Source += offsetSource;
                        }
                    }
                    bmp.UnlockBits(bmpdata);
                    insertBmp.UnlockBits(bmpdata2);
                    break;
                case 8:
                case 16:
                case 24:
                case 32:
                case 48:
                case 64:
                default:
                    bmp.UnlockBits(bmpdata);
                    insertBmp.UnlockBits(bmpdata2);
                    break;
            }
            #endregion
        }

        /// <summary>
        /// Returns a copy of region clipped to the source, with the same pixel format and
        /// resolution. An empty intersection gives null.
        /// </summary>
        public static unsafe Image BitmapFromBitmap(Image srcBmpt, Rectangle region) {
            // Non-Bitmap images fail the cast. Null gives null, as stated above.
            Bitmap srcBmp = (Bitmap)srcBmpt;
            if (srcBmp == null) return null;
            Rectangle bmpRegion = Rectangle.Intersect(region, new Rectangle(0, 0, srcBmp.Width, srcBmp.Height));
            if (bmpRegion.IsEmpty) return null;
            Bitmap resultBmp = new Bitmap(bmpRegion.Width, bmpRegion.Height, srcBmp.PixelFormat);
            resultBmp.SetResolution(srcBmp.HorizontalResolution, srcBmp.VerticalResolution);
            // The whole source is locked. The row and column offset of the region is then added to
            // the pointer.
            BitmapData srcbmpdata = srcBmp.LockBits(new Rectangle(0, 0, srcBmp.Width, srcBmp.Height), ImageLockMode.ReadOnly, srcBmp.PixelFormat);
            byte* scan0Source = (byte*)srcbmpdata.Scan0.ToPointer();
            int offsetSource = srcbmpdata.Stride;
            BitmapData resultbmpdata = resultBmp.LockBits(new Rectangle(0, 0, resultBmp.Width, resultBmp.Height), ImageLockMode.WriteOnly, resultBmp.PixelFormat);
            byte* scan0Result = (byte*)resultbmpdata.Scan0.ToPointer();
            int offsetResult = resultbmpdata.Stride;
            int pixelSize = Image.GetPixelFormatSize(srcBmp.PixelFormat); //Bilder haben diese Pixelformate: 1, 16, 24, 32, 48, 64
            switch (pixelSize) {
                case 1: //monochrom
                case 4: {
                    #region
                    byte shiftLeft, shiftRight;
                    int width;
                    // The source bits are shifted left by Left * pixelSize % 8, so the copy starts at bit 7 of
                    // each result byte.
                    shiftLeft = (byte)(bmpRegion.Left * pixelSize % 8);
                    shiftRight = (byte)(8 - shiftLeft);
                    // This is the byte count per row. For example, 1 bpp width 20 gives Math.Round(3.0)
                    // = 3 bytes. Width 16 gives Math.Round(2.5), which rounds to even and gives 2.
                    width = (int)Math.Round(bmpRegion.Width * pixelSize / 8d + 0.5d);
                    // Moves to the region's first row and to the byte that holds its first pixel;
                    // bits below that pixel are shifted out by shiftLeft.
                    scan0Source += bmpRegion.Top * offsetSource + bmpRegion.Left * pixelSize / 8;		//shift rows
                    for (int y = 0; y < bmpRegion.Height; y++) {
                        byte* ptrSource = scan0Source;
                        byte* ptrResult = scan0Result;
                        int x;
                        // Each result byte takes bits from two adjacent source bytes, so the last
                        // byte of a row also reads the source byte after it.
                        for (x = width; x > 0; x--) {
                            *ptrResult++ = (byte)((byte)((*ptrSource) << shiftLeft) | (byte)((*(ptrSource + 1)) >> shiftRight));
                            ptrSource++;
                        }
                        scan0Source += offsetSource;
                        scan0Result += offsetResult;
                    }
                    srcBmp.UnlockBits(srcbmpdata);
                    resultBmp.UnlockBits(resultbmpdata);
                    // Indexed formats need the source palette, or the copied indices would point
                    // into the default palette.
                    resultBmp.Palette = srcBmp.Palette;
                    break;
                    #endregion
                }
                case 8:
                case 16:
                case 24:
                case 32:
                case 48:
                case 64: {
                    #region
                    // Byte-aligned formats copy whole rows: region width times bytes per pixel. At
                    // 24 bpp, a region 10 wide starting at Left 10 copies 30 bytes from byte
                    // offset 30.
                    int byteLength = (Image.GetPixelFormatSize(srcBmp.PixelFormat) / 8);
                    int width = bmpRegion.Width * byteLength;
                    scan0Source += bmpRegion.Top * offsetSource + bmpRegion.Left * byteLength;
                    for (int y = 0; y < bmpRegion.Height; y++) {
                        // One block copy per row. Source and result strides differ, so each
                        // pointer advances by its own stride.
                        Win32.CopyMemory(scan0Result, scan0Source, width);
                        scan0Source += offsetSource;
                        scan0Result += offsetResult;
                    }
                    srcBmp.UnlockBits(srcbmpdata);
                    resultBmp.UnlockBits(resultbmpdata);
                    // Palette returns a copy, so the 256 entries are copied into it and the copy
                    // is assigned back to take effect.
                    if (pixelSize == 8) {
                        ColorPalette cpNew = resultBmp.Palette;
                        for (int pos = 0; pos < Math.Pow(2, pixelSize); pos++) {
                            cpNew.Entries[pos] = srcBmp.Palette.Entries[pos];
                        }
                        resultBmp.Palette = cpNew;
                    }
                    break;
                    #endregion
                }
                // Any other bit depth is drawn through GDI+, with the source offset by the
                // negative region origin so the region's corner lands at (0,0).
                default: {
                    #region //Notlösung
                    srcBmp.UnlockBits(srcbmpdata);
                    resultBmp.UnlockBits(resultbmpdata);
                    Graphics gr = Graphics.FromImage(resultBmp);
                    gr.DrawImageUnscaled(srcBmp, -bmpRegion.X, -bmpRegion.Y);
                    gr.Dispose();
                    break;
                    #endregion
                }
            }
            return resultBmp;
        }

        /// <summary>
        /// Makes a bitmap at 300 dpi with every byte of its pixel buffer set to 0xFF, row padding
        /// included. In 24 and 32 bpp formats that means white, with full alpha where there is an
        /// alpha channel.
        /// </summary>
        public static unsafe Bitmap EmptyBitmap(Size size, PixelFormat format) {
            if (size.IsEmpty) {
                return new Bitmap(0, 0, format);
            }
            Bitmap b = new Bitmap(size.Width, size.Height, format);
            b.SetResolution(300, 300);
            BitmapData bmData = b.LockBits(new Rectangle(0, 0, size.Width, size.Height), ImageLockMode.WriteOnly, format);
            // Stride times height covers all rows, so no byte of the buffer keeps its initial
            // value.
            Win32.memset(bmData.Scan0, 255, bmData.Stride * bmData.Height);
            b.UnlockBits(bmData);
            return b;
        }

        /// <summary>
        /// One 32-bit pixel whose bytes overlap Value. R sits at offset 0, so in memory the bytes
        /// run R, G, B, A.
        /// </summary>
        [StructLayout(LayoutKind.Explicit)]
        public struct ARGB {
            [FieldOffset(0)]
            public int Value;

            [FieldOffset(0)]
            public byte R;
            [FieldOffset(1)]
            public byte G;
            [FieldOffset(2)]
            public byte B;
            [FieldOffset(3)]
            public byte A;
            public override string ToString() {
                return "(" + R.ToString() + "," + G.ToString() + "," + B.ToString() + "|" + A.ToString() + ")";
            }

            /// <summary>
            /// True gives opaque white and false opaque black. Value is cleared first, then each
            /// byte is set, which makes the alpha byte 255.
            /// </summary>
            public ARGB(bool value) {
                Value = 0;
                A = 255;
                if (value) {
                    R = 255;
                    G = 255;
                    B = 255;
                }
                else {
                    R = 0;
                    G = 0;
                    B = 0;
                }
            }
            /// <summary>
            /// An opaque grey pixel with all three colour bytes equal to value. Because they are
            /// equal, the byte order of the target 32 bpp layout does not change the colour.
            /// </summary>
            public ARGB(byte value) {
                Value = 0;
                A = 255;
                R = value;
                G = value;
                B = value;
            }
        }


        /// <summary>
        /// A 32-bit value overlapping four bytes. On a little-endian machine B0 is its lowest byte.
        /// </summary>
        [StructLayout(LayoutKind.Explicit)]
        public struct ARGBE {
            [FieldOffset(0)]
            public uint Value;

            [FieldOffset(0)]
            public byte B0;
            [FieldOffset(1)]
            public byte B1;
            [FieldOffset(2)]
            public byte B2;
            [FieldOffset(3)]
            public byte B3;
            /// <summary>
            /// The bytes are cleared first so every field is assigned. Setting Value afterwards
            /// overwrites all four of them.
            /// </summary>
            public ARGBE(uint value) {
                B0 = 0;
                B1 = 0;
                B2 = 0;
                B3 = 0;
                Value = value;
            }
        }

        /// <summary>
        /// Eight ARGB pixels laid end to end in 32 bytes, so one packed 1 bpp byte expands in a
        /// single struct write.
        /// </summary>
        [StructLayout(LayoutKind.Explicit)]
        public struct ARGBOCTUPLE {
            [FieldOffset(0)]
            public ARGB ARGB0;
            [FieldOffset(4)]
            public ARGB ARGB1;
            [FieldOffset(8)]
            public ARGB ARGB2;
            [FieldOffset(12)]
            public ARGB ARGB3;
            [FieldOffset(16)]
            public ARGB ARGB4;
            [FieldOffset(20)]
            public ARGB ARGB5;
            [FieldOffset(24)]
            public ARGB ARGB6;
            [FieldOffset(28)]
            public ARGB ARGB7;

            /// <summary>
            /// Each flag becomes one pixel, white for true and black for false, in argument order.
            /// </summary>
            public ARGBOCTUPLE(bool argb0, bool argb1, bool argb2, bool argb3, bool argb4, bool argb5, bool argb6, bool argb7) {
                ARGB0 = new ARGB(argb0);
                ARGB1 = new ARGB(argb1);
                ARGB2 = new ARGB(argb2);
                ARGB3 = new ARGB(argb3);
                ARGB4 = new ARGB(argb4);
                ARGB5 = new ARGB(argb5);
                ARGB6 = new ARGB(argb6);
                ARGB7 = new ARGB(argb7);
            }
        }

        /// <summary>
        /// Eight 8-bit pixels in 8 bytes, one for each bit of a packed 1 bpp byte.
        /// </summary>
        [StructLayout(LayoutKind.Explicit)]
        public struct GREYOCTUPLE {
            [FieldOffset(0)]
            public byte GREY0;
            [FieldOffset(1)]
            public byte GREY1;
            [FieldOffset(2)]
            public byte GREY2;
            [FieldOffset(3)]
            public byte GREY3;
            [FieldOffset(4)]
            public byte GREY4;
            [FieldOffset(5)]
            public byte GREY5;
            [FieldOffset(6)]
            public byte GREY6;
            [FieldOffset(7)]
            public byte GREY7;
            /// <summary>
            /// Bit 0x80 becomes GREY0, matching the leftmost pixel of a 1 bpp byte. Value 0xA0
            /// gives 255, 0, 255, then five zeros.
            /// </summary>
            public GREYOCTUPLE(byte value) {
                GREY0 = ((value & 0x80) > 0) ? byte.MaxValue : byte.MinValue;
                GREY1 = ((value & 0x40) > 0) ? byte.MaxValue : byte.MinValue;
                GREY2 = ((value & 0x20) > 0) ? byte.MaxValue : byte.MinValue;
                GREY3 = ((value & 0x10) > 0) ? byte.MaxValue : byte.MinValue;
                GREY4 = ((value & 0x08) > 0) ? byte.MaxValue : byte.MinValue;
                GREY5 = ((value & 0x04) > 0) ? byte.MaxValue : byte.MinValue;
                GREY6 = ((value & 0x02) > 0) ? byte.MaxValue : byte.MinValue;
                GREY7 = ((value & 0x01) > 0) ? byte.MaxValue : byte.MinValue;
            }
        }

        /// <summary>
        /// Builds a 32 bpp ARGB copy with the source resolution. Pixels are filled only for 1 bpp
        /// sources; other depths skip the switch.
        /// </summary>
        public static unsafe Bitmap ConvertTo32BitGraphicsBitmap(Bitmap bmp) {
            if (bmp == null) return null;
            // Built once and kept in the static field for later calls.
            if (GreyToARGBLookup == null) {
                GreyToARGBLookup = new ARGB[256];
                for (int i = 0; i < 256; i++) { GreyToARGBLookup[i] = new ARGB((byte)i); }
            }
            int wid = bmp.Width;
            int hgt = bmp.Height;
            Bitmap bmpNew = new Bitmap(wid, hgt, PixelFormat.Format32bppArgb);
            bmpNew.SetResolution(bmp.HorizontalResolution, bmp.VerticalResolution);
            BitmapData bmpNewData = bmpNew.LockBits(new Rectangle(0, 0, bmpNew.Width, bmpNew.Height), ImageLockMode.WriteOnly, bmpNew.PixelFormat);
            byte* scanlineTarget = (byte*)bmpNewData.Scan0.ToPointer();
            int offsetTarget = bmpNewData.Stride;
            BitmapData bmpData = bmp.LockBits(new Rectangle(0, 0, bmp.Width, bmp.Height), ImageLockMode.ReadOnly, bmp.PixelFormat);
            byte* scanlineSource = (byte*)bmpData.Scan0.ToPointer();
            int offsetSource = bmpData.Stride;
            // GetPixelFormatSize gives bits per pixel, so 1 selects the packed monochrome case.
            int pixelSize = Image.GetPixelFormatSize(bmp.PixelFormat);
            switch (pixelSize) {
                case 1: {
                    // Each entry maps one source byte value to eight pixels, using
                    // HelperFunctions.ByteToPixel for bit positions 0 to 7.
                    if (BinaryToARGBLookup == null) {
                        BinaryToARGBLookup = new ARGBOCTUPLE[256];
                        for (int i = 0; i < 256; i++) {
                            BinaryToARGBLookup[i] = new ARGBOCTUPLE(HelperFunctions.ByteToPixel((byte)i, 0), HelperFunctions.ByteToPixel((byte)i, 1), HelperFunctions.ByteToPixel((byte)i, 2), HelperFunctions.ByteToPixel((byte)i, 3), HelperFunctions.ByteToPixel((byte)i, 4), HelperFunctions.ByteToPixel((byte)i, 5), HelperFunctions.ByteToPixel((byte)i, 6), HelperFunctions.ByteToPixel((byte)i, 7));
                        }
                    }
                    // Full bytes go through the lookup table and the remaining width%8 pixels are
                    // done bit by bit. Width 20 gives 2 table writes and 4 single pixels.
                    int bytecount = wid / 8;            //Anzahl der kompletten Bytes
                    byte rest = (byte)(wid % 8);       //Anzahl der bits des rest-Bytes
                    byte* readbyte;
                    byte* writebyte;
                    for (int y = 0; y < hgt; y++) {
                        readbyte = scanlineSource;
                        writebyte = scanlineTarget;
                        // Each source byte produces 8 pixels of 4 bytes each, so the write pointer
                        // moves 32 bytes.
                        for (int i = 0; i < bytecount; i++) {
                            *(ARGBOCTUPLE*)writebyte = BinaryToARGBLookup[*readbyte];
                            readbyte++;
                            writebyte += 32;
                        }
                        // After the loop, readbyte already points at the partial byte, whose top
                        // rest bits are read from the most significant bit down.
                        for (int i = 0; i < rest; i++) {
                            *(ARGB*)writebyte = new ARGB(((*readbyte & (128 >> i)) > 0));
                            writebyte += 4;
                        }
                        scanlineSource += offsetSource;
                        scanlineTarget += offsetTarget;
                    }
                    break;
                }
            }
            bmp.UnlockBits(bmpData);
            bmpNew.UnlockBits(bmpNewData);
            return bmpNew;
        }

        /// <summary>
        /// Builds an 8 bpp indexed copy with a grey palette and the source resolution. Pixels are
        /// filled only for 1 bpp sources: black becomes index 0 and white index 255.
        /// </summary>
        public static unsafe Bitmap ConvertTo8BitBitmap(Bitmap bmp) {
            if (bmp == null) return null;
            int wid = bmp.Width;
            int hgt = bmp.Height;
            Bitmap bmpNew = new Bitmap(wid, hgt, PixelFormat.Format8bppIndexed);
            bmpNew.SetResolution(bmp.HorizontalResolution, bmp.VerticalResolution);
            BitmapData bmpNewData = bmpNew.LockBits(new Rectangle(0, 0, bmpNew.Width, bmpNew.Height), ImageLockMode.WriteOnly, bmpNew.PixelFormat);
            byte* scanlineTarget = (byte*)bmpNewData.Scan0.ToPointer();
            int offsetTarget = bmpNewData.Stride;
            BitmapData bmpData = bmp.LockBits(new Rectangle(0, 0, bmp.Width, bmp.Height), ImageLockMode.ReadOnly, bmp.PixelFormat);
            byte* scanlineSource = (byte*)bmpData.Scan0.ToPointer();
            int offsetSource = bmpData.Stride;
            {
                // Palette returns a copy, so the grey ramp is built in it and assigned back. Index
                // i is the colour (i, i, i), so each index equals its grey level.
                ColorPalette cp = bmpNew.Palette;
                for (int i = 0; i < 256; i++) {
                    cp.Entries[i] = Color.FromArgb(255, i, i, i);
                }
                bmpNew.Palette = cp;
            }
            int pixelSize = Image.GetPixelFormatSize(bmp.PixelFormat);
            switch (pixelSize) {
                case 1: {
                    // Built once: each source byte maps to eight grey bytes.
                    if (BinaryToGreyLookup == null) {
                        BinaryToGreyLookup = new GREYOCTUPLE[256];
                        for (int i = 0; i < 256; i++) { BinaryToGreyLookup[i] = new GREYOCTUPLE((byte)i); }
                    }
                    // Width 20 gives 2 full bytes through the table and 4 remaining bits from the
                    // third byte.
                    int bytecount = wid / 8;            //Anzahl der kompletten Bytes
                    byte rest = (byte)(wid % 8);       //Anzahl der bits des rest-Bytes
                    byte* readbyte;
                    byte* writebyte;
                    for (int y = 0; y < hgt; y++) {
                        readbyte = scanlineSource;
                        writebyte = scanlineTarget;
                        // One source byte yields 8 one-byte pixels, so the write pointer moves 8
                        // bytes.
                        for (int i = 0; i < bytecount; i++) {
                            *(GREYOCTUPLE*)writebyte = BinaryToGreyLookup[*readbyte];
                            readbyte++;
                            writebyte += 8;
                        }
                        // The leftover bits of the partial byte become 255 or 0, read from the
                        // most significant bit down.
                        for (int i = 0; i < rest; i++) {
                            *writebyte = ((*readbyte & (128 >> i)) > 0) ? byte.MaxValue : byte.MinValue;
                            writebyte++;
                        }
                        scanlineSource += offsetSource;
                        scanlineTarget += offsetTarget;
                    }
                    break;
                }
            }
            bmp.UnlockBits(bmpData);
            bmpNew.UnlockBits(bmpNewData);
            return bmpNew;
        }
    }
}
