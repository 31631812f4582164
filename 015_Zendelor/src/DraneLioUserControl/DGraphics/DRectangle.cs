/*
 * A plain rectangle shape that adds normal and hot bounding-box settings to the geometry and scale
 * cache of GraphicToolsBase.
 */
using System.Drawing;

namespace Zendelor.DraneLioUserControl.DGraphics
{
    public class DRectangle : GraphicToolsBase
    {
        #region Fields(4)

        internal BoundingBoxSettings _hotBoundingBoxSettings = new BoundingBoxSettings();
        internal BoundingBoxSettings _boundingBoxSettings = new BoundingBoxSettings();

        #endregion Fields

        #region Constructors(3)

        public DRectangle()
        {
            _rect = new RectangleF();
        }

        public DRectangle(RectangleF rect)
        {
            _rect = new RectangleF(rect.Location, rect.Size);
        }

        public DRectangle(float x, float y, float width, float height)
        {
            _rect = new RectangleF(x, y, width, height);
        }

        #endregion Constructors

        #region Properties(2)

        public BoundingBoxSettings HotBoundingBoxSettings { get { return _hotBoundingBoxSettings; } }
        public BoundingBoxSettings BoundingBoxSettings { get { return _boundingBoxSettings; } }

        #endregion Properties

        #region Methods(4)

        /// <summary>
        /// Resets only the normal bounding-box settings, not the hot ones, and then the base
        /// geometry and state.
        /// </summary>
        public void Reset()
        {
            _boundingBoxSettings.Reset();
            base.Reset();
        }

        /// <summary>
        /// Returns a new shape with the scaled rectangle, fresh default settings and no base state
        /// copied, and leaves this object's cached scale unchanged. With a factor of 2, a rectangle
        /// at 10,10 sized 5x5 becomes one at 20,20 sized 10x10.
        /// </summary>
        public DRectangle Scale(float scaleFactor)
        {
            return new DRectangle(scaleRectangle(_rect, scaleFactor));
        }

        #endregion Methods
    }
}
