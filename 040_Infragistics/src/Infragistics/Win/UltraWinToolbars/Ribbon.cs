using System;

using Infragistics.Shared;
using System.Runtime.Serialization;
using Infragistics.Win.UltraWinTabbedMdi;
using System.ComponentModel;
using Infragistics.Win.UIAutomation;
using System.Windows.Forms;
using System.Security.Permissions;
using System.Drawing.Design;
using Infragistics.Shared.Serialization;
using System.Diagnostics.CodeAnalysis;

namespace Infragistics.Win.UltraWinToolbars
{
	#region Ribbon Class

	/// <summary>
    /// The object that maintains all Ribbon related objects such as <see cref="Tab"/>s, <see cref="Group"/>s, <see cref="Tools"/>, and <see cref="ApplicationMenu2010"/>.
	/// </summary>
    public partial class Ribbon : SubObjectBase, ISerializable, IDeserializationCallback, IKeyTipContainer, IProvideUIAutomation
	{
		#region Public Properties

		#region GroupBorderStyleResolved
		//
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable( false )]
		public UIElementBorderStyle GroupBorderStyleResolved
		{
			// The explicit group border style wins; only Default is resolved from the manager's
			// toolbar style.
			get
			{
				UIElementBorderStyle style = this.groupBorderStyle;

				if ( style == UIElementBorderStyle.Default )
				{
                    ToolbarStyle toolbarStyle = this.ToolbarsManager.StyleResolved;

					// Toolbar styles not listed leave the style as Default.
					switch ( toolbarStyle )
					{	
						case ToolbarStyle.Office2007:
                            style = UIElementBorderStyle.RaisedSoft;
                            break;
                        case ToolbarStyle.Office2010:
                        case ToolbarStyle.Office2013:
                            style = UIElementBorderStyle.Rounded1;
                            break;
						case ToolbarStyle.VisualStudio2005:
                            style = UIElementBorderStyle.Rounded1;
							break;
                        case ToolbarStyle.VisualStudio2008:
                            style = UIElementBorderStyle.Etched;
							break;
                        case ToolbarStyle.VisualStudio2010:
                            // High contrast swaps the soft or hidden borders for Solid so groups
                            // stay distinguishable.
                            if (Utilities.IsHighContrast)
                                style = UIElementBorderStyle.Solid;
                            else
                                style = UIElementBorderStyle.Rounded1Etched;
							break;
						case ToolbarStyle.Windows7:
						case ToolbarStyle.Windows8:
						case ToolbarStyle.Dynamic:
                            if (Utilities.IsHighContrast)
								style = UIElementBorderStyle.Solid;
							else
								style = UIElementBorderStyle.None;
							break;
					}
				}

				return style;
			}
		}
		#endregion GroupBorderStyleResolved

		#region GroupSettings

		/// <summary>
        /// Returns a structure that maintains <see cref="RibbonGroup"/> related properties.
		/// </summary>
		[
		DesignerSerializationVisibility(DesignerSerializationVisibility.Content),
		LocalizedDescription( "LD_Ribbon_P_GroupSettings" ),
		LocalizedCategory( "LC_Behavior" )
		]
		public RibbonGroupSettings GroupSettings
		{
			get
			{
				// The settings object is created lazily and hooked to this ribbon's change handler
				// on creation, so its property changes bubble up as ribbon changes.
				if ( this.groupSettings == null )
				{
					this.groupSettings = new RibbonGroupSettings( this );
					this.groupSettings.SubObjectPropChanged += new SubObjectPropChangeEventHandler( this.SubObjectPropChangeHandler );
				}

				return this.groupSettings;
			}
		}

        /// <summary>
        /// Indicates if the <see cref="Ribbon"/> has any settings for <see cref="Ribbon.GroupSettings"/>.
        /// </summary>
        /// <remarks>
        /// <para class="body">When this method returns true it is because we have programmatically set one or more properties off this sub object.</para>
		/// </remarks>
		[Browsable(false)]
		[DesignerSerializationVisibility( DesignerSerializationVisibility.Hidden )]
		public bool HasGroupSettings
		{
			// This reports only whether the settings object was created, not whether any setting
			// differs from its default.
			get { return this.groupSettings != null; }
		}

        /// <summary>
        /// Returns true if any property on the <see cref="Ribbon"/> object has been set programmatically. Otherwise returns false.
        /// </summary>
		public bool ShouldSerializeGroupSettings( )
		{
			// Both conditions are needed: reading GroupSettings creates the object, so existence
			// alone does not mean anything was changed.
			return this.groupSettings != null && this.groupSettings.ShouldSerialize();
		}

        /// <summary>
        /// Resets the object back to its initial state.
        /// </summary>
		public void ResetGroupSettings( )
		{
			// Reset does nothing when the object was never created, so it never allocates one.
			if ( this.groupSettings != null )
				this.groupSettings.Reset();
		}

		#endregion GroupSettings

		
		#region IsMinimized

		/// <summary>
        /// Returns or sets whether the Ribbon area is minimized. (Deprecated in 2014 Volume 1)
		/// </summary>
		[
		LocalizedDescription( "LD_Ribbon_P_IsMinimized" ),
		LocalizedCategory( "LC_Behavior" ),
		Obsolete("This property has been deprecated. Use the 'DisplayMode' property."),
		DesignerSerializationVisibility( DesignerSerializationVisibility.Hidden ),
		Browsable( false ),
		EditorBrowsable(EditorBrowsableState.Never),
		]
		public bool IsMinimized
		{
			get { return this.IsMinimized_Legacy; }
			set { this.IsMinimized_Legacy = value; }
		}

		/// <summary>
		/// The legacy minimized flag maps onto DisplayMode: true means TabsOnly and false means
		/// Full, and reading it reports only whether the resolved mode is TabsOnly.
		/// </summary>
		internal bool IsMinimized_Legacy
		{
			get { return this.DisplayModeResolved == RibbonDisplayMode.TabsOnly; }
			set { this.DisplayMode = value ? RibbonDisplayMode.TabsOnly : RibbonDisplayMode.Full; }
		}

        /// <summary>
        /// Returns true if any property on the <see cref="Ribbon"/> object has been set programmatically. Otherwise returns false.
        /// </summary>
		[Browsable( false ), EditorBrowsable(EditorBrowsableState.Never)]
		protected bool ShouldSerializeIsMinimized()
		{
			// The obsolete property never serializes; its state is persisted through DisplayMode
			// instead.
			return false;
		}

        /// <summary>
        /// Resets the object back to its initial state.
        /// </summary>
		[Browsable( false ), EditorBrowsable(EditorBrowsableState.Never)]
		public void ResetIsMinimized()
		{
			this.IsMinimized_Legacy = false;
		}
		#endregion IsMinimized

