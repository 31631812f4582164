#region Using Directives

using Infragistics.Win;
using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing;
using System.Text;
using System.Drawing.Design;
using System.Diagnostics;
using System.Windows.Forms;
using System.Resources;
using System.Globalization;
using Microsoft.Win32;
using Infragistics.Win.Misc;
using Infragistics.Win.UltraWinToolbars;
using Infragistics.Win.UltraWinToolbars.Design;
using Infragistics.Shared;
using System.Collections.Generic;

#endregion // Using Directives

#region RibbonPanel Partition

namespace Infragistics.Win.UltraWinToolbars
{
	#region ToolbarListWrapper

	/// <summary>
	/// Utility class to provide a wrapper for the toolbar items in the AvailableToolbars list box.
	/// </summary>
	internal class ToolbarListWrapper
	{
		private UltraToolbar toolbar;		

		/// <summary>
		/// Constructor method
		/// </summary>
		/// <param name="toolbar"></param>
		internal ToolbarListWrapper(UltraToolbar toolbar)
		{
			this.toolbar = toolbar;
		}

		/// <summary>
		/// Returns the toolbar associated with this wrapper.
		/// </summary>
		internal UltraToolbar Toolbar
		{ 
			get { return toolbar; } 
		}

		/// <summary>
		/// Overridden. Returns the toolbar text.
		/// </summary>
		/// <returns></returns>
		public override string ToString() 
		{ 
			// Take out any accelerators we find in the text. If not found in the text, then leverage
			// the object key.
			//
			int index = 0;
			string text = this.toolbar.Text;

			// A null or empty Text falls back to the toolbar Key. If Key is also null, the Length
			// check below throws.
			if (text == null || text.Length < 1)
				text = this.toolbar.Key;

			// An ampersand is removed only when a character other than a space follows it. "&File"
			// becomes "File" and "A & B" stays as it is. A trailing "&" is kept. The doubled "&&F"
			// loses both ampersands, because after each removal the search restarts at the same
			// index.
			while (index < text.Length)
			{
				int nextChar = text.IndexOf("&", index);

				if (nextChar >= 0)
				{
					// If it's not the last char and the next char is not a space
					// then then remove the ampersand. Otherwise, just increment the
					// index.
					//
					if (nextChar < text.Length-1 && text.Substring(nextChar+1, 1) != " ")
					{					
						text = text.Remove(nextChar, 1); 
						// The search resumes at the removal point rather than the next index,
						// because the string has shifted left by one.
						index = nextChar;
					}
					else
					{
						// A kept ampersand is stepped over so the same one is not found again.
						// Without this the loop would never end.
						index = nextChar + 1;
					}
				}
				else
					break;


			}

			return text; 
		}
	}

	#endregion // ToolbarListWrapper

	#region CategoryWrapper

	/// <summary>
	/// Utility class to provide a wrapper for the category items in the Category list box.
	/// </summary>
	internal class CategoryWrapper : IComparable
	{
		private CategoryType categoryType;
		private string categoryText = string.Empty;

		/// <summary>
		/// Constructor method
		/// </summary>
		/// <param name="categoryText"></param>
		/// <param name="categoryType"></param>
		internal CategoryWrapper(string categoryText, CategoryType categoryType) 
		{
			this.categoryText = categoryText;
			this.categoryType = categoryType;
		}


		/// <summary>
		/// Returns the category text.
		/// </summary>
		internal string Text
		{
			get { return this.categoryText; } 
		}

		/// <summary>
		/// Returns the category type.
		/// </summary>
		internal CategoryType Type
		{ 
			get { return this.categoryType; } 
		}

		/// <summary>
		/// Overridden. Returns the category text.
		/// </summary>
		/// <returns></returns>
		public override string ToString() 
		{ 
			return categoryText; 
		}

		#region IComparable Members

		int IComparable.CompareTo(object obj)
		{
			// Sorting uses the display text, case-sensitive, in the current culture. A null obj
			// throws here.
			return string.Compare(this.ToString(), obj.ToString(), false, System.Globalization.CultureInfo.CurrentCulture);
		}

		#endregion
	}

	#endregion // CategoryWrapper

	#region ToolWrapper

	/// <summary>
	/// Utility class to provide a wrapper for tool items.
	/// </summary>
	internal class ToolWrapper : IComparable
	{
		private ToolBase tool;

		// The included key in the to string should not be in every tool.
		private bool includeKeyInToString;

		// Additional data to determine if this tool represents a tool with a separator
		private bool isSeparator;

		/// <summary>
		/// Constructor method.
		/// </summary>
		/// <param name="tool"></param>
		internal ToolWrapper( ToolBase tool )
		{
			this.tool = tool;
		}

		// Added a constructor which takes an isSeparator parameter
		internal ToolWrapper( ToolBase tool, bool isSeparator )
		{
			this.tool = tool;
			this.isSeparator = isSeparator;
		}

		/// <summary>
		/// Returns true if this ToolWrapper represents a tool with 
		/// the Preceding Separator property turned on.
		/// </summary>
		internal bool IsSeparator
		{
			get { return this.isSeparator; }
		}

		/// <summary>
		/// Returns or sets a value indicating if the other included key in the to string.
		/// </summary>
		internal bool IncludeKeyInToString
		{
			get { return this.includeKeyInToString; }
			set { this.includeKeyInToString = value; }
		}

		/// <summary>
		/// Returns the tool.
		/// </summary>
		internal ToolBase Tool
		{ 
			get { return this.tool; } 
		}

		/// <summary>
		/// Overridden. Returns "CustomizerCaptionResolved" which is similar to the tool text, however,
		/// any ampersand accelerators are removed.
		/// </summary>
		/// <returns></returns>
		public override string ToString() 
		{ 

			// Unlike ToolbarListWrapper, this removes every ampersand, including one followed by a
			// space or at the end.
			string toString = this.tool.CustomizerCaptionResolved.Replace("&", string.Empty); ;

			if (this.includeKeyInToString)
				toString += "  [" + this.tool.Key + "]";

			return toString;
		}

		#region IComparable Members

		int IComparable.CompareTo(object obj)
		{
			// Sorts by ToString, so the sort order changes when IncludeKeyInToString changes. A
			// null obj throws here.
			return string.Compare(this.ToString(), obj.ToString(), false, System.Globalization.CultureInfo.CurrentCulture);
		}

		#endregion		
	}

	#endregion // class ToolWrapper

	#region ShortcutWrapper

	/// <summary>
	/// Utility class to provide a wrapper for shortcut items.
	/// </summary>
	internal class ShortcutWrapper
	{
		private Shortcut shortcut;

		/// <summary>
		/// Constructor method.
		/// </summary>
		/// <param name="shortcut"></param>
		internal ShortcutWrapper(Shortcut shortcut)
		{
			this.shortcut = shortcut;
		}

		/// <summary>
		/// Returns the shortcut.
		/// </summary>
		internal Shortcut Shortcut
		{ get { return this.shortcut; } }

		/// <summary>
		/// Overridden. Returns the keyboard shortcut string.
		/// </summary>
		/// <returns></returns>
		public override string ToString()
		{ 
			if (this.shortcut == Shortcut.None)
				return Shared.ec.GetString("CustomizeShortcutNoneLiteral");

			return ToolbarsManagerUtilities.GetLocalizedShortcutString(this.shortcut); 
		} 
	}

	#endregion // ShortcutWrapper

	#region ToolTypeWrapper

	/// <summary>
	/// Utility class to provide a wrapper for tool types.
	/// </summary>
	internal class ToolTypeWrapper
	{
		private Type type;
		private string displayName;


