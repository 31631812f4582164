#region Using directives

using System.Windows.Forms;

using System.Security.Permissions;

using Infragistics.Shared;
using Infragistics.Win;
using Infragistics.Win.UIAutomation;
using Infragistics.Win.UltraWinToolbars;
using Infragistics.Win.Data;
using Infragistics.Win.AppStyling;
using Infragistics.Win.Layout;
using System.Windows.Automation.Provider;

#endregion // Using directives

namespace Infragistics.Win.UltraWinToolbars
{
	/// <summary>
	/// UIElement for a NavigationMenu
	/// </summary>
	[System.Runtime.InteropServices.ComVisible(true)]
	public class NavigationMenuAreaUIElement : MenuItemAreaUIElement
	{
		#region Member Vars

		private NavigationMenu			toolArea;

		#endregion Member Vars

		#region UIAutomationProvider
		/// <summary>
		/// Overridden. Gets the <see cref="IRawElementProviderFragment"/> interface which allows providing 
		/// custom accessible object for the element.
		/// </summary>
		public override IRawElementProviderFragment UIAutomationProvider
		{
			get
			{
				// The context is cast with "as" and dereferenced without a check, so this getter
				// relies on the element's context always being a NavigationMenu.
				NavigationMenu navigationMenu = this.GetContext() as NavigationMenu;
				IProvideUIAutomation agent = navigationMenu.ApplicationMenu2010.BackStageMenuAgent;
				// Returning null when the menu has no backstage agent tells UI Automation to use
				// the element's default provider.
				if (null == agent)
					return null;

				return agent.UIAutomationProvider;
			}
		}
		#endregion //UIAutomationProvider

		#region Constructors

		/// <summary>
		/// The base element is given the application menu's menu agent, so item layout and hit
		/// testing go through the same agent that PositionChildElements reads.
		/// </summary>
		internal NavigationMenuAreaUIElement( UIElement	parent, NavigationMenu toolArea ) : base(parent, toolArea.ApplicationMenu2010.MenuAgent)
		{
			this.toolArea = toolArea;

			// PrimaryContext is set to the NavigationMenu, and the UI Automation getter reads it
			// back through GetContext.
			this.PrimaryContext = toolArea;
		}

		#endregion Constructors

		#region BorderSides
		/// <summary>
		/// Returns the border sides for the element.
		/// </summary>
		public override System.Windows.Forms.Border3DSide BorderSides
		{
			get 
			{ 
				return this.toolArea.BorderSides;
			}
		}
		#endregion BorderSides

		#region BorderStyle
		/// <summary>
		/// Returns the border style for the element.
		/// </summary>
		public override UIElementBorderStyle BorderStyle
		{
			get 
			{ 
				return this.toolArea.BorderStyle;
			}
		}
		#endregion BorderStyle

		#region DrawBackColor

		/// <summary>
		/// Draws the background color of the element.
		/// </summary>
		protected override void DrawBackColor(ref UIElementDrawParams drawParams)
		{
			// The base background is painted first so that the curved edge is drawn on top of it.
			base.DrawBackColor(ref drawParams);

			if (this.toolArea.ApplicationMenu2010.DisplayStyleResolved == ApplicationMenu2010DisplayStyle.Office2010)
				NavigationMenu.DrawCurvedEdge(ref drawParams, this.Rect, drawParams.AppearanceData.BorderColor);
		}
		#endregion DrawBackColor

		#region InitAppearance

		/// <summary>
		/// Initializes the AppearanceData structure.
		/// </summary>
		protected override void InitAppearance(ref AppearanceData appearance,
			ref AppearancePropFlags requestedProps)
		{
			// All appearance is resolved through the owning menu's role, so this element does not
			// resolve an appearance of its own.
			this.toolArea.ResolveAppearance(this.toolArea.UIRole, ref appearance, ref requestedProps);
		}
		#endregion InitAppearance
	
		#region PositionChildElements
		/// <summary>
		/// Positions the child elements.
		/// </summary>
		protected override void PositionChildElements()
		{
			MenuAgentBase menuAgent = this.toolArea.ApplicationMenu2010.MenuAgent;
            // Layout starts at the agent's first item index for its default context, so items
            // before that index are not positioned here.
            this.PositionMenuItems(menuAgent.MenuItems,  menuAgent.GetFirstItemIndex( menuAgent.DefaultContext ));
		}
		#endregion PositionChildElements

		#region UIRole

		/// <summary>
		/// Returns the UIRole for the element.
		/// </summary>
		public override UIRole UIRole { get { return this.toolArea.UIRole; } }

		#endregion UIRole

		#region SetParentInternal

		/// <summary>
		/// This exposes SetParent inside the assembly so the element can be moved to another parent
		/// and reused.
		/// </summary>
		internal void SetParentInternal( UIElement parent )
		{
			this.SetParent( parent );
		}

		#endregion SetParentInternal
	}
}