		#region NonInheritedContextualTabGroups
		//
		[
		DesignerSerializationVisibility(DesignerSerializationVisibility.Content),
		Browsable(false),
		EditorBrowsable(EditorBrowsableState.Never),
		]
		public NonInheritedContextualTabGroups NonInheritedContextualTabGroups
		{
			get
			{
				if ( this.nonInheritedContextualTabGroups == null )
					this.nonInheritedContextualTabGroups = new NonInheritedContextualTabGroups( this.ContextualTabGroups );

				return this.nonInheritedContextualTabGroups;
			}
		}

        /// <summary>
        /// Returns true if any property on the <see cref="Ribbon"/> object has been set programmatically. Otherwise returns false.
        /// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		protected bool ShouldSerializeNonInheritedContextualTabGroups()
		{
			// Non-inherited contextual tab groups are only serialized when the tab collection
			// itself is serialized and holds at least one such group.
			return this.ShouldSerializeTabs() && this.NonInheritedContextualTabGroups.Count > 0;
		}

        /// <summary>
        /// Resets the object back to its initial state.
        /// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public void ResetNonInheritedContextualTabGroups()
		{
			this.NonInheritedContextualTabGroups.Clear();
		}
		#endregion NonInheritedContextualTabGroups

		#region NonInheritedRibbonTabs
		//
		
		/// <summary>
		/// A collection of <see cref="RibbonTab"/> that are not inherited from the <see cref="Tools"/> property. This is used internally since we cannot serialize the entire <see cref="Tabs"/> objects when this Ribbon is being used in inheritance scenarios. 
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		[Browsable( false )]
		[EditorBrowsable(EditorBrowsableState.Never)]
		public NonInheritedRibbonTabs NonInheritedRibbonTabs
		{
			get
			{
				if ( this.nonInheritedRibbonTabs == null )
					this.nonInheritedRibbonTabs = new NonInheritedRibbonTabs(this.Tabs);

				return this.nonInheritedRibbonTabs;
			}
		}

        /// <summary>
        /// Returns true if any property on the <see cref="Ribbon"/> object has been set programmatically. Otherwise returns false.
        /// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		protected bool ShouldSerializeNonInheritedRibbonTabs()
		{
			// Non-inherited tabs serialize only alongside a non-empty tab collection, so an empty
			// or never-created Tabs writes nothing here.
			return this.ShouldSerializeTabs() && this.NonInheritedRibbonTabs.Count > 0;
		}

        /// <summary>
        /// Resets the object back to its initial state.
        /// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public void ResetNonInheritedRibbonTabs()
		{
			this.NonInheritedRibbonTabs.Clear();
		}
		#endregion NonInheritedRibbonTabs

		#region QuickAccessToolbar
		/// <summary>
        /// Returns a structure maintaining settings related to the <see cref="Ribbon"/> <see cref="QuickAccessToolbar"/> object.
		/// </summary>
		[
		DesignerSerializationVisibility(DesignerSerializationVisibility.Content),
		LocalizedDescription( "LD_Ribbon_P_QuickAccessToolbar" ),
		LocalizedCategory( "LC_Behavior" ),
		]
		public QuickAccessToolbar QuickAccessToolbar
		{
			get
			{
				if ( this.quickAccessToolbar == null )
				{
                    // The toolbar is created on first access and subscribed to the change handler
                    // so its edits raise notifications on the ribbon.
                    this.quickAccessToolbar = new QuickAccessToolbar(this);
                    this.quickAccessToolbar.SubObjectPropChanged += this.SubObjectPropChangeHandler;
				}

				return this.quickAccessToolbar;
			}
		}

        internal bool HasQuickAccessToolbar { get { return this.quickAccessToolbar != null; } }
 
		/// <summary>
        /// Returns true if any property on the <see cref="Ribbon"/> object has been set programmatically. Otherwise returns false.
		/// </summary>
		public bool ShouldSerializeQuickAccessToolbar()
		{
            // Serialization needs an existing toolbar that also reports changes; merely accessing
            // the property is not enough.
            return this.quickAccessToolbar != null && this.quickAccessToolbar.ShouldSerialize();
		}

        /// <summary>
        /// Resets the object back to its initial state.
        /// </summary>
		public void ResetQuickAccessToolbar()
		{
            if (this.quickAccessToolbar != null)
                this.quickAccessToolbar.Reset();
		}
		#endregion QuickAccessToolbar

		#region TabAreaAppearance
		/// <summary>
		/// Returns or sets an <see cref="Infragistics.Win.AppearanceBase"/> object representing the appearance of the <see cref="Ribbon"/> TabsArea.
		/// </summary>
		/// <exception cref="System.ArgumentNullException">
		/// Thrown when setting <see cref="Infragistics.Win.UltraWinToolbars.Ribbon.TabAreaAppearance"/> to a null reference.
		/// </exception>
		[
		LocalizedDescription( "LD_Ribbon_P_TabAreaAppearance" ),
		LocalizedCategory( "LC_Appearance" ),
		DesignerSerializationVisibility( DesignerSerializationVisibility.Visible ),
		]
		public AppearanceBase TabAreaAppearance
		{
			// Appearances are kept by the appearance manager keyed by property id, so none exists
			// until requested or set.
			get { return this.AppearanceManager.GetAppearance( Ribbon.AppearanceProps.TabAreaAppearance ); }
			set { this.AppearanceManager.SetAppearance( Ribbon.AppearanceProps.TabAreaAppearance, value ); }
		}

		/// <summary>
		/// Indicates if the <see cref="TabAreaAppearance"/> have been modified.
		/// </summary>
		/// <remarks>
		/// <para class="body">The <see cref="TabAreaAppearance"/> are considered to be modified if the <b>ShouldSerializeTabAreaAppearance</b> method returns true.</para>
		/// </remarks>
		[Browsable( false )]
		[DesignerSerializationVisibility( DesignerSerializationVisibility.Hidden )]
		public bool HasTabAreaAppearance { get { return this.AppearanceManager.HasAppearance( Ribbon.AppearanceProps.TabAreaAppearance ); } }

		/// <summary>
		/// Indicates whether the <see cref="TabAreaAppearance"/> should be serialized.
		/// </summary>
		/// <remarks>
		/// <p class="body">This method returns true when the <b>TabAreaAppearance</b> have been assigned a value.</p>
		/// </remarks>
		/// <returns><b>True</b> if reference were set. Otherwise <b>false</b>.</returns>       
		protected bool ShouldSerializeTabAreaAppearance()
		{
			return this.AppearanceManager.ShouldSerializeAppearance( Ribbon.AppearanceProps.TabAreaAppearance );
		}

		/// <summary>
		/// Reset the appearance back to its default value.
		/// </summary>
		/// <remarks>
		/// <p class="body">
		/// There is no actual instance of an AppearanceBase created by default. So when this method
		/// is called it just does the same as assigning null to the set property. Assigning null
		/// to the set property causes the property to reset all properties in the AppearanceBase
		/// which releases ownership of the properties and reverts back to the default values.
		/// </p>
		/// </remarks>
		public void ResetTabAreaAppearance()
		{
			this.AppearanceManager.ResetAppearance( Ribbon.AppearanceProps.TabAreaAppearance );
		}
		#endregion TabAreaAppearance

