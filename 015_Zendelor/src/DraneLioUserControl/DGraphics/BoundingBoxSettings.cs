using System;
using System.Drawing;
using Zendelor.DraneLioUserControl.DGraphics;
using GDI32 = Zendelor.Imaging.WindowsAPI.GDI;

namespace Zendelor.DraneLioUserControl.DGraphics
{
    ///<summary>
    ///This class holds all color settings of a rectangle.
    ///</summary>
    public class BoundingBoxSettings: IDisposable
    {
        private bool _useDefaultPenSetting = true;
        private Color _penColor = Color.Yellow;

        private bool _fill = false;
        private Boolean _useDefaultFillSettings = true;
        private Color _fillColor = Color.Yellow;
        private Brush _fillBrush;

        private bool _useDefaultBorderWidth = true;
        private float _borderWidth = 1;
        private Pen _borderPen;

        private IntPtr _fillBrushGDI32 = IntPtr.Zero;
        private IntPtr _fillPenGDI32 = IntPtr.Zero;

        /// <summary>
        /// This is the raster mode used when SetFillColor is given a mode other than Transparent.
        /// In that case a GDI brush handle is made instead of a managed brush.
        /// </summary>
        GDI32.Rop2 _ropMode = GDI32.Rop2.MaskPenNot;
        /// <summary>
        /// This alpha is used only for the managed fill brush. 150 out of 255 gives a partly
        /// see-through fill.
        /// </summary>
        int _alphaFillLevel = 150;

        private bool _isFilledByUser = false;

        #region IDisposable Members

        public void Dispose()
        {
            if (_fillBrush != null) _fillBrush.Dispose();
            if (_borderPen != null) _borderPen.Dispose();

            if (_fillBrushGDI32 != IntPtr.Zero)
            {
                GDI32.DeleteObject(_fillBrushGDI32);
                _fillBrushGDI32 = IntPtr.Zero;
            }

            if (_fillPenGDI32 != IntPtr.Zero)
            {
                GDI32.DeleteObject(_fillPenGDI32);
                _fillPenGDI32 = IntPtr.Zero;
            }
        }

        #endregion

        public Color PenColor
        {
            get { return _penColor; }
            set
            {
                _penColor = value;
                _useDefaultPenSetting = false;

                if (_borderPen != null) _borderPen.Dispose(); 

                // A border width of zero means no border pen, so BorderPen can be null.
                if (_borderWidth != 0)
                    _borderPen = new Pen(_penColor, _borderWidth);
                else
                    _borderPen = null;
            }
        }



        /// <summary>
        /// Any assignment counts as a user choice, even one that keeps the same value.
        /// </summary>
        public bool Fill { get { return _fill; } set { _fill = value;  _isFilledByUser = true;  } }

        public void SetFillColor( Color color ) 
        {

            SetFillColor(color, 150, GDI32.Rop2.Transparent);
        }

        public void SetFillColor(Color color, int alpha) 
        {
            SetFillColor(color, alpha, GDI32.Rop2.Transparent);

        }

        /// <summary>
        /// This function set the fill color, brush and pen
        /// </summary>
        /// <param name="color"></param>
        /// <param name="alpha"></param>
        /// <param name="rop2Mode"></param>
        public void SetFillColor(Color color, int alpha, GDI32.Rop2 rop2Mode) 
        {
            if (_fillBrush != null)  _fillBrush.Dispose();

            // The native handles are deleted before they are replaced, so no GDI objects leak
            // across repeated calls.
            if (_fillBrushGDI32 != IntPtr.Zero)
            {
                GDI32.DeleteObject(_fillBrushGDI32);
                _fillBrushGDI32 = IntPtr.Zero;
            }

            if (_fillPenGDI32 != IntPtr.Zero)
            {
                GDI32.DeleteObject(_fillPenGDI32);
                _fillPenGDI32 = IntPtr.Zero;
            }

            _fillColor = color;

            _alphaFillLevel = alpha;
            _ropMode = rop2Mode;

            // Only one kind of fill exists at a time. Transparent gives a managed brush with
            // alpha, and any other mode gives a native brush with no alpha (none without gdi32,
            // where Tools draws the mode from FillColor).
            if (rop2Mode == GDI32.Rop2.Transparent)
                _fillBrush = new SolidBrush(Color.FromArgb(_alphaFillLevel, _fillColor));
            else if (GDI32.Available)
                _fillBrushGDI32 = GDI32.CreateSolidBrush(ColorTranslator.ToWin32(color));

            // If no border pen has been set yet, the border takes the fill colour.
            if( _borderPen == null && _borderWidth != 0 )
                 this.PenColor = _fillColor;                
      
            _useDefaultFillSettings = false;
        }

