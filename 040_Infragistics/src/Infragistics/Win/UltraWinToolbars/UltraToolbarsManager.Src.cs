using System;
using System.Text;
using System.Data;
using System.Diagnostics;
using System.Reflection;
using System.Runtime.InteropServices;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.ComponentModel.Design.Serialization;
using System.Configuration;
using System.Configuration.Install;
using System.Drawing;
using System.Drawing.Design;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using System.Windows.Automation.Peers;
using System.Windows.Automation.Provider;
using System.Windows.Automation;

using Infragistics.Shared;
using Infragistics.Win.Layout;
using Infragistics.Win.AppStyling;

using Infragistics.Win.UltraWinToolbars;


using System.Security.Permissions;
using System.Security;

namespace Infragistics.Win.UltraWinToolbars
{
	/// <summary>
	/// Component which monitors input and dispatches events to registered <see cref="Infragistics.Win.UltraWinToolbars.ITool">tools</see>
	/// </summary>
	public partial class UltraToolbarsManager : 
		UltraComponentControlManagerBase,
		IUltraLicensedComponent,
		System.ComponentModel.ISupportInitialize,
		IToolsCollectionOwner,
		IExtenderProvider,

		IMessageFilter,
		IImageListProvider,
		IPopupItemProvider,
		IToolbarsManager,
		Infragistics.Shared.Serialization.ICodeDomSerializableEX,
		Infragistics.Shared.Serialization.ICodeDomSerializable,
		IValidatorClient,
		IPersistComponentSettings,
		IHandleUserPreferenceChanged
	{
		/// <summary>
		/// Returns the transparency color to use for transparent toolbar images
		/// </summary>
		internal Color ImageTransparentColorResolved
		{
			get
			{
				object val;

				// The resolved value is cached by StyleUtils; Color.Empty in ImageTransparentColor
				// counts as "not set" and falls back to the default transparent colour.
				if ( !StyleUtils.GetCachedPropertyVal( this, StyleUtils.CustomProperty.ImageTransparentColor, out val ) )
				{
					Color imageTransparentColor = this.ImageTransparentColor;

					object defaultTransparentColor = this.defaultImageTransparentColor;

					val = StyleUtils.CachePropertyValue( this, StyleUtils.CustomProperty.ImageTransparentColor, imageTransparentColor, Color.Empty, defaultTransparentColor );
				}

				return (Color)val;
			}
		}


		/// <summary>
		/// Indicates if support for rendering rounded form borders and showing glass areas is enabled.
		/// </summary>
		/// <remarks>
		/// <para class="body">Glass effects are still not enabled unless the form is at the top of the z-order (i.e. not under another form).</para>
		/// <para class="body">Under Windows Vista if this property is true (the default value) and a form being managed by a Toolbars Manager instance is located at the top of the z-order then glass effects are enabled if possible.</para>
		/// <para class="body">When glass effects are enabled then rounded corners are not rendered when the form is maximized.</para>
		/// <para class="body">In addition on the Vista platform the CloseBoxBorderAppearance handles showing glass elements above the closebox so there is no need to use the Close box suppresor.</para>
		/// </remarks>
		[DefaultValue(true)]
		[LocalizedDescription("LD_UltraToolbarsManager_P_IsGlassSupported")]
		[LocalizedCategory("LC_Behavior")]
		public bool IsGlassSupported
		{
			get
			{
				return this.isGlassSupported;
			}
			set
			{
				if (this.isGlassSupported != value)
				{
					this.isGlassSupported = value;

					this.SynchronizeToolbarFormBorderStyle();


					// The main form's handle is recreated only when a glass area exists, since the
					// glass frame has to be applied to a fresh window handle.
					if (this.HasGlassArea)
					{
						Form mainForm = this.DockWithinContainer as Form;

						if (mainForm != null)
						{
							this.ForceRecreateHandle(mainForm);
						}

						this.RefreshGlass();
					}

					// The navigation toolbar refreshes its own glass whether or not the form has a
					// glass area.
					if (this.HasNavigationToolbar)
						this.NavigationToolbar.RefreshGlass();

					this.NotifyPropChange(PropertyIds.IsGlassSupported);
				}
			}
		}

		/// <summary>
		/// Indicates whether users are allowed to change the size and position of toolbars that are in a dockable area associated with this ToolbarsManager at run time.
		/// </summary>
		[LocalizedDescription("LD_UltraToolbarsManager_P_LockToolbars")]
		[LocalizedCategory("LC_Behavior")]
		public bool LockToolbars
		{
			get
			{
				return this.lockToolbars;
			}
			set
			{
				if (value != this.lockToolbars)
				{
					this.lockToolbars = value;
					this.NotifyPropChange(PropertyIds.LockToolbars);
				}
			}
		}

		/// <summary>
		/// Returns whether the property should be serialized
		/// </summary>
		protected bool ShouldSerializeLockToolbars()
		{
			// Serialized only when true, so false is the default.
			return this.lockToolbars;
		}

		/// <summary>
		/// Resets the property to its default value
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetLockToolbars()
		{
			this.LockToolbars = false;
		}

		/// <summary>
		/// Returns or sets whether the tools can be merged with the MainMenu tools of an MdiParent instance or for private tools. 
		/// </summary>
		/// <remarks>
		/// <p class="body">Tools can be merged only if the MdiMergeable property is set to true. Only UltraToolbarTools and StateButtonTools can be merged.</p>
		/// <p class="note"><b>Note:</b> Setting this property to true for the MdiParent instance will throw an <see cref="InvalidOperationException"/>. Moreover, you can set the MdiMergeable property only before the tools in the ToolbarsManager are merged. The merge is performed the first time an MDI form gets activated (focus is set to it). If you try and set this property after the merge occurred then an <see cref="InvalidOperationException"/> is thrown.</p>
		/// </remarks>
		[LocalizedDescription("LD_UltraToolbarsManager_P_MdiMergeable")]
		[LocalizedCategory("LC_Behavior")]
		public bool MdiMergeable
		{
			get
			{
				return this.mdiMergeable;
			}
			set
			{
				// ignore if the values are the same
				if (value != this.mdiMergeable)
				{
					// We want to throw the exception if this control has been initialized and we've
					// been merged into another manager at least once. To do that we have keep
					// track of whether we've been merged using the hasBeenMergedAtLeastOnce property.
					//
					if (this.Initialized && this.hasBeenMergedAtLeastOnce)
					{
						// throw an invalid operation exception
						throw new InvalidOperationException(SR.GetString("LER_Exception_14"));
					}
					else
					{
						this.mdiMergeable = value;
						this.NotifyPropChange(PropertyIds.MdiMergeable);
					}

				} // end if values are the different
			}
		}

		/// <summary>
		/// Returns whether the property should be serialized
		/// </summary>
		protected bool ShouldSerializeMdiMergeable()
		{
			// Serialized only when false, so true is the default that is left out of the designer
			// code.
			return !this.mdiMergeable;
		}

		/// <summary>
		/// Resets the property to its default value
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetMdiMergeable()
		{
			this.MdiMergeable = true;
		}


		/// <summary>
		/// Returns or sets another UltraTooolbarsManager that serves as the primary manager that this ToolbarsManager is to be merged with. Passing the main window of the MDI application (Form object whose IsMdiContainer property is true) is not valid as merge information comes from the active child window.
		/// </summary>
		/// <remarks>
		/// <p class="body">ToolbarsManager designates itself as MdiParent by setting itself for the MdiParentManager properties of all the ToolbarsManagers that need to be merged with it. The value set to this property is lost as soon as the manager is disposed.</p>
		/// <p class="body">Attempting to set the MdiParentManager of a manager to itself will cause an <see cref="InvalidOperationException"/> to be thrown.</p>
		/// <p class="body">Use the ActiveMdiChildManager to determine which ToolbarsManager is currently being active. ActiveMdiChildManager is updated whenever a new child becomes the active window. The child windows in MDI apps are set up to automatically merge their tools with the main form by having their manager instances merge with the manager of the main form.</p>
		/// <p class="body">In order for ToolbarsManager to determine which tools are to be merged with which, it uses the keys to match up. The key values are determined from the ToolbarsManager.Tools collection. For instance, lets say if ToolbarsManager (TBM) A has the following tools in the Tools collection for three toolbars associated with it: NewCommand, OpenCommand and SaveCommand, and lets say if ToolbarsManager B has NewCommand, OpenCommand and SettingsCommand. Assuming A is set as the MdiParent of B, then NewCommand and OpenCommand of B will be merged with NewCommand and OpenCommand tools rresepctively from A and SettingsCommand tool from B will be placed in the Merged tools area. The key values do not matter, although they have to match up between A and B for the them to be merged with the equivalent tools. If you have multiple tools (for instance in a list) in the Tools collections that have their MdiMerable properties set to true but cannot be merged, you may set MergeFailAction property of ToolbarsManager B to cause specific action to take place for such tools.</p>
		/// <p class="note"><b>Note:</b> Setting this property after the ToolbarsManager has been initialized will result in an <see cref="InvalidOperationException"/> being thrown.</p>
		/// <p class="note"><b>Note:</b> ToolbarsManager B's MdiMergeable property must be set to true in order for the Tools in this ToolbarsManager to be merged with the ones from ToolbarsManager A. Otherwise, an <see cref="InvalidOperationException"/> exception will be thrown.</p>
		/// </remarks>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable(false)]
		public UltraToolbarsManager MdiParentManager
		{
			get
			{
				// Reading the parent manager demands permission over all windows; setting it goes
				// through the internal property without that demand.
				UIPermission pmn = new UIPermission( UIPermissionWindow.AllWindows );
				pmn.Demand( );

				return this.MdiParentManagerInternal;
			}
			set
			{
				this.MdiParentManagerInternal = value;
			}
		}

		internal UltraToolbarsManager MdiParentManagerInternal
		{
			get
			{
				return this.mdiParentManager;
			}
			set
			{
				// Setting the same value again does nothing, so none of the checks below run for
				// it.
				if ( value != this.mdiParentManager )
				{
					if (value == this)
					{
						throw new System.InvalidOperationException( SR.GetString("LE_V2_Exception_119") );
					}

					// if a manager is mdi mergeable then it cannot be merged into another 
					// ultra manager.
					//
					if ( this.mdiMergeable )
					{
						throw new System.InvalidOperationException( SR.GetString("LE_V2_Exception_118") );
					}

					if (null != this.mdiParentManager)
					{
						// Unlinking from a parent that is MdiMergeable throws, so once attached to
						// a mergeable parent the link cannot be changed or cleared.
						if (this.mdiParentManager.MdiMergeable)
						{
							// throw an invalid operation exception
							throw new InvalidOperationException( SR.GetString("LE_V2_Exception_118") );
						}

						// The old parent's active child is cleared before the new parent's is set,
						// so each parent points to at most this one child at a time.
						this.mdiParentManager.ActiveMdiChildManager = null;
					}

					this.mdiParentManager = value;

					if (null != value)
					{
						value.ActiveMdiChildManager = this;
					}
				}
			}
		}

		/// <summary>
		/// Controls how do menus animate when they are displayed.
		/// </summary>
		[LocalizedDescription("LD_UltraToolbarsManager_P_MenuAnimationStyle")]
		[LocalizedCategory("LC_Appearance")]
		public MenuAnimationStyle MenuAnimationStyle
		{
			get
			{
				return this.menuAnimationStyle;
			}
			set
			{
				if (this.menuAnimationStyle != value)
				{
					// Undefined enum values are rejected, and only after the equality check, so
					// assigning the current value never throws.
					if (!Enum.IsDefined(typeof(MenuAnimationStyle), value))
					{
						throw new InvalidEnumArgumentException(SR.GetString("LE_V2_Exception_99"));
					}

					this.menuAnimationStyle = value;
					this.NotifyPropChange(PropertyIds.MenuAnimationStyle);
				}
			}
		}

		/// <summary>
		/// Returns whether the property should be serialized
		/// </summary>
		protected internal bool ShouldSerializeMenuAnimationStyle()
		{
			// None is the default, so it is left out of serialization.
			return !(this.menuAnimationStyle == Infragistics.Win.UltraWinToolbars.MenuAnimationStyle.None);
		}

		/// <summary>
		/// Resets the property to its default value
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetMenuAnimationStyle()
		{
			this.MenuAnimationStyle = Infragistics.Win.UltraWinToolbars.MenuAnimationStyle.None;
		}


		/// <summary>
		/// Provides access to various settings such as the MenuStyle, ImageTransparency, ShowFontInToolTips...
		/// Menu Setting are used on context menus.
		/// </summary>
		[LocalizedDescription("LD_UltraToolbarsManager_P_MenuSettings")]
		[LocalizedCategory("LC_Data")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public MenuSettings MenuSettings
		{
			get
			{
				if ( null == this.menuSettings )
				{
					this.menuSettings = new MenuSettings(this);

					// hook up the events
					//
					this.menuSettings.SubObjectPropChanged += new PropChangeEventHandler(this.SubObjectPropChangeHandler);
				}

				return this.menuSettings;
			}
		}
	
		/// <summary>
		/// Returns whether the property should be serialized
		/// </summary>
		protected bool ShouldSerializeMenuSettings()
		{
			// Reading MenuSettings here creates the object when needed, so menuSettings is
			// non-null on the next line.
			if (!this.MenuSettings.ShouldSerialize())
				return this.menuSettings.ForceSerialization;

			return true;
		}
	
		/// <summary>
		/// Resets the property to its default value
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetMenuSettings()
		{
			// Only an existing settings object is reset; none is created for a reset.
			if (null != this.menuSettings )
				this.menuSettings.Reset();
		}

			
		/// <summary>
		/// A collection tools that get merged with the MdiParent. Use this to add tools to be merged. No need to associate tools with this toolbars manager's <see cref="ToolbarsCollection class">toolbars</see>. The common tools do not need to be added to this collection.
		/// </summary>
		[Browsable(false)]
		[LocalizedDescription("LD_UltraToolbarsManager_P_MergedTools")]
		[LocalizedCategory("LC_Data")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public MergedToolsCollection MergedTools
		{
			get 
			{
				if ( null == this.mergedTools )
				{
					this.mergedTools = new MergedToolsCollection(this);

					// hook up the prop change notification
					//
					this.mergedTools.SubObjectPropChanged += new PropChangeEventHandler(this.SubObjectPropChangeHandler);
				}

				return this.mergedTools;
			}
		}

		/// <summary>
		/// Returns whether the MergedTools collection should be serialized.
		/// </summary>
		/// <returns>True if the MergedTools collection should be serialized</returns>
		[EditorBrowsable(EditorBrowsableState.Never)]
		protected bool ShouldSerializeMergedTools()
		{
			return ( null != this.mergedTools && this.mergedTools.Count > 0 );
		}
		
		/// <summary>
		/// Resets the MergedTools collection to its initial state
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public virtual void ResetMergedTools()
		{
			if ( null != this.mergedTools )
			{
				// The handler is unhooked before the collection is dropped; the next MergedTools
				// access builds a new one and hooks it up.
				this.mergedTools.SubObjectPropChanged -= new PropChangeEventHandler(this.SubObjectPropChangeHandler);

				this.mergedTools = null;
			}
		}
		
		/// <summary>
		/// Returns an object that provides access to various mini toolbar properties.
		/// </summary>
		[LocalizedDescription("LD_UltraToolbarsManager_P_MiniToolbar")]
		[TypeConverter(typeof(ExpandableObjectConverter))]
		[LocalizedCategory("LC_Behavior")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public MiniToolbar MiniToolbar
		{
			get
			{
				if ( null == this.miniToolbar )
				{
					this.miniToolbar = new MiniToolbar(this);
					this.miniToolbar.SubObjectPropChanged += new PropChangeEventHandler(this.SubObjectPropChangeHandler);
				}

				return this.miniToolbar;
			}
		}

		internal bool HasMiniToolbar
		{
			get
			{
				return null != this.miniToolbar;
			}
		}

		internal bool ShouldSerializeMiniToolbar()
		{
			// Nothing is serialized until the mini toolbar has been created, so checking for it
			// here never creates it.
			if (this.HasMiniToolbar)
				return this.miniToolbar.ShouldSerialize();

			return false;
		}

		[LocalizedDescription("LD_UltraToolbarsManager_P_NavigationToolbar")]
		[LocalizedCategory("LC_Behavior")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public NavigationToolbar NavigationToolbar
		{
			get
			{
				if ( null == this.navigationToolbar )
				{
					this.navigationToolbar = new NavigationToolbar(this);
					this.navigationToolbar.SubObjectPropChanged += this.SubObjectPropChangeHandler;
				}

				return this.navigationToolbar;
			}
		}

		internal bool HasNavigationToolbar
		{
			get
			{
				return null != this.navigationToolbar;
			}
		}

		internal bool ShouldSerializeNavigationToolbar()
		{
			// The Has check makes sure that reading NavigationToolbar here never creates one.
			if (this.HasNavigationToolbar)
				return this.NavigationToolbar.ShouldSerialize();

			return false;
		}



		/// <summary>
		/// Indicates whether form level glass and other styling is applied to match the Office 2007 UI look.
		/// </summary>
		/// <remarks>
		/// <para class="body">When this property is enabled, various aspects of the form are changed to match the office 2007 UI look. When enabled (Enabling this property throws an exception if this toolbars manager is not located on a top level form), when the form is active:</para>
		/// <ul>
		/// <li>the form will have rounded corners that dim when the window is deactivated.</li>
		/// <li>if the form is managed by a ribbon then that ribbon can have glass.</li>
		/// </ul>
		/// </remarks>
		[LocalizedDescription("LD_UltraToolbarsManager_P_Office2007UICompatibility")]
		[DefaultValue(true)]
		[LocalizedCategory("LC_Behavior")]
		public bool Office2007UICompatibility
		{
			get
			{
				return this.office2007UICompatibility;
			}
			set
			{
				if (value != this.office2007UICompatibility)
				{
					// Enabling needs the dock container to be a Form, and outside design mode a
					// top-level one; disabling, or having no container, skips the check.
					if (value && this.DockWithinContainer != null)
					{
						Form mainForm = this.DockWithinContainer as Form;
						if (mainForm == null || (this.IsDesignMode == false && mainForm.TopLevel == false))
							throw new InvalidOperationException( SR.GetString("CannotEnableCompatibilityWhenNotOnTopLevelForm") );
					}

					// The enforcement flag is read before and after the field is set, so the
					// change event fires only when this property actually flips enforcement.
					bool oldUseOfficeTheme = this.EnforceOffice2007Resolution;

					this.office2007UICompatibility = value;

					if (this.EnforceOffice2007Resolution != oldUseOfficeTheme)
						this.OnEnforceOffice2007ResolutionChanged();

					this.NotifyPropChange(PropertyIds.Office2007UICompatibility);
				}
			}
		}

		/// <summary>
		/// Returns a collection of OptionSet objects.
		/// </summary>
		[Editor(typeof(Infragistics.Win.UltraWinToolbars.Design.OptionSetsCollectionTypeEditor), typeof(UITypeEditor))]
		[LocalizedDescription("LD_UltraToolbarsManager_P_OptionSets")]
		[LocalizedCategory("LC_Data")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public OptionSetsCollection OptionSets
		{
			get 
			{
				if ( null == this.optionSets )
				{
					this.optionSets = new OptionSetsCollection(this);

					// hook up the prop change notification
					//
					this.optionSets.SubObjectPropChanged += new PropChangeEventHandler(this.SubObjectPropChangeHandler);
				}

				return this.optionSets;
			}
		}

		/// <summary>
		/// Returns whether the property should be serialized.
		/// </summary>
		/// <returns>True if the OptionSets collection should be serialized</returns>
		[EditorBrowsable(EditorBrowsableState.Never)]
		protected bool ShouldSerializeOptionSets()
		{
			return ( null != this.optionSets && this.optionSets.Count > 0 );
		}
		
		/// <summary>
		/// Resets the OptionSets collection to its initial state
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public virtual void ResetOptionSets()
		{
			if ( null != this.optionSets )
			{
				if ( this.DesignMode && this.hasInheritedOptionSets )
				{
					// If the object has inherited option sets, then remove the non-inherited ones
					// and keep the inherited ones. Calling OptionSets.Clear will take out the 
					// inherited ones.
					//
					for ( int i = 0; i < this.optionSets.Count; i++ )
					{
						if ( ! this.optionSets[i].Inherited )
						{
							this.optionSets.RemoveAt( i );
							i--;
						}
					}
				}
				else
				{
					this.optionSets.Clear();
				}
			}
		}
		


		/// <summary>
		/// Returns an object that provides access to ribbon related properties.
		/// </summary>
		[LocalizedDescription("LD_MouseHookEventArgs_P_Ribbon")]
		[LocalizedCategory("LC_Behavior")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public Ribbon Ribbon
		{
			get
			{
				if ( null == this.ribbon )
				{
					this.ribbon = new Ribbon(this);

					// hook up the prop change notification
					//
					this.ribbon.SubObjectPropChanged += new PropChangeEventHandler(this.SubObjectPropChangeHandler);
				}

				return this.ribbon;
			}
		}

		internal bool HasRibbon
		{
			get
			{
				return null != this.ribbon;
			}
		}

		internal bool ShouldSerializeRibbon()
		{
			// Nothing is serialized until the ribbon has been created.
			if (this.HasRibbon)
				return this.ribbon.ShouldSerialize();

			return false;
		}


		/// <summary>
		/// Controls whether menus will render to the right or left depending on the UIElement they are populated from.
		/// </summary>
		/// <remarks>
		/// <p class="body">In addition to aligning child menus to the right if the embedding uielement is right-aligned, it will also do pretty much <u><i>everything</i></u> that reverses or mirrors the appearance - all images, arrow glyphs, etc. Best used on Right-to-Left applications.</p>
		/// <p class="body">The DefaultableBoolean enum has the same members as a regular Boolean enum - True and False - but has an additional member, Default. This allows numerous frameworks to 'inherit' from each other in their appearance - in addition to DefaultableBooleanProperties, we have <see cref="Infragistics.Win.DefaultableIntegerProperty">DefaultableInt,</see> <see cref="Infragistics.Win.DefaultableStringProperty">DefaultableString,</see> and <see cref="Infragistics.Win.DefaultableImageProperty">Image.</see></p>
		/// </remarks>
		[DefaultValue( DefaultableBoolean.Default )]
		[LocalizedDescription("LD_UltraToolbarsManager_P_RightAlignedMenus")]
		[LocalizedCategory("LC_Behavior")]
		public DefaultableBoolean RightAlignedMenus
		{
			get
			{
				return this.rightAlignedMenus;
			}
			set
			{
				if (value != this.rightAlignedMenus)
				{
					this.rightAlignedMenus = value;
					this.NotifyPropChange(PropertyIds.RightAlignedMenus);
				}
			}
		}

	
		/// <summary>
		/// Controls the run-time customization of toolbars.
		/// </summary>
		[LocalizedDescription("LD_UltraToolbarsManager_P_RuntimeCustomizationOptions")]
		[Editor(typeof(FlagsEnumUITypeEditor), typeof(UITypeEditor))]
		[DefaultValue( RuntimeCustomizationOptions.All )]
		[LocalizedCategory("LC_Behavior")]
		public RuntimeCustomizationOptions RuntimeCustomizationOptions
		{
			get
			{
				return this.runtimeCustomizationOptions;
			}
			set
			{
				if ( value == this.runtimeCustomizationOptions )
					return;

				this.runtimeCustomizationOptions = value;
				this.NotifyPropChange( PropertyIds.RuntimeCustomizationOptions );
			}
		}

		
		/// <summary>
		/// Determines the file format that is used when persisting the settings to a file using the <see cref="UltraToolbarsManager.SaveSettings"/> method.
		/// </summary>
		[DefaultValue(SaveSettingsFormat.Binary)]
		[LocalizedCategory("LC_Serialization")]
		[LocalizedDescription("LD_UltraToolbarsManager_P_SaveSettingsFormat")]
		public SaveSettingsFormat SaveSettingsFormat
		{
			get	{ return this.saveSettingsFormat; }
			// No change notification is raised; the value only matters when SaveSettings runs.
			set { this.saveSettingsFormat = value; }
		}

		/// <summary>
		/// Indicates whether the fonn name in the Font tools should be displayed using the name of the font.
		/// </summary>
		[LocalizedDescription("LD_UltraToolbarsManager_P_ShowFontNamesInFont")]
		[LocalizedCategory("LC_Behavior")]
		public bool ShowFontNamesInFont
		{
			get
			{
				return this.showFontNamesInFont;
			}
			set
			{
				if (value != this.showFontNamesInFont)
				{
					this.showFontNamesInFont = value;

					// apply this property change to an editor if one exists
					//
					if (null != this.fontEditor)
					{
						this.fontEditor.ShowFontNamesInFont = value;
					}

					this.NotifyPropChange(PropertyIds.ShowFontNamesInFont);
				}
			}
		}
	
		/// <summary>
		/// Returns whether the property should be serialized
		/// </summary>
		protected bool ShouldSerializeShowFontNamesInFont()
		{
			// Serialized only when false, so true is the default.
			return false == this.showFontNamesInFont;
		}
	
		/// <summary>
		/// Resets the property to its default value
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetShowFontNamesInFont()
		{
			this.ShowFontNamesInFont = true;
		}
	
		/// <summary>
		/// Returns or sets the time put in milliseconds before automatically showing the full version of a popup menu.
		/// </summary>
		[LocalizedDescription("LD_UltraToolbarsManager_P_ShowFullMenusDelay")]
		[LocalizedCategory("LC_Appearance")]
		public int ShowFullMenusDelay
		{
			get
			{
				return this.showFullMenusDelay;
			}
			set
			{
				if (value != this.showFullMenusDelay)
				{
					// Negative delays are rejected; zero is allowed. The default of 5000 means
					// five seconds.
					if (value < 0)
					{
						throw new ArgumentOutOfRangeException(SR.GetString("LE_V2_Exception_100"), SR.GetString("LE_V2_Exception_98"));
					}

					this.showFullMenusDelay = value;
					this.NotifyPropChange(PropertyIds.ShowFullMenusDelay);
				}
			}
		}

		/// <summary>
		/// Returns whether the property should be serialized
		/// </summary>
		protected internal bool ShouldSerializeShowFullMenusDelay()
		{
			// Only a value other than the 5000 default is serialized.
			return !(this.showFullMenusDelay == 5000);
		}

		/// <summary>
		/// Resets the property to its default value
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetShowFullMenusDelay()
		{
			this.ShowFullMenusDelay = 5000;
		}


		/// <summary>
		/// Controls whether the pop-up menu items should have drop shadows.
		/// </summary>
		[LocalizedDescription("LD_UltraToolbarsManager_P_ShowMenuShadows")]
		[LocalizedCategory("LC_Appearance")]
		public DefaultableBoolean ShowMenuShadows
		{
			get
			{
				return this.showMenuShadows;
			}
			set
			{
				if (value != this.showMenuShadows)
				{
					this.showMenuShadows = value;

					this.NotifyPropChange(PropertyIds.ShowMenuShadows);
				}
			}
		}

		/// <summary>
		/// Returns whether the property should be serialized
		/// </summary>
		protected bool ShouldSerializeShowMenuShadows()
		{
			return this.showMenuShadows != DefaultableBoolean.Default;
		}

		/// <summary>
		/// Resets the property to its default value
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetShowMenuShadows()
		{
			this.ShowMenuShadows = DefaultableBoolean.Default;
		}


		/// <summary>
		/// Returns whether menu shadows will be displayed for pop-up menu items.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable(false)]
		public bool ShowMenuShadowsResolved
		{
			get
			{
				// Menu shadows are never shown while customizing, whatever the setting is.
				if (this.Customizing)
				{
					return false;
				}

				// An explicit False, or any undefined value, gives no shadows; Default gives
				// shadows for every style except Office2000, Office2003 and Office2013.
				switch (this.showMenuShadows)
				{
					case DefaultableBoolean.True:
						return true;
					default:
						return false;
					case DefaultableBoolean.Default:
						{
							switch (this.StyleResolved)
							{
								case ToolbarStyle.Office2000:
								case ToolbarStyle.Office2003:
								case ToolbarStyle.Office2013:
									return false;

								default:
									return true;
							}
						}
				}
			}
		}

		/// <summary>
		/// Controls whether the design time or runtime quick customize button is displayed.
		/// </summary>
		/// <remarks>
		/// <p class="body">The MainMenu toolbar usually has a "chevron" displayed on the right end of the toolbar. By clicking the chevron, the user can customize the toolbar, and also see the tools that were not visible on the bar because there was not enough space for them.</p>
		/// <p class="body">Regardless of the setting of this property, users can right-click a MainMenu toolbar to provide functionality similar to the quick customize chevron.</p>
		/// </remarks>
		[LocalizedDescription("LD_UltraToolbarsManager_P_ShowQuickCustomizeButton")]
		[LocalizedCategory("LC_Behavior")]
		public bool ShowQuickCustomizeButton
		{
			get
			{
				return this.showQuickCustomizeButton;
			}
			set
			{
				if (value != this.showQuickCustomizeButton)
				{
					this.showQuickCustomizeButton = value;

					this.NotifyPropChange(PropertyIds.ShowQuickCustomizeButton);
				}
			}
		}

		/// <summary>
		/// Returns whether the property should be serialized
		/// </summary>
		protected bool ShouldSerializeShowQuickCustomizeButton()
		{
			// Serialized only when false, so true is the default.
			return false == this.showQuickCustomizeButton;
		}
	
		/// <summary>
		/// Resets the property to its default value
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetShowQuickCustomizeButton()
		{
			this.ShowQuickCustomizeButton = true;
		}
	

		/// <summary>
		/// Controls whether keyboard shortcuts will be displayed in ToolTips for tools that support it.
		/// </summary>
		[LocalizedDescription("LD_UltraToolbarsManager_P_ShowShortcutsInToolTips")]
		[LocalizedCategory("LC_Behavior")]
		public bool ShowShortcutsInToolTips
		{
			get
			{
				return this.showShortcutsInToolTips;
			}
			set
			{
				if (value != this.showShortcutsInToolTips)
				{
					this.showShortcutsInToolTips = value;
					this.NotifyPropChange(PropertyIds.ShowShortcutsInToolTips);
				}
			}
		}

		/// <summary>
		/// Returns whether the property should be serialized
		/// </summary>
		protected bool ShouldSerializeShowShortcutsInToolTips()
		{
			// Serialized only when true, so false is the default.
			return this.showShortcutsInToolTips;
		}
	
		/// <summary>
		/// Resets the property to its default value
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetShowShortcutsInToolTips()
		{
			this.ShowShortcutsInToolTips = false;
		}
	

		/// <summary>
		/// Controls whether ToolTips appear whenever the user moves mouse over Tool in a toolbar
		/// </summary>
		[LocalizedDescription("LD_UltraToolbarsManager_P_ShowToolTips")]
		[LocalizedCategory("LC_Behavior")]
		public bool ShowToolTips
		{
			get
			{
				return this.showToolTips;
			}
			set
			{
				if (value != this.showToolTips)
				{
					this.showToolTips = value;
					this.NotifyPropChange(PropertyIds.ShowToolTips);
				}
			}
		}
	
		/// <summary>
		/// Returns whether the property should be serialized
		/// </summary>
		protected bool ShouldSerializeShowToolTips()
		{
			// Serialized only when false, so true is the default.
			return false == this.showToolTips;
		}
	
		/// <summary>
		/// Resets the property to its default value
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetShowToolTips()
		{
			this.ShowToolTips = true;
		}


		/// <summary>
		/// Returns or sets the flags used by the manager when animating the transitions between the ribbon and the toolbars when a ribbon is visible.
		/// </summary>
		[LocalizedDescription("LD_UltraToolbarsManager_P_TransitionAreas")]
		[DefaultValue(ToolbarTransitionAreas.Default)]
		[LocalizedCategory("LC_Behavior")]
		[Editor(typeof(Infragistics.Win.Design.DefaultableFlagsEnumerationUITypeEditor), typeof(UITypeEditor))]
		public ToolbarTransitionAreas TransitionAreas
		{
			get { return this.transitionAreas; }
			set
			{
				if (value == this.transitionAreas)
					return;

				this.transitionAreas = value;
				this.NotifyPropChange(PropertyIds.TransitionAreas);
			}
		}

		/// <summary>
		/// Returns the resolved value of the TransitionAreas property.
		/// </summary>
		/// <remarks>
		/// <p class="body">This is a runtime only property.</p>
		/// </remarks>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public ToolbarTransitionAreas TransitionAreasResolved
		{
			get
			{
				// Transitions are switched off in design mode, in high contrast and during a
				// gesture, before the Default value is even looked at.
				if (this.IsDesignMode || Utilities.IsHighContrast)
				{
					return ToolbarTransitionAreas.None;
				}

				if ( this.GestureInProgress )
					return ToolbarTransitionAreas.None;

				ToolbarTransitionAreas value = this.transitionAreas;

				// Default maps per style: Office2007 and Office2010 animate the ribbon,
				// WindowsVista animates the main menu tools, every other known style animates
				// nothing.
				if (value == ToolbarTransitionAreas.Default)
				{
					switch (StyleResolved)
					{
						case ToolbarStyle.Default:
						case ToolbarStyle.Office2000:
						case ToolbarStyle.OfficeXP:
						case ToolbarStyle.Office2003:
						case ToolbarStyle.VisualStudio2005:
						case ToolbarStyle.ScenicRibbon:
						case ToolbarStyle.Office2013:
							value = ToolbarTransitionAreas.None;
							break;

						case ToolbarStyle.Office2007:
						case ToolbarStyle.Office2010:
							value = ToolbarTransitionAreas.Ribbon;
							break;

						case ToolbarStyle.WindowsVista:
							value = ToolbarTransitionAreas.MainMenuTools;
							break;

						default:
							Debug.Assert(false, "Invalid style value!");
							value = ToolbarTransitionAreas.None;
							break;
					}
				}

				{
					ToolbarStyle style = this.StyleResolved;
					// With Office2010 or Office2013 and the ribbon on glass, the MainMenu flag is
					// cleared even when it was set explicitly rather than through Default.
					if (style == ToolbarStyle.Office2010 || style == ToolbarStyle.Office2013)
					{
						if (this.ribbon != null && this.ribbon.IsOnGlassArea)
						{
							value = value & ~ToolbarTransitionAreas.MainMenu;
						}
					}
				}

				return value;
			}
		}

		/// <summary>
		/// Returns true and sets currentStyle only when both this manager and the manager of the
		/// form's MdiParent are MdiMergeable; otherwise currentStyle is left untouched.
		/// </summary>
		private bool GetParentFormToolbarStyle( ref ToolbarStyle currentStyle )
		{
			if ( !this.MdiMergeable )
				return false;

			Form form = this.FindForm();

			if ( form != null && form.MdiParent != null )
			{
				UltraToolbarsManager toolbarsManager = FromForm( form.MdiParent );

				if ( toolbarsManager != null && toolbarsManager.MdiMergeable )
				{
					currentStyle = toolbarsManager.StyleResolved;
					return true;
				}
			}

			return false;
		}

		/// <summary>
		/// Returns general style that is in use by the tools (not the menu style)
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public ToolbarStyle StyleResolved
		{
			get
			{
				// ToolbarStyle.Default in cachedResolvedStyle means "not yet resolved"; any other
				// value short-circuits the whole resolution, so ResetCachedResolvedStyle must run
				// whenever an input to it changes.
				if (this.cachedResolvedStyle == ToolbarStyle.Default)
				{
					object val;

					if ( !StyleUtils.GetCachedPropertyVal( this, StyleUtils.CustomProperty.Style, out val ) )
					{
						// Starts from OfficeXP; a parent manager, an MDI parent form's mergeable
						// manager, a visible ribbon, a rounded form or a visible navigation
						// toolbar can override it before the explicit Style is applied.
						ToolbarStyle currentStyle = ToolbarStyle.OfficeXP;

						// An explicit parent manager takes precedence over looking up the manager
						// of the form's MdiParent, so the child always inherits its parent's
						// resolved style.
						if (this.mdiParentManager != null)
							currentStyle = this.mdiParentManager.StyleResolved;
						else if ( !this.GetParentFormToolbarStyle( ref currentStyle ) )
						{
							if ( this.ribbon != null && this.ribbon.VisibleResolved || this.FormDisplayStyleResolved == FormDisplayStyle.RoundedSizable || this.FormDisplayStyleResolved == FormDisplayStyle.RoundedFixed )
								currentStyle = ToolbarStyle.Office2007;
							else if ( this.HasNavigationToolbar && this.NavigationToolbar.VisibleResolved )
								currentStyle = ToolbarStyle.WindowsVista;
						}

						// If Office2007 style is currently in effect and WindowsVista style needs to be 
						// applied (so that the Editors maintain the same look across mutliple Office 2007
						// forms), then don't change.
						// 
						if (currentStyle == ToolbarStyle.Office2007 && this.style == ToolbarStyle.WindowsVista)
						{
							// A WindowsVista style under an Office2007 context stays Office2007,
							// so editors look the same across several Office 2007 forms.
							val = StyleUtils.CachePropertyValue( this, StyleUtils.CustomProperty.Style, ToolbarStyle.Office2007, ToolbarStyle.Default, currentStyle );
						}
						else if (!this.EnforceOffice2007Resolution ||
							this.style == ToolbarStyle.ScenicRibbon ||
							this.style == ToolbarStyle.Office2010 ||
							this.style == ToolbarStyle.Office2013)
							val = StyleUtils.CachePropertyValue( this, StyleUtils.CustomProperty.Style, this.style, ToolbarStyle.Default, currentStyle );
						else
							val = this.ComponentRole.CachePropertyValue(null, null,
								new object[] { ToolbarStyle.Default },
								ToolbarStyle.Office2007, 2);
					}


					this.cachedResolvedStyle = (ToolbarStyle)val;

					// For the WindowsVista style, globally use the Office2007 style
					// if there is a ribbon or the form display style is rounded
					if (this.cachedResolvedStyle == ToolbarStyle.WindowsVista)
					{
						// WindowsVista is promoted to Office2007 when a ribbon is visible or the
						// form display style is anything but Standard; this runs after caching, so
						// the promoted value is what gets stored.
						if (this.ribbon != null && this.ribbon.VisibleResolved ||
							this.FormDisplayStyleResolved != FormDisplayStyle.Standard)
							this.cachedResolvedStyle = ToolbarStyle.Office2007;
					}
				}

				return this.cachedResolvedStyle;
			}
		}

		/// <summary>
		/// Determines the look of pop-up menu items. You can use <b>ConfigurableMenuSettings</b> on dialog that will show a sample image depending on the configured settings.
		/// </summary>
		[LocalizedDescription("LD_UltraToolbarsManager_P_Style")]
		[LocalizedCategory("LC_Appearance")]
		public ToolbarStyle Style
		{
			get
			{
				return this.style;
			}
			set
			{
				if (value != this.style)
				{
					// Any integer outside the ToolbarStyle members is rejected before the
					// compatibility check.
					if (!Enum.IsDefined(typeof(ToolbarStyle), value))
					{
						throw new InvalidEnumArgumentException(SR.GetString("LE_V2_Exception_101"));
					}
						
					// While Office 2007 resolution is enforced, only Default, ScenicRibbon,
					// Office2007, WindowsVista, Office2010 and Office2013 are accepted.
					if (this.EnforceOffice2007Resolution
						&& value != ToolbarStyle.Default
						&& value != ToolbarStyle.ScenicRibbon
						&& value != ToolbarStyle.Office2007
						&& value != ToolbarStyle.WindowsVista
						&& value != ToolbarStyle.Office2013
						&& value != ToolbarStyle.Office2010
						)
					{
						throw new InvalidOperationException(SR.GetString("ChangeChangeStyleWhenCompatibilityIsEnabled"));
					}

					// The cached resolved style is cleared before the field changes, so the border
					// synchronisation and popup closing below see the new style.
					this.ResetCachedResolvedStyle();

					this.style = value;

					// The 2003 menu expand button is disposed and dropped here so that it gets
					// built again for the new style.
					if (null != this.menuExpandButton2003)
					{
						this.menuExpandButton2003.Dispose();
						this.menuExpandButton2003 = null;
					}

					this.NotifyPropChange(PropertyIds.Style);

					this.SynchronizeToolbarFormBorderStyle();
					this.SynchronizeFormBorderStyle( false );

					// Open popups are closed so none keeps drawing in the old style.
					this.PopupManager.CloseAllPopups();
				}
			}
		}

		/// <summary>
		/// Returns whether the property should be serialized
		/// </summary>
		protected internal bool ShouldSerializeStyle()
		{
			return this.style != ToolbarStyle.Default;
		}

		/// <summary>
		/// Resets the property to its default value
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetStyle()
		{
			this.Style = ToolbarStyle.Default;
		}
	

		/// <summary>
		/// A collection of Toolbars contained by this ToolbarsManager.
		/// </summary>
		[LocalizedDescription("LD_UltraToolbarsManager_P_Toolbars")]
		[LocalizedCategory("LC_Data")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public ToolbarsCollection Toolbars
		{
			get 
			{
				if ( null == this.toolbars )
				{
					this.toolbars = new ToolbarsCollection(this);

					// hook up the prop change notification
					//
					this.toolbars.SubObjectPropChanged += new PropChangeEventHandler(this.SubObjectPropChangeHandler);
				}

				return this.toolbars;
			}
		}

		/// <summary>
		/// Returns whether the Toolbars collection should be serialized
		/// </summary>
		/// <returns>True if the Toolbars collection should be serialized</returns>
		[EditorBrowsable(EditorBrowsableState.Never)]
		protected bool ShouldSerializeToolbars()
		{
			return ( null != this.toolbars && this.toolbars.Count > 0 );
		}
		
		/// <summary>
		/// Resets the Toolbars collection to its initial state
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public virtual void ResetToolbars()
		{
			if ( null != this.toolbars )
			{
				if ( this.DesignMode && this.hasInheritedToolbars )
				{
					// If the object has inherited toolbars, then remove the non-inherited ones
					// and keep the inherited ones. Calling Toolbars.Clear will take out the 
					// inherited ones.
					//
					for ( int i = 0; i < this.toolbars.Count; i++ )
					{
						if ( ! this.toolbars[i].Inherited )
						{
							this.toolbars.RemoveAt( i );
							i--;
						}
					}
				}
				else
				{
					this.toolbars.Clear();
				}
			}
		}
		


		/// <summary>
		/// Provides access to settings like <see cref="ToolbarSettings.AllowDocking">AllowDocking</see>, <see cref="ToolbarSettings.AllowFloating">AllowFloating</see>, etc... that impact the default value for all toolbars.
		/// </summary>
		[LocalizedDescription("LD_UltraToolbarsManager_P_ToolbarSettings")]
		[LocalizedCategory("LC_Data")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public ToolbarSettings ToolbarSettings
		{
			get
			{
				if ( null == this.toolbarSettings )
				{
					this.toolbarSettings = new ToolbarSettings(this);

					// hook up the events
					//
					this.toolbarSettings.SubObjectPropChanged += new PropChangeEventHandler(this.SubObjectPropChangeHandler);
				}

				return this.toolbarSettings;
			}
		}
		
		/// <summary>
		/// Returns whether the property should be serialized
		/// </summary>
		protected bool ShouldSerializeToolbarSettings()
		{
			// Reading ToolbarSettings creates the object when needed, so toolbarSettings is
			// non-null on the next line.
			if (!this.ToolbarSettings.ShouldSerialize())
				return this.toolbarSettings.ForceSerialization;

			return true;
		}
	
		/// <summary>
		/// Resets the property to its default value
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetToolbarSettings()
		{
			if ( null != this.toolbarSettings )
				this.toolbarSettings.Reset();
		}
	}
}