		/// <summary>
		/// Constructs and initializes a new instance of the ToolTypeWrapper
		/// </summary>
		/// <param name="displayName">Display name for the type</param>
		/// <param name="toolType">The type</param>
		internal ToolTypeWrapper(string displayName, Type toolType)
		{
			this.displayName = displayName;
			this.type = toolType;
		}

		/// <summary>
		/// Returns the type.
		/// </summary>
		internal Type ToolType
		{ 
			get { return this.type; } 
		}

		/// <summary>
		/// Overridden. Returns the display name of the type.
		/// </summary>
		/// <returns></returns>
		public override string ToString()
		{ 
			return this.displayName; 
		} 
	}

	#endregion // ToolTypeWrapper


	#region ToolPlacementInfo Class

	// Cleared out all state except the visibleState and made the visibleState use a prefined set of flags to save space.
	// The user of the ToolPlacementInfo class should now query what it needs from the tool that it represents.
	internal class ToolPlacementInfo
	{
		private const int IsVisibleOnMenusFlag					= 1;
		private const int IsVisibleOnToolbarsFlag				= 2;
		private const int IsVisibleOnVerticalToolbarsFlag		= 4;
		private const int IsVisibleOnRibbonGroupFlag			= 8;
		private const int RequiresOffice2007SupportFlag			= 16;
		private const int IsVisibleOnQatFlag					= 32;

		/// <summary>
		/// Bit set made from the flags above. For example, menus plus QAT gives 1 | 32 = 33. Each
		/// flag must stay a distinct power of two.
		/// </summary>
		private int visibleState;

		private Guid toolId;
		private Type toolType;


		private ToolPlacementInfo( Guid toolId, bool isVisibleOnMenus, bool isVisibleOnToolbars, bool isVisibleOnVerticalToolbars,
			bool isVisibleOnRibbonGroup, bool isVisibleOnQat, Type toolType, bool requiresOffice2007Support )
		{
			this.toolId = toolId;
			this.toolType = toolType;

			if ( isVisibleOnMenus )
				this.visibleState |= IsVisibleOnMenusFlag;

			if ( isVisibleOnToolbars )
				this.visibleState |= IsVisibleOnToolbarsFlag;

			if ( isVisibleOnVerticalToolbars )
				this.visibleState |= IsVisibleOnVerticalToolbarsFlag;

			if ( isVisibleOnRibbonGroup )
				this.visibleState |= IsVisibleOnRibbonGroupFlag;

			if ( requiresOffice2007Support )
				this.visibleState |= RequiresOffice2007SupportFlag;

			if ( isVisibleOnQat )
				this.visibleState |= IsVisibleOnQatFlag;
		}

		internal Guid ToolId
		{
			get { return this.toolId; }
		}
		internal Type ToolType
		{
			get { return this.toolType; }
		}
		internal bool IsVisibleOnMenus
		{
			get { return 0 != ( this.visibleState & IsVisibleOnMenusFlag ); }
		}
		internal bool IsVisibleOnToolbars
		{
			get { return 0 != ( this.visibleState & IsVisibleOnToolbarsFlag ); }
		}
		internal bool IsVisibleOnVerticalToolbars
		{
			get { return 0 != ( this.visibleState & IsVisibleOnVerticalToolbarsFlag ); }
		}
		internal bool IsVisibleOnRibbonGroup
		{
			get { return 0 != ( this.visibleState & IsVisibleOnRibbonGroupFlag ); }
		}
		internal bool RequiresOffice2007Support
		{
			get { return 0 != ( this.visibleState & RequiresOffice2007SupportFlag ); }
		}
		internal bool IsVisibleOnQat
		{
			get { return 0 != ( this.visibleState & IsVisibleOnQatFlag ); }
		}


		internal static ToolPlacementInfo CreatePlacementInfo( ToolDefinition toolDefinition )
		{
			// ToolProvider is not checked and is dereferenced directly below.
			if ( toolDefinition == null )
				throw new ArgumentNullException();

			// A tool instance is created only to read its placement capabilities. The instance is
			// not kept.
			ToolBase tool = toolDefinition.ToolProvider.CreateToolInstance(
										toolDefinition.ToolID,
										toolDefinition.InstanceNameBase );

			Guid		toolId						= toolDefinition.ToolID;
			// When the provider returns no tool, every placement flag is false and ToolType is
			// null, so the tool can be placed nowhere.
			bool		visibleOnMenus				= tool != null ? tool.IsVisibleOnMenus				: false;
			bool		visibleOnToolbars			= tool != null ? tool.IsVisibleOnToolbars			: false;
			bool		visibleOnVerticalToolbars	= tool != null ? tool.IsVisibleOnVerticalToolbars	: false;
			bool		visibleOnRibbonGroup		= tool != null ? tool.IsVisibleOnRibbonGroup		: false;
			bool		visibleOnQat				= tool != null ? tool.CanAddToQuickAccessToolbar	: false;
			Type		toolType					= tool != null ? tool.GetType()						: null;
			bool		requiresOffice2007Support	= tool != null ? tool.RequiresOffice2007Support		: false;

			return new ToolPlacementInfo(
									toolId, visibleOnMenus, visibleOnToolbars, visibleOnVerticalToolbars,
									visibleOnRibbonGroup, visibleOnQat, toolType,
									requiresOffice2007Support
				);
		}
	}

	#endregion // ToolPlacementInfo Class
}


#endregion RibbonPanel Partition

namespace Infragistics.Win.UltraWinToolbars.Design
{
	#region ToolbarsDesignerButtonUIElement

	/// <summary>
	/// Base UIElement for the toolbars designer buttons.
	/// </summary>
	[System.Runtime.InteropServices.ComVisible(true)]
	public abstract class ToolbarsDesignerButtonUIElement : ImageAndTextButtonExUIElement
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="ToolbarsDesignerButtonUIElement"/> class.
		/// </summary>
		/// <param name="parent">Parent element(UltraToolbarsDockArea)</param>
		protected ToolbarsDesignerButtonUIElement(UIElement parent) : base(parent) { }

		/// <summary>
		/// Called when the element's appearance is being initialized.
		/// </summary>
		/// <param name="appearance">The current appearance that is being resolved</param>
		/// <param name="requestedProps">Bitwise mask indicating which character properties are to be resolved</param>
		protected override void InitAppearance(ref AppearanceData appearance, ref AppearancePropFlags requestedProps)
		{
			// Resolve the designer button appearance from the manager first, so the base call
			// below fills in only the properties still requested. The manager step is skipped when
			// the element is not on a dock area or the dock area has no manager.
			UltraToolbarsDockArea dockArea = this.Control as UltraToolbarsDockArea;
			if (dockArea != null && dockArea.ToolbarsManager != null)
				UltraToolbarsManager.ResolveDesignerButtonAppearance(ref appearance, ref requestedProps);

			// Call the base's InitAppearance method to resolve all the remaining properties.
			//
			base.InitAppearance(ref appearance, ref requestedProps);
		}


