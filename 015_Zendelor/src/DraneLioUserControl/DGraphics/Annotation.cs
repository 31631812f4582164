/*
 * An annotation is a DRectangle with optional text that is rendered into its box. DrawText has two
 * modes. When DrawUnscaled is set, the text is drawn as a string at the unscaled box position,
 * with a font as tall as the box. Otherwise the text is built as a path and mapped onto the
 * zoomed, offset box by an affine transform. The first overload takes the font family and style
 * from this annotation's FontSettings, while the second lets a caller such as AnnotationList pass
 * list-wide defaults.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Zendelor.DraneLioUserControl.DGraphics
{
    public class Annotation : DRectangle, IDisposable
    {
        #region Fields(4)

        private FontSettings _fontSettings = new FontSettings();
        private string _text;
        private bool _showText;
        private bool _disposed;
        private bool _drawUnscaled;

        #endregion Fields

        #region Constructors(1)

        public Annotation()
        { }

        #endregion Constructors

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Disposes the font settings and both bounding-box settings inherited from DRectangle;
        /// later calls do nothing.
        /// </summary>
        private void Dispose(bool disposing)
        {
            if (!_disposed)
            {
                _fontSettings.Dispose(); _boundingBoxSettings.Dispose(); _hotBoundingBoxSettings.Dispose();
                _disposed = true;
            }
        }

        public bool DrawUnscaled
        {
            get
            {
                return _drawUnscaled;
            }
            set
            {
                _drawUnscaled = value;
            }
        }


        #region Properties(4)

        public bool ShowText
        {
            get
            {
                return _showText;
            }
            set
            {
                _showText = value;
            }
        }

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

        public FontSettings FontSettings
        {
            get
            {
                return _fontSettings;
            }
        }

        #endregion Properties

        #region Methods(5)

        /// <summary>
        /// Clears the font settings and the text, then the inherited bounding-box settings and
        /// geometry.
        /// </summary>
        public void Reset()
        {
            _fontSettings.Reset();
            _text = string.Empty;
            base.Reset();
        }

        public void DrawText(Graphics device, float zoomfactor, GraphicsPath textPath, StringFormat stringFormat, Brush brush,
            Brush backgroundBrush, PointF Offset)
        {
            if (_fontSettings.FontFamily == null)
                throw new Exception("Font not defined");
            DrawText(device, zoomfactor, textPath, _fontSettings.FontFamily, _fontSettings.FontStyle, stringFormat, brush, backgroundBrush, Offset);
        }

        public void DrawText(Graphics device, float zoomfactor, GraphicsPath textPath, FontFamily fontFamily, FontStyle fontStyle,
            StringFormat stringFormat, Brush brush, Brush backgroundBrush, PointF Offset)
        {
            if (string.IsNullOrEmpty(_text))
                return;

            if (_drawUnscaled)
            {
                // In this mode the font's em size is the unscaled box height, so zoomfactor has no
                // effect on the text size.
                Font f = new Font(fontFamily, this.BoundingBox.Height, fontStyle);
                device.MeasureString(_text, f);
                // Text starts 5 units inside the box's top-left corner, and only positive offset
                // components are added.
                PointF p = new PointF((this._rect.Location.X + (Offset.X > 0 ? Offset.X : 0) + 5), (this._rect.Location.Y + (Offset.Y > 0 ? Offset.Y : 0) + 5));
                Color c = new Color();
                c = Color.FromArgb(170, 250, 0, 0);

                Brush b = new System.Drawing.SolidBrush(c);
                // A gray copy one unit down and to the right is drawn first, so it shows as a
                // shadow under the caller's brush.
                device.DrawString(_text, f, Brushes.Gray, p.X + 1, p.Y + 1);
                device.DrawString(_text, f, brush, p.X, p.Y);
                b.Dispose();
                f.Dispose();
                return;
            }
            RectangleF _scaled = ScaledBoundingBoxF(zoomfactor);
            _scaled.Offset(Offset);
            // Skips boxes that zoom to one unit or less in either direction.
            if (_scaled.Height <= 1 || _scaled.Width <= 1)
                return;
            //Build Text-Path
            textPath.Reset();
            // The path is laid out at the origin with an em size equal to the scaled height; the
            // matrix below sets its real size and position.
            textPath.AddString(_text, fontFamily, (int)fontStyle, _scaled.Height, new PointF(0, 0), stringFormat);
            //Draw background
            RectangleF pathbound = textPath.GetBounds();
            if (pathbound.IsEmpty)
            {
                System.Diagnostics.Trace.WriteLine("DrawText failed to build text path");
                return;
            }
            // Three corners define the affine map from the path bounds to the scaled box, so the
            // text is stretched to fill the box exactly. For example, bounds at 0,2 sized 40x12
            // mapped onto a box at 100,50 sized 80x24 scale both axes by 2 and move the path's
            // top-left corner to 100,50.
            PointF[] pts = new PointF[] {
            new PointF(_scaled.Left, _scaled.Top),      //top left destination corner
            new PointF(_scaled.Right, _scaled.Top),     //top right destination corner
            new PointF(_scaled.Left, _scaled.Bottom),   //bottom left destination corner
            };
            Matrix M;
            M = new Matrix(pathbound, pts);
            // This replaces any transform already set on device. ResetTransform below leaves the
            // identity transform rather than restoring an earlier one.
            device.Transform = M;
            device.SmoothingMode = SmoothingMode.AntiAlias;
            if (backgroundBrush != null)
            {
                // The background is given in path coordinates, so the transform stretches it onto
                // the same scaled box as the text.
                System.Drawing.Rectangle tr = new System.Drawing.Rectangle((int)pathbound.Left, (int)pathbound.Top, (int)pathbound.Width, (int)pathbound.Height);
                device.FillRectangle(backgroundBrush, tr);
            }
            device.FillPath(brush, textPath);
            device.ResetTransform();
        }

        #endregion Methods
    }
}
