using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Drawing;
using System.ComponentModel;
using System.Runtime.Serialization;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.Security;
using System.Security.Permissions;
using Infragistics.Shared.Serialization;
using Infragistics.Shared;

namespace Infragistics.Win.UltraWinToolbars
{
	/// <summary>
	/// Provides properties and methods used to control an <see cref="ApplicationMenu"/>.
	/// </summary>
	[System.Runtime.InteropServices.ComVisible(true)]
	[Serializable]
    [TypeConverter(typeof(ExpandableObjectConverter))]
	public abstract class ApplicationMenuBase : SubObjectBase, ISerializable, IKeyTipProvider, IKeyTipContainer
	{
		#region Private Members

		/// <summary>
		/// Default KeyTip.
		/// </summary>
		private const string DefaultKeyTip = null;

		internal Ribbon ribbon;
		private Point offsetFromButton;
		private ApplicationMenuAgentBase menuAgent;

		private string keyTip;

		private string toolTipText = string.Empty;
		private string toolTipTextFormatted = string.Empty;
		private string toolTipTitle = string.Empty;

		#endregion //Private Members	

		#region Constructor

		internal ApplicationMenuBase(Ribbon ribbon)
		{
			this.Initialize(ribbon);
		}

		/// <summary>
		/// Deserializes the save state of an <see cref="ApplicationMenuBase"/>.
		/// </summary>
		[SuppressMessage("Microsoft.Usage", "CA1801:ReviewUnusedParameters", MessageId = "context", Justification = "Consistent with other controls. We may need this parameter in the future.")]
		protected ApplicationMenuBase(SerializationInfo info, StreamingContext context)
		{
			// Only entries that were written are present, because GetObjectData skips empty
			// strings and the default key tip. Fields without an entry keep their initializers:
			// empty strings for the tooltips and null for the key tip. Unknown names other than
			// the tag are ignored.
			foreach (SerializationEntry entry in info)
			{
				string name = entry.Name;
				switch (name)
				{
					case "ToolTipText":
						this.toolTipText = (string)Utils.DeserializeProperty(entry, typeof(string), this.toolTipText);
						break;
					case "ToolTipTextFormatted":
						this.toolTipTextFormatted = (string)Utils.DeserializeProperty(entry, typeof(string), this.toolTipTextFormatted);
						break;
					case "ToolTipTitle":
						this.toolTipTitle = (string)Utils.DeserializeProperty(entry, typeof(string), this.toolTipTitle);
						break;

					case "KeyTip": this.keyTip = (string)Utils.DeserializeProperty(entry, typeof(string), this.keyTip); break;

					default:
						if (name == TagSerializationName)
							this.DeserializeTag(entry);
						break;
				}
			}
		}

		#endregion //Constructor

		#region Public Properties

		#region KeyTip

		/// <summary>
		/// Gets or sets the string to display when displaying the keytip for this element.
		/// </summary>
		/// <remarks>
		/// <para class="note"><b>Note: </b></para>
		/// <para>The setter will throw an exception if the set value is a space character (' ') or if the string contains escaped mnemonics, which are ampersands ('&amp;') that are not followed by another ampersand ("&amp;&amp;") or the mnemonic character.</para>
		/// </remarks>
		[LocalizedDescription("LD_ApplicationMenu_P_KeyTip")]
		[LocalizedCategory("LC_Data")]
		[Localizable(true)]
		[DefaultValue(DefaultKeyTip)]
		public string KeyTip
		{
			get { return this.keyTip; }
			set
			{
				// Validation runs before the comparison, so an invalid value throws and the stored
				// key tip is not changed. ValidateKeyTip takes the value by ref and may hand back
				// an adjusted string, which is what gets compared and stored.
				ToolbarsManagerUtilities.ValidateKeyTip(ref value);

				// A change notification is raised only when the value really changes.
				if (value != this.keyTip)
				{
					this.keyTip = value;
					this.NotifyPropChange(PropertyIds.KeyTip);
				}
			}
		}

		#endregion //KeyTip

		#region Ribbon

		/// <summary>
		/// Gets the <see cref="Ribbon"/> that contains this application menu.
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public Ribbon Ribbon
		{
			get { return this.ribbon; }
		}

		#endregion // Ribbon

		#region ToolTipTitle

