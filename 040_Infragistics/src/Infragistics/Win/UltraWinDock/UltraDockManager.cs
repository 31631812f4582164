using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Configuration;
using System.Configuration.Install;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Design;
using System.Reflection;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Formatters;
using System.Windows.Forms;
using Infragistics.Shared;
using Infragistics.Win.AppStyling;
using AppStylingUtilities = Infragistics.Win.AppStyling.Utilities;

namespace Infragistics.Win.UltraWinDock
{
    /// <summary>
    /// Component that allows for the creation of docking windows within an
    /// application similar to Visual Studio 2005.
    /// </summary>
    /// <remarks>
    /// <p class="body">
    /// The Dock Manager is used to create dockable window panes with a UI similar to that
    /// of Visual Studio 2005. Dockable panes can be docked within their host application or
    /// left free floating on top of the application. When docked the panes can be auto-hidden,
    /// which causes their container to be represented as a tab on the edge of the application.
    /// Several panes can share the dock area width and programmatically switch the visible tab.
    /// </p>
    /// <p class="body">
    /// Each control intended to be docked is added to the ControlPanes collection of the dock manager.
    /// Panes can be broken out into groups of panes, these groups are fully configurable with UI settings
    /// for how the panes are displayed either together with tabs or separately with their own caption bars.
    /// </p>
    /// <seealso cref="DockableControlPane"/>
    /// </remarks>
    public partial class UltraDockManager : UltraComponentControlManagerBase, IUltraLicensedComponent, ISupportInitialize, ISerializable, IDeserializationCallback, IImageListProvider, IPersistComponentSettings
    {
        #region Appearances

        #region Behavior - Appearances

