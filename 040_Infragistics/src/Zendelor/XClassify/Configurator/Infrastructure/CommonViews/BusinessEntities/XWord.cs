/*
 * Represents one word or token box on a page image: its text, an optional token name and type id,
 * a selection flag and a bounding box in page pixels. ScaledBoundingBox derives a zoomed box and
 * caches it per zoom factor, and setting BoundingBox invalidates that cache. DrawText renders the
 * text as a vector path stretched to fill the scaled box.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Text;
using System.Runtime.InteropServices;

namespace Zendelor.XClassify.Configurator.Infrastructure.CommonViews.BusinessEntities
{
  public class XWord
  {
    [DllImport("kernel32.dll")]
    static extern void OutputDebugString(string lpOutputString);

    Rectangle _boundingBox;
    Rectangle _scaledBoundingBox;
    string _text;
    string _xtokenName;
    bool _IsSelected;
    /// <summary>
    /// Zoom factor of the cached _scaledBoundingBox; it is compared exactly against each requested
    /// zoom.
    /// </summary>
    double _zoomFactor;
    int _index = -1;
    public int XTokenTypeId;
    public string Text
    {
      get
      {
        return _text;
      }
      set
      {
        _text = value;
      }
    }

    public string XTokenName
    {
      get
      {
        return _xtokenName;
      }
      set
      {
        _xtokenName = value;
      }
    }

    /// <summary>
    /// The actual bounding box of the word
    /// You can change it anytime you want
    /// </summary>
    public Rectangle BoundingBox
    {
      get
      {
        return _boundingBox;
      }
      set
      {
        _boundingBox = value;
        // The sentinel forces the next ScaledBoundingBox call to recompute, unless a caller passes
        // that exact value as its zoom.
        _zoomFactor = -99999.9;
      }
    }

    /// <summary>
    /// Text bounding box scaled with the given zoom factor
    /// </summary>
    /// <param name="zoomFactor"></param>
    /// <returns></returns>
    public Rectangle ScaledBoundingBox(double zoomFactor)
    {
      // Recomputes only when the zoom changes and truncates each value; for example, (10,20,33,7)
      // at zoom 1.5 becomes (15,30,49,10).
      if (_zoomFactor != zoomFactor)
      {

        _scaledBoundingBox.X = (int)(_boundingBox.X * zoomFactor);
        _scaledBoundingBox.Y = (int)(_boundingBox.Y * zoomFactor);
        _scaledBoundingBox.Width = (int)(_boundingBox.Width * zoomFactor);
        _scaledBoundingBox.Height = (int)(_boundingBox.Height * zoomFactor);

        _zoomFactor = zoomFactor;
      }

      return _scaledBoundingBox;
    }

    public int Index
    {
      get
      {
        return this._index;
      }
    }
    public bool IsSelected
    {
      get
      {
        return _IsSelected;
      }
      set
      {
        _IsSelected = value;
      }
    }

    /// <summary>
    /// Builds the text path at an em size equal to the scaled box height, then maps the path's
    /// bounds onto the box's corners so the glyphs stretch to fill it. Empty text, boxes of 1 pixel
    /// or less and empty paths draw nothing. The device transform is replaced and then reset to
    /// identity, so any earlier transform is lost.
    /// </summary>
    public void DrawText(Graphics device, double zoomfactor, GraphicsPath textPath, FontFamily fontFamily, FontStyle fontStyle, StringFormat stringFormat, Brush brush, Brush backgroundBrush = null)
    {
      if (_text.Length == 0)
        return;

      Rectangle scaled_bounding_box = ScaledBoundingBox(zoomfactor);

      if (scaled_bounding_box.Height <= 1 || scaled_bounding_box.Width <= 1)
        return;

      textPath.Reset();
      textPath.AddString(_text, fontFamily, (int)fontStyle, (float)scaled_bounding_box.Height, new PointF(0.0f, 0.0f), stringFormat);
      RectangleF text_path_bounds = textPath.GetBounds();
      if (text_path_bounds.IsEmpty)
      {
        this.safeTrace("DrawText", "failed to build text path");
        return;
      }

      PointF[] points = new PointF[3];
      points[0] = new PointF(scaled_bounding_box.Left, scaled_bounding_box.Top);
      points[1] = new PointF(scaled_bounding_box.Right, scaled_bounding_box.Top);
      points[2] = new PointF(scaled_bounding_box.Left, scaled_bounding_box.Bottom);
      Matrix m = new Matrix(text_path_bounds, points);
      device.Transform = m;
      device.SmoothingMode = SmoothingMode.AntiAlias;

      if (backgroundBrush != null)
      {
        // This rectangle is in path coordinates, so the transform places it over the box; Inflate
        // adds one path unit on each side.
        Rectangle bgpath_rect = new Rectangle((int)text_path_bounds.Left, (int)text_path_bounds.Top, (int)text_path_bounds.Width, (int)text_path_bounds.Height);
        bgpath_rect.Inflate(1, 1);
        device.FillRectangle(backgroundBrush, bgpath_rect);
      }
      device.FillPath(brush, textPath);
      device.ResetTransform();
    }

    private void safeTrace(string source)
    {
      OutputDebugString("SolutionDesigner::CommonViews::XWord::" + source + Environment.NewLine);
    }

    private void safeTrace(string source, string message)
    {
      OutputDebugString("SolutionDesigner::CommonViews::XWord::" + source + ": " + message + Environment.NewLine);
    }
  }
}