		/// <summary>
		/// Returns or sets the optional bolded text string to display at the top of the ToolTip of the application menu.
		/// </summary>
		[LocalizedDescription("LD_ApplicationMenu_P_ToolTipTitle")]
		[LocalizedCategory("LC_Data")]
		[Localizable(true)]
		[DefaultValue("")]
		public string ToolTipTitle
		{
			get
			{
				return this.toolTipTitle;
			}
			set
			{
				// Null is stored as an empty string, so the getter never returns null and
				// ShouldSerialize treats null the same as the default.
				if (null == value)
					value = string.Empty;

				if (value != this.toolTipTitle)
				{
					this.toolTipTitle = value;

					this.NotifyPropChange(PropertyIds.ToolTipTitle);
				}
			}
		}

		#endregion // ToolTipTitle

		#region ToolTipTextFormatted

		/// <summary>
		/// Returns or sets the optional formatted (HTML) text string to display in the ToolTip after the plain text.
		/// </summary>
		/// <remarks>
		/// <p class="body">The <see cref="ApplicationMenuBase.ToolTipText">ToolTipText</see> property is displayed as plain text, and the ToolTipTextFormatted
		/// string is appended to this.</p>
		/// <p class="body">See the <see cref="ControlUtilities.RenderFormattedText(Graphics, Rectangle, string, Font, Color, Image, Color, Point[], bool, bool, bool, bool, ContentAlignment, HAlign)">ControlUtilities.RenderFormattedText</see>
		/// method for more information about the formatting supported by this property.</p>
		/// </remarks>
		[LocalizedDescription("LD_ApplicationMenu_P_ToolTipTextFormatted")]
		[LocalizedCategory("LC_Data")]
		[Localizable(true)]
		[DefaultValue("")]
		[Editor("Infragistics.Win.FormattedLinkLabel.Design.FormattedTextUITypeEditor, " +
			"Infragistics4.Win.v14.2.Design, Version=14.2.20142.2034, Culture=neutral, PublicKeyToken=7dd5c3163f2cd0cb", typeof(System.Drawing.Design.UITypeEditor))]
        public string ToolTipTextFormatted
		{
			get { return this.toolTipTextFormatted; }
			set 
			{
				// Null is stored as an empty string, the same as for ToolTipTitle.
				if (null == value)
					value = string.Empty;

				if (value != this.toolTipTextFormatted)
				{
					this.toolTipTextFormatted = value;

					this.NotifyPropChange(PropertyIds.ToolTipTextFormatted);
				}
			}
		}

		#endregion // ToolTipTextFormatted

		#region ToolTipText

		/// <summary>
		/// Returns or sets the plain testing string string to display in the tooltip display for the application menu.
		/// </summary>
		[LocalizedDescription("LD_ApplicationMenu_P_ToolTipText")]
		[LocalizedCategory("LC_Data")]
		[Localizable(true)]
		[DefaultValue("")]
		public string ToolTipText
		{
			get { return this.toolTipText; }
			set 
			{
				// Null is stored as an empty string, the same as for ToolTipTitle.
				if (null == value)
					value = string.Empty;

				if (value != this.toolTipText)
				{
					this.toolTipText = value;

					this.NotifyPropChange(PropertyIds.ToolTipText);
				}
			}
		}

		#endregion // ToolTipText

		#endregion //Public Properties	
        
		#region Internal/Private Properties

		internal abstract FileMenuStyle FileMenuStyle { get; }
		internal bool HasMenuAgent { get { return null != this.menuAgent; } }		
		internal int HeaderHeight
		{
			get
			{
				// Fluent, and any style not listed, uses a fixed header of 14.
				switch (this.Ribbon.Style)
				{
					case RibbonStyle.Fluent:
						return 14;

					case RibbonStyle.Scenic:
					case RibbonStyle.Office2010:
					case RibbonStyle.Office2013:
						// The metrics height is used only when a ribbon is set; 24 is the
						// fallback.
						return this.Ribbon != null
							? this.Ribbon.Metrics.TabItemAreaElementHeight
							: 24;
				}

				return 14;
			}
		}

		internal bool IsMenuAgentCreated { get { return null != this.menuAgent; } }
		internal bool IsOpening { get { return this.menuAgent != null && this.menuAgent.IsOpening; } }