		#region ReservedKeyTipToolTipText
		//
		/// <summary>
		/// Returns or sets the tip for tips representing the <see cref="QuickAccessToolbar"/> and <see cref="ApplicationMenu2010"/>
		/// </summary>
        /// <remarks>
        /// <para class="body">This property is of type string and supports the <b>"formattedtext"</b> editor that uses the Appearance Formatter.</para>
        /// <para class="body">When a value that starts with <b>&lt;formattedtext&gt;</b> and ends in <b>&lt;/formattedtext&gt;</b> is found the string is parsed and the Appearance Formatter will be used to display the text.</para>
        /// <para class="body">If you have a string that you want to show but don't want it interpretted as Appearance Formatter codes you can wrap the value with the <b>&lt;formattedtext&gt;</b> tags and set the <see cref="UltraWinToolTip.ToolTipTextFormat"/> on the appearance used to draw the ToolTip window to <b>PlainText</b> which will display the text without parsing it.</para>
        /// </remarks>
		[
		Editor("Infragistics.Win.FormattedLinkLabel.Design.FormattedTextUITypeEditor, Infragistics4.Win.v14.2.Design, Version=14.2.20142.2034, Culture=neutral, PublicKeyToken=7dd5c3163f2cd0cb", typeof(System.Drawing.Design.UITypeEditor)),
		DefaultValue( null ),
		LocalizedDescription( "LD_Ribbon_P_ReservedKeyTipToolTipText" ),
		LocalizedCategory( "LC_Behavior" ),
		]
		public string ReservedKeyTipToolTipText
		{
			get
			{
				return this.reservedKeyTipToolTipText;
			}
			set
			{
				// The notification fires only when the text actually changes, including a change
				// to or from null.
				if ( this.reservedKeyTipToolTipText != value )
				{
					this.reservedKeyTipToolTipText = value;

					this.NotifyPropChange( PropertyIds.ReservedKeyTipToolTipText );
				}
			}
		}

		/// <summary>
		/// Returns the <see cref="ReservedKeyTipToolTipText"/> to use.
		/// </summary>
		[Browsable( false )]
		[DesignerSerializationVisibility( DesignerSerializationVisibility.Hidden )]
		public string ReservedKeyTipToolTipTextResolved
		{
			get
			{
				// Null means use the localized default formatted with the application name; an
				// empty string is kept as set and shown empty.
				return this.ReservedKeyTipToolTipText != null ? this.ReservedKeyTipToolTipText : string.Format( SR.GetString( "DefaultReservedKeyTipToolTipText" ), ToolbarsManagerUtilities.ApplicationName );
			}
		}
		#endregion ReservedKeyTipToolTipText

		#region ReservedKeyTipToolTipTitle
		//
		/// <summary>
		/// Returns or sets the tip for tips representing the <see cref="QuickAccessToolbar"/> and <see cref="ApplicationMenu2010"/>
		/// </summary>
        /// <remarks>
        /// <para class="body">This property is of type string and supports the <b>"formattedtext"</b> editor that uses the Appearance Formatter.</para>
        /// <para class="body">When a value that starts with <b>&lt;formattedtext&gt;</b> and ends in <b>&lt;/formattedtext&gt;</b> is found the string is parsed and the Appearance Formatter will be used to display the text.</para>
        /// <para class="body">If you have a string that you want to show but don't want it interpretted as Appearance Formatter codes you can wrap the value with the <b>&lt;formattedtext&gt;</b> tags and set the <see cref="UltraWinToolTip.ToolTipTextFormat"/> on the appearance used to draw the ToolTip window to <b>PlainText</b> which will display the text without parsing it.</para>
        /// </remarks>
		[
		DefaultValue( null ),
		LocalizedDescription( "LD_Ribbon_P_ReservedKeyTipToolTipTitle" ),
		LocalizedCategory( "LC_Behavior" ),
		]
		public string ReservedKeyTipToolTipTitle
		{
			get
			{
				return this.reservedKeyTipToolTipTitle;
			}
			set
			{
				if ( this.reservedKeyTipToolTipTitle != value )
				{
					this.reservedKeyTipToolTipTitle = value;

					this.NotifyPropChange( PropertyIds.ReservedKeyTipToolTipTitle );
				}
			}
		}

		/// <summary>
		/// Returns the <see cref="ReservedKeyTipToolTipTitle"/> to use.
		/// </summary>
		[Browsable( false )]
		[DesignerSerializationVisibility( DesignerSerializationVisibility.Hidden )]
		public string ReservedKeyTipToolTipTitleResolved
		{
			get
			{
				// Null falls back to the localized default title formatted with the application
				// name; empty stays empty.
				return this.ReservedKeyTipToolTipTitle != null ? this.ReservedKeyTipToolTipTitle : string.Format( SR.GetString( "DefaultReservedKeyTipToolTipTitle" ), ToolbarsManagerUtilities.ApplicationName );
			}
		}
		#endregion ReservedKeyTipToolTipTitle

		#region ReserveMenuBarKeyTips
		//
		/// <summary>
		/// Returns or sets if MenuBar tools should reserve the first character of any key tips on the menu bar.
		/// </summary>
		[
		DefaultValue( true ),
		LocalizedDescription( "LD_Ribbon_P_ReserveMenuBarKeyTips" ),
		LocalizedCategory( "LC_Behavior" ),
		]
		public bool ReserveMenuBarKeyTips
		{
			get
			{
				return this.reserveMenuBarKeyTips;
			}
			set
			{
				// Setting the same value again raises no notification.
				if ( this.reserveMenuBarKeyTips != value )
				{
					this.reserveMenuBarKeyTips = value;

					this.NotifyPropChange( PropertyIds.ReserveMenuBarKeyTips );
				}
			}
		}
		#endregion ReserveMenuBarKeyTips

		#region RibbonAreaAppearance
		/// <summary>
		/// Returns or sets an <see cref="Infragistics.Win.AppearanceBase"/> object representing the appearance of the <see cref="Ribbon"/>.
		/// </summary>
		/// <exception cref="System.ArgumentNullException">
		/// Thrown when setting <see cref="Infragistics.Win.UltraWinToolbars.Ribbon.RibbonAreaAppearance"/> to a null reference.
		/// </exception>
		[
		LocalizedDescription( "LD_Ribbon_P_RibbonAreaAppearance" ),
		LocalizedCategory( "LC_Appearance" ),
		DesignerSerializationVisibility( DesignerSerializationVisibility.Visible ),
		]
		public AppearanceBase RibbonAreaAppearance
		{
			get { return this.AppearanceManager.GetAppearance( Ribbon.AppearanceProps.RibbonAreaAppearance ); }
			set { this.AppearanceManager.SetAppearance( Ribbon.AppearanceProps.RibbonAreaAppearance, value ); }
		}

