using System;
using System.ComponentModel;
using Infragistics.Shared;
using System.Security.Permissions;
using System.Runtime.Serialization;
using Infragistics.Shared.Serialization;

using Infragistics.Win;

namespace Infragistics.Win.UltraWinToolbars
{
    /// <summary>
    /// Represents an instance of system-provided or user-provided settings for a navigation toolbar.
	/// </summary>
	/// <remarks>
	/// <p class="body">The <b>NavigationToolbarSettings</b> object contains settings that specify characteristics of a <see cref="NavigationToolbar"/> instance.</p>
	/// </remarks>
	/// <seealso cref="Infragistics.Win.UltraWinToolbars.NavigationToolbar"/>
	[Serializable]
	[System.ComponentModel.TypeConverter(typeof(System.ComponentModel.ExpandableObjectConverter))]
	[System.Runtime.InteropServices.ComVisible(true)]
    public class NavigationToolbarSettings : ToolbarSettingsBase, ISerializable
    {
		#region Constructor

		/// <summary>
		/// Creates an instance of the <see cref="NavigationToolbarSettings"/> class.
		/// </summary>
		internal NavigationToolbarSettings( NavigationToolbar owner ) : base( owner )
		{
		}

		#endregion // Constructor

        #region Deserialization Constructor

		/// <summary>
		/// Initializes a new instance of the NavigationToolbarSettings class
		/// </summary>
		protected NavigationToolbarSettings( SerializationInfo info, StreamingContext context ) : base( info, context )
		{
			// Entries are matched by name, so the order in the stream does not matter and unknown
			// names are ignored. Field initializers run before this constructor body, so a missing
			// "RecentHistoryButtonOffset" entry leaves the offset at -4 and a missing
			// "Appearances" entry leaves the manager null, to be created lazily later.
			SerializationInfoEnumerator enumerator = info.GetEnumerator();

			while ( enumerator.MoveNext() )
			{
				SerializationEntry entry = enumerator.Current;

				switch ( entry.Name )
				{
					case "Appearances":
						// The current field value is passed as the fallback, which is null here
						// unless it was set earlier in this loop.
						this.appearances = (AppearancesManager)Utils.DeserializeProperty( entry, typeof( AppearancesManager ), this.appearances );
						break;	                    
					case "RecentHistoryButtonOffset":
						// The current value, normally the default of -4, is passed as the
						// fallback.
						this.recentHistoryButtonOffset = (int)Utils.DeserializeProperty( entry, typeof( int ), this.recentHistoryButtonOffset );
						break;						
				}
			}
		}

        #endregion Deserialization Constructor

		#region Members

		/// <summary>
		/// Flags for accessing values in the appearance array.
		/// </summary>
		/// <seealso cref="Infragistics.Win.UltraWinToolbars.NavigationToolbarSettings.BackButtonAppearance"/>
		/// <seealso cref="Infragistics.Win.UltraWinToolbars.NavigationToolbarSettings.BackButtonHotTrackedAppearance"/>
		/// <seealso cref="Infragistics.Win.UltraWinToolbars.NavigationToolbarSettings.BackButtonPressedAppearance"/>
		/// <seealso cref="Infragistics.Win.UltraWinToolbars.NavigationToolbarSettings.ForwardButtonAppearance"/>
		/// <seealso cref="Infragistics.Win.UltraWinToolbars.NavigationToolbarSettings.ForwardButtonHotTrackedAppearance"/>
		/// <seealso cref="Infragistics.Win.UltraWinToolbars.NavigationToolbarSettings.ForwardButtonPressedAppearance"/>
		/// <seealso cref="Infragistics.Win.UltraWinToolbars.NavigationToolbarSettings.ButtonAreaAppearance"/>
		/// <seealso cref="Infragistics.Win.UltraWinToolbars.NavigationToolbarSettings.RecentHistoryButtonAppearance"/>
		/// <seealso cref="Infragistics.Win.UltraWinToolbars.NavigationToolbarSettings.RecentHistoryButtonHotTrackedAppearance"/>
		/// <seealso cref="Infragistics.Win.UltraWinToolbars.NavigationToolbarSettings.RecentHistoryButtonPressedAppearance"/>
		private enum AppearanceIds
		{			
			/// <summary>
			/// The appearance of the back button.
			/// </summary>
			/// <seealso cref="Infragistics.Win.UltraWinToolbars.NavigationToolbarSettings.BackButtonAppearance"/>
			BackButtonAppearance,