		/// <summary>
		/// Gets the <see cref="MenuAgent"/>.
		/// </summary>
		internal ApplicationMenuAgentBase MenuAgent
		{
			get
			{
				// The agent is created on first access and its drop-down contents are filled right
				// away, so every caller of MenuAgent gets a populated agent. Reading this property
				// therefore has side effects; use HasMenuAgent or IsMenuAgentCreated to test for
				// an agent without creating one.
				if (null == this.menuAgent)
				{
					this.menuAgent = this.CreateMenuAgent();
					this.RefreshDropDownContents();
				}
				return this.menuAgent;
			}
		}
		internal Point OffsetFromButton
		{
			get
			{
				// Styles not listed fall back to the Fluent offset. Office2013 places the menu
				// with no offset, and only Scenic and Office2010 use the stored value, so a value
				// set through the setter has no effect under other styles.
				switch (this.Ribbon.Style)
				{
					case RibbonStyle.Fluent:
						return ApplicationMenu.FluentOffsetFromButton;
					case RibbonStyle.Scenic:
					case RibbonStyle.Office2010:
						return this.offsetFromButton;

					case RibbonStyle.Office2013:
						return Point.Empty;
				}

				return ApplicationMenu.FluentOffsetFromButton;
			}

			set { this.offsetFromButton = value; }
		}

		internal virtual bool ShouldShowToolTipOnFileMenuButton { get { return true; } }

		#endregion //Internal/Private Properties

		#region Public Properties

		#region IsOpen

		/// <summary>
		/// Gets a value indicating if the application menu dropdown is open.
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public bool IsOpen
		{
			get
			{
				return menuAgent != null && menuAgent.IsOpen;
			}
		}

		#endregion IsOpen

		#endregion // Public Properties

		#region Methods

		#region Public Methods

		/// <summary>
		/// Resets all properties to their default values.
		/// </summary>
		public virtual void Reset()
		{
			this.ResetTag();
			// The chained assignment sets all three values to an empty string. The formatted text
			// is assigned to the field directly, not through its property.
			this.ToolTipText = this.toolTipTextFormatted = this.ToolTipTitle = string.Empty;

			this.KeyTip = ApplicationMenuBase.DefaultKeyTip;
		}

		/// <summary>
		/// Returns true if any of the properties have been changed from their default values.
		/// </summary>
		/// <returns>True if a property has been set</returns>
		public virtual bool ShouldSerialize()
		{
			// Mirrors the conditions in GetObjectData: this returns true exactly when at least one
			// value would be written.
			return this.ShouldSerializeTag() || 
				(this.toolTipText != null && this.toolTipText.Length > 0) ||
				(this.toolTipTextFormatted != null && this.toolTipTextFormatted.Length > 0) ||
				(this.toolTipTitle != null && this.toolTipTitle.Length > 0) ||

				this.keyTip != DefaultKeyTip;
		}

		/// <summary>
		/// Drops down the popup associated with this tool if any.
		/// </summary>
		public virtual void DropDown()
		{
			// Each derived menu serves one file menu style. When the ribbon resolves to a
			// different style, this menu is not the one shown, so the call does nothing.
			if (this.Ribbon.FileMenuStyleResolved != this.FileMenuStyle)
				return;

			if (!this.IsOpen)
				this.MenuAgent.DropDown();
		}

		#region CloseUp

		/// <summary>
		/// Closes the dropdown is it is open.
		/// </summary>
		public virtual void CloseUp()
		{
			// The same style check as DropDown: a menu whose style is not the resolved one is left
			// alone.
			if (this.Ribbon.FileMenuStyleResolved != this.FileMenuStyle)
				return;

			if (this.IsOpen)
				this.MenuAgent.CloseDropDown(false);
		}

		#endregion CloseUp

		#endregion //Public Methods	
        
		#region Internal Methods

		internal void AddMenuItemsToCollection(MenuItemsCollection menuItems, ToolsCollection tools, MenuItemBase[] oldMenuItems)
		{
			// Without an agent there is no drop-down to fill. The collection is left untouched,
			// not cleared.
			if (this.menuAgent == null)
				return;
            
			// Clearing the items will disassociate the menu item from the 
			// right pane tool it is hooked to, remove the hookup.
			//
			menuItems.Clear();

			ToolbarsManagerUtilities.PopulateMenuItemsCollection(menuItems, tools, oldMenuItems);
		}