		/// <summary>
		/// Performs post-processing on child elements as needed after they're positioned.
		/// </summary>
		/// <remarks>
		/// <para class="body">
		/// The PositionChildElements() method is called when the UIElement determines that child elements
		/// should be positioned. The 'this.Rect' property must be set prior to this call and should not be
		/// changed by code within this method. This method is responsible for setting the rectangles of any
		/// child elements and to then perform any further post processing on the child elements such as
		/// setting their clipping regions or other properties that cannot be set by default when the
		/// UIElement assigns it's rect to the child.
		/// </para>
		/// </remarks>
		protected override void PositionChildElements()
		{
			// Set the button state to Hover here...
			//
			this.ButtonState = this.ButtonState | UIElementButtonState.MouseOver;
			// MouseOver is added before the base positions the children, so the designer button is
			// always laid out and drawn in its hover state. The OR keeps any state bits already
			// set.
			base.PositionChildElements();
		}
	}

	#endregion //ToolbarsDesignerButtonUIElement

	#region DesignMiniToolbarButtonUIElement

	/// <summary>
	/// The button UIElement on the MiniToolbar
	/// </summary>
	[System.Runtime.InteropServices.ComVisible(true)]
	public class DesignMiniToolbarButtonUIElement : ToolbarsDesignerButtonUIElement
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="DesignMiniToolbarButtonUIElement"/> class.
		/// </summary>
		/// <param name="parent">Parent element</param>
		public DesignMiniToolbarButtonUIElement(UIElement parent) : base(parent) { }

		/// <summary>
		/// Called when user clicks on the element.
		/// </summary>
		protected override bool ButtonClick()
		{
			// The click does nothing when the control element does not belong to an
			// UltraToolbarsManager.
			UltraToolbarsManager toolbarsManager = this.ControlElement.UltraControl as UltraToolbarsManager;
			if (toolbarsManager != null)
				toolbarsManager.MiniToolbar.ShowDesigner();
			
			// We're returing true here is just to make the button stay down so the indication that it's pressed
			// remains.
			//
			return true;
		}
	}

	#endregion // DesignMiniToolbarButtonUIElement
}

namespace Infragistics.Win.UltraWinToolbars.Design
{
	#region DockWithinContainerConverter

	/// <summary>
	/// Converter to filter the available controls based on what is allowed.
	/// </summary>
	[System.Runtime.InteropServices.ComVisible(true)]
	public class DockWithinContainerConverter :  ReferenceConverter
	{
		/// <summary>
		/// Constructs and initializes a new instance of the DockWithinContainerConverter
		/// </summary>
		/// <param name="type"></param>
		public DockWithinContainerConverter(Type type) : 
			base(type)
		{
		}

		/// <summary>
		/// Determines if the value is allowed. Value will be null for the (none) value.
		/// </summary>
		/// <param name="context">Runtime context</param>
		/// <param name="value">Target value</param>
		/// <returns></returns>
		protected override bool IsValueAllowed(ITypeDescriptorContext context, object value)
		{
			// The (none) entry reaches this method as a null value.
			return UltraToolbarsManager.CanControlBeDockWithinContainer(value, true);
		}
	}

	#endregion // DockWithinContainerConverter
}

namespace Infragistics.Win.UltraWinToolbars
{
	#region ToolEditorAreaUIElement

	/// <summary>
	/// The custom UIElement that holds the element for editing the tool.
	/// </summary>
	[System.Runtime.InteropServices.ComVisible(true)]
	public class ToolEditorAreaUIElement : UIElement
	{
		private EmbeddableUIElementBase editorElement;
		private ToolBase tool;

		/// <summary>
		/// Constructs and initializes a new instance of the ToolEditorAreaUIElement.
		/// </summary>
		/// <param name="parent">The UIElement that serves as the parent to this UIElement.</param>
		/// <param name="tool">The tool.</param>
		public ToolEditorAreaUIElement(UIElement parent, ToolBase tool) : base(parent)
		{
			this.tool = tool;
		}


		/// <summary>
		/// Draws this element's background.
		/// </summary>
		/// <param name="drawParams">Structure that is passed in by reference containing all the parameters necessary for drawing the background.</param>
		protected override void DrawBackColor(ref UIElementDrawParams drawParams)
		{
			// Don't paint the background color.
			//
		}

		/// <summary>
		/// Called when the element's appearance is being initialized.
		/// </summary>
		/// <param name="appearance">The current appearance that is being resolved</param>
		/// <param name="requestedProps">Bitwise mask indicating which character properties are to be resolved</param>
		/// <remarks>
		/// <para class="body">
		/// The InitAppearance method is called for each element as its appearance is being resolved.
		/// </para>
		/// </remarks>
		protected override void InitAppearance(ref AppearanceData appearance, ref AppearancePropFlags requestedProps)
		{
			// Call the base and strip off a propety request so it doesn't bubble to it's parent.
			//
			base.InitAppearance(ref appearance, ref requestedProps);
			// The mask bit is cleared after the base call, so the parent element does not resolve
			// that property for this element.
			requestedProps &= ~(AppearancePropFlags)0x10000;
		}

		/// <summary>
		/// Performs post-processing on child elements as needed after they're positioned.
		/// </summary>
		/// <remarks>
		/// <para class="body">
		/// The PositionChildElements() method is called when the UIElement determines that child elements should be positioned. The 'this.Rect' property must be set prior to this call and should not be changed by code within this method. This method is responsible for setting the rectangles of any child elements and to then perform any further post processing on the child elements such as setting their clipping regions or other properties that cannot be set by default when the UIElement assigns it's rect to the child.
		/// </para>
		/// </remarks>
		protected override void PositionChildElements()
		{
			// Children are rebuilt on each pass. The previous editor element is passed to
			// GetEmbeddableElement so the editor can reuse it rather than create a new one.
			this.ChildElements.Clear();

			// Tool and its Editor must be non-null here, because both are dereferenced without a
			// check.
			ToolBase tool = this.Tool;

			// Get the embeddable editor.
			//
			this.editorElement = tool.Editor.GetEmbeddableElement( this, ToolbarsManager.EmbeddableEditorOwner, this, true, true, true, this.editorElement );

			// Position the editor element to our rect.
			//
			this.editorElement.Rect = this.Rect;

			this.ChildElements.Add( this.editorElement );
		}

		/// <summary>
		/// The <see cref="Infragistics.Win.AppStyling.IAppStylingContextualParentProvider.UIRole"/> associated with the UIElement
		/// </summary>
		/// <remarks>
		/// <para class="body">
		/// If you want any styling of your custom elements, you must give return your own <see cref="Infragistics.Win.AppStyling.UIRole"/> so that
		/// it can be associated with the element. You can optionally expose more methods/properties if you wish and cast the element to
		/// the expected type.
		/// </para>
		/// </remarks>
		public override Infragistics.Win.AppStyling.UIRole UIRole
		{
			// Throws if the element was constructed with a null tool.
			get { return this.Tool.UIRoleForEditArea; }
		}

		/// <summary>
		/// Returns a reference to the tool.
		/// </summary>
		public ToolBase Tool
		{
			get { return this.tool; }
		}

		/// <summary>
		/// Returns a reference to the ToolbarsManager.
		/// </summary>
		public UltraToolbarsManager ToolbarsManager
		{
			get { return this.Tool.ToolbarsManager; }
		}
	}

	#endregion // ToolEditorAreaUIElement
}


namespace Infragistics.Win.UltraWinToolbars
{
	#region EmptyMenuItem class

	/// <summary>
	/// Utility class for the 'recently used' menu items.
	/// </summary>
	/// <remarks>
	/// The menu item is used to create a bit of space between the most recently used menu items and the rest of the menu items.
	/// It displays neither image nor text and cannot be activated.
	/// </remarks>
	internal class EmptyMenuItem : MenuItemBase
	{
		private object owner;

		public EmptyMenuItem( object owner )
		{
			this.owner = owner;
		}

		#region MenuItemBase Implementation

		/// <summary>
		/// This spacer item can never be activated, drawn as active or pressed, or enabled, and it
		/// shows no image or text.
		/// </summary>
		protected internal override bool CanActivate
		{
			get { return false; }
		}

