/*
 * Defines the event argument types the viewer passes to its handlers. They report a zoom change as
 * old and new values, a change of image view mode, and a mouse click in both control and image
 * coordinates. They also report a change in the displayed page area and a rectangle selection that
 * a handler can cancel. Image coordinates come from control coordinates divided by the zoom factor
 * and truncated to whole pixels.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace Zendelor.DraneLioUserControl.View
{
    public class ZommChangeEventsArgs : EventArgs
    {

        float _oldZoomValue;
        float _newZoomValue;

        public ZommChangeEventsArgs(float oldZoomValue, float newZoomValue) : base()
        {
            _oldZoomValue = oldZoomValue;
            _newZoomValue = newZoomValue;
        }

        public float OldZoomValue { get { return _oldZoomValue; } }
        public float NewZoomValue { get { return _newZoomValue; } }

    }

    public class ChangedImageViewModeEventArgs : EventArgs
    {
        DraneLioViewer.ImageViewMode _newMode;
        DraneLioViewer.ImageViewMode _oldMode;

        public ChangedImageViewModeEventArgs(DraneLioViewer.ImageViewMode oldMode, DraneLioViewer.ImageViewMode newMode)
            : base()
        {
        
            _newMode = newMode;
            _oldMode = oldMode;
        }


        public DraneLioViewer.ImageViewMode NewImageViewMode { get { return _newMode; } }
        public DraneLioViewer.ImageViewMode OldImageViewMode { get { return _oldMode; } }
    }

    public class MouseClickEventArgs : EventArgs
    {

        Point _controlLocation;
        Point _imageLocation;
        Keys _key;
        MouseButtons _mouseButton;

        /// <summary>
        /// The image point is the control point divided by the zoom and truncated toward zero; for
        /// example, (150, 90) at zoom 1.5 gives (100, 60). At zoom 0 the division is skipped and
        /// ImageLocation keeps the default point (0, 0).
        /// </summary>
        public MouseClickEventArgs(Point location, float _zoom, Keys key, MouseButtons mouseButton)
            : base()
        {
            _controlLocation = location;

            if (_zoom != 0)
                _imageLocation = new Point((int)(location.X / _zoom), (int)(location.Y / _zoom));

            _key = key;
            _mouseButton = mouseButton;
        }


        public Point ControlLocation { get { return _controlLocation; } }
        public Point ImageLocation { get { return _imageLocation; } }
        public Keys Key { get { return _key; } }
        public MouseButtons MouseButton { get { return _mouseButton; } }

    }

    public class DisplayedPageAreaChangedEventArgs : EventArgs
    {
        RectangleF _displayedPageArea = RectangleF.Empty;

        public DisplayedPageAreaChangedEventArgs(RectangleF displayedPageArea)
            : base()
        {

            _displayedPageArea = displayedPageArea;
        }

        public RectangleF DisplayedPageArea { get { return _displayedPageArea; } }

    }

    public class SelectImageRectEventArgs : EventArgs
    {
        /// <summary>
        /// Starts false, so the operation goes ahead unless a handler sets it.
        /// </summary>
        bool _cancel;
        RectangleF _selectedRectScaled;
        Rectangle _selectedRectPhysical;

        Keys _key;



        /// <summary>
        /// The factor must be non-zero, because every edge is divided by it.
        /// </summary>
        public SelectImageRectEventArgs(RectangleF selectedRect, float factor, Keys key): base()
        {


            _selectedRectScaled = selectedRect;
            // Each edge is divided before the edges are subtracted and truncated. For example,
            // (20, 40, 100, 60) at factor 2 has edges Left 10, Top 20, Right 60 and Bottom 50,
            // giving (10, 20, 50, 30).
            _selectedRectPhysical = new Rectangle( (int)(selectedRect.Left / factor), (int)(selectedRect.Top / factor),
                (int)(selectedRect.Right / factor - selectedRect.Left / factor), 
                (int)(selectedRect.Bottom / factor - selectedRect.Top / factor));
            _key = key;


            
        }

        /// <summary>
        /// Return a rectangle scaled with the zoom factor. In normalcase scaled to 100% 
        /// </summary>
        public RectangleF SelectedRectScaled { get { return _selectedRectScaled; } }

        /// <summary>
        /// Return the corresponding physical rectangle
        /// </summary>
        public Rectangle SelectedRectPhysical { get { return _selectedRectPhysical; } }


        /// <summary>
        /// If true, cancels the particular opearation
        /// </summary>
        public bool Cancel { get { return _cancel;  } set { _cancel = value;  } }

        /// <summary>
        /// Returns the "ANDed" keys
        /// </summary>
        public Keys Key { get { return _key; } }
    }
}