		internal void BringIntoView(ToolBase tool)
		{
			if (!this.IsOpen)
			{
				// Opening can fail, for example when the file menu style does not allow it, so
				// IsOpen is checked again and nothing is activated unless the menu actually
				// opened.
				this.MenuAgent.DropDown();

				if (!this.IsOpen)
					return;
			}

			// Tools owned by a toolbar have no menu item in the drop-down, so there is nothing to
			// activate.
			if (tool.OwnerIsToolbarInternal)
				return;

			MenuItemBase menuItem = this.MenuAgent.GetMenuItemFromTool(tool);

			if (null == menuItem)
				return;

			// Activating the item that is already active is skipped.
			if (menuItem == this.MenuAgent.ActiveMenuItem)
				return;

			this.MenuAgent.ActivateMenuItem(menuItem);
		}

		internal virtual void CloseDropDown()
		{
			if (null != this.menuAgent)
				this.menuAgent.CloseDropDown(false);
		}

		internal abstract ApplicationMenuAgentBase CreateMenuAgent();

		#region GetKeyTipProviders

		internal virtual List<IKeyTipProvider> GetKeyTipProviders()
		{
			return new List<IKeyTipProvider>();
		}

		#endregion // GetKeyTipProviders

		internal virtual void HookupAllSubObjects()
		{
		}

		internal virtual void Initialize(Ribbon ribbon)
		{
			this.ribbon = ribbon;
		}

		internal virtual void RefreshDropDownContents()
		{
		}
		internal virtual void RefreshDropDownIfToolsWereChanged()
		{
		}
		internal virtual void ResetDropDownVersion()
		{
		}

		#endregion //Internal Methods

		#region Protected Methods

		/// <summary>
		/// Serializes this <see cref="ApplicationMenu"/> into the provided SerializationInfo object.
		/// </summary>
		/// <param name="info">Object that contains all the information needed to serialize this <see cref="ApplicationMenu"/></param>
		/// <param name="context">Represents the source and destination of a given serialized stream</param>
		[SuppressMessage("Microsoft.Usage", "CA1801:ReviewUnusedParameters", MessageId = "context", Justification = "Consistent with other controls. We may need this parameter in the future.")]
		[SecurityPermission(SecurityAction.LinkDemand, Flags = SecurityPermissionFlag.SerializationFormatter)]
		protected virtual void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			// Empty or default values are not written, which keeps the stream small. The
			// deserializing constructor restores them through its field initializers.
			if (this.keyTip != DefaultKeyTip)
				Utils.SerializeProperty(info, "KeyTip", this.keyTip);

			if (null != this.toolTipText && this.toolTipText.Length > 0)
				Utils.SerializeProperty(info, "ToolTipText", this.toolTipText);

			if (null != this.toolTipTextFormatted && this.toolTipTextFormatted.Length > 0)
				Utils.SerializeProperty(info, "ToolTipTextFormatted", this.toolTipTextFormatted);

			if (null != this.toolTipTitle && this.toolTipTitle.Length > 0)
				Utils.SerializeProperty(info, "ToolTipTitle", this.toolTipTitle);

			this.SerializeTag(info);
		}


		#endregion //Protected Methods		

		#region Private Methods

		protected bool IsToolActive(ToolBase tool)
		{
			PopupMenuTool popupTool = tool as PopupMenuTool;

			if (popupTool != null)
			{
				// For a popup menu tool, the active-draw helper alone decides the result.
				if (popupTool.GetDrawAsActiveHelper(false))
				{
					return true;
				}
			}
			else if (tool.DrawAsActive)
			{
				// For other tools drawn as active, the tool also counts as active when it has no
				// menu item, or when its menu item is the active one.
				MenuItemBase menuItem = this.MenuAgent.GetMenuItemFromTool(tool);

				if (menuItem == null || menuItem.IsActive)
				{
					return true;
				}
			}

			return false;
		}

		#endregion //Private Methods	

		#endregion //Methods

		#region IKeyTipProvider Members

		bool IKeyTipProvider.Activate()
		{
			// The menu is already open, so activation counts as done without changing focus.
			if (this.IsOpen)
				return true;

			// Focus the application menu.
			this.Ribbon.SetItemWithFocus(new RibbonItem(RibbonItemType.ApplicationMenu, this));

			// Activate the application menu.
			this.MenuAgent.DropDown();

			// Return if the application menu was successfully opened.
			return this.IsOpen;
		}

		ContentAlignment IKeyTipProvider.Alignment
		{
			get
			{
				// Scenic anchors the key tip at the top left; every other style centres it.
				switch (this.Ribbon.Style)
				{
					case RibbonStyle.Fluent:
						return ContentAlignment.MiddleCenter;

					case RibbonStyle.Scenic:
						return ContentAlignment.TopLeft;
				}

				return ContentAlignment.MiddleCenter;
			}
		}