		protected internal override bool DisplayImage
		{
			get { return false; }
		}

		protected internal override bool DisplayText
		{
			get { return false; }
		}

		protected internal override bool DrawAsActive
		{
			get { return false; }
		}

		protected internal override bool DrawAsPressed
		{
			get { return false; }
		}

		protected internal override bool DrawStateUsingCheckmark
		{
			get { return false; }
		}

		protected internal override void DropDown( Control owningControl, Point point, Rectangle exclusionRect, DropDownPosition dropDownPosition, bool delay, bool closeIfAlreadyOpen, bool alignRight, bool autocloseDropdown )
		{
		}

		protected internal override bool Enabled
		{
			get { return false; }
		}

		protected internal override void OnClick()
		{
		}

		protected override UIElement GetMenuUIElement( UIElement parentElement, UIElement previousElement )
		{
			// A new element is created only when there is none to recycle. Otherwise the previous
			// element is re-pointed at this item, and it must then be an EmptyMenuItemUIElement or
			// the cast throws.
			if ( previousElement == null )
				return new EmptyMenuItemUIElement( parentElement, this.ToolbarsManager, this );

			((EmptyMenuItemUIElement)previousElement).InitializeElement( this );
			return previousElement;
		}

		protected internal override Type GetMenuUIElementType()
		{
			return typeof( EmptyMenuItemUIElement );
		}

		protected internal override bool IsFirstInGroup
		{
			get { return false; }
		}

		internal override bool IsSameMenuItem( MenuItemBase menuItem )
		{
			EmptyMenuItem emptyMenuItem = menuItem as EmptyMenuItem;

			// Two spacer items count as the same when their owners are Equal. A null owner on this
			// side throws.
			if ( emptyMenuItem != null )
				return emptyMenuItem.owner.Equals( this.owner );

			return false;
		}

		protected internal override bool RecentlyUsed
		{
			// This item always reports itself as recently used, so it is grouped with the recently
			// used items.
			get { return true; }
		}

		protected internal override void ResolveAppearance( ref AppearanceData appearance, ref AppearancePropFlags requestedProps, bool drawAsActive )
		{
			bool appearanceResolved = false;

			ApplicationMenuAgent appMenuAgent = this.MenuAgent as ApplicationMenuAgent;

			if ( appMenuAgent != null )
			{
				// On an application menu, appearance comes from the left or right tool area,
				// matching whichever item list holds this item.
				if ( appMenuAgent.GetMenuItems( this ) == appMenuAgent.MenuItemsLeft )
					appMenuAgent.ApplicationMenu.ToolAreaLeft.ResolveAppearance( this.UIRole, ref appearance, ref requestedProps );
				else
					appMenuAgent.ApplicationMenu.ToolAreaRight.ResolveAppearance( this.UIRole, ref appearance, ref requestedProps );

				appearanceResolved = true;
			}

			MenuAgentBase menuAgent = this.MenuAgent;

			// On the backstage, a transparent back color and no gradient are supplied only when
			// they are requested and not already set. Values set earlier are left alone.
			if ( menuAgent is BackStageMenuAgent || ( menuAgent is PopupToolAgentBase && ((PopupToolAgentBase)menuAgent).IsOnBackStage ) )
			{
				if ( 0 != ( requestedProps & AppearancePropFlags.BackColor ) &&
					false == appearance.HasPropertyBeenSet( AppearancePropFlags.BackColor ) )
				{
					appearance.BackColor = Color.Transparent;
					requestedProps &= ~AppearancePropFlags.BackColor;
				}

				if ( 0 != ( requestedProps & AppearancePropFlags.BackGradientStyle ) &&
					false == appearance.HasPropertyBeenSet( AppearancePropFlags.BackGradientStyle ) )
				{
					appearance.BackGradientStyle = GradientStyle.None;
					requestedProps &= ~AppearancePropFlags.BackGradientStyle;
				}
			}

			// The popup appearance is the fallback only when no application menu agent resolved
			// the appearance above.
			if ( appearanceResolved == false && this.ToolbarsManager != null )
				this.ToolbarsManager.ResolvePopupAppearance( this.MenuAgent.TearawayTool, this.UIRole, ref appearance, ref requestedProps );
		}

		protected internal override string ShortcutText
		{
			get { return string.Empty; }
		}

		protected internal override Size Size
		{
			get
			{
				Size size = new Size( 0, 0 );

				// Get the image size
				//
				Size imgSize = this.MenuAgent.GetImageSize( this );
				// Width = left text padding, plus the image and its paddings when images are
				// shown, plus the fill: 2 for non-Office2000 styles, otherwise the raised border
				// widths. For example, with padding 4, a 16-wide image, image paddings 2+2 and a
				// non-Office2000 style, the width is 4+20+2 = 26.
				size.Width = this.MenuAgent.Metrics.MenuitemTextPaddingLeft;

				// Account for the image space
				//
				if ( this.MenuAgent.ShouldShowImages( this ) )
					size.Width += imgSize.Width + this.MenuAgent.Metrics.MenuitemImagePaddingLeft + this.MenuAgent.Metrics.MenuitemImagePaddingRight;

				// Account for the button fill
				//
				if ( this.ToolbarsManager.IsNonOffice2000Style )
					size.Width += 2;
				else
				{
					UIElementBorderWidths borderWidths =
						this.ToolbarsManager.CalculateBorderWidths( UIElementBorderStyle.Raised );

					size.Width += borderWidths.Left + borderWidths.Right;
				}

				// Account for the height
				size.Height += imgSize.Height +
					( 2 * this.MenuAgent.Metrics.MenuitemPaddingTopBottom ) + 2 * MenuAgent.Metrics.MenuItemBorderThickness;

				return size;
			}
		}

		protected internal override string Text
		{
			get { return string.Empty; }
		}

		protected internal override Size GetTextAreaSize( int widthConstraint )
		{
			return Size.Empty;
		}

		public override Infragistics.Win.AppStyling.UIRole UIRole
		{
			get
			{
				UltraToolbarsManager manager = this.ToolbarsManager;

				if ( manager != null )
					return StyleUtils.GetRole( manager, StyleUtils.Role.MenuItem );

				return null;
			}
		}

		#endregion MenuItemBase Implementation

		/// <summary>
		/// Returns the owner
		/// </summary>
		internal object Owner
		{
			get { return this.owner; }
		}
	}

	#endregion EmptyMenuItem class

	#region EmptyMenuItemUIElement class

	/// <summary>
	/// Empty menu item uielement
	/// </summary>
	[System.Runtime.InteropServices.ComVisible(true)]
	public class EmptyMenuItemUIElement : UIElement, IProvideToolCustomizeInfo
	{
		private UltraToolbarsManager toolbarsManager;


		internal EmptyMenuItemUIElement( UIElement parent, UltraToolbarsManager toolbarsManager, EmptyMenuItem emptyMenuItem )
			: base( parent )
		{
			this.toolbarsManager = toolbarsManager;
			this.PrimaryContext = emptyMenuItem;
		}

		protected override void DrawForeground( ref UIElementDrawParams drawParams )
		{
			base.DrawForeground( ref drawParams );

			// The drag insertion point is drawn after the base foreground so that it lies on top.
			if ( this.ToolbarsManager.ShouldDisplayInsertionPoint( null, this ) )
				UltraToolbarsManager.DrawToolDragInsertionPoint( true, this.ToolbarsManager.DrawInsertionPointAtFarEnd, this, ref drawParams );
		}

