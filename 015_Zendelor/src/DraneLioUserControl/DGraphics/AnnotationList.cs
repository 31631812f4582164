/*
 * A named layer of annotations that supplies shared defaults: a font, a fore brush, normal and hot
 * bounding-box settings, and a centered StringFormat. Items receive a running Index and this
 * list's name as they are added, and hit tests run against unscaled boxes. Draw renders each
 * annotation's box through Tools.DrawObjects and its text through Annotation.DrawText. Flags on
 * each annotation's FontSettings decide whether the item uses its own font and brush or the
 * list's.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Zendelor.DraneLioUserControl.DGraphics
{
    public class AnnotationList : List<Annotation>, IDisposable
    {
        #region Fields(9)

        /// <summary>
        /// Next Index to hand out. It only grows, so indices stay unique within this list even
        /// after items are removed.
        /// </summary>
        private int _index;
        bool _disposed;
        private string _name;
        private object _tag;
        private bool _visible = true;
        private bool _lock;
        private bool _showBoundingBox = true;
        private bool _showText = true;
        private FontSettings _fontSettings = new FontSettings();
        private BoundingBoxSettings _boundingBoxSettings = new BoundingBoxSettings();
        private BoundingBoxSettings _hotBoundingBoxSettings = new BoundingBoxSettings();
        private StringFormat _stringFormat = new StringFormat();

        #endregion Fields

        #region Constructors(1)

        public AnnotationList(string name)
        {
            _name = name;
            // Defaults are regular Arial text, translucent light-yellow normal boxes, translucent
            // light-blue hot boxes, a dark-blue text brush, and text centered both horizontally
            // and vertically.
            _fontSettings.SetFont(new FontFamily("Arial"), FontStyle.Regular);

            _boundingBoxSettings.SetFillColor(Color.LightYellow, 50);
            _boundingBoxSettings.PenColor = Color.LightYellow;

            _hotBoundingBoxSettings.SetFillColor(Color.LightBlue, 50);
            _hotBoundingBoxSettings.PenColor = Color.LightBlue;

            _fontSettings.SetForeBrush(Color.DarkBlue, 180);
            _stringFormat.Alignment = StringAlignment.Center;
            _stringFormat.LineAlignment = StringAlignment.Center;
        }

        #endregion Constructors

        /// <summary>
        /// Appends, in list order, every annotation whose unscaled box contains point, without
        /// clearing annList first. Because of this, point must be in unscaled page coordinates.
        /// </summary>
        public void GetAnnotationsFromPoint(PointF point, ref List<Annotation> annList)
        {
            foreach (Annotation a in this)
            {
                if (a.BoundingBox.Contains(point)) annList.Add(a);
            }
        }

        #region Methods(3)

        // Public Methods (3) 
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Disposes the shared settings and every annotation before emptying the list; repeated
        /// calls do nothing.
        /// </summary>
        private void Dispose(bool disposing)
        {
            if (!_disposed)
            {
                _fontSettings.Dispose(); _boundingBoxSettings.Dispose(); _hotBoundingBoxSettings.Dispose();
                foreach (Annotation a in this) { a.Dispose(); }
                Clear();
                _disposed = true;
            }
        }

        /// <summary>
        /// Restores the constructor's colors and font; _stringFormat is left as it is.
        /// </summary>
        public void ResetSettings()
        {
            _fontSettings.Reset();
            _boundingBoxSettings.Reset();
            _hotBoundingBoxSettings.Reset();
            _fontSettings.SetFont(new FontFamily("Arial"), FontStyle.Regular);

            _boundingBoxSettings.SetFillColor(Color.LightYellow, 50);
            _boundingBoxSettings.PenColor = Color.LightYellow;

            _hotBoundingBoxSettings.SetFillColor(Color.LightBlue, 50);
            _hotBoundingBoxSettings.PenColor = Color.LightBlue;

            _fontSettings.SetForeBrush(Color.DarkBlue, 180);
        }

        /// <summary>
        /// Because this hides List.Add rather than overriding it, items added through AddRange,
        /// Insert, the indexer or a List&lt;Annotation&gt; reference get no Index or ListName.
        /// </summary>
        public new void Add(Annotation item)
        {
            base.Add(item);
            item.Index = _index++;
            item.ListName = _name;
        }

        #endregion Methods

        #region Properties(8)

        public bool Lock
        {
            get
            {
                return _lock;
            }
            set
            {
                _lock = value;
            }
        }

        public bool ShowBoundingbox
        {
            get
            {
                return _showBoundingBox;
            }
            set
            {
                _showBoundingBox = value;
            }
        }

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

        public string Name
        {
            get
            {
                return _name;
            }
            set
            {
                _name = value;
            }
        }

        public object Tag
        {
            get
            {
                return _tag;
            }
            set
            {
                _tag = value;
            }
        }

        public bool Visible
        {
            get
            {
                return _visible;
            }
            set
            {
                _visible = value;
            }
        }

        public FontSettings FontSettings
        {
            get { return _fontSettings; }
        }

        public BoundingBoxSettings BoundingBoxSettings
        {
            get
            {
                return _boundingBoxSettings;
            }
        }

        public BoundingBoxSettings HotBoundingBoxSettings
        {
            get
            {
                return _hotBoundingBoxSettings;
            }
        }

        #endregion Properties

        #region Methods(2)

        // Public Methods (2)
        public Annotation GetItem(int index)
        {
            // Returns null when index is at or past Count; a negative index still goes to the list
            // indexer.
            if (Count > index) return this[index];
            return null;
        }

        public void Draw(Graphics device, float zoomfactor, GraphicsPath textPath, RectangleF visibleClipBounds, PointF offset, RectangleF activeRectangle)
        {
            if (Visible)
            {
                RectangleF r;
                foreach (Annotation a in this)
                {
                    // Culling tests nine points of the unscaled box against visibleClipBounds: the
                    // four corners, the four edge midpoints and the center. An annotation is
                    // skipped only when none of these points lies inside and it is not
                    // DrawUnscaled, so unscaled annotations are never culled here.
                    if ((!visibleClipBounds.Contains(a.BoundingBox.Location)) &&
                        (!visibleClipBounds.Contains(a.BoundingBox.Right, a.BoundingBox.Bottom)) &&
                        (!visibleClipBounds.Contains(a.BoundingBox.Right, a.BoundingBox.Top)) &&
                        (!visibleClipBounds.Contains(a.BoundingBox.Left, a.BoundingBox.Bottom)) &&
                        (!visibleClipBounds.Contains(a.BoundingBox.Left + (a.BoundingBox.Width / 2), a.BoundingBox.Top + (a.BoundingBox.Height / 2))) &&
                        (!visibleClipBounds.Contains(a.BoundingBox.Left + (a.BoundingBox.Width / 2), a.BoundingBox.Top)) &&
                        (!visibleClipBounds.Contains(a.BoundingBox.Left, a.BoundingBox.Top + (a.BoundingBox.Height / 2))) &&
                        (!visibleClipBounds.Contains(a.BoundingBox.Left + (a.BoundingBox.Width / 2), a.BoundingBox.Bottom)) &&
                        (!visibleClipBounds.Contains(a.BoundingBox.Right, a.BoundingBox.Top + (a.BoundingBox.Height / 2))) && (!a.DrawUnscaled))
                        continue;

                    // Hidden annotations are still drawn while they are Hot.
                    if (!a.Visible && !a.Hot)
                        continue;
                    // A hot annotation gets its box drawn even when the list hides bounding boxes.
                    if (ShowBoundingbox || a.Hot)
                    {
                        if (a.DrawUnscaled)
                        {
                            // Unscaled annotations are drawn at their raw box, with no zoom and no
                            // offset.
                            r = a.BoundingBox;
                            Tools.DrawObjects(device, a, this, r);
                        }
                        else
                        {
                            r = a.ScaledBoundingBoxF(zoomfactor);
                            // The box is skipped when a non-empty activeRectangle fully contains
                            // the annotation's unscaled box.
                            if (activeRectangle == RectangleF.Empty || !activeRectangle.Contains(a.BoundingBox))
                            {
                                r.Offset(offset);
                                Tools.DrawObjects(device, a, this, r);
                            }
                        }
                    }
                    // For each text draw, the annotation's own font family and style are used
                    // unless UseDefaultFontSetting is set, and its own brush unless
                    // UseDefaultBrushSettings is set. No background brush is passed.
                    if ((Visible) && (ShowText) && (!string.IsNullOrEmpty(a.Text)))
                        a.DrawText(device, zoomfactor, textPath, a.FontSettings.UseDefaultFontSetting ? this.FontSettings.FontFamily : a.FontSettings.FontFamily,
                            a.FontSettings.UseDefaultFontSetting ? this.FontSettings.FontStyle : a.FontSettings.FontStyle, _stringFormat,
                                                                   a.FontSettings.UseDefaultBrushSettings ? this.FontSettings.ForeBrush : a.FontSettings.ForeBrush, null, offset);
                }
            }
        }

        #endregion Methods
    }
}
