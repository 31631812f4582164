/*
 * Builds a fixed set of named annotation styles for the document viewer. Each style has its own
 * private field and a read-only property whose getter builds an AnnotationStyle only when the
 * field is still null, then stores and returns it. Later reads return that same instance, so any
 * change a caller makes to a returned style is seen by every other user of this AnnotationStyles
 * object. Apart from the custom-region style, each style has a highlighted partner that mainly
 * differs by a border thickness of 3 instead of 1.
 */
namespace Zendelor.XClassify.Configurator.Infrastructure.CommonViews.DocumentImage2
{
    using System.Windows.Media;
    using BRAROZO.X4D.Controls;

    /// <summary>
    /// Stellt die AnnotationStyles für den Viewer bereit; jeder Style wird beim ersten Zugriff erzeugt.
    /// </summary>
    public class AnnotationStyles
    {
        #region BRAROZO.X4D.Controls.AnnotationStyle

        #region customregion-style

        /// <summary>
        /// Stays null until style_customregion is first read; the getter then fills it and never
        /// resets it.
        /// </summary>
        private AnnotationStyle _style_customregion = null;

        public AnnotationStyle style_customregion
        {
            get
            {
                // A non-null field means the style was already built, so the same object comes
                // back and none of the settings below run again.
                if (_style_customregion != null)
                {
                    return _style_customregion;
                }

                // The name given to the constructor is the property name itself, the same pattern
                // used by every style in this class.
                _style_customregion = new AnnotationStyle("style_customregion");

                // Color.FromArgb takes alpha first, so 100 of 255 gives a cyan (0,255,255) fill at
                // about 39 percent opacity.
                _style_customregion.FillColor = Color.FromArgb(100, 0, 255, 255);
                // The border is fully opaque (alpha 255) and a darker cyan (0,170,170); the label
                // colour below repeats it, so the label matches its outline.
                _style_customregion.BorderColor = Color.FromArgb(255, 0, 170, 170);
                _style_customregion.BorderThickness = 1;
                // Every style in this class uses a transparent halo colour, while margin and
                // radius differ by group: 32 by 28 with radius 3 here, 15 by 15 with radius 0 for
                // the XToken styles.
                _style_customregion.HaloColor = Colors.Transparent;
                _style_customregion.HaloMarginWidth = 32;
                _style_customregion.HaloMarginHeight = 28;
                _style_customregion.HaloCornerRadius = 3;
                _style_customregion.LabelFontStyle.Color = Color.FromArgb(255, 0, 170, 170);

                return _style_customregion;
            }
        }

        #endregion

        #region OCR_Word-Styles

        private AnnotationStyle _style_OCR_word = null;

        public AnnotationStyle style_OCR_word
        {
            get
            {
                if (_style_OCR_word != null)
                {
                    return _style_OCR_word;
                }

                _style_OCR_word = new AnnotationStyle("style_OCR_word");

                // Green fill (30,255,30) at alpha 100 with an opaque darker green (0,170,0)
                // border, the same pattern of see-through fill and solid border as the
                // custom-region style.
                _style_OCR_word.FillColor = Color.FromArgb(100, 30, 255, 30);
                _style_OCR_word.BorderColor = Color.FromArgb(255, 0, 170, 0);
                _style_OCR_word.BorderThickness = 1;
                _style_OCR_word.HaloColor = Colors.Transparent;
                _style_OCR_word.HaloMarginWidth = 32;
                _style_OCR_word.HaloMarginHeight = 28;
                _style_OCR_word.HaloCornerRadius = 3;
                _style_OCR_word.LabelFontStyle.Color = Color.FromArgb(255, 0, 170, 0);

                return _style_OCR_word;
            }
        }

        /// <summary>
        /// Cached apart from _style_OCR_word, so the plain and highlighted OCR styles are two
        /// distinct objects and changing one leaves the other as it is.
        /// </summary>
        private AnnotationStyle _style_OCR_word_highlighted = null;

        public AnnotationStyle style_OCR_word_highlighted
        {
            get
            {
                if (_style_OCR_word_highlighted != null)
                {
                    return this._style_OCR_word_highlighted;
                }

                _style_OCR_word_highlighted = new AnnotationStyle("style_OCR_word_highlighted");

                _style_OCR_word_highlighted.FillColor = Color.FromArgb(100, 30, 255, 30);
                _style_OCR_word_highlighted.BorderColor = Color.FromArgb(255, 0, 170, 0);
                // A border of 3 instead of 1 is what sets this style apart from style_OCR_word;
                // fill, border colour and halo are the same.
                _style_OCR_word_highlighted.BorderThickness = 3;
                _style_OCR_word_highlighted.HaloColor = Colors.Transparent;
                _style_OCR_word_highlighted.HaloMarginWidth = 32;
                _style_OCR_word_highlighted.HaloMarginHeight = 28;
                _style_OCR_word_highlighted.HaloCornerRadius = 3;
                // Unlike the other highlighted styles, the label alpha here is 200 instead of 255,
                // about 78 percent opacity.
                _style_OCR_word_highlighted.LabelFontStyle.Color = Color.FromArgb(200, 0, 170, 0);

                return _style_OCR_word_highlighted;
            }
        }