		/// <summary>
		/// Indicates if the <see cref="RibbonAreaAppearance"/> have been modified.
		/// </summary>
		/// <remarks>
		/// <para class="body">The <see cref="RibbonAreaAppearance"/> are considered to be modified if the <b>ShouldSerializeRibbonAreaAppearance</b> method returns true.</para>
		/// </remarks>
		[Browsable( false )]
		[DesignerSerializationVisibility( DesignerSerializationVisibility.Hidden )]
		public bool HasRibbonAreaAppearance { get { return this.AppearanceManager.HasAppearance( Ribbon.AppearanceProps.RibbonAreaAppearance ); } }

		/// <summary>
		/// Indicates whether the <see cref="RibbonAreaAppearance"/> should be serialized.
		/// </summary>
		/// <remarks>
		/// <p class="body">This method returns true when the <b>RibbonAreaAppearance</b> have been assigned a value.</p>
		/// </remarks>
		/// <returns><b>True</b> if reference were set. Otherwise <b>false</b>.</returns>       
		protected bool ShouldSerializeRibbonAreaAppearance()
		{
			return this.AppearanceManager.ShouldSerializeAppearance( Ribbon.AppearanceProps.RibbonAreaAppearance );
		}

		/// <summary>
		/// Reset the appearance back to its default value.
		/// </summary>
		/// <remarks>
		/// <p class="body">
		/// There is no actual instance of an AppearanceBase created by default. So when this method
		/// is called it just does the same as assigning null to the set property. Assigning null
		/// to the set property causes the property to reset all properties in the AppearanceBase
		/// which releases ownership of the properties and reverts back to the default values.
		/// </p>
		/// </remarks>
		public void ResetRibbonAreaAppearance()
		{
			this.AppearanceManager.ResetAppearance( Ribbon.AppearanceProps.RibbonAreaAppearance );
		}
		#endregion RibbonAreaAppearance

		#region RibbonCustomizationProvider
		//
		/// <summary>
		/// Returns or sets an object that provides various static return arrays (e.g. AvailableTools) used by customization and other broader-based events (e.g. ToolbarClosed) that can potentially be invoked when working with multiple tools and toolbars.
		/// </summary>
		[
		LocalizedDescription( "LD_Ribbon_P_RibbonCustomizationProvider" ),
		]
		public IRibbonCustomizationProvider RibbonCustomizationProvider
		{
			get { return this.ribbonCustomizationProvider;	}
			set
			{
				// Assigning the same provider again returns early, so no restore point or change
				// notification is produced.
				if ( this.ribbonCustomizationProvider == value )
					return;

				this.ribbonCustomizationProvider = value;

                // A restore point is taken only the first time a provider is assigned at run time
                // outside initialization, so customizations can later be rolled back to the state
                // before the provider took over.
                if (this.ribbonCustomizationProvider != null && this.ToolbarsManager != null && !this.ToolbarsManager.IsDesignMode && !this.ToolbarsManager.Initializing && !this.ToolbarsManager.HasRestorePoint)
                    this.ToolbarsManager.CreateRestorePoint();

				this.NotifyPropChange( PropertyIds.RibbonCustomizationProvider );
			}
		}

		/// <summary>
		/// Invoked from Forms serialization code to determine whether 
		/// the RibbonCustomizationProvider property should be
		/// serialized. This is also invoked from our .Net 1.1
		/// property serialization code.
		/// </summary>
		/// <returns>True if the RibbonCustomizationProvider property should be serialized otherwise False.</returns>
		protected internal bool ShouldSerializeRibbonCustomizationProvider()
		{
			return this.ribbonCustomizationProvider != null;
		}

		[
		EditorBrowsable(EditorBrowsableState.Advanced),
		]
		/// <summary>
		/// Resets the RibbonCustomizationProvider property to its default value.
		/// </summary>
		public void ResetRibbonCustomizationProvider()
		{
			// Reset goes through the setter so the change notification still fires when a provider
			// was set.
			this.RibbonCustomizationProvider = null;
		}
		#endregion RibbonCustomizationProvider

		#region SelectedTab

		/// <summary>
        /// Returns or sets the <see cref="ToolbarsManager"/>'s <see cref="RibbonTab"/>.
		/// </summary>
		[DesignerSerializationVisibility( DesignerSerializationVisibility.Hidden )]
		[Browsable( false )]
        [SuppressMessage("Microsoft.Design", "CA1065:DoNotRaiseExceptionsInUnexpectedLocations")]
		public RibbonTab SelectedTab
		{
			get { return this.selectedTab; }
			set
			{
				// A tab belonging to another ribbon is rejected; null is allowed and clears the
				// selection.
				if ( value != null && value.Ribbon != this )
				    throw new ArgumentException( SR.GetString( "RibbonTab_TabMemberOfDifferentRibbon" ) );

				// Reselecting the tab that is already selected changes nothing except closing an
				// open ApplicationMenu2010, so clicking the current tab dismisses the backstage
				// menu.
				if ( value != this.SelectedTab ) 
					this.SetSelectedTab( value, false );
				else if ( value != null && this.HasApplicationMenu2010 && this.ApplicationMenu2010.IsOpen )
					this.ApplicationMenu2010.CloseDropDown();
			}
		}
		#endregion

		#region Tabs

		/// <summary>
        /// Returns a <see cref="RibbonTabCollection"/> that maintains all <see cref="RibbonTab"/>s for a <see cref="Ribbon"/>.
		/// </summary>
		[
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
		LocalizedDescription( "LD_Ribbon_P_Tabs" ),
		LocalizedCategory( "LC_Behavior" ),
		]
		public RibbonTabCollection Tabs
		{
			get
			{
				if ( this.tabs == null )
				{
					// The collection is created on first access and subscribed to the change
					// handler; ShouldSerializeTabs avoids this path so it never creates it.
					this.tabs = new RibbonTabCollection( this );
					this.tabs.SubObjectPropChanged += new SubObjectPropChangeEventHandler( this.SubObjectPropChangeHandler );
				}
				return this.tabs;
			}
		}

		/// <summary>
        /// Returns true if any property on the <see cref="Ribbon"/> object has been set programmatically. Otherwise returns false.
		/// </summary>
		public bool ShouldSerializeTabs( )
		{
            // The field is read directly instead of through Tabs so checking serialization never
            // creates the collection; a null or empty collection is not serialized.
            RibbonTabCollection createdTabsColl = this.tabs;
			return createdTabsColl != null && createdTabsColl.Count > 0;
		}

		/// <summary>
        /// Resets the object back to its initial state.
		/// </summary>
		public void ResetTabs()
		{
			// In design mode with inherited tabs only the tabs defined on this level are removed,
			// walking backwards so RemoveAt does not shift indexes still to be visited; inherited
			// tabs stay.
			if ( this.IsDesignMode && this.hasInheritedTabs )
			{
				for ( int i = this.tabs.Count - 1; i >= 0; i-- )
				{
					if ( this.tabs[i].Inherited == false )
						this.tabs.RemoveAt( i );
				}
			}
			else if ( this.tabs != null )
				this.tabs.Clear();
		}
		#endregion Tabs