        /// <summary>
        /// Returns an process mode related to a fill operation
        /// </summary>
        public GDI32.Rop2 Rop2Mode { get { return _ropMode; } }

        /// <summary>
        /// Get the fill color for this Rectangle
        /// </summary>
        public Color FillColor { get { return _fillColor; } }

        /// <summary>
        /// Set/ Get the bourder width
        /// </summary>
        public float BorderWidth
        {
            get { return _borderWidth; }
            set
            {
                _borderWidth = value;
                // The PenColor setter is reused so the pen is rebuilt with the new width.
                this.PenColor = _penColor;
            }
        }
        
        /// <summary>
        /// This function reset all internal varibles with default values.
        /// </summary>
        public void Reset()
        {

            _isFilledByUser = false;


            _fill = false;

            // Reset sets the pen colour to Black, while the field default and SetDefaultPenValues
            // use Yellow.
            _penColor = Color.Black;

            _fillColor = Color.Yellow;
            _borderWidth = 1;

            _useDefaultBorderWidth = true;
            _useDefaultFillSettings = true;
            _useDefaultPenSetting = true;

            // The disposed brush and pen stay in their fields, so FillBrush and BorderPen must not
            // be used until they are set again.
            if (_fillBrush != null) _fillBrush.Dispose();
            if (_borderPen != null) _borderPen.Dispose();

            if (_fillBrushGDI32 != IntPtr.Zero)
            {
                GDI32.DeleteObject(_fillBrushGDI32);
                _fillBrushGDI32 = IntPtr.Zero;
            }

            if (_fillPenGDI32 != IntPtr.Zero)
            {
                GDI32.DeleteObject(_fillPenGDI32);
                _fillPenGDI32 = IntPtr.Zero;
            }

            _alphaFillLevel = 150;
        }


        /// <summary>
        /// Set all pen objects with default values.
        /// Especially, with access to GDI32 (Rop2), for visualization via DLL.
        /// </summary>
        public void SetDefaultPenValues()
        {
            this.PenColor = Color.Yellow;
        }

        /// <summary>
        /// Set all pen objects with default values.
        /// Especially, with access to GDI32 (Rop2), for visualization via DLL.
        /// </summary>
        public void SetDefaultBrushValues()
        {
            // With MaskPen, no managed brush is made, so the zero alpha has no visible effect.
            // Only the native brush handle is filled.
            this.SetFillColor( Color.Yellow, 0, GDI32.Rop2.MaskPen );
        }

        /// <summary>
        /// Set the default values to all pen structures.
        /// </summary>
        public void SetDefaultValues()
        {
            // Reset comes first to clear the native handles. Then the pen and the brush are built
            // again with the default values.
            Reset();
            SetDefaultPenValues();
            SetDefaultBrushValues();
        }

        /// <summary>
        /// Address of GDI32 structure "_fillBrushGDI32"
        /// </summary>
        public IntPtr FillBrushGDI32 { get { return _fillBrushGDI32; } }

        public Brush FillBrush { get { return _fillBrush; } }

        public Pen BorderPen { get { return _borderPen; } }

        public bool UseDefaultBorderWidth { get { return _useDefaultBorderWidth; } }

        public bool UseDefaultFillSettings { get { return _useDefaultFillSettings; } }

        /// <summary>
        /// Defines whether the user change the internal setting or do this the system automatically
        /// </summary>
        public bool IsFilledByUser { get { return _isFilledByUser; } }

        /// <summary>
        /// Returns whether the default penSettings were used or not.
        /// </summary>
        public bool UseDefaultPenSetting { get { return _useDefaultPenSetting; } }


    }
}