		protected override void InitAppearance( ref AppearanceData appearance, ref AppearancePropFlags requestedProps )
		{
			// The item resolves its own appearance first. The mask bits are then cleared so those
			// properties are not resolved further for this element.
			this.MenuItem.ResolveAppearance( ref appearance, ref requestedProps, this.MenuItem.DrawAsActive );
			requestedProps &= ~(AppearancePropFlags)0x3E00008;
		}

		public UltraToolbarsManager ToolbarsManager
		{
			get { return this.toolbarsManager; }
		}

		internal EmptyMenuItem MenuItem
		{
			get { return this.PrimaryContext as EmptyMenuItem; }
		}

		internal void InitializeElement( EmptyMenuItem emptyMenuItem )
		{
			this.PrimaryContext = emptyMenuItem;
		}


		#region IProvideToolCustomizeInfo Members

		bool IProvideToolCustomizeInfo.OwnerIsMenu
		{
			get { return true; }
		}

		bool IProvideToolCustomizeInfo.OwnerIsToolbar
		{
			get { return false; }
		}

		PopupMenuTool IProvideToolCustomizeInfo.OwningMenu
		{
			get { return ((IProvideToolCustomizeInfo)this).Owner as PopupMenuTool; }
		}

		UltraToolbar IProvideToolCustomizeInfo.OwningToolbar
		{
			get { return null; }
		}

		UIElement IProvideToolCustomizeInfo.UIElement
		{
			get { return this; }
		}

		object IProvideToolCustomizeInfo.Owner
		{
			get { return this.MenuItem.Owner; }
		}

		#endregion IProvideToolCustomizeInfo Members
	}

	#endregion EmptyMenuItemUIElement class
}

namespace Infragistics.Win.UltraWinToolbars
{
	#region EmptyToolbarToolUIElement class

	/// <summary>
	/// Empty toolbarbase tool uielement
	/// </summary>
	[System.Runtime.InteropServices.ComVisible(true)]
	public class EmptyToolbarToolUIElement : UIElement, IProvideToolCustomizeInfo
	{
		private UltraToolbarBase owningToolbar;

		internal EmptyToolbarToolUIElement( UIElement parent, UltraToolbarBase owningToolbar )
			: base( parent )
		{
			this.owningToolbar = owningToolbar;
		}

		protected override void DrawForeground( ref UIElementDrawParams drawParams )
		{
			
			base.DrawForeground( ref drawParams );

			// The insertion point is drawn horizontally on a horizontal toolbar and vertically on
			// a vertical one. ToolbarsManager is null when there is no ToolbarUIElement ancestor,
			// and then this call throws.
			if ( this.ToolbarsManager.ShouldDisplayInsertionPoint( null, this ) )
				UltraToolbarsManager.DrawToolDragInsertionPoint( !this.owningToolbar.IsVertical, this.ToolbarsManager.DrawInsertionPointAtFarEnd, this, ref drawParams );
		}

		protected override void InitAppearance( ref AppearanceData appearance, ref AppearancePropFlags requestedProps )
		{
			// Transparent is set and its request cleared before the base call, so the base never
			// paints a back color for this placeholder.
			appearance.BackColor = Color.Transparent;
			requestedProps &= ~AppearancePropFlags.BackColor;
			base.InitAppearance( ref appearance, ref requestedProps);
		}	

		public UltraToolbarsManager ToolbarsManager
		{
			get 
			{
				// The manager comes from the ancestor ToolbarUIElement, not from the owningToolbar
				// field.
				ToolbarUIElement toolbarElement = this.GetAncestor( typeof( ToolbarUIElement ) ) as ToolbarUIElement;

				return toolbarElement != null ? toolbarElement.ToolbarsManager : null;
			}
		}

		internal UltraToolbarBase Toolbar
		{
			get 
			{
				ToolbarUIElement toolbarElement = this.GetAncestor( typeof( ToolbarUIElement ) ) as ToolbarUIElement;

				return toolbarElement != null ? toolbarElement.ToolbarInternal : null;
			}
		}

		internal void InitializeElement( UltraToolbarBase owningToolbar )
		{
			this.owningToolbar = owningToolbar;
		}


		#region IProvideToolCustomizeInfo Members

		bool IProvideToolCustomizeInfo.OwnerIsMenu
		{
			get { return false; }
		}

		bool IProvideToolCustomizeInfo.OwnerIsToolbar
		{
			get { return true; }
		}

		PopupMenuTool IProvideToolCustomizeInfo.OwningMenu
		{
			get { return null; }
		}

		UltraToolbar IProvideToolCustomizeInfo.OwningToolbar
		{
			// This is null when the ancestor toolbar is not an UltraToolbar, for example a task
			// pane or other toolbar base.
			get { return this.Toolbar as UltraToolbar; }
		}

		UIElement IProvideToolCustomizeInfo.UIElement
		{
			get { return this; }
		}

		object IProvideToolCustomizeInfo.Owner
		{
			get { return this.Toolbar; }
		}

		#endregion IProvideToolCustomizeInfo Members
	}

	#endregion EmptyToolbarToolUIElement class
}

namespace Infragistics.Win.UltraWinToolbars
{
	#region ToolbarsEventManager Class

	/// <summary>
	/// Utility class used to manage the events associated with an <see cref="UltraToolbarsManager"/> instance.
	/// </summary>
	[System.Runtime.InteropServices.ComVisible(true)]
	public class ToolbarsEventManager : EventManagerBase
	{
		#region Static Data

		/// <summary>
		/// These index lists are created on first use and shared by all instances. Each index is a
		/// ToolbarEventIds value and must be below the capacity passed to the base.
		/// </summary>
		private static int[] beforeEventIndexes;
		private static int[] afterEventIndexes;

		#region BeforeEventIndexes

		private static int[] BeforeEventIndexes
		{
			get
			{
				if (ToolbarsEventManager.beforeEventIndexes == null)
				{
					ToolbarsEventManager.beforeEventIndexes = new int[]{
						8, 9, 10, 11, 12, 13, 14, 24, 27, 29,
						30, 32, 35, 42, 47, 44, 55, 58, 59, 63
					};
				}

				return ToolbarsEventManager.beforeEventIndexes;
			}
		}

		#endregion // BeforeEventIndexes

		#region AfterEventIndexes

		private static int[] AfterEventIndexes
		{
			get
			{
				if (ToolbarsEventManager.afterEventIndexes == null)
				{
					ToolbarsEventManager.afterEventIndexes = new int[]{
						2, 3, 4, 7, 5, 6, 15, 25, 28, 31,
						33, 36, 40, 41, 49, 48, 46, 45, 56, 57,
						60, 65, 64
					};
				}

				return ToolbarsEventManager.afterEventIndexes;
			}
		}

		#endregion // AfterEventIndexes

		#endregion Static Data

		#region Constructor

		/// <summary>
		/// Constructor
		/// </summary>
		public ToolbarsEventManager(UltraToolbarsManager manager)
			: base(75)
		{

		}

		#endregion // Constructor

		#region Base Class Overrides

		#region InProgress
		/// <summary>
		/// Indicates if the event with the specified id is currently in progress.
		/// </summary>
		/// <param name="eventid"></param>
		/// <returns></returns>
		public bool InProgress(ToolbarEventIds eventid)
		{
			return base.InProgress((int)eventid);
		}
		#endregion //InProgress

		#region IncrementInProgress


		internal void IncrementInProgress(ToolbarEventIds eventid)
		{
			base.IncrementInProgress((int)eventid);
		}
		#endregion //IncrementInProgress

		#region DecrementInProgress