		#region TabSettings
		/// <summary>
        /// Returns a structure that maintains <see cref="RibbonTab"/> related properties.
		/// </summary>
		[
		DesignerSerializationVisibility(DesignerSerializationVisibility.Content),
		LocalizedDescription( "LD_Ribbon_P_TabSettings" ),
		LocalizedCategory( "LC_Behavior" ),
		]
		public RibbonTabSettings TabSettings
		{
			get
			{
				if ( this.tabSettings == null )
				{
					// Created lazily with the change handler attached; HasTabSettings only reports
					// creation, while ShouldSerializeTabSettings also requires changed values.
					this.tabSettings = new RibbonTabSettings( this );
					this.tabSettings.SubObjectPropChanged += new SubObjectPropChangeEventHandler( this.SubObjectPropChangeHandler );
				}

				return this.tabSettings;
			}
		}

        /// <summary>
        /// Indicates if the <see cref="Ribbon"/> has any settings for <see cref="Ribbon.TabSettings"/>.
        /// </summary>
        /// <remarks>
        /// <para class="body">When this method returns true it is because we have programmatically set one or more properties off this sub object.</para>
        /// </remarks>
        [Browsable( false )]
        [DesignerSerializationVisibility( DesignerSerializationVisibility.Hidden )]
        public bool HasTabSettings
        {
            get { return this.tabSettings != null; }
        }

		/// <summary>
        /// Returns true if any property on the <see cref="Ribbon"/> object has been set programmatically. Otherwise returns false.
		/// </summary>
		public bool ShouldSerializeTabSettings( )
		{
			return this.tabSettings != null && this.tabSettings.ShouldSerialize();
		}

		/// <summary>
        /// Resets the object back to its initial state.
		/// </summary>
		public void ResetTabSettings( )
		{
			if ( this.tabSettings != null )
				this.tabSettings.Reset();
		}
		#endregion TabSettings

		#region ToolbarsManager
		/// <summary>
        /// Returns the <see cref="ToolbarsManager"/> that maintains this <see cref="Ribbon"/>.
		/// </summary>
		[Browsable( false )]
		[DesignerSerializationVisibility( DesignerSerializationVisibility.Hidden )]
		public UltraToolbarsManager ToolbarsManager
		{
			get { return this.toolbarsManager; }
		}
		#endregion ToolbarsManager

		#region Visible
		//
		/// <summary>
		/// Returns or set the <see cref="Ribbon"/>'s visibility.
		/// </summary>
		[
		DefaultValue( false ),
		LocalizedDescription( "LD_Ribbon_P_Visible" ),
		LocalizedCategory( "LC_Appearance" ),
		]
        [SuppressMessage("Microsoft.Design", "CA1065:DoNotRaiseExceptionsInUnexpectedLocations")]
		public bool Visible
		{
			get { return this.visible; }
			set
			{
				if ( value != this.visible )
				{
                    UltraToolbarsManager toolbarsManager = this.toolbarsManager;

                    // Showing or hiding the ribbon is refused in any direction once the manager
                    // has an MDI parent manager or has been merged, even if no merge is currently
                    // active.
                    if (toolbarsManager != null)
                        if (toolbarsManager.HasMdiParentManagerBeenSet || toolbarsManager.HasBeenMergedAtLeastOnce)
                            throw new InvalidOperationException(SR.GetString("RibbonNotSupportedWhenMerging"));

                    // With Office 2007 UI compatibility the ribbon may only be shown when docked
                    // in a form, and at run time that form must be top level; in design mode a
                    // non-top-level form is allowed.
                    if (value && toolbarsManager != null && toolbarsManager.Office2007UICompatibility && toolbarsManager.DockWithinContainer != null)
                    {
                        System.Windows.Forms.Form container = toolbarsManager.DockWithinContainer as System.Windows.Forms.Form;

                        if (container == null 
                            || (!this.IsDesignMode && !container.TopLevel))
                        {
                            throw new InvalidOperationException(SR.GetString("RibbonCannotBeShownInContainer"));
                        }
                    }
                    // The view style check is skipped while the manager is initializing, so a
                    // ribbon can be made visible during designer load before the style is known to
                    // support it.
                    if (value && toolbarsManager != null && !toolbarsManager.Initializing && toolbarsManager.SupportsOffice2007ViewStyle == false)
                        throw new InvalidOperationException(SR.GetString("LE_Exception_2"));

					// The Office 2007 enforcement state is captured before the visible flag
					// changes and compared after it, so the manager is only notified when flipping
					// visibility actually toggles that resolution.
					bool wasEnforcingOfice2007Mode = toolbarsManager != null ? toolbarsManager.EnforceOffice2007Resolution : false;
					// Glass state is read before the change because once the ribbon is hidden it
					// no longer reports being on the glass area, and the old value decides whether
					// the transparent region must be reset below.
					bool wasOnGlassArea = this.IsOnGlassArea;
			        
					// The field is assigned before the metrics are dirtied and the manager is
					// notified, so every listener below already observes the new visibility.
					this.visible = value;

					this.Metrics.Dirty( Ribbon.RibbonMetricsFlags.RibbonVisibility );


					bool isEnforcingOfice2007Mode = toolbarsManager != null ? toolbarsManager.EnforceOffice2007Resolution : false;

					if ( isEnforcingOfice2007Mode != wasEnforcingOfice2007Mode )
						toolbarsManager.OnEnforceOffice2007ResolutionChanged();


					if ( toolbarsManager != null )
						toolbarsManager.OnRibbonVisibleChanged();

                    // When the manager renders a custom glass area, the transparent region is
                    // rebuilt and the form frame is forced to recalculate without moving, sizing
                    // or reordering it, so the non-client area matches the new ribbon height.
                    if (toolbarsManager != null && toolbarsManager.IsGlassSupportedResolved && this.RibbonContainer != null && ToolbarsManagerUtilities.ShouldToolbarsManagerRenderCustomGlassArea(toolbarsManager.FormDisplayStyleResolved))
					{
						( this.RibbonContainer as ISupportGlass ).UpdateTransparentRegion();

						System.Windows.Forms.Form form = toolbarsManager.DockWithinContainer as System.Windows.Forms.Form;
						// SWP_NOSIZE | SWP_NOMOVE | SWP_NOZORDER | SWP_NOACTIVATE | SWP_FRAMECHANGED | SWP_NOOWNERZORDER
						if ( form != null && form.IsHandleCreated )
							NativeWindowMethods.SetWindowPosApi( form.Handle, IntPtr.Zero, 0, 0, 0, 0, 0x0237 );
					}
					else if ( wasOnGlassArea )
					{
						UltraToolbarsDockArea ribbonContainer = this.RibbonContainer;

						if ( ribbonContainer != null )
							ribbonContainer.ResetTransparentRegion();
					}

					this.NotifyPropChange( PropertyIds.Visible );
				}
			}
		}

