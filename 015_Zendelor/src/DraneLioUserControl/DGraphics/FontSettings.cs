/*
 * Holds optional font and text-brush overrides for drawing one annotation's text. A setter stores
 * its object and clears the matching UseDefault flag. A reset disposes that object, nulls it and
 * sets the flag back to true, so readers can tell when to use their own defaults. Reset runs both
 * resets.
 */
using System;
using System.Drawing;
namespace Zendelor.DraneLioUserControl.DGraphics
{
    ///<summary>
    ///Express font settings for the text drawing of the particular ANN.
    ///</summary>
    public class FontSettings: IDisposable
    {
        #region IDisposable Members

        /// <summary>
        /// Only the font family is disposed here; the brush is released only by ResetBrush or
        /// Reset.
        /// </summary>
        public void Dispose()
        {
            if (_fontFamily != null) _fontFamily.Dispose();
        }

        #endregion

        /// <summary>
        /// Both flags start true and stay true until the matching setter runs.
        /// </summary>
        private bool _useDefaultFontSettings = true;
        private bool _useDefaultBrushSettings = true;

        private FontFamily _fontFamily;
        private FontStyle _fontStyle;
        private Brush _brush;

        public Brush ForeBrush
        {
            get { return _brush; }
        }

        public void SetForeBrush(Color color)
        {
             // An alpha of 255 gives a fully opaque brush.
             SetForeBrush(color, 255);
        }

        public void SetForeBrush(Color color, int alpha)
        {
            // The previous brush belongs to this object, so it is disposed before being replaced.
            if (_brush != null) _brush.Dispose();

            // Color.FromArgb keeps the colour's RGB and replaces its alpha, and an alpha outside 0
            // to 255 throws; for example, alpha 128 on Red gives half-transparent red.
            _brush = new SolidBrush(Color.FromArgb(alpha, color));

            _useDefaultBrushSettings = false;
        }

        public void SetFont(FontFamily fontFamily, FontStyle fontStyle)
        {
            // The family is kept as given, and ResetFont and Dispose later dispose it, so the
            // caller hands its ownership to this object.
            _fontFamily = fontFamily;
            _fontStyle = fontStyle;

            _useDefaultFontSettings = false;
        }

        public void ResetFont()
        {
            if (_fontFamily != null)
                _fontFamily.Dispose();

                    _fontFamily = null;
                    // Regular is the style reported while the font defaults are in use.
                    _fontStyle = FontStyle.Regular;

                    _useDefaultFontSettings = true;

        }

        public void ResetBrush()
        {
            if (_brush != null)
                _brush.Dispose();

            _brush = null;

            _useDefaultBrushSettings = true;
        }

        public void Reset()
        {
            ResetBrush();
            ResetFont();
        }


        public FontFamily FontFamily { get { return _fontFamily; } }
        public FontStyle FontStyle { get { return _fontStyle; } }

        public bool UseDefaultFontSetting { get { return _useDefaultFontSettings; } }
        public bool UseDefaultBrushSettings { get { return _useDefaultBrushSettings; } }

    }
}
