using System.Collections;
using System.Drawing;
using System.Windows.Forms;
using Infragistics.Win;
using Infragistics.Shared;
using Infragistics.Win.UltraWinToolbars;

namespace Infragistics.Win.UltraWinToolbars
{
    #region RibbonGroupAreaUIElement

    /// <summary>
    /// UIElement representing all the RibbonGroupUIElements.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class RibbonGroupAreaUIElement : UIElement
    {
        private RibbonTab tab;
        /// <summary>
        /// When null, the tab's own Layout is used at positioning time.
        /// </summary>
        private RibbonTabPageLayoutItem layout;

        /// <summary>
        /// Constructor
        /// </summary>
		/// <param name="parent">The Parent Element</param>
		/// <param name="tab">The RibbonTab</param>
        internal RibbonGroupAreaUIElement(UIElement parent, RibbonTab tab)
            : base(parent)
        {
            Initialize(tab);
        }

        internal RibbonTab Tab
        {
            get
            {
                return this.tab;
            }
        }

        internal void Initialize(RibbonTab tab)
        {
            // Clears any explicit layout, so the tab's layout applies.
            Initialize(tab, null);
        }

        /// <summary>
        /// Lets an existing element be pointed at another tab or layout without being recreated.
        /// </summary>
        internal void Initialize(RibbonTab tab, RibbonTabPageLayoutItem layout)
        {
            this.tab = tab;
            this.layout = layout;
        }

        /// <summary>
        /// Draws the background for the element.
        /// </summary>
        /// <param name="drawParams">Parameters used for drawing the background</param>
        protected override void DrawBackColor(ref UIElementDrawParams drawParams)
        {
            // The tab page element draws the background. Otherwise scrolling the
            // tabpage left or right leaves behind stale pixel data.
        }

        /// <summary>
        /// Positions the child elements of this element.
        /// </summary>
        protected override void PositionChildElements()
        {
            ArrayList childElements = this.childElementsCollection;
            // The previous children are detached and handed, with this element, to LayoutContainer
            // to build the new child list.
            this.childElementsCollection = null;

            RibbonTabPageLayoutItem layout = this.layout;
            // An explicit layout takes precedence over the tab's. With neither, no children are
            // positioned.
            if (null == layout)
            {
                if (null != this.tab)
                    layout = this.tab.Layout;
            }

            if (null != layout)
                layout.LayoutContainer(this.RectInsideBorders, this, childElements);
        } 


        #region RectInsideBorders



        /// <summary>
        /// Returns the rectangle bounded by the border element's of the this element.
        /// Returns Rectangle.Empty if this element does not have any border elements.
        /// </summary>
        public override System.Drawing.Rectangle RectInsideBorders
        {
            get
            {
                Rectangle rectInsideBorders = this.Rect;

                Ribbon ribbon = null == this.tab ? null : this.tab.Ribbon;

                if (ribbon != null)
                {
                    // If the groups are being drawn inside the Form's nonclient area then we
                    // don't need to inset the area. Only need to do so when they are not being
                    // drawn in the nonclient area.
                    // 
                    // --------------------------------------------------------------------------
                    if ( null == this.layout || null == this.layout.GroupMenuAgent )
                    {
                        // Only the left and right borders are removed, and the height is kept.
                        // Example: Rect X 0, width 200, with 1-pixel side borders gives X 1, width
                        // 198.
                        UIElementBorderWidths borderWidths = this.Tab.Ribbon.CalculateBorderWidths(ribbon.Metrics.TabPageBorderStyle);
                        rectInsideBorders.X += borderWidths.Left;
                        rectInsideBorders.Width -= ( borderWidths.Left + borderWidths.Right );
                    }
                    // --------------------------------------------------------------------------
                }

                return rectInsideBorders;
            }
        } 
        #endregion RectInsideBorders

        /// <summary>
        /// Creates a UIA Provider that is a stub node.
        /// </summary>
        /// <returns>The UIA Provider.</returns>
        protected override System.Windows.Automation.Provider.IRawElementProviderFragment CreateUIAutomationProvider()
        {
            // Exposes the group area to UI Automation under the id "Ribbon Groups".
            return new RibbonGroupAreaUIElementUiaProviderStub(this).Provider;
        }

        /// <summary>
        /// Gets a value indicating whether this UIElement is an UIAutomation element. This value is used to generate ControlIds in UiaProviderStubGenerator.
        /// </summary>
        /// <value>If this instance returns true, it will be enumerated in the auto-generated UiaProviderStubGenerator file.</value>
        public override bool IsUiaElement
        {
            get
            {
                return true;
            }
        }

        #region RibbonGroupAreaUIElementUiaProviderStub

        /// <summary>
        /// RibbonGroupAreaUIElement UIAs that surface from <see cref = "RibbonGroupAreaUIElement" />.
        /// </summary>
        public class RibbonGroupAreaUIElementUiaProviderStub : Infragistics.Win.UIElement.UIElementUIAProviderStub
        {
            #region Constructor

            /// <summary>
            /// Initializes a new instance of the <see cref="RibbonGroupAreaUIElementUiaProviderStub"/> class.
            /// </summary>
            /// <param name="ribbonGroupAreaUIElement">The RibbonGroupAreaUIElement.</param>
            internal RibbonGroupAreaUIElementUiaProviderStub( UIElement ribbonGroupAreaUIElement )
                : base( ribbonGroupAreaUIElement )
            { }

            #endregion Constructor

            #region Base Class Overrides

            #region CreateAutomationId

            /// <summary>
            /// Creates an automation id for the object.
            /// </summary>
            /// <returns>Returns Ribbon Groups for the RibbonGroupAreaUIElementUiaProviderStub.</returns>
            protected override string CreateAutomationId()
            {
                return "Ribbon Groups";
            }

            /// <summary>
            /// Gets the control type of the object.
            /// </summary>
            /// <returns>Returns Custom as the ControlType for the RibbonGroupAreaUIElementUiaProviderStub.</returns>
            public override System.Windows.Automation.ControlType GetControlType()
            {
                // There is no standard control type for a group area, so Custom is reported.
                return System.Windows.Automation.ControlType.Custom;
            }

            #region GetFirstChild

            /// <summary>
            /// Provides the fragment root for the first child of the owner element.
            /// </summary>
            /// <returns>The fragment root for the first child.</returns>
            public override System.Windows.Automation.Provider.IRawElementProviderFragment GetFirstChild()
            {
                // The first and last child are the same node, the tab's groups collection. This
                // makes that collection the only child.
                return RibbonTab.Groups.AutomationProviderStub.Provider;
            }

            #endregion GetFirstChild
            #region GetIsKeyboardFocusable

            /// <summary>
            /// Determines whether the UIAutomation node is keyboard focusable.
            /// </summary>
            /// <returns>Returns false as this object cannot get focus via the keyboard.</returns>
            protected override bool GetIsKeyboardFocusable()
            {
                // Ribbon Groups cannot accept focus.
                return false;
            }

            #endregion GetIsKeyboardFocusable
            #region GetLastChild

            /// <summary>
            /// Provides the fragment root for the last child of the owner element.
            /// </summary>
            /// <returns>The fragment root for the last child.</returns>
            public override System.Windows.Automation.Provider.IRawElementProviderFragment GetLastChild()
            {
                return RibbonTab.Groups.AutomationProviderStub.Provider;
            }

            #endregion GetLastChild
            #region IsDelegatingProvider

            /// <summary>
            /// Gets a value indicating whether this element is a delegating provider. If IsDelegatingProvider is true, all
            /// calls are delegated to the first native element which is not a delegating element.
            /// </summary>
            public override bool IsDelegatingProvider
            {
                get
                {
                    // Calls are passed on to the first underlying element that does not itself
                    // delegate.
                    return true;
                }
            }

            #endregion IsDelegatingProvider
            #region RibbonTab

            private RibbonTab RibbonTab
            {
                get
                {
                    // Null when this element is not within a RibbonTab context.
                    return this.UIElement.GetContext( typeof( RibbonTab ) ) as RibbonTab;
                }
            }

            #endregion RibbonTab
            #endregion CreateAutomationId
            #endregion Base Class Overrides
        }

        #endregion RibbonGroupAreaUIElementUiaProviderStub
    } 
    #endregion RibbonGroupAreaUIElement
}