		internal void DecrementInProgress(ToolbarEventIds eventid)
		{
			base.DecrementInProgress((int)eventid);
		}
		#endregion //DecrementInProgress

		#region CanFireEvent
		/// <summary>
		/// Indicates whether it is valid to fire a specified event.
		/// </summary>
		/// <param name="eventid"></param>
		/// <returns></returns>
		internal bool CanFireEvent(ToolbarEventIds eventid)
		{
			return this.IsEnabled(eventid);
		}
		#endregion //CanFireEvent	
	
		#region IsEnabled

		/// <summary>
		/// Indicates if the event with the specified id is enabled.
		/// </summary>
		/// <param name="eventid"></param>
		/// <returns></returns>
		public bool IsEnabled(ToolbarEventIds eventid)
		{
			return base.IsEnabled((int)eventid);
		}
		#endregion //IsEnabled	

		#region SetEnabled

		/// <summary>
		/// Sets the specified events to the specified state.
		/// </summary>
		/// <param name="eventid"></param>
		/// <param name="enabled"></param>
		public void SetEnabled(ToolbarEventIds eventid, bool enabled)
		{
			base.SetEnabled( (int)eventid, enabled );
		}
		#endregion //SetEnabled	
	
		#region IsEnabled (EventGroups)

		/// <summary>
		/// Indicates if the specified group of events are enabled.
		/// </summary>
		/// <param name="group"></param>
		/// <returns></returns>
		public bool IsEnabled(EventGroups group)
		{
			switch(group)
			{
				case(EventGroups.AllEvents):
					return this.AllEventsEnabled;
				case(EventGroups.BeforeEvents):
					// This reports the enabled state of the whole before-group as the base
					// computes it from these indexes.
					return this.IsEnabled(ToolbarsEventManager.BeforeEventIndexes);
				case(EventGroups.AfterEvents):
					return this.IsEnabled(ToolbarsEventManager.AfterEventIndexes);

				default:
					// An unknown group asserts in debug builds and otherwise reports the group as
					// disabled.
					Debug.Assert(false, "Unknown EventGroups member encountered.");
					return false;
			}
		}
		#endregion //IsEnabled (EventGroups)

		#region SetEnabled (EventGroups)

		/// <summary>
		/// Sets the specified group of events to the specified state.
		/// </summary>
		/// <param name="group"></param>
		/// <param name="enabled"></param>
		public void SetEnabled(EventGroups group, bool enabled)
		{
			switch(group)
			{
				case(EventGroups.AllEvents):
					this.AllEventsEnabled = enabled;
					break;
				case(EventGroups.BeforeEvents):
					this.SetEnabled(ToolbarsEventManager.BeforeEventIndexes, enabled);
					break;
				case(EventGroups.AfterEvents):
					this.SetEnabled(ToolbarsEventManager.AfterEventIndexes, enabled);
					break;

				default:
					// An unknown group asserts in debug builds and otherwise changes nothing.
					Debug.Assert(false, "Unknown EventGroups member encountered.");
					break;
			}
		}
		#endregion //SetEnabled (EventGroups)

		#endregion Base Class Overrides
	}

	#endregion ToolbarsEventManager Class
}

namespace Infragistics.Win.UltraWinToolbars
{
	#region AfterMiniToolbarHiddenEventArgs

	/// <summary>
	/// Event arguments for the AfterMiniToolbarHidden event.
	/// </summary>
	[System.Runtime.InteropServices.ComVisible(true)]
	public class AfterMiniToolbarHiddenEventArgs : System.EventArgs
	{
		/// <summary>
		/// Constructs and initializes a new instance of the AfterMiniToolbarHiddenEventArgs
		/// </summary>
		public AfterMiniToolbarHiddenEventArgs()
		{
		}
	}

	#endregion // AfterMiniToolbarHiddenEventArgs

	#region AfterMiniToolbarShownEventArgs

	/// <summary>
	/// Event arguments for the AfterMiniToolbarShown event.
	/// </summary>
	[System.Runtime.InteropServices.ComVisible(true)]
	public class AfterMiniToolbarShownEventArgs : System.EventArgs
	{
		/// <summary>
		/// Constructs and initializes a new instance of the AfterMiniToolbarShownEventArgs
		/// </summary>
		public AfterMiniToolbarShownEventArgs()
		{
		}
	}

	#endregion // AfterMiniToolbarShownEventArgs

	#region AfterNavigationEventArgs

	/// <summary>
	/// Provides data for the AfterNavigation event.
	/// </summary>
	[System.Runtime.InteropServices.ComVisible(true)]
	public class AfterNavigationEventArgs : System.EventArgs
	{
		private NavigationHistoryItem currentItem;
		private NavigationSource source;

		/// <summary>
		/// Construct new instance of AfterNavigationEventArgs.
		/// </summary>
		public AfterNavigationEventArgs(NavigationHistoryItem currentItem, NavigationSource source)
		{
			this.currentItem = currentItem;
			this.source = source;
		}

		/// <summary>
		/// Gets the current history item.
		/// </summary>
		public NavigationHistoryItem CurrentItem
		{
			get { return this.currentItem; }
		}

		/// <summary>
		/// Returns the source that caused the navigation.
		/// </summary>
		public NavigationSource Source
		{
			get { return this.source; }
		}
	}

	#endregion // AfterNavigationEventArgs

	#region ToolEventArgs

	/// <summary>
	/// Event arguments used when an event has a tool.
	/// </summary>
	[System.Runtime.InteropServices.ComVisible(true)]
	public class ToolEventArgs : System.EventArgs
	{
		private ToolBase tool;

		/// <summary>
		/// Constructor method
		/// </summary>
		/// <param name="tool"></param>
		public ToolEventArgs(ToolBase tool)
		{
			this.tool = tool;
		}

		/// <summary>
		/// Returns the tool.
		/// </summary>
		public ToolBase Tool
		{
			// This returns the underlying tool, not the instance passed in. A null tool throws
			// here, unlike CancelableToolEventArgs, which returns null.
			get { return this.tool.UnderlyingTool; }
		}
	}

	#endregion // ToolEventArgs

	#region AfterToolDragEventArgs

	/// <summary>
	/// Event arguments for the <see cref="UltraToolbarsManager.AfterToolDrag"/> event
	/// </summary>
	[System.Runtime.InteropServices.ComVisible(true)]
	public class AfterToolDragEventArgs : ToolEventArgs
	{
		private ToolDragAction dragAction;


		/// <summary>
		/// Constructor method
		/// </summary>
		/// <param name="tool"></param>
		/// <param name="dragAction"></param>
		public AfterToolDragEventArgs( ToolBase tool, ToolDragAction dragAction ) : base( tool )
		{
			this.dragAction = dragAction;
		}

		/// <summary>
		/// Returns the type of action that was performed in the drag operation
		/// </summary>
		public ToolDragAction DragAction
		{
			get { return this.dragAction; }
		}
	}

	#endregion AfterToolDragEventArgs

	#region CancelableToolEventArgs

	/// <summary>
	/// Event arguments for events that may have a tool param and are cancelable.
	/// </summary>
	[System.Runtime.InteropServices.ComVisible(true)]
	public class CancelableToolEventArgs : System.ComponentModel.CancelEventArgs
	{
		private ToolBase tool;

		/// <summary>
		/// Constructor method
		/// </summary>
		/// <param name="tool"></param>
		public CancelableToolEventArgs(ToolBase tool)
		{
			this.tool = tool;
		}


