/*
 * A named list of DRectangle shapes that supplies a default bounding-box style and draws every
 * visible rectangle that overlaps the view. Each rectangle uses its own pen and fill unless its
 * settings ask for the list's defaults.
 */
using System;
using System.Collections.Generic;
using System.Drawing;

namespace Zendelor.DraneLioUserControl.DGraphics
{
    public class DRectangleList : List<DRectangle>, IDisposable
    {
        #region Constructors(1)

        public void Dispose()
        {
            Clear();
            // Clears the list before disposing the shared settings; the rectangles themselves are
            // not disposed.
            _boundingBoxSetting.Dispose();
            GC.SuppressFinalize(this);
        }

        public DRectangleList(string name)
        {
            _name = name;

            _boundingBoxSetting.SetFillColor(Color.LightYellow, 50);
            _boundingBoxSetting.PenColor = Color.LightYellow;
        }

        #endregion Constructors

        #region Fields(5)

        private string _name;
        private object _tag;
        private bool _visible = true;
        private bool _lock;
        private BoundingBoxSettings _boundingBoxSetting = new BoundingBoxSettings();

        #endregion Fields

        #region Properties(5)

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
        public BoundingBoxSettings BoundingBoxSettings { get { return _boundingBoxSetting; } }
        public string Name
        {
            get
            {
                return _name;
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

        #endregion Properties

        #region Methods(2)

        // Public Methods (2) 

        public void ResetSettings()
        {
            // Reapplies the constructor's translucent light-yellow fill and pen without resetting
            // any other part of the settings.
            _boundingBoxSetting.SetFillColor(Color.LightYellow, 50);
            _boundingBoxSetting.PenColor = Color.LightYellow;
        }

        public void Draw(Graphics device, float zoomfactor, RectangleF visibleClipBounds, PointF offset)
        {
            foreach (DRectangle r in this)
            {
                // visibleClipBounds is the displayed page area, unscaled, so rectangles are
                // clipped by intersecting their unscaled box, and any partial overlap is drawn.
                if (visibleClipBounds.IntersectsWith(r.BoundingBox) && r.Visible)
                {
                    RectangleF _scaled = r.ScaledBoundingBoxF(zoomfactor);
                    _scaled.Offset(offset);
                    // A rectangle uses its own pen unless UseDefaultPenSetting is set. The list's
                    // own Visible flag is not checked anywhere in this method.
                    Pen p = !r.BoundingBoxSettings.UseDefaultPenSetting ? r.BoundingBoxSettings.BorderPen : this.BoundingBoxSettings.BorderPen;
                    device.DrawRectangle(p, _scaled.Left, _scaled.Top, _scaled.Width, _scaled.Height);

                    // With UseDefaultFillSettings set, the list's Fill flag decides whether to
                    // fill, using the list's brush. Without it, the rectangle's own Fill flag
                    // decides, using its own brush. So a rectangle with Fill false and no default
                    // flag gets no fill, even when the list fills.
                    if (r.BoundingBoxSettings.UseDefaultFillSettings || r.BoundingBoxSettings.Fill)
                    {
                        if ((r.BoundingBoxSettings.Fill && !r.BoundingBoxSettings.UseDefaultFillSettings) || this.BoundingBoxSettings.Fill)
                        {
                            Brush b = !r.BoundingBoxSettings.UseDefaultFillSettings ? r.BoundingBoxSettings.FillBrush : this.BoundingBoxSettings.FillBrush;
                            // The fill is painted after the border, so it lies over the border
                            // where the two overlap.
                            device.FillRectangle(b, _scaled.Left, _scaled.Top, _scaled.Width, _scaled.Height);
                        }
                    }
                }
            }
        }

        #endregion Methods
    }

}