		string IKeyTipProvider.AutoGeneratePrefix 
		{ get { return null; } }

		string IKeyTipProvider.Caption 
		{ get { return null; } }

		bool IKeyTipProvider.DeactivateParentContainersOnActivate 
		{ get { return true; } }

		bool IKeyTipProvider.Equals(IKeyTipProvider provider)
		{
			// This compares references, so only this same menu instance counts as equal.
			return this == provider;
		}

		IKeyTipContainer IKeyTipProvider.GetContainer()
		{
			return this;
		}

		/// <summary>
		/// Reading this may create the menu agent as a side effect.
		/// </summary>
		bool IKeyTipProvider.IsEnabled 
		{ get { return this.MenuAgent.OkToDropDown; } }

		bool IKeyTipProvider.IsVisible 
		{ get { return true; } }

		string IKeyTipProvider.KeyTipValue
		{
			get
			{ 
				// An explicit key tip wins. Otherwise a localized default is used only when the
				// toolbars manager auto-generates key tips, and null means no key tip is shown.
				if (this.keyTip != null && this.keyTip.Length > 0)
					return this.keyTip;

				if (this.Ribbon.ToolbarsManager.AutoGenerateKeyTipsResolved)
					return SR.GetString("ApplicationMenuDefaultKeyTip");

				return null;
			}
		}

		Point IKeyTipProvider.Location
		{
			get
			{
				UIElement appMenuButtonUIElement = this.Ribbon.ToolbarsManager.GetUIElement(
					typeof(ApplicationMenuButtonUIElementBase), null );

				// Without a button element there is no position, so Point.Empty is returned.
				if (appMenuButtonUIElement == null)
					return Point.Empty;

				// The button rectangle is converted to screen coordinates because key tip
				// locations are screen points. For example, a button at screen (10,20) to (50,60)
				// gives (30,40), its centre, or (30,60), the bottom centre, under Office2010 and
				// Office2013.
				Rectangle centerScreen = appMenuButtonUIElement.Control.RectangleToScreen(appMenuButtonUIElement.Rect);

				RibbonStyle ribbonStyle = this.Ribbon.Style;
				if (ribbonStyle == RibbonStyle.Office2010 || ribbonStyle == RibbonStyle.Office2013)
					return new Point(
						(centerScreen.Left + centerScreen.Right) / 2,
						centerScreen.Bottom);

				return new Point(
					(centerScreen.Left + centerScreen.Right) / 2,
					(centerScreen.Top + centerScreen.Bottom) / 2);
			}
		}

		char IKeyTipProvider.Mnemonic
		{ get { return '\0'; } }

		Control IKeyTipProvider.OwningControl
		{
			get 
			{
				if (this.Ribbon == null)
					return null;

				return this.Ribbon.RibbonContainer;
			}
		}

		#endregion // IKeyTipProvider Members

		#region IKeyTipContainer Members

		void IKeyTipContainer.Deactivate()
		{
			// Both flags are false, matching how CloseDropDown is called elsewhere in this class.
			this.MenuAgent.CloseDropDown(false, false);
		}

		IKeyTipProvider[] IKeyTipContainer.GetKeyTipProviders()
		{
			// Derived menus supply their providers through the virtual GetKeyTipProviders. The
			// base returns an empty list, so a new array is always returned, empty in the base
			// class.
			List<IKeyTipProvider> providers = new List<IKeyTipProvider>();

			// Use new GetKeyTipProviders method so we can put logic in derrived members to get the right providers.
			providers.AddRange(this.GetKeyTipProviders());

			return providers.ToArray();
		}

		/// <summary>
		/// The menu's items get their own key tips instead of reusing those of the ribbon.
		/// </summary>
		bool IKeyTipContainer.ReuseParentKeyTips
		{ get { return false; } }

		#endregion // IKeyTipContainer Members

		#region ISerializable interface

		[SecurityPermission(SecurityAction.LinkDemand, Flags = SecurityPermissionFlag.SerializationFormatter)]
		void ISerializable.GetObjectData(SerializationInfo info, StreamingContext context)
		{
			// This explicit interface member forwards to the protected virtual method, so derived
			// menus can add their own values by overriding that method.
			this.GetObjectData(info, context);
		}

		#endregion
	}
}
