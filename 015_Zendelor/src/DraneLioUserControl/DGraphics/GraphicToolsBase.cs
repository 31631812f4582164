/*
 * Shared state for drawable shapes: an unscaled rectangle plus a copy cached at the last zoom
 * factor, along with list membership, index, hot, selection, visibility, tag and tooltip data.
 * Callers get the zoomed box through ScaledBoundingBoxF or ScaledBoundingBox, which recompute the
 * cache only when the factor changes. Setting BoundingBox refreshes the cache, but code that
 * writes _rect directly must call Refresh.
 */
using System;
using System.Drawing;

namespace Zendelor.DraneLioUserControl.DGraphics
{
    public class GraphicToolsBase
    {
        private string _listName = string.Empty;
        private bool _isHot;
        private int _index;
        private object _tag;
        internal RectangleF _rect = RectangleF.Empty;
        private bool _selected = false;
        private bool _visible = true;
        private string _toolTipText = string.Empty;
        private bool _toolTipVisible = true;
        internal RectangleF _scaledRectangle = RectangleF.Empty;
        /// <summary>
        /// Zero until a factor is set, so a newly created shape scales to an empty rectangle.
        /// </summary>
        internal float _scaleFactor = 0f;


        public RectangleF BoundingBox
        {
            get
            {
                return _rect;
            }
            set
            {
                _rect = value;
                // Recomputes the cache with the current factor unless both the cache and the new
                // rectangle are empty.
                if ((!_scaledRectangle.IsEmpty) || (_scaledRectangle.IsEmpty && !_rect.IsEmpty))
                    ScaleFactor = _scaleFactor;
            }
        }

        public string ListName
        {
            get
            {
                return _listName;
            }
            set
            {
                _listName = value;
            }
        }

        public bool Hot
        {
            get
            {
                return _isHot;
            }
            set
            {
                _isHot = value;
            }
        }

        public int Index
        {
            get
            {
                return _index;
            }
            set
            {
                _index = value;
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

        public bool Selected
        {
            get { return _selected; }
            set { _selected = value; }
        }

        public bool Visible
        {
            get { return _visible; }
            set { _visible = value; }
        }

        public float ScaleFactor
        {
            get
            {
                return _scaleFactor;
            }
            set
            {
                _scaleFactor = value;
                // For example, a rectangle at 10,20 sized 30x40 with factor 1.5 caches 15,30 sized
                // 45x60.
                _scaledRectangle = scaleRectangle(_rect, _scaleFactor);
            }
        }

        public void Refresh()
        {
            _scaledRectangle = scaleRectangle(_rect, _scaleFactor);
        }

        public void ClearScale()
        {
            _scaleFactor = 0F;
            _scaledRectangle = RectangleF.Empty;
        }

        /// <summary>
        /// Unlike ClearScale, this also empties the rectangle and restores visible, unselected and
        /// no tag. Hot, index, list name and tooltip keep their values.
        /// </summary>
        internal void Reset()
        {
            _scaleFactor = 0F;
            _scaledRectangle = RectangleF.Empty;
            _rect = RectangleF.Empty;
            _visible = true;
            _selected = false;
            _tag = null;
        }

        public string ToolTipText
        {
            get
            {
                return _toolTipText;
            }
            set
            {
                _toolTipText = value;
            }
        }

        public bool ToolTipVisible
        {
            get
            {
                return _toolTipVisible;
            }
            set
            {
                _toolTipVisible = value;
            }
        }

        public RectangleF ScaledBoundingBoxF(float scaleFactor)
        {
            // Only a changed factor triggers a recompute, so a cache left stale by a direct _rect
            // write survives until Refresh is called or a different factor is passed.
            if (scaleFactor != _scaleFactor)
                ScaleFactor = scaleFactor;
            return _scaledRectangle;
        }

        public System.Drawing.Rectangle ScaledBoundingBox(float scaleFactor)
        {
            if (scaleFactor != _scaleFactor)
                ScaleFactor = scaleFactor;
            // Convert.ToInt16 rounds to the nearest value, with ties going to even, and throws
            // OverflowException outside -32768 to 32767. Width and height gain 2, so 15,30 sized
            // 45x60 becomes 15,30 sized 47x62.
            System.Drawing.Rectangle _scaled = new System.Drawing.Rectangle(Convert.ToInt32(Convert.ToInt16(_scaledRectangle.Left)),
                   Convert.ToInt32(Convert.ToInt16(_scaledRectangle.Top)),
                   Convert.ToInt32(Convert.ToInt16(_scaledRectangle.Width + 2)),
                   Convert.ToInt32(Convert.ToInt16(_scaledRectangle.Height + 2)));
            return _scaled;
        }

        internal RectangleF scaleRectangle(RectangleF rectToScale, float scaleFactor)
        {
            return new System.Drawing.RectangleF(rectToScale.Left * scaleFactor, rectToScale.Top * scaleFactor, rectToScale.Width * scaleFactor, rectToScale.Height * scaleFactor);
        }
    }
}