		/// <summary>
		/// Returns the tool.
		/// </summary>
		public ToolBase Tool
		{ 
			get 
			{ 
				// A null tool is allowed and yields null. Otherwise the underlying tool is
				// returned.
				if (this.tool == null)
				{
					return null;
				}
				return this.tool.UnderlyingTool; 
			} 
		}
	}

	#endregion // CancelableToolEventArgs

	#region AfterToolExitEditModeEventArgs

	/// <summary>
	/// Event arguments for AfterToolExitEditMode event.
	/// </summary>
	[System.Runtime.InteropServices.ComVisible(true)]
	public class AfterToolExitEditModeEventArgs : CancelableToolEventArgs
	{
		/// <summary>
		/// Constructor method
		/// </summary>
		/// <param name="editorTool"></param>
		public AfterToolExitEditModeEventArgs(ToolBase editorTool) : base(editorTool)
		{
		}
	}

	#endregion // AfterToolExitEditModeEventArgs

	#region AfterToolEnterEditModeEventArgs

	/// <summary>
	/// Event arguments for AfterToolEnterEditMode event.
	/// </summary>
	[System.Runtime.InteropServices.ComVisible(true)]
	public class AfterToolEnterEditModeEventArgs : CancelableToolEventArgs
	{
		/// <summary>
		/// Constructor method.
		/// </summary>
		/// <param name="editorTool"></param>
		public AfterToolEnterEditModeEventArgs(ToolBase editorTool) : base(editorTool)
		{
		}
	}

	#endregion // AfterToolEnterEditModeEventArgs

	#region BeforeDisplayCustomizeDialogEventArgs

	/// <summary>
	/// Event arguments for BeforeDisplayCustomizeDialog event.
	/// </summary>
	[System.Runtime.InteropServices.ComVisible(true)]
	public class BeforeDisplayCustomizeDialogEventArgs : System.ComponentModel.CancelEventArgs
	{
		private Form customizerForm;

		/// <summary>
		/// Constructor method.
		/// </summary>
		/// <param name="customizerForm"></param>
		public BeforeDisplayCustomizeDialogEventArgs(Form customizerForm)
		{
			this.customizerForm = customizerForm;
		}

		/// <summary>
		/// Returns a reference to the Form that is about to be shown(which is the customizer dialog).
		/// </summary>
		public Form CustomizerForm
		{
			get { return this.customizerForm; }
		}
	}

	#endregion // BeforeDisplayCustomizeDialogEventArgs

	#region BeforeMiniToolbarShownEventArgs

	/// <summary>
	/// Event arguments for the BeforeMiniToolbarShown event.
	/// </summary>
	[System.Runtime.InteropServices.ComVisible(true)]
	public class BeforeMiniToolbarShownEventArgs : System.ComponentModel.CancelEventArgs
	{
		private PopupToolBase popupTool;
		private Control sourceControl;
		
		/// <summary>
		/// Constructs and initializes a new instance of the BeforeMiniToolbarShownEventArgs
		/// </summary>
		public BeforeMiniToolbarShownEventArgs(PopupToolBase popupTool, Control sourceControl)
		{
			this.popupTool = popupTool;
			this.sourceControl = sourceControl;
		}

		/// <summary>
		/// Gets the mini toolbar's popup tool.
		/// </summary>
		public PopupToolBase PopupTool
		{
			get { return this.popupTool; }
		}

		/// <summary>
		/// Gets the source control of the mouse-over event that triggered this event.
		/// </summary>
		public Control SourceControl
		{
			get { return this.sourceControl; }
		}
	}

	#endregion // BeforeMiniToolbarShownEventArgs

	#region BeforeNavigationEventArgs

	/// <summary>
	/// Provides data for the BeforeNavigation event.
	/// </summary>
	[System.Runtime.InteropServices.ComVisible(true)]
	public class BeforeNavigationEventArgs : System.ComponentModel.CancelEventArgs
	{
		private NavigationHistoryItem newItem;
		private NavigationHistoryItem currentItem;
		private NavigationSource source;

		/// <summary>
		/// Construct new instance of BeforeNavigationEventArgs.
		/// </summary>
		public BeforeNavigationEventArgs(NavigationHistoryItem currentItem, NavigationHistoryItem newItem, NavigationSource source)
		{
			this.currentItem = currentItem;
			this.newItem = newItem;
			this.source = source;
		}

		/// <summary>
		/// Gets the current history item.
		/// </summary>
		public NavigationHistoryItem CurrentItem
		{
			get { return this.currentItem; }
		}

		/// <summary>
		/// Gets the new history item.
		/// </summary>
		public NavigationHistoryItem NewItem
		{
			get { return this.newItem; }
		}

		/// <summary>
		/// Returns the source that caused the navigation.
		/// </summary>
		public NavigationSource Source
		{
			get { return this.source; }
		}
	}

	#endregion // BeforeNavigationEventArgs

	#region CancelableRibbonTabEventArgs

	/// <summary>
	/// Holds arguments for cancelable events related to <see cref="RibbonTab"/> instances.
	/// </summary>
	[System.Runtime.InteropServices.ComVisible(true)]
	public class CancelableRibbonTabEventArgs : CancelEventArgs
	{
		private RibbonTab tab;

		/// <summary>
		/// Initializes a new instance of <see cref="CancelableRibbonTabEventArgs"/>
		/// </summary>
		/// <param name="tab">The tab relating to the event.</param>
		public CancelableRibbonTabEventArgs(RibbonTab tab)
		{
			this.tab = tab;
		}

		/// <summary>
		/// Gets the tab relating to the event.
		/// </summary>
		public RibbonTab Tab { get { return this.tab; } }
	}

	#endregion // CancelableRibbonTabEventArgs

	#region BeforeRibbonTabSelectedEventArgs

	/// <summary>
	/// Holds arguments for <see cref="UltraToolbarsManager.BeforeRibbonTabSelected"/>.
	/// </summary>
	[System.Runtime.InteropServices.ComVisible(true)]
	public class BeforeRibbonTabSelectedEventArgs : CancelableRibbonTabEventArgs
	{
		/// <summary>
		/// Initializes a new instance of <see cref="BeforeRibbonTabSelectedEventArgs"/>
		/// </summary>
		/// <param name="tab">The tab relating to the event.</param>
		public BeforeRibbonTabSelectedEventArgs(RibbonTab tab)
			: base(tab)
		{
		}
	}

	#endregion // BeforeRibbonTabSelectedEventArgs

	#region BeforeRibbonTabDropDownEventArgs

	/// <summary>
	/// Holds arguments for <see cref="UltraToolbarsManager.BeforeRibbonTabDropDown"/>.
	/// </summary>
	[System.Runtime.InteropServices.ComVisible(true)]
	public class BeforeRibbonTabDropDownEventArgs : CancelableRibbonTabEventArgs
	{
		/// <summary>
		/// Initializes a new instance of <see cref="BeforeRibbonTabDropDownEventArgs"/>
		/// </summary>
		/// <param name="tab">The tab relating to the event.</param>
		public BeforeRibbonTabDropDownEventArgs(RibbonTab tab)
			: base(tab)
		{
		}
	}

	#endregion // BeforeRibbonTabDropDownEventArgs

	#region CancelableRibbonGroupEventArgs

	/// <summary>
	/// Holds arguments for cancelable events related to <see cref="RibbonGroup"/> instances.
	/// </summary>
	[System.Runtime.InteropServices.ComVisible(true)]
	public class CancelableRibbonGroupEventArgs : CancelEventArgs
	{
		private RibbonGroup group;

		/// <summary>
		/// Initializes a new instance of <see cref="CancelableRibbonGroupEventArgs"/>
		/// </summary>
		/// <param name="group">The group relating to the event.</param>
		public CancelableRibbonGroupEventArgs(RibbonGroup group)
		{
			this.group = group;
		}