		/// <summary>
		/// Collection of Appearance objects that can be used by multiple objects.
		/// </summary>
		/// <seealso cref="AppearancesCollection"/>
		/// <seealso cref="AppearanceBase"/>
		[ LocalizedCategory( "LC_Appearance" )]
		[ LocalizedDescription("LD_UltraDockManager_P_Appearances") ]
		[ DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public AppearancesCollection Appearances 
		{
			[ DebuggerStepThrough ] 
			get
			{
				// Created lazily on first read so a manager that never uses shared appearances
				// keeps the field null, which lets ShouldSerializeAppearances and ResetAppearances
				// treat null as the default state.
				if ( this.appearances == null )
				{
					this.appearances = new AppearancesCollection( this );
					// Hooked up as soon as the collection is created so that changes made inside
					// any shared appearance bubble up through the manager's own property change
					// notifications.
					this.appearances.SubObjectPropChanged += this.SubObjectPropChangeHandler;
				}

				return this.appearances;
			}
			set
			{
				// Assigning the same instance does nothing, so the handler is never attached twice
				// to one collection.
				if ( value != this.appearances )
				{
					// The handler is taken off the old collection first, or edits to a collection
					// that is no longer in use would still raise change notifications on this
					// manager.
					if ( this.appearances != null )
						this.appearances.SubObjectPropChanged -= this.SubObjectPropChangeHandler;

					this.appearances = value;

					if ( this.appearances != null )
						this.appearances.SubObjectPropChanged += this.SubObjectPropChangeHandler;

					// dirty the Appearances property
                    //
					this.NotifyPropChange( PropertyIds.Appearances );
				}
			}
		}

		/// <summary>
		/// Returns true if the <see cref="Appearances"/> property has  not been set to its default value and the object is not empty.
		/// </summary>
		/// <value>If the property has not been set to its default value and the object isn't empty then it returns true; otherwise it returns false.</value>
		[ EditorBrowsable( EditorBrowsableState.Never ) ]
		protected bool ShouldSerializeAppearances()
		{
			// Reads the field and not the property, because the property getter would create an
			// empty collection just to answer this check.
			return null != this.appearances && this.appearances.Count > 0;
		}

		/// <summary>
		/// Resets the Appearances property to its default value.
		/// </summary>
		[ EditorBrowsable( EditorBrowsableState.Never ) ]
		public void ResetAppearances()
		{
			// When the field is already null there is nothing to reset and no change notification
			// is raised.
			if ( null != this.appearances )
			{
				this.appearances.SubObjectPropChanged -= this.SubObjectPropChangeHandler;
				// Going back to null, and not to an empty collection, restores the lazy state, so
				// the next read of Appearances builds a fresh collection with the handler hooked
				// up.
				this.appearances = null;
				this.NotifyPropChange( PropertyIds.Appearances );
			}
		}
		#endregion Behavior - Appearances

        #endregion // Appearances

		#region ActivePane

		/// <summary>
		/// Provides access to the active pane.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable(false)]
		public DockableControlPane ActivePane
		{
			get
			{
				// When no active pane has been recorded yet, it is worked out on demand before the
				// field is returned, so the result can still be null if no pane qualifies.
				if (null == this.activePane)
					this.NotifyPossibleActivePaneChange();
				return this.activePane;
			}
		}
		#endregion ActivePane	
    
		#region AutoHideDelay

		/// <summary>
		/// Hide delay time before automatic hide operations are triggered (in milliseconds).
		/// </summary>
        [LocalizedCategory("LC_Behavior")]
        [DefaultValue(500)]
        [LocalizedDescription("LD_UltraDockManager_P_AutoHideDelay")]
		public int AutoHideDelay
		{
			get
			{
				return this.autoHideDelay;
			}
			set
			{
				// The comparison is made against the raw value, so a negative value is still
				// clamped and stored the first time it is set, while later sets of the same
				// negative value return here.
				if (this.autoHideDelay == value)
					return;
				// Negative delays are stored as zero, so setting -100 leaves the property at 0 and
				// auto-hide operations fire with no delay.
				this.autoHideDelay = Math.Max(0, value);
				this.NotifyPropChange(PropertyIds.AutoHideDelay);
			}
		}
		#endregion AutoHideDelay

        #region BorderStyleUnpinnedTabArea

        /// <summary>
        /// The style of the border that will be drawn around unpinned tab areas.
        /// </summary>
        /// <seealso cref="BorderStyleUnpinnedTabAreaResolved"/>
        [LocalizedCategory("LC_Appearance")]
        [DefaultValue(UIElementBorderStyle.Default)]
        [LocalizedDescription("LD_UltraDockManager_P_BorderStyleUnpinnedTabArea")]
        public UIElementBorderStyle BorderStyleUnpinnedTabArea
        {
            get
            {
                return this.borderStyleUnpinnedTabArea;
            }
            set
            {
                if (this.borderStyleUnpinnedTabArea == value)
                    return;
                // Casting an arbitrary integer to the enum compiles, so undefined values are
                // rejected here before they can reach drawing code.
                if (!System.Enum.IsDefined(typeof(UIElementBorderStyle), value))
                    throw new InvalidEnumArgumentException("value", (int)value, typeof(UIElementBorderStyle));
                this.borderStyleUnpinnedTabArea = value;
                // The tab areas are invalidated before the notification goes out, so listeners
                // that react to the change see areas that are already due for a repaint.
                this.InvalidateUnpinnedTabAreas(true, true);
                this.NotifyPropChange(PropertyIds.BorderStyleUnpinnedTabArea);
            }
        }

        /// <summary>
        /// Returns the resolved border style that will be used for unpinned tab areas.
        /// </summary>
        /// <seealso cref="BorderStyleUnpinnedTabArea"/>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public UIElementBorderStyle BorderStyleUnpinnedTabAreaResolved
        {
            get
            {
                object resolvedBorderStyle;

                // The resolved value is cached per manager; on a cache miss the app-style role
                // value, the property and the None fallback are combined once and stored for later
                // reads.
                if (!StyleUtils.GetCachedPropertyVal(this, StyleUtils.CachedProperty.BorderUnpinnedTabArea, out resolvedBorderStyle))
                    resolvedBorderStyle = StyleUtils.CacheBorderStylePropertyValue(this, StyleUtils.CachedProperty.BorderUnpinnedTabArea,
                         StyleUtils.Role.UnpinnedTabArea, this.borderStyleUnpinnedTabArea, UIElementBorderStyle.None);

                // The cached style is adjusted for flat mode on every read, so turning flat mode
                // on or off needs no change to the cached value.
                return DrawUtility.AdjustBorderStyle((UIElementBorderStyle)resolvedBorderStyle, this.UseFlatModeResolved);
            }
        }
         
        #endregion // BorderStyleUnpinnedTabArea

		#region BorderStyleSplitterBars

		/// <summary>
		///  The style of the border that will be drawn around the splitter bars between Panes.
		/// </summary>
		/// <value>
		/// The value (or Default if setting to its default value) specifies the UIElementBorderStyle to be used when drawing the borders around DockAreas
		/// (areas between panes.)
		/// </value>
        [LocalizedCategory("LC_Appearance")]
        [DefaultValue(UIElementBorderStyle.Default)]
        [LocalizedDescription("LD_UltraDockManager_P_BorderStyleSplitterBars")]
        public UIElementBorderStyle BorderStyleSplitterBars
		{
			get
			{
				return this.borderStyleSplitterBars;
			}
            set
            {
                if (this.borderStyleSplitterBars == value)
                    return;
                if (!System.Enum.IsDefined(typeof(UIElementBorderStyle), value))
                    throw new InvalidEnumArgumentException("value", (int)value, typeof(UIElementBorderStyle));
                this.borderStyleSplitterBars = value;
                this.DirtyChildElements();
                this.NotifyPropChange(PropertyIds.BorderStyleSplitterBars);
            }
		}


		/// <summary>
		/// Returns the resolved border style that will be used for the splitter bars between panes.
		/// </summary>
		[Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public UIElementBorderStyle BorderStyleSplitterBarsResolved
		{
			get
			{
                // Resolution follows the component role's order between the app-style role value
                // and the property, where Default on the property means the window-style based
                // default is used.
                object resolvedStyle = StyleUtilities.CalculateResolvedValue(
                    ComponentRole.ResolutionOrder,
                    (object)StyleUtils.GetRoleBorderStyle(this, StyleUtils.Role.DockMgrSplitter), (object)this.borderStyleSplitterBars, 
                    (object)UIElementBorderStyle.Default, (object)this.BorderStyleSplitterDefault);

                return DrawUtility.AdjustBorderStyle((UIElementBorderStyle)resolvedStyle, this.UseFlatModeResolved);
            }
		}

        private UIElementBorderStyle BorderStyleSplitterDefault
        {
            get
            {
                // The fallback depends on the resolved window style, so a change of window style
                // can change the splitter border even when the property itself stays at Default.
                switch (this.WindowStyleResolved)
                {
                    case Win.UltraWinDock.WindowStyle.Office2007:
                    case Win.UltraWinDock.WindowStyle.Office2010:
                    case Win.UltraWinDock.WindowStyle.Office2013:
                        return UIElementBorderStyle.RaisedSoft;

                    case Win.UltraWinDock.WindowStyle.VisualStudio2005:
                    case Win.UltraWinDock.WindowStyle.VisualStudio2008:
                        return UIElementBorderStyle.Solid;
                }

                // Any other window style gets no border at run time but a dotted border in design
                // mode, which keeps the splitters visible on the design surface.
                return this.IsDesignMode ? UIElementBorderStyle.Dotted : UIElementBorderStyle.None;
            }
        }

		/// <summary>
		/// Maps each splitter role to its own cached border style, so different kinds of splitter
		/// can resolve to different borders under app styling.
		/// </summary>
		internal UIElementBorderStyle GetBorderStyleSplitterResolved(StyleUtils.SplitterRole roleId)
		{
			StyleUtils.CachedProperty prop;

			// Pairs of splitter roles share one cache entry because each pair resolves against the
			// same styling role and fallback below.
			switch ( roleId )
			{
				case StyleUtils.SplitterRole.DockAreaSplitter:
				case StyleUtils.SplitterRole.DockManagerSplitter:
					prop = StyleUtils.CachedProperty.BorderDockAreaSplitter;
					break;
				case StyleUtils.SplitterRole.FlyoutPaneSplitter:
				case StyleUtils.SplitterRole.HorzSplitPaneGroupSplit:
					prop = StyleUtils.CachedProperty.BorderFlyoutSplitter;
					break;
				case StyleUtils.SplitterRole.GroupPaneSplitter:
				case StyleUtils.SplitterRole.VertSplitPaneGroupSplit:
					prop = StyleUtils.CachedProperty.BorderGroupPaneSplitter;
					break;
				default:
					// For any other role simply return the value for the UltraDockManager itself.
					//
					return this.BorderStyleSplitterBarsResolved;
			}

			object resolvedBorderStyle;

			if ( !StyleUtils.GetCachedPropertyVal(this, prop, out resolvedBorderStyle) )
			{
				StyleUtils.Role role;
				UIElementBorderStyle elementDefaultStyle;

				// This switch must stay in line with the one above; a role mapped to a cache entry
				// there and to a different styling role here would store one role's value under
				// another role's cache entry.
				switch ( roleId )
				{
					case StyleUtils.SplitterRole.FlyoutPaneSplitter:
					case StyleUtils.SplitterRole.HorzSplitPaneGroupSplit:
						role = StyleUtils.Role.FlyoutPaneSplitter;
						// Flyout and horizontal group splitters fall back to a raised border no
						// matter which window style is in effect.
						elementDefaultStyle = Infragistics.Win.UIElementBorderStyle.Raised;
						break;
					case StyleUtils.SplitterRole.GroupPaneSplitter:
					case StyleUtils.SplitterRole.VertSplitPaneGroupSplit:
						role = StyleUtils.Role.GroupPaneSplitter;
						elementDefaultStyle = this.BorderStyleSplitterDefault;
						break;
					case StyleUtils.SplitterRole.DockAreaSplitter:
					case StyleUtils.SplitterRole.DockManagerSplitter:
					// The default branch cannot be reached from the first switch, but it gives the
					// compiler a value for role and elementDefaultStyle on every path.
					default:
						role = StyleUtils.Role.DockAreaSplitter;
						elementDefaultStyle = this.BorderStyleSplitterDefault;
						break;
				}
				
				resolvedBorderStyle = StyleUtils.CacheBorderStylePropertyValue(this, prop, role, this.borderStyleSplitterBars, elementDefaultStyle);
			}

			// Flat mode is applied after the cache lookup, exactly as for the other resolved
			// border styles.
			return DrawUtility.AdjustBorderStyle((UIElementBorderStyle)resolvedBorderStyle, this.UseFlatModeResolved);
		}
		#endregion BorderStyleSplitterBars

		#region ControlPanes

		/// <summary>
		/// The collection of panes for this this dock manager
		/// </summary>
		/// <value>
		/// Use this property to access the collection of panes within this manager
		/// </value>
		/// <remarks>
		/// <p class="body">Use this collection to provide access to the collection of panes within this manager.
		/// These panes each contain a control which can be docked within the dock manager.</p> 
		/// <p class="body">Use the Add method to create new Panes and add them to the Control.</p> 
		/// </remarks>
		/// <seealso cref="DockableControlPanesCollection"/>
        [LocalizedCategory("LC_Collection")]
        [LocalizedDescription("LD_UltraDockManager_P_ControlPanes")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public DockableControlPanesCollection ControlPanes
		{
			[DebuggerStepThrough]
			get
			{
				// Created lazily; the collection is tied to this manager only if initialization
				// has already finished, and during initialization it is left unbound at this
				// point.
				if (this.controlPanes == null)
				{
					this.controlPanes = new DockableControlPanesCollection();
					if (this.IsInitialized)
						this.controlPanes.InitControl(this);
					// Unlike the other lazy members, this one hooks up the lower-case
					// subObjectPropChangeHandler field rather than the SubObjectPropChangeHandler
					// property.
					this.controlPanes.SubObjectPropChanged += this.subObjectPropChangeHandler;
				}
				return this.controlPanes;
			}
		}


        /// <summary>
        /// Returns true if the <see cref="ControlPanes"/> property has  not been set to its default value and the object is not empty.
        /// </summary>
        /// <value>If the property has not been set to its default value and the object isn't empty then it returns true; otherwise it returns false.</value>
        protected bool ShouldSerializeControlPanes()
        {
            // Only panes that count as serializable decide the result, so a collection holding
            // only non-serializable panes writes nothing to the designer code.
            return null != this.controlPanes && this.controlPanes.SerializablePaneCount > 0;
        }

        /// <summary>
        /// Resets the ControlPanes property to its default value.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Advanced)]
        public void ResetControlPanes()
        {
            // Clears the existing collection and keeps the instance and its handler, so references
            // held elsewhere stay valid.
            if (null != this.controlPanes)
                this.controlPanes.Clear();
        }

		#endregion ControlPanes

        #region DefaultPaneSettings

        /// <summary>
        /// A collection of pane settings used to preconfigure panes when onscreen.
        /// </summary>
        /// <remarks>
        /// <p class="body">The Default Pane Settings property allows some default behaviors
        /// to be pre-configured for dockable panes at startup. This makes it easier to configure
        /// panes than checking for the On Screen event and setting properties then.</p>
        /// </remarks>
        [LocalizedCategory("LC_Appearance")]
        [LocalizedDescription("LD_UltraDockManager_P_DefaultPaneSettings")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public PaneSettings DefaultPaneSettings
        {
            get
            {
                // Unlike ControlPanes and DockAreas, the settings object is always bound to the
                // manager as soon as it is created, whatever the initialization state.
                if (this.defaultPaneSettings == null)
                {
                    this.defaultPaneSettings = new PaneSettings();
                    this.defaultPaneSettings.InitControl(this);
                    this.defaultPaneSettings.SubObjectPropChanged += this.SubObjectPropChangeHandler;
                }
                return this.defaultPaneSettings;
            }

        }

		/// <summary>
		/// Returns True if Default PaneSettings are in use.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		[Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public bool HasDefaultPaneSettings
        {
            get { return null != this.defaultPaneSettings; }
        }


        /// <summary>
        /// Returns true if the <see cref="DefaultPaneSettings"/> property has  not been set to its default value and the object is not empty.
        /// </summary>
        /// <value>If the property has not been set to its default value and the object isn't empty then it returns true; otherwise it returns false.</value>
        protected bool ShouldSerializeDefaultPaneSettings()
        {
            // Reading the property first makes sure the settings object exists, which is why the
            // field can then be read without a null check on the right-hand side; the catch is
            // that this check creates the object when it was null.
            return this.DefaultPaneSettings.ShouldSerialize() || this.defaultPaneSettings.ForceSerialization;
        }

        /// <summary>
        /// Resets the DefaultPaneSettings property to its default value.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Advanced)]
        public void ResetDefaultPaneSettings()
        {
			// When the settings object was never created there is nothing to reset, and reading
			// the property here would create it needlessly.
			if (!this.HasDefaultPaneSettings)
				return;
			// The instance is reset in place rather than set back to null, so
			// HasDefaultPaneSettings stays true once the settings have been created.
			this.defaultPaneSettings.Reset();
        }

		#endregion DefaultPaneSettings

		#region DefaultGroupSettings

		/// <summary>
		/// A collection of settings used to preconfigure grouppane panes when onscreen.
		/// </summary>
		/// <remarks>
		/// <p class="body">The Default GroupPane Settings property allows some default behavior to
		/// be pre-configured for grouppanes and their panes at startup.</p>
		/// </remarks>
		[LocalizedCategory("LC_Appearance")]
        [LocalizedDescription("LD_UltraDockManager_P_DefaultGroupSettings")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public GroupSettings DefaultGroupSettings
       {
            get
            {
                if (this.defaultGroupSettings == null)
                {
                    this.defaultGroupSettings = new GroupSettings();
                    this.defaultGroupSettings.InitControl(this);
                    this.defaultGroupSettings.SubObjectPropChanged += this.SubObjectPropChangeHandler;
                }
                return this.defaultGroupSettings;
            }

		}

		/// <summary>
		/// Returns True if default grouppane settings are in use.
		/// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [EditorBrowsable(EditorBrowsableState.Advanced)]
		[Browsable(false)]
        public bool HasDefaultGroupSettings
        {
            get { return null != this.defaultGroupSettings; }
        }


        /// <summary>
        /// Returns true if the <see cref="DefaultGroupSettings"/> property has  not been set to its default value and the object is not empty.
        /// </summary>
        /// <value>If the property has not been set to its default value and the object isn't empty then it returns true; otherwise it returns false.</value>
        protected bool ShouldSerializeDefaultGroupSettings()
        {
            // As with the pane settings, the property read creates the object if needed before the
            // field is dereferenced.
            return this.DefaultGroupSettings.ShouldSerialize() || this.defaultGroupSettings.ForceSerialization;
        }

        /// <summary>
        /// Resets the DefaultGroupSettings property to its default value.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Advanced)]
        public void ResetDefaultGroupSettings()
        {
			// Checked through the field so that a reset never creates settings that did not exist
			// before.
			if (!this.HasDefaultGroupSettings)
				return;
			this.defaultGroupSettings.Reset();
        }


		#endregion DefaultGroupSettings

		#region DragWindowStyle

		/// <summary>
		/// Gets or sets the window style of the windows that are dragged around when moving panes and groups.
		/// </summary>
        [LocalizedCategory("LC_Appearance")]
        [LocalizedDescription("LD_UltraDockManager_P_DragWindowStyle")]
		[DefaultValue(DragWindowStyle.Outline)]
		public DragWindowStyle DragWindowStyle
		{
			get
			{
				return this.dragWindowStyle;
			}
			set
			{
				if (this.dragWindowStyle == value)
					return;
				if (!System.Enum.IsDefined(typeof(DragWindowStyle), value))
					throw new System.ComponentModel.InvalidEnumArgumentException("value", (int)value, typeof(DragWindowStyle));
				this.dragWindowStyle = value;
				this.NotifyPropChange(PropertyIds.DragWindowStyle);
			}
		}

		/// <summary>
		/// Returns the window style that will be used when windows are dragged around.
		/// </summary>
		/// <seealso cref="UltraDockManager.DragWindowStyle"/>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable(false)]
		public DragWindowStyle DragWindowStyleResolved
		{
			get
			{
				// When layered windows are not supported, the layered drag window styles
				// fall back to their outline counterparts.
				//
				if (!areLayeredWindowsSupported)
				{
					switch ( this.dragWindowStyle )
					{
						case DragWindowStyle.LayeredWindow:
							return DragWindowStyle.Outline;
						case DragWindowStyle.LayeredWindowWithIndicators:
							return DragWindowStyle.OutlineWithIndicators;
					}
				}

				// Otherwise just return the DragWindowStyle.
				//
				return this.dragWindowStyle;
			}
		}
		#endregion DragWindowStyle

		#region ImageList

		/// <summary>
		/// The ImageList the images indexes of which are used to reference the images used for the associated Appearance objects.
		/// </summary>
		/// <seealso cref="AppearanceBase.Image"/>
        [LocalizedCategory("LC_Appearance")]
        [DefaultValue(null)]
        [LocalizedDescription("LD_UltraDockManager_P_ImageList")]
        public ImageList ImageList
		{
			get
			{
				return this.imageList;
			}
			set
			{
				if (this.imageList == value)
					return;

				this.imageList = value;
				this.DirtyChildElements();

				// Tab managers are not refreshed while the component is initializing; child
				// elements are marked dirty and the notification is raised either way.
				if (!this.IsInitializing)
				{
					this.DirtyTabManagers(Utilities.GetTabChangeType(PropertyIds.ImageList));
				}
				this.NotifyPropChange(PropertyIds.ImageList);
			}
		}

		#endregion ImageList

        #region ImageSizeCaption

        /// <summary>
        /// The image size that will be used when displaying images for captions.
        /// </summary>
        /// <seealso cref="ImageSizeCaptionResolved"/>
        /// <seealso cref="ImageSizeTab"/>
        [LocalizedCategory("LC_Appearance")]
        [LocalizedDescription("LD_UltraDockManager_P_ImageSizeCaption")]
        public Size ImageSizeCaption
        {
            get
            {
                return this.imageSizeCaption;
            }
            set
            {
                if (this.imageSizeCaption == value)
                    return;

                // Both dimensions are checked against the minimum size independently; a value that
                // is too small in either one is rejected and the current size is kept.
                if (value.Width < UltraDockManager.MinimumImageSize.Width ||
                    value.Height < UltraDockManager.MinimumImageSize.Height)
                {
                    throw new System.ArgumentOutOfRangeException(string.Format(SR.GetString("LE_V2_Exception_42"), UltraDockManager.MinimumImageSize.ToString()));
                }

                this.imageSizeCaption = value;

                // invalidate the things that are affected by this property
                //
                this.InvalidateAutoHideControl(true, true);
                this.InvalidatePaneControls(true, false, true);
                this.DirtyChildElements();

                this.NotifyPropChange(PropertyIds.ImageSizeCaption);
            }
        }

        /// <summary>
        /// Returns true if the <see cref="ImageSizeCaption"/> property has  not been set to its default value and the object is not empty.
        /// </summary>
        /// <value>If the property has not been set to its default value and the object isn't empty then it returns true; otherwise it returns false.</value>
        protected bool ShouldSerializeImageSizeCaption()
        {
            // The DefaultImageSize value is only a marker meaning "use the resolved default", so
            // this is not compared against any real size in use.
            return UltraDockManager.DefaultImageSize != this.imageSizeCaption;
        }

        /// <summary>
        /// Resets the ImageSizeCaption property to its default value.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Advanced)]
        public void ResetImageSizeCaption()
        {
            this.ImageSizeCaption = UltraDockManager.DefaultImageSize;
        }

        /// <summary>
        /// Returns the resolved pane image size.
        /// </summary>
        /// <seealso cref="ImageSizeTabResolved"/>
        /// <seealso cref="ImageSizeCaption"/>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public Size ImageSizeCaptionResolved
        {
            get
            {
                // The marker value is swapped for DefaultImageSizeCaption, so captions and tabs
                // can use different real sizes while both properties share the same default
                // marker.
                return this.imageSizeCaption == UltraDockManager.DefaultImageSize ?
                    UltraDockManager.DefaultImageSizeCaption : this.imageSizeCaption;
            }
        }

        #endregion // ImageSizeCaption

        #region ImageSizeTab

        /// <summary>
        /// The image size that will be used when displaying images for tabs.
        /// </summary>
        [LocalizedCategory("LC_Appearance")]
        [LocalizedDescription("LD_UltraDockManager_P_ImageSizeTab")]
        public Size ImageSizeTab
        {
            get
            {
                return this.imageSizeTab;
            }
            set
            {
                if (this.imageSizeTab == value)
                    return;
                if (value.Width < UltraDockManager.MinimumImageSize.Width ||
                    value.Height < UltraDockManager.MinimumImageSize.Height)
                {
                    throw new System.ArgumentOutOfRangeException(string.Format(SR.GetString("LE_V2_Exception_43"), UltraDockManager.MinimumImageSize.ToString()));
                }

                this.imageSizeTab = value;

                // invalidate the things that are affected by this property
                //
                if (!this.IsInitializing)
                {
                    this.InvalidateUnpinnedTabAreas(true, true);
                    this.InvalidatePaneControls(true, false, true);
                    this.DirtyTabManagers(Utilities.GetTabChangeType(PropertyIds.ImageSizeTab));
                }
                this.DirtyChildElements();


                this.NotifyPropChange(PropertyIds.ImageSizeTab);
            }
        }

        /// <summary>
        /// Returns true if the <see cref="ImageSizeTab"/> property has  not been set to its default value and the object is not empty.
        /// </summary>
        /// <value>If the property has not been set to its default value and the object isn't empty then it returns true; otherwise it returns false.</value>
        protected bool ShouldSerializeImageSizeTab()
        {
            return UltraDockManager.DefaultImageSize != this.imageSizeTab;
        }

        /// <summary>
        /// Resets the ImageSizeTab property to its default value.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Advanced)]
        public void ResetImageSizeTab()
        {
            this.ImageSizeTab = UltraDockManager.DefaultImageSize;
        }

        /// <summary>
        /// Returns the resolved pane image size.
        /// </summary>
        /// <seealso cref="ImageSizeCaptionResolved"/>
        /// <seealso cref="ImageSizeTab"/>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public Size ImageSizeTabResolved
        {
            get
            {
                // Tabs resolve the marker to DefaultResolvedImageSize, which need not be the same
                // size that captions resolve to.
                return this.imageSizeTab == UltraDockManager.DefaultImageSize ?
                    UltraDockManager.DefaultResolvedImageSize : this.imageSizeTab;
            }
        }
        #endregion // ImageSizeTab

		#region DockAreas

		/// <summary>
		/// A collection of dock areas.
		/// </summary>
		/// <remarks>
		/// <p class="body">The dock areas collection is used by the dock manager to store the arrangement of
		/// panes within the dock manager. This collection is normally configured in the user interface but can
		/// be programatically manipulated using the dock areas collection and accessor.</p>
		/// </remarks>
        [LocalizedCategory("LC_Collection")]
        [LocalizedDescription("LD_UltraDockManager_P_DockAreas")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public DockAreasCollection DockAreas
		{
			[DebuggerStepThrough]
			get
			{
				if (this.dockAreas == null)
				{
					this.dockAreas = new DockAreasCollection();
					// As with ControlPanes, the collection is tied to the manager only after
					// initialization has finished.
					if (this.IsInitialized)
						this.dockAreas.InitControl(this);
					this.dockAreas.SubObjectPropChanged += this.SubObjectPropChangeHandler;
				}
				return this.dockAreas;
			}
		}

        /// <summary>
        /// Returns true if the <see cref="DockAreas"/> property has  not been set to its default value and the object is not empty.
        /// </summary>
        /// <value>If the property has not been set to its default value and the object isn't empty then it returns true; otherwise it returns false.</value>
        protected bool ShouldSerializeDockAreas()
        {
            // Reads the field, so this check never creates an empty collection.
            return null != this.dockAreas && this.dockAreas.Count > 0;
        }

		#endregion DockAreas

        #region ScaleImage

        /// <summary>
        /// Determines where and when to scale up images.
        /// </summary>
        /// <remarks>
        /// <p class="body">The native resolution of panes scales at 96 dots per inch. If the resolution is
        /// is higher images will be displayed too small to be usable a 96 ppi resolution. This property
        /// controls where and when that scaling may occur.</p>
        /// </remarks>
        [LocalizedCategory("LC_Appearance")]
        [DefaultValue(ScaleImage.OnlyWhenNeeded)]
        [LocalizedDescription("LD_UltraDockManager_P_ScaleImages")]
        public ScaleImage ScaleImages
        {
            get
            {
                return this.scaleImages;
            }
            set
            {
                if (this.scaleImages == value)
                    return;
                // Undefined enum values are rejected here, before any invalidation work is
                // started.
                if (!System.Enum.IsDefined(typeof(ScaleImage), value))
                    throw new InvalidEnumArgumentException("value", (int)value, typeof(ScaleImage));
                this.scaleImages = value;

                // invalidate the things that are affected by this property
                //
                if (!this.IsInitializing)
                {
                    this.InvalidateUnpinnedTabAreas(true, true);
                    this.InvalidatePaneControls(true, false, true);
                    this.InvalidateAutoHideControl(true, true);
                    this.DirtyTabManagers(Utilities.GetTabChangeType(PropertyIds.ScaleImages));
                }
                this.DirtyChildElements();

                this.NotifyPropChange(PropertyIds.ScaleImages);
            }
        }


		#endregion ScaleImage

		#region ShowPinButton

		/// <summary>
		/// Determines whether a pin button will be drawn on the caption bar of dock panes.
		/// </summary>
		/// <remarks>
		/// <p class="body">If the pin button is not drawn the user will not be able to pin or unpin
		/// panes in the dock manager, leaving this faculty to be programatically accessed.</p>
		/// </remarks>
        [LocalizedCategory("LC_Appearance")]
        [DefaultValue(true)]
        [LocalizedDescription("LD_UltraDockManager_P_ShowPinButton")]
        public bool ShowPinButton
        {
            get
            {
                return this.showPinButton;
            }
            set
            {
                if (this.showPinButton == value)
                    return;
                this.showPinButton = value;
                // The pin button's visibility feeds into ShowUnpinnedTabAreasResolved, so the tab
                // areas are shown or hidden again whenever it changes.
                this.ResetUnpinnedTabAreaVisibility();
                this.DirtyChildElements();
                this.NotifyPropChange(PropertyIds.ShowPinButton);
            }
        }
		#endregion ShowPinButton

        #region ShowCloseButton

        /// <summary>
        /// Shows or hides the close button on panes
        /// </summary>
        [LocalizedCategory("LC_Appearance")]
        [LocalizedDescription("LD_UltraDockManager_P_ShowCloseButton")]
        [DefaultValue(true)]
		public bool ShowCloseButton
		{
			get 
			{ 
				return this.showCloseButton; 
			}
			set
			{
				if (this.showCloseButton == value)
					return;
				this.showCloseButton = value;
				this.DirtyChildElements();
				this.NotifyPropChange(PropertyIds.ShowCloseButton);
			}

        }
        #endregion ShowCloseButton

        #region ShowMaximizeButton

        /// <summary>
        /// Shows or hides the maximize button on panes.
        /// </summary>
        [LocalizedCategory("LC_Appearance")]
        [LocalizedDescription("LD_UltraDockManager_P_ShowMaximizeButton")]
        [DefaultValue(false)]
		public bool ShowMaximizeButton
		{
			get 
			{ 
				return this.showMaximizeButton; 
			}
			set
			{
				if (this.showMaximizeButton == value)
					return;
				this.showMaximizeButton = value;
				this.DirtyChildElements();
				this.NotifyPropChange(PropertyIds.ShowMaximizeButton);
			}

        }
		#endregion ShowMaximizeButton

        #region ShowMenuButton

        /// <summary>
        /// Shows or hides the menu button on panes.
        /// </summary>
        [LocalizedCategory("LC_Appearance")]
        [LocalizedDescription("LD_UltraDockManager_P_ShowMenuButton")]
        [DefaultValue(DefaultableBoolean.Default)]
        public DefaultableBoolean ShowMenuButton
		{
			get 
			{ 
				return this.showMenuButton; 
			}
			set
			{
				if (this.showMenuButton == value)
					return;
				this.showMenuButton = value;
				this.DirtyChildElements();
				this.NotifyPropChange(PropertyIds.ShowMenuButton);
			}

        }


        /// <summary>
        /// Returns a boolean indicating if the menu button is shown on panes.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public bool ShowMenuButtonResolved
        {
            get
            {
                // An explicit True or False always wins; only Default lets the window style
                // decide.
                if (this.ShowMenuButton != DefaultableBoolean.Default)
                    return this.ShowMenuButton == DefaultableBoolean.True;
                WindowStyle resolvedStyle = this.WindowStyleResolved;
                // By default only the Visual Studio 2005 and 2008 styles show the menu button.
                if (resolvedStyle == WindowStyle.VisualStudio2005 || resolvedStyle == WindowStyle.VisualStudio2008)
                    return true;
                return false;
            }
        }

		#endregion ShowMenuButton

		#region ShowMinimizeButton

		/// <summary>
		/// Shows or hides the minimize button on panes.
		/// </summary>
        [LocalizedCategory("LC_Appearance")]
        [LocalizedDescription("LD_UltraDockManager_P_ShowMinimizeButton")]
        [DefaultValue(false)]
		public bool ShowMinimizeButton
		{
			get 
			{ 
				return this.showMinimizeButton; 
			}
			set
			{
				if (this.showMinimizeButton == value)
					return;
				this.showMinimizeButton = value;
				this.DirtyChildElements();
				this.NotifyPropChange(PropertyIds.ShowMinimizeButton);
			}

        }
        #endregion ShowMinimizeButton

		#region ShowFloatingWindows

		/// <summary>
		/// Exposes or hides the floating windows feature of the dock manager.
		/// </summary>
		/// <remarks>
		/// <p class="body">Generally floating windows should be used as they provide
		/// enhanced control over window behavior. However there are few cases where disabling
		/// floating windows may be required, this can be controlled programatically.</p>
		/// </remarks>
		[Browsable(false)]
        [LocalizedCategory("LC_Appearance")]
        [LocalizedDescription("LD_UltraDockManager_P_ShowFloatingWindows")]
		[DefaultValue(true)]
		public bool ShowFloatingWindows
		{
			get
			{
				return this.showFloatingWindows;
			}
			set
			{
				if (this.showFloatingWindows == value)
					return;
				this.showFloatingWindows = value;
				// The value read from Visible is never used afterwards.
				bool visible = this.Visible;

				// since the visibility of floating panes has changed we need to update their status
				//
				this.ResetFloatingWindowVisibility(value);

				this.NotifyPropChange(PropertyIds.ShowFloatingWindows);
			}
		}

		#endregion ShowFloatingWindows

		#region ShowToolTips

		/// <summary>
		/// Shows or hides tool tips in the designer.
		/// </summary>
        [LocalizedCategory("LC_Appearance")]
        [LocalizedDescription("LD_UltraDockManager_P_ShowToolTips")]
        [DefaultValue(true)]
		public bool ShowToolTips
		{
			get
			{
				return this.showToolTips;
			}
			set
			{
				if (this.showToolTips == value)
					return;
				this.showToolTips = value;
				this.NotifyPropChange(PropertyIds.ShowToolTips);
			}
		}

		#endregion ShowToolTips

        #region ShowUnpinnedTabAreas

        /// <summary>
        /// Determines whether unpinned tabs are displayed.
        /// </summary>
        [LocalizedCategory("LC_Appearance")]
        [LocalizedDescription("LD_UltraDockManager_P_ShowUnpinnedTabAreas")]
        [DefaultValue(DefaultableBoolean.Default)]
		public DefaultableBoolean ShowUnpinnedTabAreas
		{
			get
			{
				return this.showUnpinnedTabAreas;
			}
			set
			{
				if (this.showUnpinnedTabAreas == value)
					return;
				if (!System.Enum.IsDefined(typeof(DefaultableBoolean), value))
					throw new InvalidEnumArgumentException("value", (int)value, typeof(DefaultableBoolean));
				this.showUnpinnedTabAreas = value;

				// reset the visibility of the unpinned tab areas
				//
				this.ResetUnpinnedTabAreaVisibility();
				this.NotifyPropChange(PropertyIds.ShowUnpinnedTabAreas);
			}
		}

		/// <summary>
		/// Returns the resolved <see cref="Infragistics.Win.DefaultableBoolean"/> value which indiciates
		/// whether or not unpinned tab areas will be displayed when groups or panes are in their unpinned state.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable(false)]
		public DefaultableBoolean ShowUnpinnedTabAreasResolved
		{
			get
			{
				if (this.ShowUnpinnedTabAreas != DefaultableBoolean.Default)
					return this.ShowUnpinnedTabAreas;

				// When left at Default, the tab areas are shown exactly when the pin button is
				// shown, since without a pin button the user cannot unpin a pane from the UI.
				if (this.ShowPinButton)
					return DefaultableBoolean.True;

				return DefaultableBoolean.False;
			}
		}
		#endregion ShowUnpinnedTabAreas

        #region SplitterBarAppearance

        /// <summary>
        /// The apperance used to display the splitter bars that separate panes.
        /// </summary>
        [LocalizedCategory("LC_Appearance")]
        [LocalizedDescription("LD_UltraDockManager_P_SplitterBarAppearance")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        public AppearanceBase SplitterBarAppearance
        {
            get
            {
                if (this.splitterBarAppearanceHolder == null)
                {
                    this.splitterBarAppearanceHolder = new AppearanceHolder();
                    this.splitterBarAppearanceHolder.SubObjectPropChanged += this.SubObjectPropChangeHandler;
                }
                // The holder is pointed at the current Appearances on every read, because that
                // collection may have been replaced or reset since the holder was created.
                this.splitterBarAppearanceHolder.Collection = this.Appearances;
                return this.splitterBarAppearanceHolder.Appearance;
            }
            set
            {
                // The assignment is forced through when no appearance is set yet, even if the
                // value matches what the getter would return, so the holder ends up with an
                // appearance of its own.
                if (null == this.splitterBarAppearanceHolder ||
                    !this.splitterBarAppearanceHolder.HasAppearance ||
                    value != this.splitterBarAppearanceHolder.Appearance)
                {
                    if (this.splitterBarAppearanceHolder == null)
                    {
                        this.splitterBarAppearanceHolder = new AppearanceHolder();
                        this.splitterBarAppearanceHolder.SubObjectPropChanged += this.SubObjectPropChangeHandler;
                    }
                    this.splitterBarAppearanceHolder.Collection = this.Appearances;
                    this.splitterBarAppearanceHolder.Appearance = value;
                    this.InvalidateControls();
                    this.NotifyPropChange(PropertyIds.SplitterBarAppearance);
                }
            }
        }

        /// <summary>Indicates whether the component has a 'SplitterBarAppearance' set or not.</summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public bool HasSplitterBarAppearance
        {
            get
            {
                // Reads the field so that checking for an appearance never creates a holder.
                return null != this.splitterBarAppearanceHolder && this.splitterBarAppearanceHolder.HasAppearance;
            }
        }

        /// <summary>
        /// Returns true if the <see cref="SplitterBarAppearance"/> property has  not been set to its default value and the object is not empty.
        /// </summary>
        /// <value>If the property has not been set to its default value and the object isn't empty then it returns true; otherwise it returns false.</value>
        protected bool ShouldSerializeSplitterBarAppearance()
        {
            return this.HasSplitterBarAppearance && this.splitterBarAppearanceHolder.ShouldSerialize();
        }

        /// <summary>
        /// Resets the SplitterBarAppearance property to its default value.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Advanced)]
        public void ResetSplitterBarAppearance()
        {
            if (this.HasSplitterBarAppearance)
            {
                // Resetting the holder in place keeps its change handler attached, ready for a
                // later assignment.
                this.splitterBarAppearanceHolder.Reset();

                this.InvalidateControls();
                this.NotifyPropChange(PropertyIds.SplitterBarAppearance);
            }
        }

		#endregion SplitterBarAppearance

        #region UnpinnedTabAreaAppearance

        /// <summary>
        /// The apperance used to display the unpinned tab areas.
        /// </summary>
        [LocalizedCategory("LC_Appearance")]
        [LocalizedDescription("LD_UltraDockManager_P_UnpinnedTabAreaAppearance")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        public AppearanceBase UnpinnedTabAreaAppearance
        {
            get
            {
                if (this.unpinnedTabAreaAppearanceHolder == null)
                {
                    this.unpinnedTabAreaAppearanceHolder = new AppearanceHolder();
                    this.unpinnedTabAreaAppearanceHolder.SubObjectPropChanged += this.SubObjectPropChangeHandler;
                }
                // Pointed at the current shared collection each time the appearance is read, for
                // the same reason as the splitter bar appearance.
                this.unpinnedTabAreaAppearanceHolder.Collection = this.Appearances;
                return this.unpinnedTabAreaAppearanceHolder.Appearance;
            }
            set
            {
                if (null == this.unpinnedTabAreaAppearanceHolder ||
                    !this.unpinnedTabAreaAppearanceHolder.HasAppearance ||
                    value != this.unpinnedTabAreaAppearanceHolder.Appearance)
                {
                    if (this.unpinnedTabAreaAppearanceHolder == null)
                    {
                        this.unpinnedTabAreaAppearanceHolder = new AppearanceHolder();
                        this.unpinnedTabAreaAppearanceHolder.SubObjectPropChanged += this.SubObjectPropChangeHandler;
                    }
                    this.unpinnedTabAreaAppearanceHolder.Collection = this.Appearances;
                    this.unpinnedTabAreaAppearanceHolder.Appearance = value;
                    // Only the unpinned tab areas depend on this appearance, so only they are
                    // invalidated, and not all controls.
                    this.InvalidateUnpinnedTabAreas(true, false);
                    this.NotifyPropChange(PropertyIds.UnpinnedTabAreaAppearance);
                }
            }
        }

        /// <summary>Indicates whether the component has a 'UnpinnedTabAreaAppearance' set or not.</summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public bool HasUnpinnedTabAreaAppearance
        {
            get
            {
                return null != this.unpinnedTabAreaAppearanceHolder && this.unpinnedTabAreaAppearanceHolder.HasAppearance;
            }
        }

        #endregion UnpinnedTabAreaAppearance
    }
}
