/*
 * Holds one document page: its image from the interop library, a page index, and four lists of
 * XWord boxes (words, word tokens, xtokens and custom regions) that callers fill through
 * properties returning the lists themselves. A rotation angle and a show-original flag sit beside
 * the image, and the null image is what the size and existence properties test. Two hit-test
 * methods return the custom regions or xtokens whose bounding boxes contain a point. The rotation
 * helpers either delegate to the image's GetRotatedInBoxImage or rotate a GDI+ bitmap into an
 * enlarged box and then crop it back to a right-angle size from calculateRotatedRect. Diagnostics
 * go to an attached debugger through OutputDebugString.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Diagnostics;
using System.Collections.Generic;
using System.Runtime.InteropServices;

using Zendelor.XClassify.Configurator.Infrastructure.CommonViews;
using Zendelor.XClassify.Configurator.Infrastructure.CommonViews.BusinessEntities;
using Zendelor.DraneLio2.Interop;
using Image = Zendelor.DraneLio2.Interop.Image;

namespace Zendelor.XClassify.Configurator.Infrastructure.CommonViews.DocumentImage2
{
    /// <summary> 
    /// Represents the XPage class that provides document page image and its properties. 
    /// </summary>

    public class XPage2
    {

        #region DllImports
        /// <summary>
        /// Win32 call that sends a string to an attached debugger; safeTrace uses it for
        /// diagnostics.
        /// </summary>
        [DllImport("kernel32.dll")]
        static extern void OutputDebugString(string lpOutputString);
        #endregion DllImports

        #region ClassMembers
        /// <summary>
        /// Null until an image is supplied and again after Clear; Width, Height and ImageExists all
        /// test for null here.
        /// </summary>
        private Image _image;
        private int _pageIndex = 0;

        /// <summary>
        /// The four lists are created empty once and never replaced, so the properties below always
        /// return the same instances, and Clear leaves their contents in place.
        /// </summary>
        List<XWord> _words = new List<XWord>();
        List<XWord> _wordTokens = new List<XWord>();
        List<XWord> _xtokens = new List<XWord>();
        List<XWord> _customRegions = new List<XWord>();

        private bool _showOriginalImage = false;
        /// <summary>
        /// Rotation in degrees, written through RotationAngleFromFreeText; zero means
        /// RotateImageIfNeeded leaves the page alone.
        /// </summary>
        private float _rotationAngle = 0;
        #endregion ClassMembers

        #region Constructors

        /// <summary>
        /// Private, so code outside the class must supply an image and page index.
        /// </summary>
        private XPage2() { }
        public XPage2(Image image, int pageIndex)
        {
            _image = image;
            _pageIndex = pageIndex;
        }
        #endregion Constructors

        #region ClassMethods

        /// <summary>
        /// Drops only the image reference; the word and region lists and the index stay as they
        /// are.
        /// </summary>
        public void Clear()
        {
            if (_image != null)
            {
                _image = null;
            }
        }

        /// <summary>
        /// Same field as the ShowOriginalImage property, set by a method call instead.
        /// </summary>
        public void ResetImage(bool showOriginalImage)
        {
            _showOriginalImage = showOriginalImage;
        }
        #endregion ClassMethods

        #region ClassProperties

        /// <summary>
        /// Returns the list itself, not a copy, so callers add and remove words directly on the
        /// page.
        /// </summary>
        public List<XWord> Words
        {
            get { return this._words; }
        }

        public List<XWord> WordTokens
        {
            get { return this._wordTokens; }
        }

        public List<XWord> XTokens
        {
            get { return this._xtokens; }
        }

        public List<XWord> CustomRegions
        {
            get { return this._customRegions; }
        }

        /// <summary>
        /// Gets or sets the page image. 
        /// </summary>
        public Image PageImage
        {
            get
            {
                try
                {
                    if (this._image != null)
                    {
                        return this._image;
                    }
                    else
                    {
                        return null;
                    }
                }

                catch (Exception e)
                {
                    // Any exception is logged to the debugger and turned into a null result
                    // instead of reaching the caller.
                    safeTrace("Image::get: got exception " + e.ToString());
                    return null;
                }
            }
            set
            {
                this._image = value;
            }
        }

        public bool ShowOriginalImage
        {
            get { return _showOriginalImage; }
            set { _showOriginalImage = value; }
        }

        public float RotationAngleFromFreeText
        {
            get { return _rotationAngle; }
            set { _rotationAngle = value; }
        }

        /// <summary> 
        /// Returns true if the Image of the XPage instance if exists. 
        /// <remarks> 
        /// Document has to be rendered first to have images. 
        /// </remarks> 
        /// </summary> 
        public bool ImageExists
        {
            get
            {
                if (this._image == null)
                {
                    return false;
                }
                else
                {
                    return true;
                }
            }
        }

        /// <summary> 
        /// Gets the page index. 
        /// <remarks> 
        /// It is an unique property which is used to identify the page. 
        /// </remarks> 
        /// </summary> 
        public int PageIndex
        {
            get { return this._pageIndex; }
        }

        /// <summary> 
        /// Gets the width of the page image in Pixels if it is exists. 
        /// <remarks> 
        /// Document has to be rendered first to have images. 
        /// </remarks> 
        /// </summary> 
        public long Width
        {
            // Returns 0 instead of throwing when no image is loaded; Height below does the same.
            get
            {
                if (_image != null)
                {
                    return _image.Width;
                }
                else
                {
                    return 0;
                }
            }
        }

        /// <summary> 
        /// Gets the height of the page image in Pixels if it is exists. 
        /// <remarks> 
        /// Document has to be rendered first to have images. 
        /// </remarks> 
        /// </summary> 
        public long Height
        {
            get
            {
                if (_image != null)
                {
                    return _image.Height;
                }
                else
                {
                    return 0;
                }
            }
        }
        #endregion ClassProperties

        /// <summary>
        /// Rectangle.Contains includes the left and top edges but not the right and bottom ones;
        /// every matching region is returned in list order, and the list is empty when none match.
        /// </summary>
        public List<XWord> GetCustomRegionsFromPoint(Point ptPoint) 
        {
          List<XWord> doubleClickedCustomRegions = new List<XWord>();
          foreach (XWord customRegion in _customRegions)
          {
            Rectangle bbox = customRegion.BoundingBox;
            if (bbox.Contains(ptPoint))
            {
              doubleClickedCustomRegions.Add(customRegion);
            }
          }
          return doubleClickedCustomRegions;
        }

        /// <summary>
        /// Same hit test as GetCustomRegionsFromPoint, applied to the xtokens list.
        /// </summary>
        public List<XWord> GetXTokensFromPoint(Point ptPoint)
        {
          List<XWord> doubleClickedXTokens = new List<XWord>();
          foreach (XWord xtoken in _xtokens)
          {
            Rectangle bbox = xtoken.BoundingBox;
            if (bbox.Contains(ptPoint))
            {
              doubleClickedXTokens.Add(xtoken);
            }
          }
          return doubleClickedXTokens;
        }

        public void RotateImageManually()
        {
            if (_image == null)
            {
                return;
            }
            
        }

        public void RotateImageIfNeeded()
        {
            if (_image == null)
            {
                return;
            }
            // Either a zero angle or a request for the original image leaves the page as is.
            if ((_rotationAngle == 0) || (_showOriginalImage == true))
            {
                return;
            }
        }

        
        private Image RotateImage(Image image, float angle)
        {
            // Reassigns only the local parameter, so the caller's reference still points to the
            // unrotated image.
            image = image.GetRotatedInBoxImage((double)angle);
            return image;
        }

        private Bitmap RotateImage_old(System.Drawing.Image image, float angle)
        {
            if (image == null)
                throw new ArgumentNullException("image");

            long start = Environment.TickCount;

            double cosleft, cosright, sinleft, sinright;
            double w = image.Width;
            double h = image.Height;
            // Degrees become radians; negative angles are then raised by whole turns until they
            // are non-negative.
            double radAngle = angle * (Math.PI / 180.0);

            var rad = radAngle;

            while (rad < 0) rad += 2 * Math.PI;

            // 4.71238898038469 is 3π/2; the first and third quadrants take one assignment of the
            // products and the second and fourth the swapped one.
            if ((rad >= 0 && rad < Math.PI/2) || (rad >= Math.PI && rad < 4.71238898038469))
            {

                cosleft = Math.Abs(Math.Cos(rad)) * w;
                sinleft = Math.Abs(Math.Sin(rad)) * w;
                cosright = Math.Abs(Math.Cos(rad)) * h;
                sinright = Math.Abs(Math.Sin(rad)) * h;
            }
            else
            {
                cosleft = Math.Abs(Math.Sin(rad)) * h;
                sinleft = Math.Abs(Math.Cos(rad)) * h;
                cosright = Math.Abs(Math.Sin(rad)) * w;
                sinright = Math.Abs(Math.Cos(rad)) * w;
            }

            // Both branches give the usual bounding box, width |cos|·w + |sin|·h and height
            // |sin|·w + |cos|·h; for 30° on 200×100 that is ceil(173.2 + 50) = 224 by ceil(100 +
            // 86.6) = 187.
            double left = cosleft + sinright;
            double right = sinleft + cosright;

            int nw = (int)Math.Ceiling(left);
            int nh = (int)Math.Ceiling(right);

            Bitmap bmp = new Bitmap(nw, nh);

            using (Graphics g = Graphics.FromImage(bmp))
            {
                // DrawImage with three points maps the source to the destination upper-left,
                // upper-right and lower-left corners; in the first quadrant these are (h·sin, 0),
                // (nw, w·sin) and (0, h·cos), which lay the rotated page corner to corner in the
                // box.
                if (rad >= 0 && rad < Math.PI / 2)
                {
                    g.DrawImage(image, new Point[] {
                    new Point((int)sinright, 0),
                    new Point(nw, (int)sinleft),
                    new Point(0, (int)cosright)});
                }
                else if (rad >= Math.PI / 2 && rad < Math.PI)
                {
                    g.DrawImage(image, new Point[] {
                    new Point(nw, (int)sinleft),
                    new Point((int)cosleft, nh),
                    new Point((int)sinright, 0)});
                }
                else if (rad >= Math.PI && rad < 4.71238898038469)
                {
                    g.DrawImage(image, new Point[] {
                    new Point((int)cosleft, nh),
                    new Point(0, (int)cosright),
                    new Point(nw, (int)sinleft)});
                }
                else
                {
                    g.DrawImage(image, new Point[] {
                    new Point(0, (int)cosright),
                    new Point((int)sinright, 0),
                    new Point((int)cosleft, nh)});
                }
            }

            var tempRotatedImage = bmp;

            start = Environment.TickCount;
            // Uses the angle in degrees as given, not the normalised radians; each branch picks
            // the page size at the nearest right angle, so a 30° rotation keeps the 200×100 size.
            if (angle != 0)
            {
                Rectangle rect;
                if (((angle > 325) && (angle < 360)) || ((angle > 0) && (angle < 45)))
                {
                    rect = new Rectangle(0, 0, (int)w, (int)h);
                }
                else if ((angle >= 45) && (angle < 135))
                {
                    rect = calculateRotatedRect(new Rectangle(0, 0, (int)w, (int)h), 90);
                }
                else if ((angle >= 135) && (angle <= 225))
                {
                    rect = calculateRotatedRect(new Rectangle(0, 0, (int)w, (int)h), 180);
                }
                else
                {
                    rect = calculateRotatedRect(new Rectangle(0, 0, (int)w, (int)h), 270);
                }

                // Half the growth on each side: for the 30° example startX = (224 - 200) / 2 = 12
                // and startY = (187 - 100) / 2 = 43.
                int startX = (tempRotatedImage.Width - rect.Width) / 2;
                int startY = (tempRotatedImage.Height - rect.Height) / 2;

                // Subtracting twice the rounded-down margin can leave one extra pixel: 187 - 86
                // gives a height of 101, not 100.
                bmp = new Bitmap(tempRotatedImage.Width - (startX * 2),
                    tempRotatedImage.Height - (startY * 2));

                using (Graphics g = Graphics.FromImage(bmp))
                {
                    Rectangle srcRect = new Rectangle(0, 0, bmp.Width, bmp.Height);
                    // Passed as DrawImage's third argument, this centred box is the source region
                    // read from the rotated bitmap, while srcRect, covering the whole new bitmap,
                    // is where it is drawn.
                    Rectangle destRect = new Rectangle(startX, startY,
                        tempRotatedImage.Width - (startX * 2),
                        tempRotatedImage.Height - (startY * 2));
                    g.DrawImage(tempRotatedImage, srcRect, destRect, GraphicsUnit.Pixel);
                }
                // The intermediate bitmap is disposed only on this path; for angle 0 it is
                // returned itself as bmp.
                tempRotatedImage.Dispose();
            }


            Bitmap result = bmp;

            return result;
        }

        private Rectangle calculateRotatedRect(Rectangle r, float angle)
        {
            // Corners use Width and Height as the right and bottom coordinates, so the rectangle
            // is taken as starting at the origin.
            var corners = new Point[] {
                new Point(r.Left, r.Top),
                new Point(r.Width, r.Top),
                new Point(r.Left, r.Height),
                new Point(r.Width, r.Height) };

            Matrix matrix = new Matrix();
            // Rotates about the centre; for 100×50 at 90° the corners move to (75,-25), (75,75),
            // (25,-25) and (25,75).
            matrix.RotateAt(angle, new Point(r.Width / 2, r.Height / 2), MatrixOrder.Append);
            matrix.TransformPoints(corners);

            int minX = Math.Min(Math.Min(Math.Min(corners[0].X, corners[1].X), corners[2].X), corners[3].X);
            // Here minY holds the largest transformed Y and maxY the smallest, so minY - maxY is
            // the height; the example gives a 50 by 100 size, the only part RotateImage_old reads.
            int minY = Math.Max(Math.Max(Math.Max(corners[0].Y, corners[1].Y), corners[2].Y), corners[3].Y);

            int maxX = Math.Max(Math.Max(Math.Max(corners[0].X, corners[1].X), corners[2].X), corners[3].X);
            int maxY = Math.Min(Math.Min(Math.Min(corners[0].Y, corners[1].Y), corners[2].Y), corners[3].Y);

            Rectangle result = new Rectangle(new Point(minX, minY), new Size(maxX - minX, minY - maxY));
            return result;

        }

        #region Safe Trace
        private void safeTrace(string source)
        {
            // Prefixes every message with a fixed class path and ends it with a newline so
            // separate messages stay on separate debugger lines.
            OutputDebugString("SolutionDesigner::CommonViews::XPage::" + source + Environment.NewLine);
        }
        private void safeTrace(string source, string message)
        {
            OutputDebugString("SolutionDesigner::CommonViews::XPage::" + source + ": " + message + Environment.NewLine);
        }
        #endregion Safe Trace
    }
}