		/// <summary>
		/// Gets the group relating to the event.
		/// </summary>
		public RibbonGroup Group { get { return this.group; } }
	}

	#endregion // CancelableRibbonGroupEventArgs

	#region BeforeRibbonGroupDropDownEventArgs

	/// <summary>
	/// Holds arguments for <see cref="UltraToolbarsManager.BeforeRibbonGroupDropDown"/>.
	/// </summary>
	[System.Runtime.InteropServices.ComVisible(true)]
	public class BeforeRibbonGroupDropDownEventArgs : CancelableRibbonGroupEventArgs
	{
		/// <summary>
		/// Initializes a new instance of <see cref="BeforeRibbonGroupDropDownEventArgs"/>
		/// </summary>
		/// <param name="group">The group relating to the event.</param>
		public BeforeRibbonGroupDropDownEventArgs(RibbonGroup group)
			: base(group)
		{
		}
	}

	#endregion // BeforeRibbonGroupDropDownEventArgs

	#region BeforeShortcutKeyProcessedEventArgs

	/// <summary>
	/// A specialized <see cref="CancelableToolEventArgs"/> for the <see cref="UltraToolbarsManager.BeforeShortcutKeyProcessed"/> event.
	/// </summary>
	[System.Runtime.InteropServices.ComVisible(true)]
	public class BeforeShortcutKeyProcessedEventArgs : CancelableToolEventArgs
	{
		/// <summary>
		/// Constructs and initializes a new instance of the  BeforeShortcutKeyProcessedEventArgs.
		/// </summary>
		/// <param name="tool">The tool associated with the keystroke about to be processed.</param>
		public BeforeShortcutKeyProcessedEventArgs(ToolBase tool) : base(tool) {}
	}

	#endregion // BeforeShortcutKeyProcessedEventArgs

	#region BeforeTaskPaneToolSelectedEventArgs

	/// <summary>
	/// Event arguments for BeforeTaskPaneToolSelected event.
	/// </summary>
	[System.Runtime.InteropServices.ComVisible(true)]
	public class BeforeTaskPaneToolSelectedEventArgs : CancelableToolEventArgs
	{
		private UltraTaskPaneToolbar taskPane;

		/// <summary>
		/// Constructs and initializes a new instance of the 
		/// BeforeTaskPaneToolSelectedEventArgs.
		/// </summary>
		/// <param name="toolBeingSelected">The tool in the TaskPane that is about to be selected.</param>
		/// <param name="toolbar">The task pane toolbar.</param>
		public BeforeTaskPaneToolSelectedEventArgs(ToolBase toolBeingSelected, UltraTaskPaneToolbar toolbar) : base(toolBeingSelected)
		{
			this.taskPane = toolbar;
		}

		/// <summary>
		/// Returns a reference to the <see cref="UltraTaskPaneToolbar"/> associated with the selected tool.
		/// </summary>
		public UltraTaskPaneToolbar TaskPaneToolbar
		{
			get { return this.taskPane; }
		}
	}

	#endregion // BeforeTaskPaneToolSelectedEventArgs

	#region BeforeToolbarListDropdownEventArgs

	/// <summary>
	/// Event arguments for BeforeToolbarListDropdown event.
	/// </summary>
	[System.Runtime.InteropServices.ComVisible(true)]
	public class BeforeToolbarListDropdownEventArgs : System.ComponentModel.CancelEventArgs
	{
		private Point screenPoint;
		private bool showLockToolbarsMenuItem;
		private bool showCustomizeMenuItem;
		private ToolBase tool;
		private bool showQuickAccessToolbarAddRemoveMenuItem;
		private bool showQuickAccessToolbarPositionMenuItem;
		private bool showMinimizeRibbonMenuItem;
		private bool showToolbarMenuItems;
		private bool showCustomizeRibbonMenuItem;

		private bool showCustomizeQuickAccessToolbarMenuItem;


		/// <summary>
		/// Constructs and initializes a new instance of the  BeforeToolbarListDropdownEventArgs
		/// </summary>
		public BeforeToolbarListDropdownEventArgs(Point screenPoint) : this(screenPoint, null) 
		{ 
		}

		/// <summary>
		/// Constructs and initializes a new instance of the  BeforeToolbarListDropdownEventArgs
		/// </summary>
		public BeforeToolbarListDropdownEventArgs(Point screenPoint, ToolBase tool)
		{
			this.screenPoint = screenPoint;
			// Only the customize and lock-toolbars items default to shown. All other menu items
			// default to hidden until a handler enables them.
			this.showCustomizeMenuItem = true;
			this.showLockToolbarsMenuItem = true;
			this.tool = tool;
		}


		/// <summary>
		/// Returns the location of the mouse where the user right-clicked.
		/// </summary>
		public Point ScreenPoint 
		{
			get { return this.screenPoint; }
		}

		/// <summary>
		/// Indicates whether or not to show the customize menu item.
		/// </summary>
		public bool ShowCustomizeMenuItem 
		{
			get { return this.showCustomizeMenuItem; }
			set { this.showCustomizeMenuItem = value; }
		}

		/// <summary>
		/// Indicates whether or not to show the lock toolbars menu item.
		/// </summary>
		public bool ShowLockToolbarsMenuItem 
		{
			get { return this.showLockToolbarsMenuItem; }
			set { this.showLockToolbarsMenuItem = value; }
		}

		/// <summary>
		/// Indicates whether or not to show the ToolbarMenuItems.
		/// </summary>
		public bool ShowToolbarMenuItems 
		{
			get { return this.showToolbarMenuItems; }
			set { this.showToolbarMenuItems = value; }
		}

		/// <summary>
		/// Indicates whether or not to show the quick access toolbar add/remove menu item.
		/// </summary>
		public bool ShowQuickAccessToolbarAddRemoveMenuItem 
		{
			get { return this.showQuickAccessToolbarAddRemoveMenuItem; }
			set { this.showQuickAccessToolbarAddRemoveMenuItem = value; }
		}

		/// <summary>
		/// Indicates whether or not to show the quick access toolbar position menu item.
		/// </summary>
		public bool ShowQuickAccessToolbarPositionMenuItem 
		{
			get { return this.showQuickAccessToolbarPositionMenuItem; }
			set { this.showQuickAccessToolbarPositionMenuItem = value; }
		}

		/// <summary>
		/// Indicates whether or not to show the minimize ribbon menu item.
		/// </summary>
		public bool ShowMinimizeRibbonMenuItem 
		{
			get { return this.showMinimizeRibbonMenuItem; }
			set { this.showMinimizeRibbonMenuItem = value; }
		}

		/// <summary>
		/// Returns the tool associated with the right-click action.
		/// </summary>
		public ToolBase Tool
		{
			get { return this.tool; }
		}

		/// <summary>
		/// Indicates whether or not to show the customize ribbon item.
		/// </summary>
		public bool ShowCustomizeRibbonMenuItem
		{
			get { return this.showCustomizeRibbonMenuItem; }
			set { this.showCustomizeRibbonMenuItem = value; }
		}

		/// <summary>
		/// Indicates whether or not to show the customize quick access toolbar
		/// menu item.
		/// </summary>
		public bool ShowCustomizeQuickAccessToolbarMenuItem
		{
			get { return this.showCustomizeQuickAccessToolbarMenuItem; }
			set { this.showCustomizeQuickAccessToolbarMenuItem = value; }
		}
	}

	#endregion // BeforeToolbarListDropdownEventArgs
}
