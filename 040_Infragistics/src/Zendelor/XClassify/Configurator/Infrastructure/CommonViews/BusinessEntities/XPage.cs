/*
 * Keeps one page of a possibly multi-frame image, with the word, token and region boxes found on
 * it, and serves a display image that may be rotated. When a cached rotated bitmap exists, it
 * takes priority over the source image in PageImage, Width and Height. ResetImage,
 * RotateImageIfNeeded and RotateImageManually build or replace that cache, and Clear disposes both
 * images. Before the source image is read, its active frame is set to the page index. The point
 * lookups test the stored unscaled boxes.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Runtime.InteropServices;

namespace Zendelor.XClassify.Configurator.Infrastructure.CommonViews.BusinessEntities
{
  public class XPage
  {
    /// <summary>
    /// OutputDebugString from kernel32 sends the string to an attached debugger or debug-output
    /// viewer; both safeTrace overloads write through it.
    /// </summary>
    [DllImport("kernel32.dll")]
    static extern void OutputDebugString(string lpOutputString);

    /// <summary>
    /// Source image, which may hold several frames; _pageIndex picks this page's frame each time it
    /// is read.
    /// </summary>
    Image _image;
    /// <summary>
    /// Cached rotated copy of the page; when non-null it replaces _image for display and size, and
    /// it is disposed whenever it is rebuilt or cleared.
    /// </summary>
    Bitmap _rotatedImage;

    int _pageIndex;

    /// <summary>
    /// These four lists are handed out by reference through their properties, so callers fill and
    /// edit them directly.
    /// </summary>
    List<XWord> _words = new List<XWord>();
    List<XWord> _wordTokens = new List<XWord>();
    List<XWord> _xtokens = new List<XWord>();
    List<XWord> _customRegions = new List<XWord>();
    /// <summary>
    /// When true, ResetImage and RotateImageIfNeeded skip the automatic rotation by _rotationAngle.
    /// </summary>
    bool _showOriginalImage = false;
    #region Dimensions and RotationAngle
    /// <summary>
    /// Angle in degrees used for automatic rotation; a value of 0 means no automatic rotation.
    /// </summary>
    private float _rotationAngle = 0;
    #endregion

    private XPage()
    {
    }

    public XPage(Image image, int pageIndex)
    {
      this._image = image;
      this._pageIndex = pageIndex;
    }

    /// <summary>
    /// Disposes and nulls both images, so ImageExists becomes false and Width and Height return 0;
    /// the word and region lists are left as they are.
    /// </summary>
    public void Clear()
    {
      if (this._image != null)
      {
        this._image.Dispose();
        this._image = null;
      }

      if (this._rotatedImage != null)
      {
        this._rotatedImage.Dispose();
        this._rotatedImage = null;
      }
    }

    /// <summary>
    /// Always discards the cached rotation first, then rebuilds it only when the rotated view is
    /// wanted and the angle is non-zero. With angle 0 no cache remains, so PageImage falls back to
    /// the source frame.
    /// </summary>
    public void ResetImage(bool showOriginalImage)
    {
      if (_rotatedImage != null)
      {
        _rotatedImage.Dispose();
        _rotatedImage = null;
      }
      if (showOriginalImage == false)
      {
        if (_rotationAngle != 0)
        {
          // The frame must be selected before rotating, or RotateImage would copy whichever frame
          // was active last.
          _image.SelectActiveFrame(FrameDimension.Page, _pageIndex);
          _rotatedImage = RotateImage(_image, _rotationAngle);
        }

      }
      this._showOriginalImage = showOriginalImage;
    }

    public List<XWord> Words
    {
      get
      {
        return _words;
      }
    }

    public List<XWord> WordTokens
    {
      get
      {
        return _wordTokens;
      }
    }

    public List<XWord> XTokens
    {
      get
      {
        return _xtokens;
      }
    }

    public List<XWord> CustomRegions
    {
      get
      {
        return _customRegions;
      }
    }

    /// <summary>
    /// The rotated cache wins; otherwise the page frame is selected and the source image itself is
    /// returned. Any exception is written to debug output and turned into a null result.
    /// </summary>
    public Image PageImage
    {
      get
      {
        try
        {
          if (_rotatedImage != null)
          {
            return _rotatedImage;
          }
          else
          {
            if (_image == null)
              return null;

            _image.SelectActiveFrame(FrameDimension.Page, _pageIndex);
            return _image;
          }
        }
        catch (Exception exc)
        {
          this.safeTrace("Image::get: got exception " + exc.ToString());
          return null;
        }
      }
      set
      {
        // Replaces only the source image; an existing rotated cache still takes priority in the
        // getter until ResetImage or Clear removes it.
        _image = value;
      }
    }

    /// <summary>
    /// Setting this only stores the flag; ResetImage applies it to the displayed image.
    /// </summary>
    public bool ShowOriginalImage
    {
      get
      {
        return _showOriginalImage;
      }
      set
      {
        _showOriginalImage = value;
      }
    }

    /// <summary>
    /// Setting the angle does not rotate anything by itself; it takes effect on the next ResetImage
    /// or RotateImageIfNeeded.
    /// </summary>
    public float RotationAngleFromFreeText
    {
      get
      {
        return _rotationAngle;
      }
      set
      {
        _rotationAngle = value;
      }
    }

    public bool ImageExists
    {
      get
      {
        return (_image != null);
      }
    }

    public int PageIndex
    {
      get
      {
        return this._pageIndex;
      }
    }

    /// <summary>
    /// Reports the rotated size when a cache exists, so after a 90-degree turn Width and Height
    /// trade places; returns 0 with no image.
    /// </summary>
    public long Width
    {
      get
      {
        if (this._rotatedImage != null)
          return this._rotatedImage.Width;
        if (this._image != null)
          return this._image.Width;
        return 0;
      }
    }

    public long Height
    {
      get
      {
        if (this._rotatedImage != null)
          return this._rotatedImage.Height;
        if (this._image != null)
          return this._image.Height;
        return 0;
      }
    }

    /// <summary>
    /// Returns every token whose unscaled box contains the point, in list order, or an empty list.
    /// The point must be in page pixels, not zoomed view coordinates, and Rectangle.Contains
    /// excludes the right and bottom edges.
    /// </summary>
    public List<XWord> GetXTokensFromPoint(Point ptPoint)
    {
      List<XWord> listWords = new List<XWord>();
      foreach (XWord word in _xtokens)
      {
        Rectangle rect = word.BoundingBox;
        if (rect.Contains(ptPoint)) listWords.Add(word);
      }
      return listWords;
    }

    public List<XWord> GetCustomRegionsFromPoint(Point ptPoint)
    {
      List<XWord> listWords = new List<XWord>();
      foreach (XWord word in _customRegions)
      {
        Rectangle rect = word.BoundingBox;
        if (rect.Contains(ptPoint)) listWords.Add(word);
      }
      return listWords;
    }

    /// <summary>
    /// Adds a 90-degree turn to whatever is shown. An existing cache is rotated again and the
    /// previous bitmap disposed; otherwise the page frame is first copied by a 0-degree pass.
    /// _rotationAngle is not changed, so a later ResetImage rebuilds from the automatic angle only
    /// and drops these turns.
    /// </summary>
    public void RotateImageManually()
    {
      #region Add Rotations to Current Rotations
      if (_rotatedImage != null)
      {
        // rotating the current Rotation.
        Bitmap previousRotation = _rotatedImage;
        _rotatedImage = RotateImage(_rotatedImage, 90);
        previousRotation.Dispose();
      }
      else
      {
        if (_image != null)
        {
          _image.SelectActiveFrame(FrameDimension.Page, _pageIndex);
          _rotatedImage = RotateImage(_image, 0);
          _rotatedImage = RotateImage(_rotatedImage, 90);
        }
      }
      #endregion
    }

    /// <summary>
    /// Builds the cache only when a source exists, the angle is non-zero, the original is not
    /// requested and no cache exists yet, so repeated calls do not stack rotations.
    /// </summary>
    public void RotateImageIfNeeded()
    {
      #region Should we rotate magically ?
      if (_image != null)
      {
        if (_rotationAngle != 0 && _showOriginalImage == false)
        {
          if (_rotatedImage == null)
          {
            _image.SelectActiveFrame(FrameDimension.Page, _pageIndex);
            #region Test for 90 degree
            // Because the cache is still null here, PageImage returns the source frame. An angle
            // of exactly 90 goes through a plain 0-degree copy before rotating, while other angles
            // rotate the source directly.
            if (_rotationAngle == 90)
            {
              _rotatedImage = RotateImage(this.PageImage, 0);
              _rotatedImage = RotateImage(_rotatedImage, _rotationAngle);
            }
            else
            {
              _rotatedImage = RotateImage(this.PageImage, _rotationAngle);
            }
            #endregion
          }
        }
      }
      #endregion
    }

    #region walkarounds for findrotation ..
    /// <summary>
    /// Draws the image rotated into a bitmap sized to its full rotated extent, then, for non-zero
    /// angles, crops the centre to the size chosen by angle band. At 0 degrees the result is a
    /// same-size copy with no crop, which the callers use to copy a frame into a new bitmap.
    /// </summary>
    private Bitmap RotateImage(Image image, float angle)
    {
      if (image == null)
        throw new ArgumentNullException("image");

      #region Remove
      int start = System.Environment.TickCount;
      #endregion 

      double width = (double)image.Width;
      double height = (double)image.Height;

      double angleInRadians = angle * Math.PI / 180;

      //Reset MAths.Sin as below modulo does not work in vc#
      double tempAngle = angleInRadians;
      // Adds full turns only to negative angles, so -30 degrees is handled like 330.
      while (tempAngle < 0)
      {
        tempAngle += 2 * Math.PI;
      }

      double w1;
      double w2;
      double h1;
      double h2;

      // Projects the sides onto the axes; the else branch swaps width and height so that w1 plus
      // h2 and h1 plus w2 always give the rotated extent. Example: 100x50 at 30 degrees gives w1
      // 86.6, w2 50, h1 43.3 and h2 25, so newWidth is 111.6 and newHeight is 93.3.
      if (tempAngle >= 0 && tempAngle < Math.PI / 2 || tempAngle >= Math.PI && tempAngle < 4.71238898038469)
      {
        w1 = Math.Abs(Math.Cos(tempAngle)) * width;
        w2 = Math.Abs(Math.Sin(tempAngle)) * width;
        h1 = Math.Abs(Math.Cos(tempAngle)) * height;
        h2 = Math.Abs(Math.Sin(tempAngle)) * height;
      }
      else
      {
        w1 = Math.Abs(Math.Sin(tempAngle)) * height;
        w2 = Math.Abs(Math.Cos(tempAngle)) * height;
        h1 = Math.Abs(Math.Sin(tempAngle)) * width;
        h2 = Math.Abs(Math.Cos(tempAngle)) * width;
      }
      double newWidth = w1 + h2;
      double newHeight = h1 + w2;

      // Rounds up so fractional extents do not clip the edge; the 30-degree example becomes a
      // 112x94 bitmap.
      int bitmapWidth = (int)Math.Ceiling(newWidth);
      int bitmapHeight = (int)Math.Ceiling(newHeight);

      //create enough rom for hold the image after its been rotated
      Bitmap bmp = new Bitmap(bitmapWidth, bitmapHeight);

      //using the resulting bitmap create a graphics object
      using (Graphics gp = Graphics.FromImage(bmp))
      {
        Point[] destinationPoints;
        //after we've created the graphcis object work out each corner of our image
        //and store them away for use in the DrawImage Below.
        //these were worked out using good old highschool trig.
        if ((tempAngle) >= 0 && (tempAngle) < Math.PI / 2)
        {
          destinationPoints = new Point[]{
            new Point((int)h2,0),
            new Point(bitmapWidth,(int)w2),
            new Point(0,(int)h1)};
        }
        else if (tempAngle >= Math.PI / 2 && tempAngle < Math.PI)
        {
          destinationPoints = new Point[]{
            new Point(bitmapWidth,(int)w2),
            new Point((int)w1,bitmapHeight),
            new Point((int)h2,0)};
        }
        else if (tempAngle >= Math.PI && tempAngle < 4.71238898038469)
        {
          destinationPoints = new Point[]{
            new Point((int)w1,bitmapHeight),
            new Point(0,((int)h1)),
            new Point(bitmapWidth,(int)w2)};
        }
        else
        {
          destinationPoints = new Point[]{
            new Point(0,(int)h1),
            new Point((int)h2,0),
            new Point((int)w1, bitmapHeight)};
        }
        gp.DrawImage(image, destinationPoints);
      }

      Bitmap rotatedBmp = bmp;
      #region Remove
      long end = System.Environment.TickCount;
      #endregion

      // The crop band uses the angle reduced to 0 through 360. Near 0 or 180 degrees the original
      // size is kept, and near 90 or 270 it is swapped. Example: 30 degrees keeps 100x50, so the
      // 112x94 bitmap loses borders of 6 and 22 pixels.
      if (angle != 0.00F)
      {
        #region Cut the rotated part.
        Rectangle outRect; // This is the rectangle that can be displayed without any black part image in it.

        // Cropping uses the angle brought into the 0 to 360 range, so every angle picks its
        // intended band.
        float cropAngle = angle % 360;
        if (cropAngle < 0)
          cropAngle += 360;
        if (cropAngle >= 315 && cropAngle < 360 || cropAngle >= 0 && cropAngle < 45)
          outRect = new Rectangle(0, 0, (int)width, (int)height);

        else if (cropAngle >= 45 && cropAngle < 135)
          outRect = calculateRotatedRect(new Rectangle(0, 0, (int)width, (int)height), 90);

        else if (cropAngle >= 135 && cropAngle <= 225)
          outRect = calculateRotatedRect(new Rectangle(0, 0, (int)width, (int)height), 180);
        else
          outRect = calculateRotatedRect(new Rectangle(0, 0, (int)width, (int)height), 270);


        // Integer halves of the size difference; an odd difference leaves one extra pixel, for
        // example 111 against 100 gives a border of 5 and a 101-wide crop.
        int lrBorder = (rotatedBmp.Width - outRect.Width) / 2;
        int tbBorder = (rotatedBmp.Height - outRect.Height) / 2;

        Bitmap bitmapCopy = new Bitmap(rotatedBmp.Width - lrBorder * 2, rotatedBmp.Height - tbBorder * 2);


        Graphics degr = Graphics.FromImage(bitmapCopy);
        Rectangle destRect = new Rectangle(0, 0, bitmapCopy.Width, bitmapCopy.Height);
        Rectangle srcRect = new Rectangle(lrBorder, tbBorder, rotatedBmp.Width - lrBorder * 2, rotatedBmp.Height - tbBorder * 2);

        // Copies the central area 1:1 into the new bitmap, then the uncropped bitmap is disposed
        // and only the crop is returned.
        degr.DrawImage(rotatedBmp, destRect, srcRect, GraphicsUnit.Pixel);

        degr.Dispose();
        bmp.Dispose();

        rotatedBmp = bitmapCopy;
        #endregion
      }
      return rotatedBmp;
    }

    /// <summary>
    /// Rotates the four corners about the rectangle's centre with a Matrix and measures their
    /// spread. For a 100x50 rectangle, 90 or 270 degrees gives width 50 and height 100, and 180
    /// gives 100x50. RotateImage reads only the width and height of the result.
    /// </summary>
    private Rectangle calculateRotatedRect(Rectangle r, float angle)
    {
      Point[] p = new Point[4];
      p[0] = new Point(r.Left, r.Top);
      p[1] = new Point(r.Width, r.Top);
      p[2] = new Point(r.Left, r.Height);
      p[3] = new Point(r.Width, r.Height);


      Matrix m = new Matrix();
      // Point according to center of the rectangle
      m.RotateAt(angle, new Point(r.Width / 2, r.Height / 2), MatrixOrder.Append);
      m.TransformPoints(p);

      int leftmostp = Math.Min(Math.Min(Math.Min(p[0].X, p[1].X), p[2].X), p[3].X);
      int topmostp = Math.Max(Math.Max(Math.Max(p[0].Y, p[1].Y), p[2].Y), p[3].Y);

      int rightmostp = Math.Max(Math.Max(Math.Max(p[0].X, p[1].X), p[2].X), p[3].X);
      int lowermostp = Math.Min(Math.Min(Math.Min(p[0].Y, p[1].Y), p[2].Y), p[3].Y);

      Rectangle result = new Rectangle(new Point(leftmostp, topmostp), new Size(rightmostp - leftmostp, topmostp - lowermostp));
      return result;
    }


    #endregion

    /// <summary>
    /// Prefixes the message with the class path and ends it with a newline, so each trace is one
    /// line in debug output.
    /// </summary>
    private void safeTrace(string source)
    {
      OutputDebugString("SolutionDesigner::CommonViews::XPage::" + source + Environment.NewLine);
    }

    private void safeTrace(string source, string message)
    {
      OutputDebugString("SolutionDesigner::CommonViews::XPage::" + source + ": " + message + Environment.NewLine);
    }
  }
}