		/// <summary>
		/// Resolved visibility is false whenever the flag is off, the manager is missing, an MDI
		/// parent manager has been set, or the view style does not support the ribbon.
		/// </summary>
		internal bool VisibleResolved
        {
            get {
                if ( this.visible )
                {
					UltraToolbarsManager manager = this.toolbarsManager;

					if ( manager != null && manager.HasMdiParentManagerBeenSet == false )
					{
						bool isVisible = manager.SupportsOffice2007ViewStyle;

						// Under enforced Office 2007 resolution a ribbon docked in a non-form, or
						// in a non-top-level form outside any designer, resolves as hidden instead
						// of throwing as the setter does.
						if (isVisible && manager.EnforceOffice2007Resolution)
						{
							Form form = manager.DockWithinContainer as Form;

							if (form == null || (!form.TopLevel && !manager.IsDesignMode && ( form.Site == null || form.Site.DesignMode == false )))	
								isVisible = false;
						}

						return isVisible;

					}
                }

                return false;
            }
        }
		#endregion Visible

		#region FileMenuButtonAppearance
		/// <summary>
		/// Returns or sets an <see cref="Infragistics.Win.AppearanceBase"/> object representing the appearance of the <see cref="FileMenuButtonInfo"/> button.
		/// </summary>
		/// <exception cref="System.ArgumentNullException">
		/// Thrown when setting <see cref="Ribbon.FileMenuButtonAppearance"/> to a null reference.
		/// </exception>
		[
		LocalizedDescription( "LD_Ribbon_P_FileMenuButtonAppearance" ),
		LocalizedCategory( "LC_Appearance" ),
		DesignerSerializationVisibility( DesignerSerializationVisibility.Visible ),
		]
		public AppearanceBase FileMenuButtonAppearance
		{
			get { return AppearanceManager.GetAppearance( Ribbon.AppearanceProps.FileMenuButtonAppearance ); }
			set { AppearanceManager.SetAppearance( Ribbon.AppearanceProps.FileMenuButtonAppearance, value ); }
		}

		/// <summary>
		/// Indicates if the <see cref="FileMenuButtonAppearance"/> have been modified.
		/// </summary>
		/// <remarks>
		/// <para class="body">The <see cref="FileMenuButtonAppearance"/> are considered to be modified if the <b>ShouldSerializeFileMenuButtonAppearance</b> method returns true.</para>
		/// </remarks>
		[
		Browsable( false ),
		DesignerSerializationVisibility( DesignerSerializationVisibility.Hidden ),
		]
		public bool HasFileMenuButtonAppearance { get { return AppearanceManager.HasAppearance( Ribbon.AppearanceProps.FileMenuButtonAppearance ); } }

		/// <summary>
		/// Reset the appearance back to its default value.
		/// </summary>
		/// <remarks>
		/// <p class="body">
		/// There is no actual instance of an AppearanceBase created by default. So when this method
		/// is called it just does the same as assigning null to the set property. Assigning null
		/// to the set property causes the property to reset all properties in the AppearanceBase
		/// which releases ownership of the properties and reverts back to the default values.
		/// </p>
		/// </remarks>
		[
		EditorBrowsable(EditorBrowsableState.Advanced),
		]
		public void ResetFileMenuButtonAppearance()
		{
			AppearanceManager.ResetAppearance( Ribbon.AppearanceProps.FileMenuButtonAppearance );
		}

		/// <summary>
		/// Indicates whether the <see cref="FileMenuButtonAppearance"/> should be serialized.
		/// </summary>
		/// <remarks>
		/// <p class="body">This method returns true when the <b>FileMenuButtonAppearance</b> have been assigned a value.</p>
		/// </remarks>
		/// <returns><b>True</b> if reference were set. Otherwise <b>false</b>.</returns>       
		protected bool ShouldSerializeFileMenuButtonAppearance()
		{
			return AppearanceManager.ShouldSerializeAppearance( Ribbon.AppearanceProps.FileMenuButtonAppearance );
		}
		#endregion FileMenuButtonAppearance

		#region FileMenuButtonHotTrackAppearance
		/// <summary>
		/// Returns or sets an <see cref="Infragistics.Win.AppearanceBase"/> object representing the appearance of the <see cref="FileMenuButtonInfo"/> button when it is in the HotTracked state.
		/// </summary>
		/// <exception cref="System.ArgumentNullException">
		/// Thrown when setting <see cref="Ribbon.FileMenuButtonHotTrackAppearance"/> to a null reference.
		/// </exception>
		[
		LocalizedDescription( "LD_Ribbon_P_FileMenuButtonHotTrackAppearance" ),
		LocalizedCategory( "LC_Appearance" ),
		DesignerSerializationVisibility( DesignerSerializationVisibility.Visible ),
		]
		public AppearanceBase FileMenuButtonHotTrackAppearance
		{
			get { return AppearanceManager.GetAppearance( Ribbon.AppearanceProps.FileMenuButtonHotTrackAppearance ); }
			set { AppearanceManager.SetAppearance( Ribbon.AppearanceProps.FileMenuButtonHotTrackAppearance, value ); }
		}

		/// <summary>
		/// Indicates if the <see cref="FileMenuButtonHotTrackAppearance"/> have been modified.
		/// </summary>
		/// <remarks>
		/// <para class="body">The <see cref="FileMenuButtonHotTrackAppearance"/> are considered to be modified if the <b>ShouldSerializeFileMenuButtonHotTrackAppearance</b> method returns true.</para>
		/// </remarks>
		[
		Browsable( false ),
		DesignerSerializationVisibility( DesignerSerializationVisibility.Hidden ),
		]
		public bool HasFileMenuButtonHotTrackAppearance { get { return AppearanceManager.HasAppearance( Ribbon.AppearanceProps.FileMenuButtonHotTrackAppearance ); } }

		/// <summary>
		/// Reset the appearance back to its default value.
		/// </summary>
		/// <remarks>
		/// <p class="body">
		/// There is no actual instance of an AppearanceBase created by default. So when this method
		/// is called it just does the same as assigning null to the set property. Assigning null
		/// to the set property causes the property to reset all properties in the AppearanceBase
		/// which releases ownership of the properties and reverts back to the default values.
		/// </p>
		/// </remarks>
		[
		EditorBrowsable(EditorBrowsableState.Advanced),
		]
		public void ResetFileMenuButtonHotTrackAppearance()
		{
			AppearanceManager.ResetAppearance( Ribbon.AppearanceProps.FileMenuButtonHotTrackAppearance );
		}

		/// <summary>
		/// Indicates whether the <see cref="FileMenuButtonHotTrackAppearance"/> should be serialized.
		/// </summary>
		/// <remarks>
		/// <p class="body">This method returns true when the <b>FileMenuButtonHotTrackAppearance</b> have been assigned a value.</p>
		/// </remarks>
		/// <returns><b>True</b> if reference were set. Otherwise <b>false</b>.</returns>       
		protected bool ShouldSerializeFileMenuButtonHotTrackAppearance()
		{
			return AppearanceManager.ShouldSerializeAppearance( Ribbon.AppearanceProps.FileMenuButtonHotTrackAppearance );
		}
		#endregion FileMenuButtonHotTrackAppearance