			/// <summary>
			/// The appearance of the back button when it's hot-tracked.
			/// </summary>
			/// <seealso cref="Infragistics.Win.UltraWinToolbars.NavigationToolbarSettings.BackButtonHotTrackedAppearance"/>
			BackButtonHotTrackedAppearance,

			/// <summary>
			/// The appearance of the back button when it's pressed.
			/// </summary>
			/// <seealso cref="Infragistics.Win.UltraWinToolbars.NavigationToolbarSettings.BackButtonPressedAppearance"/>
			BackButtonPressedAppearance,

			/// <summary>
			/// The appearance of the forward button.
			/// </summary>
			/// <seealso cref="Infragistics.Win.UltraWinToolbars.NavigationToolbarSettings.ForwardButtonAppearance"/>
			ForwardButtonAppearance,

			/// <summary>
			/// The appearance of the forward button when it's hot-tracked.
			/// </summary>
			/// <seealso cref="Infragistics.Win.UltraWinToolbars.NavigationToolbarSettings.ForwardButtonHotTrackedAppearance"/>
			ForwardButtonHotTrackedAppearance,

			/// <summary>
			/// The appearance of the forward button when it's pressed.
			/// </summary>
			/// <seealso cref="Infragistics.Win.UltraWinToolbars.NavigationToolbarSettings.ForwardButtonPressedAppearance"/>
			ForwardButtonPressedAppearance,

			/// <summary>
			/// The appearance of the area the memberbuttons are in.
			/// </summary>
			/// <seealso cref="Infragistics.Win.UltraWinToolbars.NavigationToolbarSettings.ButtonAreaAppearance"/>
			ButtonAreaAppearance,

			/// <summary>
			/// The appearance of the recent history button.
			/// </summary>
			/// <seealso cref="Infragistics.Win.UltraWinToolbars.NavigationToolbarSettings.RecentHistoryButtonAppearance"/>
			RecentHistoryButtonAppearance,

			/// <summary>
			/// The appearance of the recent history button when it's hot-tracked.
			/// </summary>
			/// <seealso cref="Infragistics.Win.UltraWinToolbars.NavigationToolbarSettings.RecentHistoryButtonHotTrackedAppearance"/>
			RecentHistoryButtonHotTrackedAppearance,

			/// <summary>
			/// The appearance of the recent history button when it's pressed.
			/// </summary>
			/// <seealso cref="Infragistics.Win.UltraWinToolbars.NavigationToolbarSettings.RecentHistoryButtonPressedAppearance"/>
			RecentHistoryButtonPressedAppearance,
		}

		/// <summary>
		/// Default pixel offset of the recent history button. It is shared by the DefaultValue
		/// attribute, the field initializer, ShouldSerializeRecentHistoryButtonOffset and
		/// ResetRecentHistoryButtonOffset, so changing it here moves all four together.
		/// </summary>
		internal const int RECENT_HISTORY_OFFSET_DEFAULT = -4;

		private AppearancesManager appearances = null;
		
		private int recentHistoryButtonOffset = NavigationToolbarSettings.RECENT_HISTORY_OFFSET_DEFAULT;
		
		#endregion // Members

		#region Properties

		/// <summary>
		/// The manager is created lazily on first access. Every appearance getter, setter, Has and
		/// Reset member goes through this property, so any of them creates it. Code that must not
		/// create it, such as serialization checks and Reset, reads the field directly and treats
		/// null as "nothing assigned".
		/// </summary>
		private AppearancesManager AppearanceManager
		{
			get 
			{
				if ( this.appearances == null )
					this.CreateAppearancesManager( );

				return this.appearances;
			}
		}

