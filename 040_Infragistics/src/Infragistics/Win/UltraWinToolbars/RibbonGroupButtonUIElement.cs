/*
 * Lays out, draws and handles input for the button that stands in for a RibbonGroup, taking its
 * button style, UI role and automation provider from the group's collapsed-state members. Each
 * layout pass, PositionChildElements rebuilds the children: an optional Office2010 separator on
 * the right edge, the group's large image in the top band, one or two caption lines from the
 * group's LargeRibbonButtonTextInfo cache, and a down arrow. Clicks and appearance resolution are
 * passed to the owning group. Drawing adds a glow and pressed borders based on the group's popup
 * state and hot tracking. ForceMouseOver and OnButtonStateChange together keep the MouseOver bit
 * set while forcing is on.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Windows.Automation.Provider;
using Infragistics.Win.AppStyling;
using Infragistics.Win.UltraWinToolbars;

namespace Infragistics.Win.UltraWinToolbars
{
    /// <summary>
    /// UIElement for <see cref="RibbonGroup"/> buttons.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class RibbonGroupButtonUIElement : ButtonUIElementBase
    {
        #region Member Variables
        private const int OFFICE2010SEPERATORWIDTH = 3;
        /// <summary>
        /// Set by Initialize, which the constructor calls. Most members use it without a null
        /// check, so it must be set before layout or drawing.
        /// </summary>
        private RibbonGroup group;
        /// <summary>
        /// These child elements are created lazily on first use and reused across layout passes, so
        /// their Text and Rect are overwritten each time.
        /// </summary>
        private TextUIElement textElementLine1;
        private TextUIElement textElementLine2;
        private ArrowUIElement arrowElement;
        private Office2010GroupSeparatorUIElement office2010SeperatorElement;

        /// <summary>
        /// While true, OnButtonStateChange adds the MouseOver bit back after every state change.
        /// </summary>
        private bool forceMouseOver;


        #endregion // Member Variables

        /// <summary>
        /// Overridden.  Determines whether this element
        /// defines its own UIA peer.
        /// </summary>
        public override bool IsUiaElement  { get { return true; } }

        /// <summary>
        /// Overridden.  Retrieves the stub that provides the AutomationId for this element.
        /// </summary> 
        public override IRawElementProviderFragment UIAutomationProvider 
        { 
            get 
            {
                // The group is looked up through the element's context rather than the field, and
                // null is returned when no RibbonGroup context is found.
                RibbonGroup group = this.GetContext(typeof(RibbonGroup)) as RibbonGroup;
                if (null == group)
                    return null;

                return group.CollapsedUiaProviderStub.Provider;
            } 
        }

        #region Constructor

        internal RibbonGroupButtonUIElement(UIElement parent, RibbonGroup group)
            : base(parent)
        {
            // Initialize is internal and separate from the constructor, so an existing element can
            // be pointed at a different group.
            this.Initialize(group);
        }

        #endregion // Constructor

        #region Properties

        internal ArrowUIElement ArrowElement
        {
            get
            {
                // The arrow is always small and pointing down.
                ArrowUIElement.ArrowSize size = ArrowUIElement.ArrowSize.Small;

                // The arrow is created once. Later accesses re-run Initialize to reset orientation
                // and size instead of allocating a new element.
                if (this.arrowElement == null)
                    this.arrowElement = new ArrowUIElement(this, group.ToolbarsManager, ArrowUIElement.ArrowOrientation.Down, size);

                else
                    this.arrowElement.Initialize(ArrowUIElement.ArrowOrientation.Down, size);

                return this.arrowElement;
            }
        } 

        private UIElementBorderStyle BorderStyleRegion
        {
            // Derived from ButtonStyle. ClipSelf and Region both use it, so clipping and hit
            // region follow the same border shape.
            get { return Ribbon.RibbonMetrics.GetBorderStyleRegion(this.ButtonStyle); }
        }

        internal bool ForceMouseOver
        {
            get { return this.forceMouseOver; }
            set
            {
                // Setting true ORs in MouseOver and raises a state change right away. Setting
                // false only asks VerifyMouseOverButton to recheck when the bit is currently set,
                // so a real hover is not cleared.
                this.forceMouseOver = value;

                if (value)
                {
                    this.buttonStateValue |= UIElementButtonState.MouseOver;
                    this.OnButtonStateChange();
                }
                else if ((this.buttonStateValue & UIElementButtonState.MouseOver) != 0)
                    this.VerifyMouseOverButton();
            }
        }

        /// <summary>
        /// Returns the <see cref="RibbonGroup"/> with which this element is associated.
        /// </summary>
        public RibbonGroup Group
        {
            get { return this.group; }
        }

        private Office2010GroupSeparatorUIElement Office2010SeparatorElement
        {
            get
            {
                if (this.office2010SeperatorElement == null)
                    this.office2010SeperatorElement = new Office2010GroupSeparatorUIElement(this);

                return this.office2010SeperatorElement;
            }
        }

        private TextUIElement TextElementLine1
        {
            get
            {
                if (this.textElementLine1 == null)
                {
                    // The text starts as null and is filled in by PositionChildElements. The
                    // hotkey prefix is copied from the group only at creation.
                    this.textElementLine1 = new TextUIElement(this, null);
                    this.textElementLine1.HotkeyPrefix = this.group.HotkeyPrefix;
                }

                return this.textElementLine1;
            }
        }

        private TextUIElement TextElementLine2
        {
            get
            {
                if (this.textElementLine2 == null)
                {
                    this.textElementLine2 = new TextUIElement(this, null);
                    // Only the second caption line is explicitly left-aligned within its
                    // rectangle.
                    this.textElementLine2.TextHAlign = HAlign.Left;
                    this.textElementLine2.HotkeyPrefix = this.group.HotkeyPrefix;
                }

                return this.textElementLine2;
            }
        }

        #endregion // Properties

        internal void Initialize(RibbonGroup group)
        {
            this.group = group;
            // The group also becomes the element's primary context.
            this.PrimaryContext = group;
        }

        #region Overrides

        public override UIElementBorderStyle BorderStyle
        {
            get
            {
                // Falls back to the base style when there is no group or the group has no ribbon.
                Ribbon ribbon = this.group?.Ribbon;
                return ribbon != null ? ribbon.GroupButtonBorderStyleResolved : base.BorderStyle;
            }
            // The border style can only be derived from the ribbon, so assigning it throws.
            set { throw new NotSupportedException(); }
        }

        protected override bool ButtonClick()
        {
            // The owning group handles the click and receives this element.
            this.group.OnGroupButtonClicked(this);
            return true;
        }

        public override UIElementButtonStyle ButtonStyle
        {
            get
            {
                Ribbon ribbon = this.group?.Ribbon;
                return ribbon != null ? ribbon.Metrics.CollapsedRibbonGroupButtonStyle : base.ButtonStyle;
            }
        }

        protected override bool ClipSelf
        {
            get
            {
                // Self-clipping is on only for rounded border styles, so painting stays inside the
                // rounded Region.
                return DrawUtility.IsRoundedBorderStyle(this.BorderStyleRegion);
            }
        }

        protected override void DrawBackColor(ref UIElementDrawParams drawParams)
        {
            base.DrawBackColor(ref drawParams);

            // The Office2013 style gets the plain background with no glow.
            if (this.ButtonStyle == UIElementButtonStyle.Office2013Button)
                return;


            Color glowColorTop = Color.Empty;

            // A popup that is still opening is treated the same as an open one.
            bool isPopupOpenOrOpening = this.group.IsGroupPopupOpen || this.group.IsGroupPopupOpening;
            
            if (isPopupOpenOrOpening)
            {
                // Color.Transparent is not Color.Empty, so the early return below does not fire.
                // Drawing continues through the second DrawGlowGradient call with a transparent
                // top color.
                if (UIElementButtonStyle.Office2010Button == this.ButtonStyle)
                    glowColorTop = Color.Transparent; // we don't want to draw the top glow when we're open
                else
                    glowColorTop = Office2007ColorTable.Colors.ButtonPressedGlow;
            }
            else if (this.IsMouseOver && this.group.CanHotTrack)
            {
                // The hover glow is applied only when the popup is closed and the group allows hot
                // tracking.
                glowColorTop = Office2007ColorTable.Colors.ButtonHighlightGlow;
            }

            // Empty means the popup is closed and the element is not hot-tracked, so no glow is
            // drawn.
            if (glowColorTop.IsEmpty)
                return;

            // Only the Office2010 style with a closed popup takes the first call. Every other glow
            // case uses the second call, which differs only in that one numeric argument.
            if ( UIElementButtonStyle.Office2010Button == this.ButtonStyle && !isPopupOpenOrOpening)
            {
                DrawUtility.DrawGlowGradient(this.Rect, GlowOrientation.Bottom, drawParams.Graphics, glowColorTop, ToolBase.OuterGlowColor, 43, 0, 100);
            }
            else
            {
                DrawUtility.DrawGlowGradient(this.Rect, GlowOrientation.Bottom, drawParams.Graphics, glowColorTop, ToolBase.OuterGlowColor, 50, 0, 100);
            }
        }

        protected override void DrawBorders(ref UIElementDrawParams drawParams)
        {
            // A local copy is adjusted, so the element's stored state is left unchanged.
            UIElementButtonState state = this.ButtonState;

            if (this.group != null)
            {
                // Since PaintElement doesn't return the IsMouseOver member correctly we need to check for popup group first
                if (this.group.IsGroupPopupOpen)
                {
                    // An open popup draws the button as pressed, whatever the mouse is doing.
                    state |= UIElementButtonState.StateButtonDown;
                }
                // Be sure the MouseOver bit is cleared if the group can't hot track.
                else if (this.IsMouseOver)
                {
                    // Without hot tracking, a hovered button is drawn with the MouseOver bit
                    // removed.
                    if (!this.group.CanHotTrack)
                        state &= ~UIElementButtonState.MouseOver;
                }
            }

            // The Office2010 style draws no button border here.
            if (this.ButtonStyle != UIElementButtonStyle.Office2010Button)
            {
                drawParams.DrawButtonBorders(this.ButtonStyle, state, this.BorderSides, this.Rect, drawParams.InvalidRect, this.IsDefaultButton);
            }
        }

        protected override void InitAppearance(ref AppearanceData appearanceData, ref AppearancePropFlags requestedProps)
        {
            // The group resolves the appearance using this element's current button state.
            this.group.ResolveButtonAppearance(this.ButtonState, ref appearanceData, ref requestedProps);
        } 

        protected override void OnAfterDraw(ref UIElementDrawParams drawParams)
        {
            // While the group popup is open, both the customize selection rectangle and the base
            // after-draw are skipped.
            if (this.Group != null && !this.Group.IsGroupPopupOpen)
            {
                UltraToolbarsManager mgr = drawParams.ControlElement?.UltraControl as UltraToolbarsManager;
                if (mgr != null
                    && mgr.Customizing
                    && mgr.CustomizeDialog != null
                    && mgr.CustomizeDialog.SelectedObject == (object)this.Group)
                {
                    // The selection rectangle is drawn 1 pixel inside the borders only when the
                    // toolbars manager is customizing and its dialog has this group selected.
                    mgr.DrawToolSelectionRect(Rectangle.Inflate(this.RectInsideBorders, -1, -1), ref drawParams);
                }

                base.OnAfterDraw(ref drawParams);
            }
        }

        protected override void OnButtonStateChange()
        {
            // MouseOver is re-added only when none of the MouseDownAndOver bits are already set.
            if (this.forceMouseOver && (this.buttonStateValue & UIElementButtonState.MouseDownAndOver) == 0)
                this.buttonStateValue |= UIElementButtonState.MouseOver;

            base.OnButtonStateChange();
        }

        protected internal override void OnMouseHover()
        {
            // A tooltip shows the group caption only when tooltips are enabled, the popup is
            // closed, hot tracking is allowed and a toolbars manager exists.
            if (this.group != null && this.group.SettingsResolved.ShowToolTips && !this.group.IsGroupPopupOpen && this.group.CanHotTrack && this.group.ToolbarsManager != null)
            {
                // Tooltips may specify the rect of the parent area, if applicable.
                // Calculate its bounds in screen coordinates
                //
                Rectangle parentBounds = Rectangle.Empty;
                Point controlScreenPoint = Point.Empty;

                // Ancestors are tried in order: tab area, then tab page, then group element. The
                // first one found supplies the parent bounds.
                UIElement ribbonAreaUI = this.GetAncestor(typeof(RibbonTabAreaUIElement));
                if (null == ribbonAreaUI)
                    ribbonAreaUI = this.GetAncestor(typeof(RibbonTabPageUIElement));

                if (null == ribbonAreaUI)
                    ribbonAreaUI = this.GetAncestor(typeof(RibbonGroupUIElement));

                Control control = this.Control;
                if (null != control)
                {
                    // The tooltip position is the element's top-left corner converted to screen
                    // coordinates.
                    controlScreenPoint = control.PointToScreen(this.Rect.Location);
                }

                // If there's an ancestor, calculate it's bounds in screen coords
                if ( null != ribbonAreaUI )
                    parentBounds = control.RectangleToScreen(ribbonAreaUI.Rect);

                // Now display the tooltip, passing in the parent rect if we have one.
                //
                this.group.ToolbarsManager.DisplayToolTipHelper(
                    this.group.Caption,
                    null,
                    null,
                    null, 
                    false, 
                    parentBounds,
                    controlScreenPoint);

            }

            // Base hover handling runs whether or not a tooltip was shown.
            base.OnMouseHover();
        }

        protected internal override void OnMouseLeave()
        {
            // Any tooltip is hidden on leave, and a fade transition starts when tool transitions
            // are enabled.
            if (this.group != null && this.group.SettingsResolved.ShowToolTips && this.group.ToolbarsManager != null)
                this.group.ToolbarsManager.HideToolTip();

            if (this.group != null && this.group.AreToolTransitionsEnabled)
                this.InitiateTransition(UltraToolbarsManager.DefaultTransitionSettings, UIElementTransitionType.Fade);

            base.OnMouseLeave();
        }

        protected override void PositionChildElements()
        {
            // Children are cleared and rebuilt on every layout pass.
            this.ChildElements.Clear();

            ToolBase.LargeRibbonButtonTextInfoCache cache = group.LargeRibbonButtonTextInfo;
            // Without a text cache, no children are added at all, including the separator.
            if ( cache == null )
                return;

            Size imageSize = this.group.ToolbarsManager.ImageSizeLargeResolved;

            // imageSpace adds 6 pixels to the image height and textSpace adds 4 to the text
            // height. Both are used below to share out spare height.
            int imageHeight = imageSize.Height;

            // add the vertical margins to the image height
            int imageSpace = imageHeight + 4 + 2;

            Size textSize = cache.TotalTextSize;

            // add the vertical margins to the text height
            int textSpace = textSize.Height + 2 + 2;

            // Reducing Height keeps Top in place, so the caption height is removed from the bottom
            // of the area used for the image and text.
            Rectangle rectRemaining = this.Rect;

            // Account for the caption if this is a ribbon group
            //
            rectRemaining.Height -= this.group.Ribbon.Metrics.DefaultGroupCaptionHeightWithBorders;

            Rectangle rectImage;
            Rectangle rectText;

            UIElementBorderStyle style;
            int resultWidth;
            int seperatorWidth;
            int seperatorWidthOffset;
            // The separator is added only for the Office2010 ribbon style when high contrast is
            // off.
            if (this.Group != null && this.Group.Ribbon.Style == RibbonStyle.Office2010 && !Utilities.IsHighContrast)
            {
                // use the same calculation as we use while positioning so we can draw the same amout of width
                // and we can offset equally from the rectangle on the left and right
                style = UIElementBorderStyle.None;
                seperatorWidthOffset = 0;

                resultWidth = Ribbon.RibbonMetrics.GetGroupSeparatorWidthOffice2010(out seperatorWidthOffset, out style);
                // For example, a result width of 5 with an offset of 2 gives a separator width of
                // 4. The separator sits flush with the right edge and spans the full Rect height,
                // caption included.
                seperatorWidth = resultWidth - seperatorWidthOffset + 1;

                Rectangle rectSeperatorRight = Rect;
                int right = rectSeperatorRight.Right - seperatorWidth;

                Rectangle rectSeperatorTop = Rect;
                int top = rectSeperatorTop.Top;

                int width = seperatorWidth;

                Rectangle rectSeperatorBottom = Rect;
                int height = rectSeperatorBottom.Height;

                rectSeperatorRight = new Rectangle(right, top, width, height);
                this.Office2010SeparatorElement.Rect = rectSeperatorRight;
                this.ChildElements.Add(this.Office2010SeparatorElement);
            }

            // set some defaults for rectImage and rectText
            rectImage = rectText = rectRemaining;

            // if rectRemaining is larger then the images and the
            // text need the decrease the heights.
            // The image goes into the top and the text into the bottom.
            int heightDiff = rectRemaining.Height - (imageSpace + textSpace);

            // Example: remaining height 80, imageSpace 38 (32 + 6) and textSpace 30 (26 + 4) give
            // heightDiff 12. The text height is 80 - 38 - 6 = 36, anchored at the bottom, and the
            // image gets the top 44. When heightDiff is zero or negative, the text gets everything
            // below imageSpace.
            rectText.Height = rectRemaining.Height - imageSpace;

            if (heightDiff > 0)
                rectText.Height -= heightDiff / 2;

            rectText.Y = rectRemaining.Bottom - rectText.Height;

            // The image band is whatever height is left above the text band.
            rectImage.Height -= rectText.Height;

            // get the image
            AppearanceData appearanceData = new AppearanceData();
            // Only the image is requested, so InitAppearance resolves just that property.
            AppearancePropFlags requestedProps = AppearancePropFlags.Image;

            this.InitAppearance(ref appearanceData,
                            ref requestedProps);

            // The appearance image is resolved against the manager's large image list, so the
            // image comes from appearance data rather than a fixed source.
            Image image = appearanceData.GetImage(this.group.ToolbarsManager.ImageListLargeResolved);
            if (image != null)
            {
                // align the image
                Rectangle rectImageAligned = new Rectangle(Point.Empty, imageSize);
                DrawUtility.AdjustHAlign(HAlign.Center, ref rectImageAligned, rectImage);
                DrawUtility.AdjustVAlign(VAlign.Middle, ref rectImageAligned, rectImage);

                ImageUIElement imageElement;
                imageElement = new ImageUIElement(this, image);
                // The element takes the whole image band and centers the image inside it.
                imageElement.CenterImage = true;
                imageElement.ReserveShadowSpace = this.group.ToolbarsManager.StyleResolved == ToolbarStyle.OfficeXP;

                // Specify whether or not we should Force into Hot
                //
                DefaultableBoolean forceIntoHot = this.IsHotTracked ? DefaultableBoolean.True : DefaultableBoolean.False;
                // The color map is forced into its hot variant while the element is hot-tracked.
                imageElement.ColorMaps = this.group.ToolbarsManager.GetTransparentColorMapTable(image, true, forceIntoHot);

                imageElement.Rect = rectImage;
                this.ChildElements.Add(imageElement);
            }

            // With no caption lines, the arrow is not added either.
            if (cache.LineCount == 0)
                return;

            // align the text (align all lines)
            Rectangle rectTextAligned = new Rectangle(Point.Empty, cache.TotalTextSize);

            DrawUtility.AdjustHAlign(HAlign.Center, ref rectTextAligned, rectText);
            DrawUtility.AdjustVAlign(VAlign.Middle, ref rectTextAligned, rectText);

            // align line1 and create the TextUIElement
            Rectangle rectLine1 = new Rectangle(Point.Empty, cache.Line1Size);
            DrawUtility.AdjustHAlign(HAlign.Center, ref rectLine1, rectTextAligned);
            DrawUtility.AdjustVAlign(VAlign.Top, ref rectLine1, rectTextAligned);

            // align line2 and create the TextUIElement
            Rectangle rectLine2 = new Rectangle(Point.Empty, cache.Line2Size);
            DrawUtility.AdjustHAlign(HAlign.Center, ref rectLine2, rectTextAligned);
            DrawUtility.AdjustVAlign(VAlign.Bottom, ref rectLine2, rectTextAligned);

            this.TextElementLine1.Text = cache.Line1;
            this.TextElementLine1.Rect = rectLine1;
            this.ChildElements.Add(this.TextElementLine1);

            // get the arrow
            ArrowUIElement arrow = this.ArrowElement;
            // The arrow rectangle takes the size of the arrow's image.
            Rectangle rectArrow = new Rectangle(Point.Empty, arrow.Image.Size);

            if (cache.LineCount < 2)
            {
                DrawUtility.AdjustHAlign(HAlign.Center, ref rectArrow, rectLine2);
                DrawUtility.AdjustVAlign(VAlign.Middle, ref rectArrow, rectLine2);
                
            }
            else
            {
                this.TextElementLine2.Text = cache.Line2;
                this.TextElementLine2.Rect = rectLine2;
                this.ChildElements.Add(this.TextElementLine2);

                DrawUtility.AdjustHAlign(HAlign.Right, ref rectArrow, rectLine2);
                DrawUtility.AdjustVAlign(VAlign.Middle, ref rectArrow, rectLine2);
            }

            // add the arrow
            arrow.Rect = rectArrow;
            this.ChildElements.Add(arrow);
        }

        #endregion // Overrides

        public override Region Region
        {
            get
            {
                // The region is built from the full Rect with all corners shaped by the derived
                // border style.
                return DrawUtility.CreateBorderRegion(this.Rect, this.BorderStyleRegion, Corners.All);
            }
        } 

        public override AppStyling.UIRole UIRole
        {
            get
            {
                // The role comes from the group's collapsed-role member.
                return this.group.UIRoleCollapsed;
            }
        } 

        protected override bool WantsMouseHoverNotification
        {
            get
            {
                // Hover notifications are required for OnMouseHover to show the group tooltip.
                return true;
            }
        } 
    }
}
