using System;
using System.Drawing;
using System.Windows.Forms;
using Infragistics.Win;
using Infragistics.Shared;
using Infragistics.Win.UltraWinToolbars;
using Infragistics.Win.FormattedLinkLabel;

namespace Infragistics.Win.UltraWinToolbars
{
    #region RibbonCaptionUIElement
    /// <summary>
    /// UIElement representing the form caption within the Ribbon CaptionArea.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
	public class RibbonCaptionUIElement : Infragistics.Win.FormattedLinkLabel.FormattedTextUIElement
	{
        /// <summary>
        /// Creates a UIA Provider that is a stub node.
        /// </summary>
        /// <returns>The UIA Provider.</returns>
        protected override System.Windows.Automation.Provider.IRawElementProviderFragment CreateUIAutomationProvider()
        {
            // Exposes the caption to UI Automation through a stub whose id is "Caption", whose
            // control type is TitleBar and which never takes keyboard focus.
            return new RibbonCaptionUIElementUiaProviderStub( this ).Provider;
        }

        /// <summary>
        /// Gets a value indicating whether this UIElement is an UIAutomation element. This value is used to generate ControlIds in UiaProviderStubGenerator.
        /// </summary>
        /// <value>If this instance returns true, it will be enumerated in the auto-generated UiaProviderStubGenerator file.</value>
        public override bool IsUiaElement
        {
            get
            {
                // Returning true puts this element in the generated UiaProviderStubGenerator list,
                // which supplies its ControlId.
                return true;
            }
        }

        #region Constructor.
        
		internal RibbonCaptionUIElement(RibbonCaptionAreaUIElement parent)
			: base(parent)
		{
            // The caption is always laid out on a single line and never wraps.
            this.WrapText = DefaultableBoolean.False;
		} 
        #endregion Constructor.

        #region Private Properties

        private Ribbon Ribbon
        {
            get
            {
                // Null when no Ribbon is in this element's context. The members below, apart from
                // GdiDrawStringFlags, check for that.
                return this.GetContext(typeof(Ribbon)) as Ribbon;
            }
        } 
        #endregion Private Properties

        #region Overrides

        #region InitAppearance

        /// <summary>
		/// Initializes the appearance structure to use for drawing the element.
		/// </summary>
		/// <param name="appearance">The appearance structure to modify and draw the element with.</param>
		/// <param name="requestedProps">Flags specifying which properties need to be resolved ( all if this paramter is null )</param>
		protected override void InitAppearance(ref AppearanceData appearance, ref AppearancePropFlags requestedProps)
		{
            Ribbon ribbon = this.Ribbon;

            if (null != ribbon)
            {
                // Only these font, alignment, image and trimming flags are resolved from the
                // ribbon's caption area. All other requested flags are held back and resolved by
                // the base pass.
                AppearancePropFlags fontAffectingProps =
                    AppearancePropFlags.FontName |
                    AppearancePropFlags.TextHAlign |
                    AppearancePropFlags.TextVAlign |
                    AppearancePropFlags.ImageHAlign | 
                    AppearancePropFlags.ImageVAlign |
                    AppearancePropFlags.Image |
                    AppearancePropFlags.FontBold |
                    AppearancePropFlags.FontItalic |
                    AppearancePropFlags.FontUnderline |
                    AppearancePropFlags.FontStrikeout |
                    AppearancePropFlags.FontSize |
                    AppearancePropFlags.TextTrimming;

                // XOR toggles the font-affecting flags within AllRender. For flags that AllRender
                // contains, this leaves every render flag except the font-affecting set.
                AppearancePropFlags allExceptFontPropsMask =
                    AppearancePropFlags.AllRender ^ fontAffectingProps;

                // Despite its name, this holds the requested flags outside the font-affecting set.
                // Example: a request of ForeColor | FontBold gives ForeColor here, so the ribbon
                // is asked for FontBold alone.
                AppearancePropFlags fontProps =
                    (AppearancePropFlags)((ulong)requestedProps & (ulong)allExceptFontPropsMask);
                requestedProps = (AppearancePropFlags)((ulong)requestedProps & ~(ulong)fontProps);

                ribbon.ResolveCaptionAreaAppearance( ref appearance, ref requestedProps );

                // The held-back flags are requested again so that base.InitAppearance resolves
                // them. Flags the ribbon resolved stay cleared.
                requestedProps = requestedProps | fontProps;
            }
        
			base.InitAppearance (ref appearance, ref requestedProps);

            // These bits are cleared only after the base pass, so base.InitAppearance still sees
            // them as requested.
            requestedProps &= ~(AppearancePropFlags)0x3E00008;
        } 
        #endregion InitAppearance

        #region PositionChildElements

        /// <summary>
        /// Positions the child elements of this element.
        /// </summary>
        protected override void PositionChildElements()
        {
            Ribbon ribbon = this.Ribbon;

            if (null != ribbon)
            {
                // Get the desired caption value from the Ribbon.
                    this.Value = ribbon.CurrentCaptionValue;
            }

            base.PositionChildElements();
        } 
        #endregion PositionChildElements

		#region GdiDrawStringFlags






		protected internal override Infragistics.Win.GdiDrawStringFlags GdiDrawStringFlags
		{
			get
			{
				// The ribbon adjusts the base flags. Ribbon is read here without a null check, so
				// a Ribbon must be in context whenever these flags are read.
				return this.Ribbon.GetGdiDrawStringFlagsForCaption(base.GdiDrawStringFlags);
			}
        } 
		#endregion GdiDrawStringFlags

		#endregion Overrides

        #region RibbonCaptionUIElementUiaProviderStub

        /// <summary>
        /// RibbonCaptionUIElement UIAs that surface from <see cref = "RibbonCaptionUIElement" />.
        /// </summary>
        public class RibbonCaptionUIElementUiaProviderStub : Infragistics.Win.UIElement.UIElementUIAProviderStub
        {
            #region Constructor

            /// <summary>
            /// Initializes a new instance of the <see cref="RibbonCaptionUIElementUiaProviderStub"/> class.
            /// </summary>
            /// <param name="captionUIElement">The CaptionUIElement.</param>
            internal RibbonCaptionUIElementUiaProviderStub( UIElement captionUIElement )
                : base( captionUIElement )
            { }

            #endregion Constructor

            #region Base Class Overrides

            #region CreateAutomationId

            /// <summary>
            /// Creates an automation id for the object.
            /// </summary>
            /// <returns>Returns Caption for the RibbonCaptionUIElementUiaProviderStub.</returns>
            protected override string CreateAutomationId()
            {
                // Fixed id by which UI Automation clients find the caption.
                return "Caption";
            }

            /// <summary>
            /// Gets the control type of the object.
            /// </summary>
            /// <returns>Returns TitleBar as the ControlType for the RibbonCaptionUIElementUiaProviderStub.</returns>
            public override System.Windows.Automation.ControlType GetControlType()
            {
                // Reported as the window's title bar rather than as text.
                return System.Windows.Automation.ControlType.TitleBar;
            }

            /// <summary>
            /// Determines whether the UIAutomation node is keyboard focusable.
            /// </summary>
            /// <returns>Returns false as this object cannot get focus via the keyboard.</returns>
            protected override bool GetIsKeyboardFocusable()
            {
                return false;
            }

            #endregion CreateAutomationId
            #endregion Base Class Overrides
        }

        #endregion RibbonCaptionUIElementUiaProviderStub
    }

    #endregion RibbonCaptionUIElement
}