		/// <summary>
		/// The order of these ids must match the order of the AppearanceIds enum. Every accessor
		/// casts an AppearanceIds value to an int and uses it as an index into the manager. For
		/// example, ButtonAreaAppearance is 6, so it resolves to the seventh entry,
		/// NavigationToolbarButtonAreaAppearance. Reordering or inserting in only one of the two
		/// lists makes a property read and write another slot, and report changes under the wrong
		/// id.
		/// </summary>
		private static System.Enum[] AppearanceManagerPropIds
		{
			get
			{
				// A fresh array is built on each call, so the manager never shares an array that
				// another instance could change.
				return new System.Enum[]
				{
					PropertyIds.NavigationToolbarBackButtonAppearance,			
					PropertyIds.NavigationToolbarBackButtonHotTrackedAppearance,
					PropertyIds.NavigationToolbarBackButtonPressedAppearance,		
					PropertyIds.NavigationToolbarForwardButtonAppearance,			
					PropertyIds.NavigationToolbarForwardButtonHotTrackedAppearance,
					PropertyIds.NavigationToolbarForwardButtonPressedApperance,	
					PropertyIds.NavigationToolbarButtonAreaAppearance,			
					PropertyIds.NavigationToolbarRecentHistoryButtonAppearance,
					PropertyIds.NavigationToolbarRecentHistoryButtonHotTrackedAppearance,	
					PropertyIds.NavigationToolbarRecentHistoryButtonPressedAppearance,		
				};
			}
		}

		private NavigationToolbar NavigationToolbar
		{
			// Yields null when the owner is not a NavigationToolbar, because of the "as" cast.
			get { return this.Owner as NavigationToolbar; }					 
		}

		/// <summary>
		/// Returns or sets an <see cref="Infragistics.Win.AppearanceBase"/> object used to format the back button.
		/// </summary>
		[ LocalizedDescription("LD_NavigationToolbarSettings_P_BackButtonAppearance") ]
		[ LocalizedCategory("LC_Appearance") ]
		[ System.ComponentModel.DesignerSerializationVisibility( System.ComponentModel.DesignerSerializationVisibility.Visible ) ]
        public AppearanceBase BackButtonAppearance
		{
			get
			{
				// The enum value is the slot index in the manager. See AppearanceManagerPropIds
				// for the ordering rule.
				return this.AppearanceManager.GetAppearance( (int)AppearanceIds.BackButtonAppearance );
			}

			set
			{
				this.AppearanceManager.SetAppearance( (int)AppearanceIds.BackButtonAppearance, value );
			}
		}

		/// <summary>
		/// Returns a value indicating if an appearance has been assigned for the <see cref="Infragistics.Win.UltraWinToolbars.NavigationToolbarSettings.BackButtonAppearance"/> property.
		/// </summary>
        [ System.ComponentModel.Browsable( false ) ]
        [ System.ComponentModel.DesignerSerializationVisibility( System.ComponentModel.DesignerSerializationVisibility.Hidden ) ]
        public bool HasBackButtonAppearance
		{
			get
			{
				// Reading this also creates the manager if it does not exist yet.
				return this.AppearanceManager.HasAppearance( (int)AppearanceIds.BackButtonAppearance );
			}
		}

		/// <summary>
		/// Resets an appearance to its default value.
		/// </summary>
		public void ResetBackButtonAppearance( )
		{
			this.AppearanceManager.ResetAppearance( (int)AppearanceIds.BackButtonAppearance );
		}
		
		/// <summary>
		/// Returns or sets an <see cref="Infragistics.Win.AppearanceBase"/> object used to format the back button when it's hot-tracked.
		/// </summary>
		[ LocalizedDescription("LD_NavigationToolbarSettings_P_BackButtonHotTrackedAppearance") ]
		[ LocalizedCategory("LC_Appearance") ]
		[ System.ComponentModel.DesignerSerializationVisibility( System.ComponentModel.DesignerSerializationVisibility.Visible ) ]
        public AppearanceBase BackButtonHotTrackedAppearance
		{
			get
			{
				return this.AppearanceManager.GetAppearance( (int)AppearanceIds.BackButtonHotTrackedAppearance );
			}

			set
			{
				this.AppearanceManager.SetAppearance( (int)AppearanceIds.BackButtonHotTrackedAppearance, value );
			}
		}

		/// <summary>
		/// Returns a value indicating if an appearance has been assigned for the <see cref="Infragistics.Win.UltraWinToolbars.NavigationToolbarSettings.BackButtonHotTrackedAppearance"/> property.
		/// </summary>
        [ System.ComponentModel.Browsable( false ) ]
        [ System.ComponentModel.DesignerSerializationVisibility( System.ComponentModel.DesignerSerializationVisibility.Hidden ) ]
        public bool HasBackButtonHotTrackedAppearance
		{
			get
			{
				return this.AppearanceManager.HasAppearance( (int)AppearanceIds.BackButtonHotTrackedAppearance );
			}
		}

		/// <summary>
		/// Resets an appearance to its default value.
		/// </summary>
		public void ResetBackButtonHotTrackedAppearance( )
		{
			this.AppearanceManager.ResetAppearance( (int)AppearanceIds.BackButtonHotTrackedAppearance );
		}
		