		#region FileMenuButtonActiveAppearance
		/// <summary>
		/// Returns or sets an <see cref="Infragistics.Win.AppearanceBase"/> object representing the appearance of the <see cref="FileMenuButtonInfo"/> button when it is in the Active state.
		/// </summary>
		/// <exception cref="System.ArgumentNullException">
		/// Thrown when setting <see cref="Ribbon.FileMenuButtonActiveAppearance"/> to a null reference.
		/// </exception>
		[
		LocalizedDescription( "LD_Ribbon_P_FileMenuButtonActiveAppearance" ),
		LocalizedCategory( "LC_Appearance" ),
		DesignerSerializationVisibility( DesignerSerializationVisibility.Visible ),
		]
		public AppearanceBase FileMenuButtonActiveAppearance
		{
			get { return AppearanceManager.GetAppearance( Ribbon.AppearanceProps.FileMenuButtonActiveAppearance ); }
			set { AppearanceManager.SetAppearance( Ribbon.AppearanceProps.FileMenuButtonActiveAppearance, value ); }
		}

		/// <summary>
		/// Indicates if the <see cref="FileMenuButtonActiveAppearance"/> have been modified.
		/// </summary>
		/// <remarks>
		/// <para class="body">The <see cref="FileMenuButtonActiveAppearance"/> are considered to be modified if the <b>ShouldSerializeFileMenuButtonActiveAppearance</b> method returns true.</para>
		/// </remarks>
		[
		Browsable( false ),
		DesignerSerializationVisibility( DesignerSerializationVisibility.Hidden ),
		]
		public bool HasFileMenuButtonActiveAppearance { get { return AppearanceManager.HasAppearance( Ribbon.AppearanceProps.FileMenuButtonActiveAppearance ); } }

		/// <summary>
		/// Reset the appearance back to its default value.
		/// </summary>
		/// <remarks>
		/// <p class="body">
		/// There is no actual instance of an AppearanceBase created by default. So when this method
		/// is called it just does the same as assigning null to the set property. Assigning null
		/// to the set property causes the property to reset all properties in the AppearanceBase
		/// which releases ownership of the properties and reverts back to the default values.
		/// </p>
		/// </remarks>
		[
		EditorBrowsable(EditorBrowsableState.Advanced),
		]
		public void ResetFileMenuButtonActiveAppearance()
		{
			AppearanceManager.ResetAppearance( Ribbon.AppearanceProps.FileMenuButtonActiveAppearance );
		}

		/// <summary>
		/// Indicates whether the <see cref="FileMenuButtonActiveAppearance"/> should be serialized.
		/// </summary>
		/// <remarks>
		/// <p class="body">This method returns true when the <b>FileMenuButtonActiveAppearance</b> have been assigned a value.</p>
		/// </remarks>
		/// <returns><b>True</b> if reference were set. Otherwise <b>false</b>.</returns>       
		protected bool ShouldSerializeFileMenuButtonActiveAppearance()
		{
			return AppearanceManager.ShouldSerializeAppearance( Ribbon.AppearanceProps.FileMenuButtonActiveAppearance );
		}
		#endregion FileMenuButtonActiveAppearance

		#region FileMenuButtonCaption
		//
		/// <summary>
		/// Returns or sets the string caption for the <see cref="Ribbon"/> FileMenu button.
		/// </summary>
		[
		LocalizedDescription( "LD_Ribbon_P_FileMenuButtonCaption" ),
		LocalizedCategory( "LC_Behavior" ),
		DesignerSerializationVisibility( DesignerSerializationVisibility.Visible ),
		]
		public string FileMenuButtonCaption
		{
			get
			{
				return this.fileMenuButtonCaption;
			}
			set
			{
				if ( this.fileMenuButtonCaption != value )
				{
					this.fileMenuButtonCaption = value;

					// A caption change invalidates the cached Scenic application menu button
					// width, since that width depends on the caption text.
					if (this.Metrics != null)
						this.Metrics.ResetCachedScenicApplicationMenuButtonWidth();

					this.NotifyPropChange( PropertyIds.FileMenuButtonCaption );
				}
			}
		}
		
		/// <summary>
		/// Resets the property to its default value.
		/// </summary>
		[
		EditorBrowsable(EditorBrowsableState.Advanced),
		]
		public void ResetFileMenuButtonCaption()
		{
			// Null is the default caption; ShouldSerializeFileMenuButtonCaption reports any
			// non-null value, including an empty string.
			this.FileMenuButtonCaption = null;
		}

		/// <summary>
		/// Returns whether the property has been modified from its default value.
		/// </summary>
		protected bool ShouldSerializeFileMenuButtonCaption()
		{
			return this.fileMenuButtonCaption != null;
		}
		#endregion FileMenuButtonCaption

		#region FileMenuButtonCaptionVisible
		//
		/// <summary>
		/// Returns or sets whether an <see cref="Ribbon"/> FileMenu button's caption is visible.
		/// </summary>
		[
		DesignerSerializationVisibility( DesignerSerializationVisibility.Visible ),
		LocalizedDescription( "LD_Ribbon_P_FileMenuButtonCaptionVisible" ),
		LocalizedCategory( "LC_Behavior" ),
		]
		public bool FileMenuButtonCaptionVisible
		{
			get
			{
				return this.fileMenuButtonCaptionVisible;
			}
			set
			{
				if ( this.fileMenuButtonCaptionVisible != value )
				{
					this.fileMenuButtonCaptionVisible = value;

					this.NotifyPropChange( PropertyIds.FileMenuButtonCaptionVisible );
				}
			}
		}
		
		/// <summary>
		/// Resets the property to its default value.
		/// </summary>
		[
		EditorBrowsable(EditorBrowsableState.Advanced),
		]
		public void ResetFileMenuButtonCaptionVisible()
		{
			// True is the default, so only a hidden caption is serialized.
			this.FileMenuButtonCaptionVisible = true;
		}

		/// <summary>
		/// Returns whether the property has been modified from its default value.
		/// </summary>
		protected bool ShouldSerializeFileMenuButtonCaptionVisible()
		{
			return this.fileMenuButtonCaptionVisible == false;
		}

