/*
 * Acts as the serialized form of an UltraToolbarsManager in both directions. When writing, it
 * keeps the manager given to the internal constructor, and GetObjectData hands the
 * SerializationInfo to that manager's SerializationHelper. When reading, the private constructor
 * walks every stored entry, matches it by name and stores the converted value in an internal
 * field. The internal fields are then left for code in the assembly to read. A field whose entry
 * is absent keeps its initializer or CLR default, and entries with unknown names are ignored.
 */
using System;
using System.Runtime.Serialization;
using System.Drawing;

namespace Infragistics.Win.UltraWinToolbars 
{	
	/// <summary>
	/// Streamer used in Serializing/Deserializing an UltraToolbarsManager 
	/// </summary> 
	[ 
    Serializable, 
    System.ComponentModel.EditorBrowsable( System.ComponentModel.EditorBrowsableState.Advanced ), 
    System.Runtime.InteropServices.ComVisible( true )
    ]	
    public sealed class UltraToolbarsStreamer : ISerializable
	{
        /// <summary>
        /// Set only by the internal constructor; the deserializing constructor leaves it null, so
        /// an instance rebuilt from a stream adds nothing when serialized again.
        /// </summary>
        private UltraToolbarsManager toolbarsManager;

        // Appearances
        internal AppearanceHolder appearanceHolder;
        /// <summary>
        /// Appearance holders and the appearances collection stay null when their entry is missing;
        /// their cases also pass null as DeserializeProperty's third argument.
        /// </summary>
        internal AppearanceHolder dockAreaAppearanceHolder;
        internal AppearanceHolder dockAreaVerticalAppearanceHolder;
        internal AppearancesCollection appearances;


        /// <summary>
        /// These initializers are what the fields hold when the stream has no matching entry, e.g.
        /// a stream without "ShowFullMenusDelay" leaves showFullMenusDelay at 5000 and
        /// runtimeCustomizationOptions at All.
        /// </summary>
        internal Color imageTransparentColor = Color.Empty;
        internal bool mdiMergeable = true;
        internal bool showFontNamesInFont = true;
        internal int showFullMenusDelay = 5000;
        internal bool showQuickCustomizeButton = true;
        internal bool showToolTips = true;
        internal RuntimeCustomizationOptions runtimeCustomizationOptions = RuntimeCustomizationOptions.All;
        internal bool autoGenerateKeyTips = true;        
        /// <summary>
        /// Private, unlike its neighbours, and no member of this class exposes it; only the
        /// "Office2007UICompatibility" case writes it.
        /// </summary>
        private bool office2007UICompatibility = true;

        /// <summary>
        /// Used on the writing side: captures the manager whose SerializationHelper will fill the
        /// SerializationInfo.
        /// </summary>
        internal UltraToolbarsStreamer( UltraToolbarsManager toolbarsManager )
		{
			this.toolbarsManager = toolbarsManager;
		}

		/// <summary>
		/// The runtime formatter calls this constructor through the ISerializable pattern when
		/// reading an instance back, which is why it can be private.
		/// </summary>
		private UltraToolbarsStreamer( SerializationInfo info, StreamingContext context )
		{
			// Walking the entries, instead of asking for each name, means a missing name causes no
			// exception. Entries are handled in stored order, so if a name occurs twice the later
			// value wins.
			SerializationInfoEnumerator e = info.GetEnumerator( );

			while ( e.MoveNext( ) )
			{
				SerializationEntry entry = e.Current;

				// Names are compared exactly and case-sensitively; a property stored under any
				// other name matches no case and is silently dropped.
				switch ( entry.Name )
				{
                    case "Appearance"  :
                        // Object-valued cases pass null as the third argument, while value-type
                        // cases pass the field's current value.
                        this.appearanceHolder = (AppearanceHolder)Infragistics.Shared.Serialization.Utils.DeserializeProperty( entry, typeof( AppearanceHolder ), null );
                        break;
                    #region Appearances
                    case "Appearances":
                        this.appearances = (AppearancesCollection)Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, typeof(AppearancesCollection), null);
                        break;
                    #endregion Appearances                    
                    #region AlwaysShowFullMenus
                    // The older boolean entry is mapped onto the three-state field: true becomes
                    // DefaultableBoolean.True and false becomes False, so this entry can never
                    // yield Default.
                    case "AlwaysShowFullMenus":
                        this.alwaysShowMenusExpanded = (bool)Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, typeof(bool), false) ? DefaultableBoolean.True : DefaultableBoolean.False;
                        break;
                    #endregion AlwaysShowFullMenus

                    #region AlwaysShowMenusExpanded
                    case "AlwaysShowMenusExpanded":
                        // Writes the same field as the "AlwaysShowFullMenus" case, so when both
                        // entries are present, the one stored later decides the result.
                        this.alwaysShowMenusExpanded = (DefaultableBoolean)Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, typeof(DefaultableBoolean), this.alwaysShowMenusExpanded);
                        break;
                    #endregion AlwaysShowMenusExpanded
                    