		/// <summary>
		/// Returns or sets an <see cref="Infragistics.Win.AppearanceBase"/> object used to format the back button when it's pressed.
		/// </summary>
		[ LocalizedDescription("LD_NavigationToolbarSettings_P_BackButtonPressedAppearance") ]
		[ LocalizedCategory("LC_Appearance") ]
		[ System.ComponentModel.DesignerSerializationVisibility( System.ComponentModel.DesignerSerializationVisibility.Visible ) ]
        public AppearanceBase BackButtonPressedAppearance
		{
			get
			{
				return this.AppearanceManager.GetAppearance( (int)AppearanceIds.BackButtonPressedAppearance );
			}

			set
			{
				this.AppearanceManager.SetAppearance( (int)AppearanceIds.BackButtonPressedAppearance, value );
			}
		}

		/// <summary>
		/// Returns a value indicating if an appearance has been assigned for the <see cref="Infragistics.Win.UltraWinToolbars.NavigationToolbarSettings.BackButtonPressedAppearance"/> property.
		/// </summary>
        [ System.ComponentModel.Browsable( false ) ]
        [ System.ComponentModel.DesignerSerializationVisibility( System.ComponentModel.DesignerSerializationVisibility.Hidden ) ]
        public bool HasBackButtonPressedAppearance
		{
			get
			{
				return this.AppearanceManager.HasAppearance( (int)AppearanceIds.BackButtonPressedAppearance );
			}
		}

		/// <summary>
		/// Resets an appearance to its default value.
		/// </summary>
		public void ResetBackButtonPressedAppearance( )
		{
			this.AppearanceManager.ResetAppearance( (int)AppearanceIds.BackButtonPressedAppearance );
		}


		/// <summary>
		/// Returns or sets an <see cref="Infragistics.Win.AppearanceBase"/> object used to format the area the member-buttons are in.
		/// </summary>
        [ LocalizedDescription("LD_NavigationToolbarSettings_P_ButtonAreaAppearance") ]
        [ LocalizedCategory("LC_Appearance") ]
        [ System.ComponentModel.DesignerSerializationVisibility( System.ComponentModel.DesignerSerializationVisibility.Visible ) ]
        public AppearanceBase ButtonAreaAppearance
		{
			get
			{
				return this.AppearanceManager.GetAppearance( (int)AppearanceIds.ButtonAreaAppearance );
			}

			set
			{
				this.AppearanceManager.SetAppearance( (int)AppearanceIds.ButtonAreaAppearance, value );
			}
		}

		/// <summary>
		/// Returns a value indicating if an appearance has been assigned for the <see cref="Infragistics.Win.UltraWinToolbars.NavigationToolbarSettings.ButtonAreaAppearance"/> property.
		/// </summary>
        [ System.ComponentModel.Browsable( false ) ]
        [ System.ComponentModel.DesignerSerializationVisibility( System.ComponentModel.DesignerSerializationVisibility.Hidden ) ]
        public bool HasButtonAreaAppearance
		{
			get
			{
				return this.AppearanceManager.HasAppearance( (int)AppearanceIds.ButtonAreaAppearance );
			}
		}

		/// <summary>
		/// Resets an appearance to its default value.
		/// </summary>
		public void ResetButtonAreaAppearance( )
		{
			this.AppearanceManager.ResetAppearance( (int)AppearanceIds.ButtonAreaAppearance );
		}


		/// <summary>
		/// Returns or sets an <see cref="Infragistics.Win.AppearanceBase"/> object used to format the forward button.
		/// </summary>
        [ LocalizedDescription("LD_NavigationToolbarSettings_P_ForwardButtonAppearance") ]
        [ LocalizedCategory("LC_Appearance") ]
        [ System.ComponentModel.DesignerSerializationVisibility( System.ComponentModel.DesignerSerializationVisibility.Visible ) ]
        public AppearanceBase ForwardButtonAppearance
		{
			get
			{
				return this.AppearanceManager.GetAppearance( (int)AppearanceIds.ForwardButtonAppearance );
			}

			set
			{
				this.AppearanceManager.SetAppearance( (int)AppearanceIds.ForwardButtonAppearance, value );
			}
		}