		/// <summary>
		/// Returns the resolved caption for the <see cref="Ribbon"/>'s FileMenu <see cref="ButtonTool"/>.
		/// </summary>
		[Browsable( false ), DesignerSerializationVisibility( DesignerSerializationVisibility.Hidden )]
		public string FileMenuButtonCaptionResolved
		{
			get
			{
				// A hidden caption resolves to null regardless of the style or stored caption.
				if ( this.FileMenuButtonCaptionVisible == false )
					return null;

				string caption = this.FileMenuButtonCaption;

				// Fluent and Scenic return the stored caption as is, possibly null; the Office
				// 2010 and 2013 styles substitute the localized default when it is null or empty.
				switch ( this.Style )
				{
					case RibbonStyle.Fluent:
						break;

					case RibbonStyle.Scenic:
						break;

					case RibbonStyle.Office2010:
					case RibbonStyle.Office2013:
						{
							if ( string.IsNullOrEmpty( caption ) )
								caption = SR.GetString( "DefaultCaptionForFileMenuButton" );
							break;
						}
				}

				return caption;
			}
		}
		#endregion FileMenuButtonCaptionVisible

		
		#region FileMenuStyle
        /// <summary>
        /// Returns or sets the <see cref="ApplicationMenu2010"/> <see cref="FileMenuStyle"/> when Compatibility (see <see cref="UltraToolbarsManager.Office2007UICompatibility"/>) is enabled.
        /// </summary>
		/// <remarks>
		/// <para class="note"><b>Note:</b> This setting is ignored if Compatibility is not enabled.</para>
		/// </remarks>
        /// <seealso cref="UltraToolbarsManager.Office2007UICompatibility"/>
        /// <seealso cref="Ribbon.ApplicationMenu2010"/>
		[
		DesignerSerializationVisibility( DesignerSerializationVisibility.Visible ),
        LocalizedDescription( "LD_Ribbon_P_FileMenuStyle" ),
		LocalizedCategory( "LC_Behavior" ),
		]
        [SuppressMessage("Microsoft.Design", "CA1065:DoNotRaiseExceptionsInUnexpectedLocations")]
        public FileMenuStyle FileMenuStyle
		{
            get { return this.fileMenuStyle; }
			set
            {
                // Values outside the enum are rejected before any comparison so an invalid cast
                // never reaches the compatibility checks or the stored field.
                if (!Enum.IsDefined(typeof(FileMenuStyle), value))
                    throw new InvalidEnumArgumentException("value", (int)value, typeof(FileMenuStyle));

                if (this.fileMenuStyle != value)
                {
                    UltraToolbarsManager tbMgr = this.ToolbarsManager;

                    // Compatibility rules are only enforced after the manager finishes
                    // initializing, so serialized values can be restored in any order during load.
                    if (tbMgr != null && tbMgr.Initialized && tbMgr.EnforceOffice2007Resolution)
                    {
						switch ( value )
						{
							case FileMenuStyle.None:
								throw new InvalidOperationException( SR.GetString( "LE_CannotUseNoneFileMenuStyleWhenCompatibilityIsEnabled" ) );

							case FileMenuStyle.ApplicationMenu2010:
                                // ApplicationMenu2010 is accepted under compatibility only with
                                // the Office2010 or Office2013 toolbar style; any other resolved
                                // style throws and leaves the current value unchanged.
                                switch (tbMgr.StyleResolved)
                                {
                                    case ToolbarStyle.Office2010:
                                    case ToolbarStyle.Office2013:
                                        break;

                                    default:
                                        throw new InvalidOperationException( SR.GetString( "LE_MustUseApplicationMenu2010FileMenuStyleWhenCompatibilityIsEnabledAndStyleIsOffice2010" ) );
                                }

								break;
						}
                    }

					// The previously resolved file menu is captured before the style changes
					// because afterwards the resolved menu is a different object and the open
					// drop-down could no longer be reached to close it.
					ApplicationMenuBase oldResolvedFileMenu = this.GetResolvedFileMenu();
					if ( oldResolvedFileMenu != null && oldResolvedFileMenu.IsOpen )
					{
						MenuAgentBase oldMenuAgent = oldResolvedFileMenu.MenuAgent;
						if ( oldMenuAgent != null )
							oldMenuAgent.CloseDropDown( false );
					}

                    // The notification is raised after the old menu is closed so listeners never
                    // see the new style while the old drop-down is still open.
                    this.fileMenuStyle = value;
                    this.NotifyPropChange(PropertyIds.FileMenuStyle);

					// Comparing against the captured old menu keeps the customize dialog selection
					// pointing at the file menu after the style swaps which menu object is
					// resolved.
					if ( oldResolvedFileMenu != null && 
						tbMgr != null &&
						tbMgr.Customizing && tbMgr.CustomizeDialog != null && tbMgr.CustomizeDialog.SelectedObject == oldResolvedFileMenu )
					{
						// If the selected object in the customize dialog was a menu, select the newly resolved menu
						tbMgr.CustomizeDialog.OnApplicationMenuButtonClicked();
					}
                }
			}
		}

		/// <summary>
		/// Resets the property to its default value.
		/// </summary>
		[
		EditorBrowsable(EditorBrowsableState.Advanced),
		]
        public void ResetFileMenuStyle()
        {
            // ApplicationMenu is the default, matching ShouldSerializeFileMenuStyle; resetting
            // goes through the setter so it can still throw under compatibility rules.
            this.FileMenuStyle = FileMenuStyle.ApplicationMenu;
        }

		/// <summary>
		/// Returns whether the property has been modified from its default value.
		/// </summary>
        protected bool ShouldSerializeFileMenuStyle()
		{
            return this.fileMenuStyle != FileMenuStyle.ApplicationMenu;
		}

		#endregion FileMenuStyle

		#region AllowAutoHide

		/// <summary>
		/// Returns or set whether the <see cref="Ribbon"/> area can automatically hide.
		/// </summary>
		[
		LocalizedDescription( "LD_Ribbon_P_AllowAutoHide" ),
		DesignerSerializationVisibility( DesignerSerializationVisibility.Visible ),
		LocalizedCategory( "LC_Behavior" ),
		]
		public DefaultableBoolean AllowAutoHide
		{
			get
			{
				return this.allowAutoHide;
			}
			set
			{
				// Only defined DefaultableBoolean values are accepted; others throw before the
				// field is touched.
				if ( Enum.IsDefined( typeof( DefaultableBoolean ), value ) == false )
					throw new InvalidEnumArgumentException( "value", (int)value, typeof( DefaultableBoolean ) );

				if ( this.allowAutoHide != value )
				{
					this.allowAutoHide = value;

					// we may need to change the mode if the new value is false
					//
					if ( this.AllowAutoHideResolved == false && this.DisplayMode == RibbonDisplayMode.AutoHide )
						this.DisplayMode = RibbonDisplayMode.Full;

					this.NotifyPropChange( PropertyIds.AllowAutoHide );
				}
			}
		}

		/// <summary>
		/// Resets the object back to its initial state.
		/// </summary>
		[
		EditorBrowsable(EditorBrowsableState.Advanced),
		]
		public void ResetAllowAutoHide()
		{
			// Reset goes through the setter so an AutoHide display mode is corrected when the
			// resolved value becomes false.
			this.AllowAutoHide = DefaultableBoolean.Default;
		}

		/// <summary>
		/// Returns true if any property on the <see cref="AllowAutoHide"/> object has been set programmatically. Otherwise returns false.
		/// </summary>
		protected bool ShouldSerializeAllowAutoHide()
		{
			// Only an explicit True or False is persisted; Default is the reset value.
			return this.allowAutoHide != DefaultableBoolean.Default;
		}
		#endregion AllowAutoHide

		#endregion Public Properties

	}

	#endregion Ribbon Class

}