                    #region DockAreaAppearance
                    case "DockAreaAppearance":
                        this.dockAreaAppearanceHolder = (AppearanceHolder)Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, typeof(AppearanceHolder), null);
                        break;
                    #endregion DockAreaAppearance

                    #region DockAreaVerticalAppearance
                    case "DockAreaVerticalAppearance":
                        this.dockAreaVerticalAppearanceHolder = (AppearanceHolder)Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, typeof(AppearanceHolder), null);
                        break;
                    #endregion DockAreaVerticalAppearance
                    
                    #region FloatingToolbarFadeDelay
                    case "FloatingToolbarFadeDelay":
                        // Passes the current value, which at this point is the CLR default 0
                        // because floatingToolbarFadeDelay has no initializer.
                        this.floatingToolbarFadeDelay = (int)Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, typeof(int), this.floatingToolbarFadeDelay);
                        break;
                    #endregion FloatingToolbarFadeDelay

                    #region FormDisplayStyle
                    case "FormDisplayStyle":
                        this.formDisplayStyle = (FormDisplayStyle)Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, typeof(FormDisplayStyle), this.formDisplayStyle);
                        break;
                    #endregion FormDisplayStyle

                    #region HorizontalToolbarGrabHandleAppearance
                    case "HorizontalToolbarGrabHandleAppearance":
                        this.horizontalToolbarGrabHandleAppearanceHolder = (AppearanceHolder)Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, typeof(AppearanceHolder), null);
                        break;
                    #endregion HorizontalToolbarGrabHandleAppearance

                    #region HorizontalToolbarGrabHandleWidth
                    case "HorizontalToolbarGrabHandleWidth":
                        this.horizontalToolbarGrabHandleWidth = (int)Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, typeof(int), this.horizontalToolbarGrabHandleWidth);
                        break;
                    #endregion HorizontalToolbarGrabHandleWidth

                    #region ImageTransparentColor
                    case "ImageTransparentColor":
                        // Color is a struct, so an absent entry leaves Color.Empty rather than
                        // null.
                        this.imageTransparentColor = (Color)Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, typeof(Color), this.imageTransparentColor);
                        break;
                    #endregion ImageTransparentColor

                    #region LockToolbars
                    case "LockToolbars":
                        this.lockToolbars = (bool)Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, typeof(bool), this.lockToolbars);
                        break;
                    #endregion LockToolbars

                    #region MdiMergeable
                    case "MdiMergeable":
                        // The current value passed here is true from the initializer unless an
                        // earlier duplicate entry changed it.
                        this.mdiMergeable = (bool)Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, typeof(bool), this.mdiMergeable);
                        break;
                    #endregion MdiMergeable

                    #region MenuAnimationStyle
                    case "MenuAnimationStyle":
                        this.menuAnimationStyle = (MenuAnimationStyle)Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, typeof(MenuAnimationStyle), this.menuAnimationStyle);
                        break;
                    #endregion MenuAnimationStyle

                    #region MenuSettings
                    case "MenuSettings":
                        // MenuSettings, MergedTools, OptionSets, Toolbars, ToolbarSettings and
                        // Tools are reference values with no initializer, so each remains null
                        // unless its entry is read.
                        this.menuSettings = (MenuSettings)Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, typeof(MenuSettings), null);
                        break;
                    #endregion MenuSettings

                    #region MergedTools
                    case "MergedTools":
                        this.mergedTools = (MergedToolsCollection)Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, typeof(MergedToolsCollection), null);
                        break;
                    #endregion MergedTools

                    #region OptionSets
                    case "OptionSets":
                        this.optionSets = (OptionSetsCollection)Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, typeof(OptionSetsCollection), null);
                        break;
                    #endregion OptionSets

                    #region Ribbon

                    case "Ribbon":
                        // Ribbon passes null as the third argument; the field itself is also null
                        // until this case runs.
                        this.ribbon = (Ribbon)Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, typeof(Ribbon), null);
                        break;



                    #endregion //Ribbon

                    #region RightAlignedMenus
                    case "RightAlignedMenus":
                        // DefaultableBoolean fields without an entry hold the enum's zero value,
                        // since they have no initializer.
                        this.rightAlignedMenus = (DefaultableBoolean)Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, typeof(DefaultableBoolean), this.rightAlignedMenus);
                        break;
                    #endregion RightAlignedMenus

                    #region RuntimeCustomizationOptions
                    case "RuntimeCustomizationOptions":
                        // Keeps RuntimeCustomizationOptions.All from the initializer when the
                        // entry is absent.
                        this.runtimeCustomizationOptions = (RuntimeCustomizationOptions)Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, typeof(RuntimeCustomizationOptions), this.runtimeCustomizationOptions);
                        break;
                    #endregion RuntimeCustomizationOptions

                    #region ShowFontNamesInFont
                    case "ShowFontNamesInFont":
                        this.showFontNamesInFont = (bool)Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, typeof(bool), this.showFontNamesInFont);
                        break;
                    #endregion ShowFontNamesInFont

                    #region ShowFullMenusDelay
                    case "ShowFullMenusDelay":
                        this.showFullMenusDelay = (int)Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, typeof(int), this.showFullMenusDelay);
                        break;
                    #endregion ShowFullMenusDelay

                    #region ShowMenuShadows
                    case "ShowMenuShadows":
                        this.showMenuShadows = (DefaultableBoolean)Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, typeof(DefaultableBoolean), this.showMenuShadows);
                        break;
                    #endregion ShowMenuShadows

                    #region ShowQuickCustomizeButton
                    case "ShowQuickCustomizeButton":
                        this.showQuickCustomizeButton = (bool)Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, typeof(bool), this.showQuickCustomizeButton);
                        break;
                    #endregion ShowQuickCustomizeButton

                    #region ShowShortcutsInToolTips
                    case "ShowShortcutsInToolTips":
                        this.showShortcutsInToolTips = (bool)Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, typeof(bool), this.showShortcutsInToolTips);
                        break;
                    #endregion ShowShortcutsInToolTips

                    #region ShowToolTips
                    case "ShowToolTips":
                        this.showToolTips = (bool)Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, typeof(bool), this.showToolTips);
                        break;
                    #endregion ShowToolTips

                    #region Style
                    case "Style":
                        // style has no initializer, so without a "Style" entry it holds
                        // ToolbarStyle's zero value.
                        this.style = (ToolbarStyle)Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, typeof(ToolbarStyle), this.style);
                        break;
                    #endregion Style

                    #region Toolbars
                    case "Toolbars":
                        this.toolbars = (ToolbarsCollection)Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, typeof(ToolbarsCollection), null);
                        break;
                    #endregion Toolbars

                    #region ToolbarSettings
                    case "ToolbarSettings":
                        this.toolbarSettings = (ToolbarSettings)Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, typeof(ToolbarSettings), null);
                        break;
                    #endregion ToolbarSettings

                    #region Tools
                    case "Tools":
                        this.tools = (RootToolsCollection)Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, typeof(RootToolsCollection), null);
                        break;
                    #endregion Tools

                    #region TouchEnabled
                    case "TouchEnabled":
                        this.touchEnabled = (DefaultableBoolean)Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, typeof(DefaultableBoolean), this.touchEnabled);
                        break;
                    #endregion TouchEnabled

                    #region UseLargeImagesOnMenu
                    case "UseLargeImagesOnMenu":
                        this.useLargeImagesOnMenu = (bool)Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, typeof(bool), this.useLargeImagesOnMenu);
                        break;
                    #endregion UseLargeImagesOnMenu

                    #region UseLargeImagesOnToolbar
                    case "UseLargeImagesOnToolbar":
                        this.useLargeImagesOnToolbar = (bool)Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, typeof(bool), this.useLargeImagesOnToolbar);
                        break;
                    #endregion UseLargeImagesOnToolbar

                    #region VerticalToolbarGrabHandleAppearance
                    case "VerticalToolbarGrabHandleAppearance":
                        this.verticalToolbarGrabHandleAppearanceHolder = (AppearanceHolder)Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, typeof(AppearanceHolder), null);
                        break;
                    #endregion VerticalToolbarGrabHandleAppearance

                    #region VerticalToolbarGrabHandleHeight
                    case "VerticalToolbarGrabHandleHeight":
                        this.verticalToolbarGrabHandleHeight = (int)Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, typeof(int), this.verticalToolbarGrabHandleHeight);
                        break;
                    #endregion VerticalToolbarGrabHandleHeight

                    #region ToolTipDisplayStyle
                    case "ToolTipDisplayStyle":
                        this.toolTipDisplayStyle = (ToolTipDisplayStyle)Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, typeof(ToolTipDisplayStyle), this.toolTipDisplayStyle);
                        break;
                    #endregion ToolTipDisplayStyle

                    #region TransitionAreas
                    case "TransitionAreas":
                        // transitionAreas, like the other enum fields without an initializer,
                        // falls back to the enum's zero value when absent.
                        this.transitionAreas = (ToolbarTransitionAreas)Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, typeof(ToolbarTransitionAreas), this.transitionAreas);
                        break;
                    #endregion TransitionAreas
                    
                    #region AutoGenerateKeyTips
                    case "AutoGenerateKeyTips":
                        // Passes the initializer value true unless an earlier duplicate entry
                        // already changed autoGenerateKeyTips.
                        this.autoGenerateKeyTips = (bool)Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, typeof(bool), this.autoGenerateKeyTips);
                        break;
                    #endregion AutoGenerateKeyTips

                    #region Office2007UICompatibility
                    case "Office2007UICompatibility":
                        // The only writer of the private office2007UICompatibility field.
                        this.office2007UICompatibility = (bool)Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, typeof(bool), this.office2007UICompatibility);
                        break;
                    #endregion Office2007UICompatibility

                        #region MiniToolbar

                    case "MiniToolbar":

					// Passes the current field, which is still null on a first occurrence because
					// miniToolbar has no initializer, so in practice this matches the null passed
					// by the Ribbon case.
					this.miniToolbar = (MiniToolbar)Infragistics.Shared.Serialization.Utils.DeserializeProperty( entry, typeof( MiniToolbar ), this.miniToolbar );

					break;



				#endregion //MiniToolbar

                    #region NavigationToolbar

                    case "NavigationToolbar":

					// Same as MiniToolbar: navigationToolbar is null here unless a duplicate entry
					// set it earlier.
					this.navigationToolbar = (NavigationToolbar)Infragistics.Shared.Serialization.Utils.DeserializeProperty( entry, typeof( NavigationToolbar ), this.navigationToolbar );

					break;



				#endregion //NavigationToolbar

                    #region ToolSortingPrecedence

				case "ToolSortingPrecedence":

					// Without an entry, toolSortingPrecedence keeps ToolSortingPrecedence's zero
					// value.
					this.toolSortingPrecedence = (ToolSortingPrecedence)Infragistics.Shared.Serialization.Utils.DeserializeProperty( entry, typeof( ToolSortingPrecedence ), this.toolSortingPrecedence );

					break;



				#endregion //ToolSortingPrecedence
				}
			}
		}

        /// <summary>
        /// The LinkDemand makes the immediate caller hold the SerializationFormatter permission, a
        /// .NET Framework code access security check.
        /// </summary>
        [System.Security.Permissions.SecurityPermission( System.Security.Permissions.SecurityAction.LinkDemand, Flags = System.Security.Permissions.SecurityPermissionFlag.SerializationFormatter )]
        void ISerializable.GetObjectData( SerializationInfo info, StreamingContext context )
		{
			// With no manager, as in an instance created by the deserializing constructor, no
			// values are added to info.
			if ( this.toolbarsManager == null )
				return;
			
			// Every entry name comes from the manager's helper; those names must match the case
			// labels above for a round trip to restore them.
			this.toolbarsManager.SerializationHelper( info, context );
		}

		#region State_Changed_Streamer_region

		/// <summary>
		/// Fields in this region have no initializers, so an absent entry leaves CLR defaults: null
		/// references, false, 0 and each enum's zero value.
		/// </summary>
		internal AppearanceHolder horizontalToolbarGrabHandleAppearanceHolder;

		internal AppearanceHolder verticalToolbarGrabHandleAppearanceHolder;

		internal DefaultableBoolean alwaysShowMenusExpanded;

		internal DefaultableBoolean rightAlignedMenus;

		internal DefaultableBoolean showMenuShadows;

		internal DefaultableBoolean touchEnabled;

		/// <summary>
		/// Ints here stay 0 unless read; e.g. a stream lacking "HorizontalToolbarGrabHandleWidth"
		/// leaves horizontalToolbarGrabHandleWidth at 0.
		/// </summary>
		internal int floatingToolbarFadeDelay;

		internal int horizontalToolbarGrabHandleWidth;

		internal int verticalToolbarGrabHandleHeight;

		internal bool lockToolbars;

		internal bool showShortcutsInToolTips;

		internal bool useLargeImagesOnMenu;

		internal bool useLargeImagesOnToolbar;

		internal FormDisplayStyle formDisplayStyle;

		internal MenuAnimationStyle menuAnimationStyle;

		internal MenuSettings menuSettings;

		internal MergedToolsCollection mergedTools;

		internal OptionSetsCollection optionSets;

		internal Ribbon ribbon;

		internal RootToolsCollection tools;

		internal ToolSortingPrecedence toolSortingPrecedence;

		internal ToolTipDisplayStyle toolTipDisplayStyle;

		internal ToolbarSettings toolbarSettings;

		internal ToolbarStyle style;

		internal ToolbarTransitionAreas transitionAreas;

		internal ToolbarsCollection toolbars;

        internal MiniToolbar miniToolbar;

		internal NavigationToolbar navigationToolbar;

		#endregion //State_Changed_Streamer_region
	}
}