		/// <summary>
		/// Returns a value indicating if an appearance has been assigned for the <see cref="Infragistics.Win.UltraWinToolbars.NavigationToolbarSettings.ForwardButtonAppearance"/> property.
		/// </summary>
        [ System.ComponentModel.Browsable( false ) ]
        [ System.ComponentModel.DesignerSerializationVisibility( System.ComponentModel.DesignerSerializationVisibility.Hidden ) ]
        public bool HasForwardButtonAppearance
		{
			get
			{
				return this.AppearanceManager.HasAppearance( (int)AppearanceIds.ForwardButtonAppearance );
			}
		}

		/// <summary>
		/// Resets an appearance to its default value.
		/// </summary>
		public void ResetForwardButtonAppearance( )
		{
			this.AppearanceManager.ResetAppearance( (int)AppearanceIds.ForwardButtonAppearance );
		}


		/// <summary>
		/// Returns or sets an <see cref="Infragistics.Win.AppearanceBase"/> object used to format the forward button when it's hot-tracked.
		/// </summary>
        [ LocalizedDescription("LD_NavigationToolbarSettings_P_ForwardButtonHotTrackedAppearance") ]
        [ LocalizedCategory("LC_Appearance") ]
        [ System.ComponentModel.DesignerSerializationVisibility( System.ComponentModel.DesignerSerializationVisibility.Visible ) ]
        public AppearanceBase ForwardButtonHotTrackedAppearance
		{
			get
			{
				return this.AppearanceManager.GetAppearance( (int)AppearanceIds.ForwardButtonHotTrackedAppearance );
			}

			set
			{
				this.AppearanceManager.SetAppearance( (int)AppearanceIds.ForwardButtonHotTrackedAppearance, value );
			}
		}
        

		/// <summary>
		/// Returns a value indicating if an appearance has been assigned for the <see cref="Infragistics.Win.UltraWinToolbars.NavigationToolbarSettings.ForwardButtonHotTrackedAppearance"/> property.
		/// </summary>
        [ System.ComponentModel.Browsable( false ) ]
        [ System.ComponentModel.DesignerSerializationVisibility( System.ComponentModel.DesignerSerializationVisibility.Hidden ) ]
        public bool HasForwardButtonHotTrackedAppearance
		{
			get
			{
				return this.AppearanceManager.HasAppearance( (int)AppearanceIds.ForwardButtonHotTrackedAppearance );
			}
		}

		/// <summary>
		/// Resets an appearance to its default value.
		/// </summary>
		public void ResetForwardButtonHotTrackedAppearance( )
		{
			this.AppearanceManager.ResetAppearance( (int)AppearanceIds.ForwardButtonHotTrackedAppearance );
		}


		/// <summary>
		/// Returns or sets an <see cref="Infragistics.Win.AppearanceBase"/> object used to format the forward button when it's pressed.
		/// </summary>
        [ LocalizedDescription("LD_NavigationToolbarSettings_P_ForwardButtonPressedAppearance") ]
        [ LocalizedCategory("LC_Appearance") ]
        [ System.ComponentModel.DesignerSerializationVisibility( System.ComponentModel.DesignerSerializationVisibility.Visible ) ]
        public AppearanceBase ForwardButtonPressedAppearance
		{
			get
			{
				return this.AppearanceManager.GetAppearance( (int)AppearanceIds.ForwardButtonPressedAppearance );
			}

			set
			{
				this.AppearanceManager.SetAppearance( (int)AppearanceIds.ForwardButtonPressedAppearance, value );
			}
		}
        

		/// <summary>
		/// Returns a value indicating if an appearance has been assigned for the <see cref="Infragistics.Win.UltraWinToolbars.NavigationToolbarSettings.ForwardButtonPressedAppearance"/> property.
		/// </summary>
        [ System.ComponentModel.Browsable( false ) ]
        [ System.ComponentModel.DesignerSerializationVisibility( System.ComponentModel.DesignerSerializationVisibility.Hidden ) ]
        public bool HasForwardButtonPressedAppearance
		{
			get
			{
				return this.AppearanceManager.HasAppearance( (int)AppearanceIds.ForwardButtonPressedAppearance );
			}
		}

		/// <summary>
		/// Resets an appearance to its default value.
		/// </summary>
		public void ResetForwardButtonPressedAppearance( )
		{
			this.AppearanceManager.ResetAppearance( (int)AppearanceIds.ForwardButtonPressedAppearance );
		}