        #endregion

        #region Universe_Word-Styles

        private AnnotationStyle _style_Universe_word = null;

        public AnnotationStyle style_Universe_word
        {
            get
            {
                if (_style_Universe_word != null)
                {
                    return _style_Universe_word;
                }

                _style_Universe_word = new AnnotationStyle("style_Universe_word");

                // Orange fill (250,140,0) at alpha 100, with an opaque darker orange (210,120,0)
                // for both border and label.
                _style_Universe_word.FillColor = Color.FromArgb(100, 250, 140, 0);
                _style_Universe_word.BorderColor = Color.FromArgb(255, 210, 120, 0);
                _style_Universe_word.BorderThickness = 1;
                _style_Universe_word.HaloColor = Colors.Transparent;
                _style_Universe_word.HaloMarginWidth = 32;
                _style_Universe_word.HaloMarginHeight = 28;
                _style_Universe_word.HaloCornerRadius = 3;
                _style_Universe_word.LabelFontStyle.Color = Color.FromArgb(255, 210, 120, 0);

                return _style_Universe_word;
            }
        }

        /// <summary>
        /// Separate cache for the highlighted variant of the Universe word style.
        /// </summary>
        private AnnotationStyle _style_Universe_word_highlighted = null;

        public AnnotationStyle style_Universe_word_highlighted
        {
            get
            {
                if (_style_Universe_word_highlighted != null)
                {
                    return _style_Universe_word_highlighted;
                }
                
                _style_Universe_word_highlighted = new AnnotationStyle("style_Universe_word_highlighted");
                
                _style_Universe_word_highlighted.FillColor = Color.FromArgb(100, 250, 140, 0);
                _style_Universe_word_highlighted.BorderColor = Color.FromArgb(255, 210, 120, 0);
                // Only this thickness differs from style_Universe_word; the label keeps full alpha
                // 255, unlike the highlighted OCR style.
                _style_Universe_word_highlighted.BorderThickness = 3;
                _style_Universe_word_highlighted.HaloColor = Colors.Transparent;
                _style_Universe_word_highlighted.HaloMarginWidth = 32;
                _style_Universe_word_highlighted.HaloMarginHeight = 28;
                _style_Universe_word_highlighted.HaloCornerRadius = 3;
                _style_Universe_word_highlighted.LabelFontStyle.Color = Color.FromArgb(255, 210, 120, 0);

                return _style_Universe_word_highlighted;
            }
        }

        #endregion

        #region XToken-Styles

        private AnnotationStyle _style_XToken = null;

        public AnnotationStyle style_XToken
        {
            get
            {
                if (_style_XToken != null)
                {
                    return _style_XToken;
                }
                
                _style_XToken = new AnnotationStyle("style_XToken");
                
                // Light blue fill (90,160,255) at alpha 100, with an opaque blue (0,100,255)
                // border and label.
                _style_XToken.FillColor = Color.FromArgb(100, 90, 160, 255);
                _style_XToken.BorderColor = Color.FromArgb(255, 0, 100, 255);
                _style_XToken.BorderThickness = 1;
                _style_XToken.HaloColor = System.Windows.Media.Colors.Transparent;
                // The XToken styles use a square-cornered 15 by 15 halo instead of the 32 by 28
                // rounded one used elsewhere.
                _style_XToken.HaloMarginWidth = 15;
                _style_XToken.HaloMarginHeight = 15;
                _style_XToken.HaloCornerRadius = 0;
                _style_XToken.LabelFontStyle.Color = Color.FromArgb(255, 0, 100, 255);

                return _style_XToken;
            }
        }

        private AnnotationStyle _style_XToken_highlighted = null;

        public AnnotationStyle style_XToken_highlighted
        {
            get
            {
                if (_style_XToken_highlighted != null)
                {
                    return _style_XToken_highlighted;
                }

                _style_XToken_highlighted = new AnnotationStyle("style_XToken_highlighted");

                _style_XToken_highlighted.FillColor = Color.FromArgb(100, 90, 160, 255);
                _style_XToken_highlighted.BorderColor = Color.FromArgb(255, 0, 100, 255);
                // Thickness 3 is the only setting that differs from style_XToken.
                _style_XToken_highlighted.BorderThickness = 3;
                _style_XToken_highlighted.HaloColor = System.Windows.Media.Colors.Transparent;
                _style_XToken_highlighted.HaloMarginWidth = 15;
                _style_XToken_highlighted.HaloMarginHeight = 15;
                _style_XToken_highlighted.HaloCornerRadius = 0;
                _style_XToken_highlighted.LabelFontStyle.Color = Color.FromArgb(255, 0, 100, 255);

                return _style_XToken_highlighted;
            }
        }

        #endregion
        #endregion
    }
}