		/// <summary>
		/// Returns or sets an <see cref="Infragistics.Win.AppearanceBase"/> object used to format the recent history button.
		/// </summary>
        [ LocalizedDescription("LD_NavigationToolbarSettings_P_RecentHistoryButtonAppearance") ]
        [ LocalizedCategory("LC_Appearance") ]
        [ System.ComponentModel.DesignerSerializationVisibility( System.ComponentModel.DesignerSerializationVisibility.Visible ) ]
        public AppearanceBase RecentHistoryButtonAppearance
		{
			get
			{
				return this.AppearanceManager.GetAppearance( (int)AppearanceIds.RecentHistoryButtonAppearance );
			}

			set
			{
				this.AppearanceManager.SetAppearance( (int)AppearanceIds.RecentHistoryButtonAppearance, value );
			}
		}
        

		/// <summary>
		/// Returns a value indicating if an appearance has been assigned for the <see cref="Infragistics.Win.UltraWinToolbars.NavigationToolbarSettings.RecentHistoryButtonAppearance"/> property.
		/// </summary>
        [ System.ComponentModel.Browsable( false ) ]
        [ System.ComponentModel.DesignerSerializationVisibility( System.ComponentModel.DesignerSerializationVisibility.Hidden ) ]
        public bool HasRecentHistoryButtonAppearance
		{
			get
			{
				return this.AppearanceManager.HasAppearance( (int)AppearanceIds.RecentHistoryButtonAppearance );
			}
		}

		/// <summary>
		/// Resets an appearance to its default value.
		/// </summary>
		public void ResetRecentHistoryButtonAppearance( )
		{
			this.AppearanceManager.ResetAppearance( (int)AppearanceIds.RecentHistoryButtonAppearance );
		}


		/// <summary>
		/// Returns or sets an <see cref="Infragistics.Win.AppearanceBase"/> object used to format the recent history button when it's hot-tracked.
		/// </summary>
        [ LocalizedDescription("LD_NavigationToolbarSettings_P_RecentHistoryButtonHotTrackedAppearance") ]
        [ LocalizedCategory("LC_Appearance") ]
        [ System.ComponentModel.DesignerSerializationVisibility( System.ComponentModel.DesignerSerializationVisibility.Visible ) ]
        public AppearanceBase RecentHistoryButtonHotTrackedAppearance
		{
			get
			{
				return this.AppearanceManager.GetAppearance( (int)AppearanceIds.RecentHistoryButtonHotTrackedAppearance );
			}

			set
			{
				this.AppearanceManager.SetAppearance( (int)AppearanceIds.RecentHistoryButtonHotTrackedAppearance, value );
			}
		}

		/// <summary>
		/// Returns a value indicating if an appearance has been assigned for the <see cref="Infragistics.Win.UltraWinToolbars.NavigationToolbarSettings.RecentHistoryButtonHotTrackedAppearance"/> property.
		/// </summary>
        [ System.ComponentModel.Browsable( false ) ]
        [ System.ComponentModel.DesignerSerializationVisibility( System.ComponentModel.DesignerSerializationVisibility.Hidden ) ]
        public bool HasRecentHistoryButtonHotTrackedAppearance
		{
			get
			{
				return this.AppearanceManager.HasAppearance( (int)AppearanceIds.RecentHistoryButtonHotTrackedAppearance );
			}
		}

		/// <summary>
		/// Resets an appearance to its default value.
		/// </summary>
		public void ResetRecentHistoryButtonHotTrackedAppearance( )
		{
			this.AppearanceManager.ResetAppearance( (int)AppearanceIds.RecentHistoryButtonHotTrackedAppearance );
		}
		
		/// <summary>
		/// Returns/sets the offset of the recent history button in pixels.
		/// </summary>
		[ LocalizedDescription("LD_NavigationToolbarSettings_P_RecentHistoryButtonOffset") ]
        [ LocalizedCategory("LC_Appearance") ]
		[ System.ComponentModel.DefaultValue( NavigationToolbarSettings.RECENT_HISTORY_OFFSET_DEFAULT ) ]
        public int RecentHistoryButtonOffset
		{
			get
			{
				return this.recentHistoryButtonOffset;
			}
			set
			{
				// Assigning the same value does nothing, so no cache invalidation or change
				// notification happens.
				if ( this.recentHistoryButtonOffset != value )
				{
					this.recentHistoryButtonOffset = value;								
					// The cached resolved value is invalidated before listeners are notified. A
					// listener that reads RecentHistoryButtonOffsetResolved during the
					// notification therefore recomputes it rather than getting the old number.
					StyleUtils.DirtyCachedPropertyVals( this.ToolbarsManager );
					this.NotifyPropChange( PropertyIds.NavigationToolbarRecentHistoryButtonOffset );
				}				
			}
		}

		/// <summary>
		/// Returns the resolved value of the RecentHistoryButtonOffset.
		/// </summary>
		[ System.ComponentModel.Browsable( false ) ]
		[ System.ComponentModel.DesignerSerializationVisibility( System.ComponentModel.DesignerSerializationVisibility.Hidden ) ]
        public int RecentHistoryButtonOffsetResolved
		{
			get
			{
				object val;
				// The resolved value comes from the ToolbarsManager's property cache. On a miss,
				// the value is computed and stored through CachePropertyValue, using
				// RecentHistoryButtonOffset as the fallback value. The result is cast to int, so
				// the cache must hold a boxed int for this property.
				if ( !StyleUtils.GetCachedPropertyVal( this.ToolbarsManager, 
							StyleUtils.CustomProperty.RecentHistoryButtonOffset, 
							out val ) )					
				{
					val = StyleUtils.CachePropertyValue(this.ToolbarsManager, 
						StyleUtils.CustomProperty.RecentHistoryButtonOffset, 
						null, 						
						null, 
						this.RecentHistoryButtonOffset );
				}
										 
				return (int)val;
			}
		}
		
		/// <summary>
		/// Returns true if the RecentHistoryButtonOffset property should be persisted in code generation.
		/// </summary>
		protected bool ShouldSerializeRecentHistoryButtonOffset( )
		{
			// Only a non-default offset is persisted. For example, 0 or -2 is written out, while
			// -4 is omitted and restored from the field initializer on load.
			return NavigationToolbarSettings.RECENT_HISTORY_OFFSET_DEFAULT != this.recentHistoryButtonOffset;
		}

		/// <summary>
		/// Restores the value of the RecentHistoryButtonOffset property to its default value.
		/// </summary>
		[ EditorBrowsable( EditorBrowsableState.Advanced ) ]
		public void ResetRecentHistoryButtonOffset( )
		{
			// The value is assigned through the setter, so the cache is invalidated and the change
			// is notified.
			this.RecentHistoryButtonOffset = NavigationToolbarSettings.RECENT_HISTORY_OFFSET_DEFAULT;
		}


		/// <summary>
		/// Returns or sets an <see cref="Infragistics.Win.AppearanceBase"/> object used to format the recent history button when it's pressed.
		/// </summary>
        [ LocalizedDescription("LD_NavigationToolbarSettings_P_RecentHistoryButtonPressedAppearance") ]
        [ LocalizedCategory("LC_Appearance") ]
        [ System.ComponentModel.DesignerSerializationVisibility( System.ComponentModel.DesignerSerializationVisibility.Visible ) ]
        public AppearanceBase RecentHistoryButtonPressedAppearance
		{
			get
			{
				return this.AppearanceManager.GetAppearance( (int)AppearanceIds.RecentHistoryButtonPressedAppearance );
			}

			set
			{
				this.AppearanceManager.SetAppearance( (int)AppearanceIds.RecentHistoryButtonPressedAppearance, value );
			}
		}
        

		/// <summary>
		/// Returns a value indicating if an appearance has been assigned for the <see cref="Infragistics.Win.UltraWinToolbars.NavigationToolbarSettings.RecentHistoryButtonPressedAppearance"/> property.
		/// </summary>
        [ System.ComponentModel.Browsable( false ) ]
        [ System.ComponentModel.DesignerSerializationVisibility( System.ComponentModel.DesignerSerializationVisibility.Hidden ) ]
        public bool HasRecentHistoryButtonPressedAppearance
		{
			get
			{
				return this.AppearanceManager.HasAppearance( (int)AppearanceIds.RecentHistoryButtonPressedAppearance );
			}
		}

		/// <summary>
		/// Resets an appearance to its default value.
		/// </summary>
		public void ResetRecentHistoryButtonPressedAppearance( )
		{
			this.AppearanceManager.ResetAppearance( (int)AppearanceIds.RecentHistoryButtonPressedAppearance );
		}

		#endregion // Properties

		#region Methods

		/// <summary>
		/// Called only from AppearanceManager when the field is null. The handler is attached
		/// before the shared collection is assigned, so changes raised by the manager from that
		/// point are forwarded through OnSubObjectPropChanged.
		/// </summary>
		private void CreateAppearancesManager( )
		{
			System.Enum[] appearancePropIds = NavigationToolbarSettings.AppearanceManagerPropIds;							

			this.appearances = new AppearancesManager( appearancePropIds );									
			this.appearances.SubObjectPropChanged += new PropChangeEventHandler(this.SubObjectPropChangeHandler);														
			
			// When no ToolbarsManager is available yet, the manager is left without the shared
			// appearances collection. Only the manager created here is wired to it.
			if ( this.ToolbarsManager != null )			
				appearances.Appearances = this.ToolbarsManager.Appearances;			
		}

		#endregion // Methods

		#region Base Class Overrides

        /// <summary>
		/// Adds the values for an instance to a <see cref="System.Runtime.Serialization.SerializationInfo"/> object that represents the NavigationToolbarSettings.
		/// </summary>
        /// <param name="info">Information object that stores all property values of this toolbar settings object. This cannot be null.</param>
        /// <param name="context">Context object that contains the streaming contest and serialization settings.</param>
		[SecurityPermission(SecurityAction.LinkDemand,Flags=SecurityPermissionFlag.SerializationFormatter)]
		protected override void GetObjectData( SerializationInfo info, StreamingContext context )
		{
			// The base data is written first, so the base class's entries sit alongside the two
			// names written below.
			base.GetObjectData(info, context);

			// The field is checked instead of the property, so serializing never creates a
			// manager. A null manager means no appearance was ever touched.
			if ( null != this.appearances && this.appearances.ShouldSerialize( ) )
				Utils.SerializeProperty( info, "Appearances", this.appearances );
			// The entry name must match the case label in the deserialization constructor exactly.
			if ( this.ShouldSerializeRecentHistoryButtonOffset( ) )
				Utils.SerializeProperty( info, "RecentHistoryButtonOffset", this.recentHistoryButtonOffset );			
		}

		/// <summary>
		/// Handles a change in the attributes of a sub-object.
		/// </summary>
		/// <param name="propChange">Object that contains information about the change that occurred.</param>
		protected override void OnSubObjectPropChanged( PropChangeInfo propChange )
		{
			// Changes from the appearances manager are re-raised with their own PropId and
			// trigger, so listeners see the specific appearance id, for example
			// NavigationToolbarBackButtonAppearance. They are not passed to the base, which avoids
			// a second notification.
			if ( propChange.Source == this.appearances )
			{
				this.NotifyPropChange(propChange.PropId, propChange.Trigger);
				return;
			}

			// Changes from any other sub-object are left to the base class.
			base.OnSubObjectPropChanged (propChange);
		}

		/// <summary>
		/// Resets this instance.
		/// </summary>
		public override void Reset( )
		{
			// The base is reset first, then this class's own settings.
			base.Reset( );

			//reset our properties
			if ( null != this.appearances )
				this.appearances.Reset( );

			this.ResetRecentHistoryButtonOffset( );
		}

		/// <summary>
		/// Returns true if this instance is valid for serialization (i.e. if at least one member hasn't been reset to its default value)
		/// </summary>
		protected internal override bool ShouldSerialize( )
		{
			// Return true if any of the properties on this object has been set.
			//
			if ( base.ShouldSerialize( )
				|| this.ShouldSerializeRecentHistoryButtonOffset( ) )
				return true;

			// The field is checked so that asking whether to serialize never allocates the
			// manager. A null manager counts as "nothing to save".
			return ( null != this.appearances && this.appearances.ShouldSerialize( ) );
		}

		#endregion // Base Class Overrides

		#region ISerializable interface

        /// <summary>
        /// Adds the values for an instance to a <see cref="System.Runtime.Serialization.SerializationInfo"/> object that represents the NavigationToolbarSettings.
        /// </summary>
        /// <param name="info">Information object that stores all property values of this toolbar settings object. This cannot be null.</param>
        /// <param name="context">Context object that contains the streaming contest and serialization settings.</param>
		[SecurityPermission(SecurityAction.LinkDemand,Flags=SecurityPermissionFlag.SerializationFormatter)]
		void ISerializable.GetObjectData( SerializationInfo info, StreamingContext context )
		{	
			// Routes the interface call to the protected virtual method, so a derived class's
			// override of GetObjectData is the one that runs.
			this.GetObjectData(info, context);
		}

		#endregion // ISerializable interface
	}
}
