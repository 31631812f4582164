using System;
using System.Collections;
using System.Collections.Generic;
using System.Text;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.ComponentModel.Design.Serialization;
using System.Configuration;
using System.Drawing;
using System.IO;
using System.Runtime.InteropServices;
using System.Threading;
using System.Windows.Forms;
using System.Management;

using Infragistics.Win;
using Infragistics.Win.UltraWinScrollBar;
using Infragistics.Win.IGControls;
using Infragistics.Win.UltraWinMaskedEdit;
using Infragistics.Win.Misc;
using Infragistics.Win.UltraWinToolbars;
using Infragistics.Win.UltraWinToolTip;
using Infragistics.Win.UltraWinEditors;
using Infragistics.Win.ValueLists;
using Infragistics.Shared;
using Infragistics.Shared.Serialization;
using Infragistics.Win.Touch;

namespace Infragistics.Win.UltraWinExplorerBar
// CLASSES
{
	#region UltraExplorerBar Class


	/// <summary>
    /// <p class="body-text-single">UltraExplorerBar can be used to group common or related commands on different tabs.</p>
	/// </summary>
	/// <remarks>
    /// <p class="body-text-single">You can display the AllObjects.xml file in the Object Model folder for the complete list of UltraExplorerBar members.</p>
	/// </remarks>
    [LicenseProvider(typeof(Infragistics.Shared.UltraLicenseProvider)), ComponentKey("UltraExplorerBar"), ToolboxBitmap(typeof(UltraExplorerBar), "ToolboxBitmaps.CLR2.UltraExplorerBar.png"), DesignerSerializer("Infragistics.Win.UltraWinExplorerBar.ExplorerBarCodeDomSerializer, Infragistics4.Win.v14.2.Design, Version=14.2.20142.2034, Culture=neutral, PublicKeyToken=7dd5c3163f2cd0cb", "System.ComponentModel.Design.Serialization.CodeDomSerializer, System.Design, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a"), DefaultProperty("Groups"), DefaultEvent("ItemClick"), ComVisible(true), LocalizedDescription("LD_UltraExplorerBar"), Designer("Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarDesigner, Infragistics4.Win.v14.2.Design, Version=14.2.20142.2034, Culture=neutral, PublicKeyToken=7dd5c3163f2cd0cb")]
	public partial class UltraExplorerBar : UltraControlBase, IImageListProvider, ISupportInitialize, ICodeDomSerializableEX, ICodeDomSerializable, ISelectionManager
		, IItemContainer, IPersistComponentSettings, IValidatorClient
		, Infragistics.Shared.IUltraLicensedComponent
        , IGestureConsumer
    {
		/// <summary>
		/// The double-buffer flag is kept in one constant so every place that toggles it refers to
		/// the same ControlStyles value.
		/// </summary>
		private const ControlStyles DoubleBufferControlStyle = ControlStyles.OptimizedDoubleBuffer;

		/// <summary>
		/// Starts true, so expand and collapse animate until this is switched off.
		/// </summary>
		private bool animationEnabled = true;

		private Infragistics.Shared.UltraLicense license;
		private UltraExplorerBarUIElement controlUIElement;
		/// <summary>
		/// isDeserializing and isInitializing both start false. They are only true while settings
		/// or designer code are loading, which is when side effects such as events and layout would
		/// act on a half-built state.
		/// </summary>
		private bool isDeserializing = false;
		private bool isInitializing = false;
		private DefaultableBoolean acceptsFocus = DefaultableBoolean.Default;
		private UltraExplorerBarGroup activeGroup = null;
		private UltraExplorerBarItem activeItem = null;
		private AppearanceHolder appearanceHolder = null;
		private AppearancesCollection appearances = null;
		private AnimationSpeed animationSpeed = Infragistics.Win.UltraWinExplorerBar.AnimationSpeed.Medium;
		/// <summary>
		/// At least one column is assumed. The value starts at 1, so layout never divides items
		/// among zero columns by default.
		/// </summary>
		private int columnCount = 1;
		private int columnSpacing = 5;
		private UIElementBorderStyle borderStyle = UIElementBorderStyle.Default;
		private UltraExplorerBarGroupsCollection groups = null;
		private UltraExplorerBarGroupSettings groupSettings = null;
		private int groupSpacing = 15;
		private ImageList imageListSmall = null;
		private ImageList imageListLarge = null;
		private Size imageSizeLarge = new System.Drawing.Size( 32, 32 );
		private Size imageSizeSmall = new System.Drawing.Size( 16, 16 );
		private Color imageTransparentColor = Color.Transparent;
		private UltraExplorerBarItemSettings itemSettings = null;
		private UltraExplorerBarKeyActionMappingsCollection keyActionMappings = null;
		private Margins margins = null;
		/// <summary>
		/// marginsResolved is a cache built from margins. The dirty flag starts true, so the first
		/// read always computes it. Any change to margins must set the flag again, or the old
		/// resolved values keep being used.
		/// </summary>
		private Margins marginsResolved = null;
		private bool marginsResolvedDirty = true;
		private bool showDefaultContextMenu = true;
		private ScrollbarStyle scrollbars = ScrollbarStyle.Default;
		private UltraExplorerBarGroup selectedGroup = null;
		private StateButtonCheckStyle stateButtonCheckStyle;
		private UltraExplorerBarStyle style = UltraExplorerBarStyle.Default;
		private DefaultableBoolean useLargeGroupHeaderImages = DefaultableBoolean.Default;
		private UltraExplorerBarViewStyle viewStyle;

		private UltraExplorerBarEventManager eventManager = null;

		/// <summary>
		/// Starts true, so the scroll bar metrics are computed on the first layout.
		/// </summary>
		private bool resetScrollBarMetrics = true;

		/// <summary>
		/// Version counter, compared with a value cached elsewhere to tell when item heights must
		/// be measured again. Being a uint, it wraps to 0 after 4294967295 increments instead of
		/// throwing.
		/// </summary>
		private uint itemHeightVersion = 0;

		// This is the default embeddable editor object
		//
		private EmbeddableEditorBase defaultEmbeddableEditor = null;

		private UltraWinScrollBar.ScrollBarInfo scrollBar = null;

		private ScrollEventHandler scrollHandler = null;
		private EventHandler scrollValueChangedHandler = null;

		/// <summary>
		/// Current scroll offset. It starts at 0, the top of the content.
		/// </summary>
		private int scrollPosition = 0;

		private VisibleGroupsManager visibleGroupsManager = null;

		/// <summary>
		/// Cached image size with its dirty flag. The flag starts true, so the size is measured on
		/// first use. It needs to be set again whenever the images or image sizes change.
		/// </summary>
		private Size cachedGroupHeaderImageSize = Size.Empty;
		private bool cachedGroupHeaderImageSizeDirty = true;

		/// <summary>
		/// Each counter is bumped to invalidate a cached computation. A consumer that stored an
		/// older number treats its cache as stale. Only a change of value matters, not how large it
		/// is.
		/// </summary>
		private int itemPositionsVersion = 0;
		private int visibleItemsVersion = 0;
		private int activateableItemsVersion = 0;

		/// <summary>
		/// Starts true, so the list of groups and items that can be activated is built on first use
		/// and not read empty.
		/// </summary>
		private bool activateableGroupsAndItemsDirty = true;

		private Metrics metrics = null;

		/// <summary>
		/// Images and streams built on demand. They start null until first needed.
		/// </summary>
		private Image expansionButtonImage = null;
		private Image expansionButtonImageRotated = null;
		private Image defaultItemImageSmall = null;
		private Image defaultItemImageLarge = null;

		private Stream defaultItemImageStreamSmall = null;
		private Stream defaultItemImageStreamLarge = null;

		private bool isDisplayingDesignerDialog = false;


		#region ContextMenuManager and context-menu related members

		private ContextMenuManager contextMenuManager = null;

		/// <summary>
		/// Set when every hosted container control must be refreshed at the next opportunity.
		/// </summary>
		internal bool allContainerControlsNeedRefresh = false;

		// Used to indicate if we are to ignore the remove event. We use this from 
		// the event handler of the container control which needs us to manually 
		// synchronize the control of the placeholder ultra tab list item.
		//
		internal bool ignoreContainerControlRemoval = false;

		private IGContextMenu groupHeaderContextMenu = null;
		private IGContextMenu groupItemAreaContextMenu = null;
		private IGContextMenu itemContextMenu = null;
		private IGContextMenu otherContextMenu = null;

		/// <summary>
		/// The group and item under the mouse when the last context menu opened. Menu command
		/// handlers can act on them after the click point is gone. Either can be null when the menu
		/// opened over empty space.
		/// </summary>
		internal UltraExplorerBarGroup lastContextMenuGroup = null;
		internal UltraExplorerBarItem lastContextMenuItem = null;

		#endregion // ContextMenuManager and context-menu related members

		private ActivateableGroupsAndItemsArrayList activateableGroupsAndItems = null;

		#region Animation-related members

		/// <summary>
		/// Animation works from three bitmaps: the state before the change, the state after, and
		/// the composed frame painted on each timer tick.
		/// </summary>
		private Bitmap animationImageBefore  = null;
		private Bitmap animationImageAfter   = null;
		private Bitmap animationImage        = null;

		private AnimationTypes animationType;

		private System.Windows.Forms.Timer animationTimer     = null;
		/// <summary>
		/// Interval and step counts for one animation. animationStepCurrent runs from 0 toward
		/// animationStepsTotal, and the interval moves from the initial value toward the final one.
		/// </summary>
		private int animationIntervalInitial = 0;
		private int animationIntervalFinal   = 0;
		private int animationStepsInitial    = 0;
		private int animationStepsTotal      = 0;
		private int animationStepCurrent     = 0;
		private int animationSlideUpOffset   = 0;

		private Rectangle animationRect        = Rectangle.Empty;
		/// <summary>
		/// animationPending marks an animation that has been requested but has not started yet.
		/// </summary>
		private bool animationPending          = false;
		/// <summary>
		/// Scroll bar state saved when an animation starts, so it can be restored when the
		/// animation ends.
		/// </summary>
		private bool animationScrollbarsValueChanged  = false;
		private ScrollbarStyle animationScrollbarsValueOriginal  = ScrollbarStyle.Default;
		private UltraExplorerBarGroup animationGroup = null;
		private int animationLastGroupHeight   = 0;
		/// <summary>
		/// Set so the next paint can skip normal drawing while an animation frame is in place,
		/// keeping a full redraw from flashing over the frame.
		/// </summary>
		private bool animationIgnoreNextPaint  = false;

		/// <summary>
		/// Expand and collapse requests that arrive while an animation runs are held here. It is a
		/// Stack, so the newest request is the first one taken out. The capacity of 3 is only the
		/// starting size and grows as needed.
		/// </summary>
		private Stack animationQueuedExpandCollapseRequests = new Stack( 3 );

		#endregion // Animation-related members

		// Added a version number that is incremented when the SortStyle
		// property changes. We use that to tell whether we have items
		// that need to need to be sorted in 
		// UltraExplorerBarGroup.GetSortedActivateableItems
		//
		private int itemSortVersion = 0;

		// EmbeddableEditorOwner for the item editors
		//
		EmbeddableEditorOwnerBase editorOwner = null;

		// Added members to store the last key down keydata so
		// that it can be passed in for the OnItemExiting event
		// in the ExitEditMode method
		//
		internal bool dontProcessOnLeaveEditor = false;
		/// <summary>
		/// The group or item whose editor is active, or null when nothing is being edited.
		/// </summary>
		internal Object objectInEditMode = null;

		/// <summary>
		/// The last key sent to the editor is kept so the exiting-edit-mode event can report which
		/// key ended editing. Keys.None means no key was recorded.
		/// </summary>
		System.Windows.Forms.Keys lastEditorKeyDownKeyData = Keys.None;


		private Cursor dragCursor = null;
		private Cursor dragPlusCursor = null;
		/// <summary>
		/// True for the whole drag. objectBeingDragged holds the group or item being moved while
		/// this is set.
		/// </summary>
		internal bool isInDragOperation = false;

		private SelectionStrategySingle selectionStrategySingle;

		internal Object objectBeingDragged = null;

		private ItemDragDropInfo itemDragDropInfo = null;

		private GroupDragDropInfo groupDragDropInfo = null;

		/// <summary>
		/// The last group or item that got a mouse down. Later mouse events compare against it to
		/// decide whether a click or a drag started on the same object.
		/// </summary>
		private object lastGroupOrItemToReceiveMouseDown = null;

		// Added DragHoverTimer for supporting auto-expanding and auto-scrolling when a drag is
		// in progress
		//
		internal System.Windows.Forms.Timer dragHoverTimer   = null;
		internal System.Windows.Forms.Timer dragScrollTimer = null;

		#region Splitter and Navigation Pane-related members

		internal bool dummyContextMenuIsSet = false;

		private AppearanceHolder navigationSplitterAppearanceHolder     = null;
		private AppearanceHolder navigationOverflowButtonAreaAppearanceHolder = null;

		/// <summary>
		/// True only while the user drags the navigation splitter bar.
		/// </summary>
		private bool draggingSplitterBar		 = false;
		private bool useLargeNavigationOverflowButtonImages    = false;
		private Image defaultNavigationOverflowButtonImage;

		Image navigationOverflowQuickCustomizeImage;
		IGContextMenu navigationOverflowAreaQuickCustomizeMenu;
		IGContextMenu navigationContextMenu;

		/// <summary>
		/// -1 means no limit has been set on how many group headers the navigation pane shows.
		/// </summary>
		private int navigationMaxGroupHeaders = -1;
		private int navigationCurrentGroupAreaMinHeight = DEFAULT_NAVIGATION_CURRENT_GROUP_AREA_MIN_HEIGHT;

		private Image showFewerButtonsImage;
		private Image showMoreButtonsImage;

		private bool isQuickCustomizeButtonActive = false;
		private ScrollBarLook scrollBarLook = null;


		#endregion // Splitter and Navigation Pane-related members

		private Size cachedNavigationOverflowButtonImageSize = Size.Empty;
		private bool cachedNavigationOverflowButtonImageSizeDirty = true;

		private bool navigationAllowGroupReorder = true;
		private bool navigationCurrentGroupAreaHeaderVisible = true;

		/// <summary>
		/// An empty key is the default when settings are saved and loaded.
		/// </summary>
		private string settingsKey = "";

		private UltraExplorerBarGroup lastNavigationContextMenuGroup = null;

		/// <summary>
		/// True while the paint in progress was triggered by an animation tick and not by ordinary
		/// invalidation.
		/// </summary>
		private bool isAnimationTickPaint = false;

		private bool needScrollBar = false;

		private AccessibleObject quickCustomizeButtonAccessibleObject;
		private AccessibleObject splitterBarAccessibleObject;
		private AccessibleObject scrollBarAccessibleObject;

		/// <summary>
		/// Records whether a scroll bar was showing before the animation started, so the same state
		/// can be put back afterwards.
		/// </summary>
		private DefaultableBoolean hadScrollbarBeforeAnimation;

		/// <summary>
		/// False until the first paint has finished. Work that needs painted metrics can test it
		/// first.
		/// </summary>
		private bool hasPainted = false;

		// Used to keep track of the start/initial state of the 
		// animation
		//
		private AnimationStage	animationStageAfter		= null;
		private AnimationStage	animationStageBefore	= null;

		private Image expansionIndicatorCollapsedImage = null;
		private Image expansionIndicatorExpandedImage = null;

		private AutoScrollStyle autoScrollStyle = AutoScrollStyle.Default;

		private ActiveControlInfo activeControlInfo = null;

		bool saveSettings = false;
		private UltraExplorerBarApplicationSettings settings;
		private SaveSettingsFormat saveSettingsFormat;

		UltraExplorerBarItem	lastHotTrackItem	= null;

		private System.Collections.ArrayList pendingVisibleControls = null;

		#region NAS 6.2 Navigation Pane

		/// <summary>
		/// Guards against paint work starting again while a paint is already running.
		/// </summary>
		private bool isPainting = false;

		private Stream[] navigationPaneExpansionButtonImageStreams = null;
		private Bitmap[] navigationPaneExpansionButtonImages       = null;

		private NavigationPaneExpansionManager navigationPaneExpansionManager = null;

		#endregion // NAS 6.2 Navigation Pane
		
		// Keeps track of the last two items that received mouse down.
		//
		private System.WeakReference lastItemToReceiveMouseDown = null;
		private System.WeakReference secondTolastItemToReceiveMouseDown = null;
		


		private bool designModeBeginInitCalled = false;

		// This is used to determie if the graphics cache needs to be disposed of.
		//
		private int graphicsCacheCounter = 0;

		private DefaultableBoolean gesturesEnabled;

        bool ignoreTouchMode;

		private Infragistics.Shared.SubObjectPropChangeEventHandler subObjectPropChangeHandler;
		/// <summary>
		/// While true, context-menu change notifications are suppressed so that internal updates do
		/// not loop back into themselves.
		/// </summary>
		private bool freezeContextMenuChanged;

		private NavigationPaneExpansionMode navigationPaneExpansionMode = defaultNavigationPaneExpansionMode;
		private NavigationPaneExpandedState navigationPaneExpandedState = defaultNavigationPaneExpandedState;
		private int navigationPaneExpansionThreshold = defaultNavigationPaneExpansionThreshold;
		private Size navigationPaneFlyoutMinimumSize = Size.Empty;
		private Size navigationPaneFlyoutMaximumSize = Size.Empty;
		private Size navigationPaneFlyoutSize = Size.Empty;
		/// <summary>
		/// Previous touch position for the gesture in progress. Null when no touch sequence is
		/// active.
		/// </summary>
		private Point? prevTouchPoint = null;
		private bool navigationOverflowButtonAreaVisible = true;

		#region Constructor

		/// <summary>
		/// Initializes a new instance of the <see cref="UltraExplorerBar"/> class.
		/// </summary>
		public UltraExplorerBar()
		{
			// Validation is attempted once per instance. A FileNotFoundException is swallowed, so
			// construction still succeeds and license stays null; any other exception from
			// LicenseManager.Validate propagates to the caller.
			try
			{
				this.license = LicenseManager.Validate( typeof( UltraExplorerBar ), this ) as Infragistics.Shared.UltraLicense;
			}
			catch ( FileNotFoundException )
			{
			}

			// All drawing is done by the control itself inside WM_PAINT. Background erasing is
			// skipped, and a resize forces a full repaint, so layout that depends on the client
			// size is redrawn after every resize.
			this.SetStyle( ControlStyles.AllPaintingInWmPaint, true );
			this.SetStyle( ControlStyles.UserPaint, true );
			this.SetStyle( ControlStyles.ResizeRedraw, true );
			// Selectable lets the control take focus, which keyboard navigation and the item
			// editors rely on.
			this.SetStyle( ControlStyles.Selectable, true );
			// The framework's double buffering is turned off explicitly, even though
			// DoubleBufferControlStyle names that same flag. Turning it back on changes the paint
			// path that the animation bitmaps feed into.
			this.SetStyle( ControlStyles.OptimizedDoubleBuffer, false );
			// StandardClick and StandardDoubleClick make the base class raise Click and
			// DoubleClick. The item and group click events are raised separately by the event
			// methods below.
			this.SetStyle( ControlStyles.StandardClick, true );
			this.SetStyle( ControlStyles.StandardDoubleClick, true );
			// Marks the control as a container, since groups can host child controls and focus can
			// move into them.
			this.SetStyle( ControlStyles.ContainerControl, true );
		}

		#endregion // Constructor

        #region OnActiveGroupChanging

        /// <summary>
        /// <b>Event Info:</b> The ActiveGroupChanging event occurs before a different group becomes the active group. You can use this event to cancel the group change.
        /// </summary>
        protected virtual void OnActiveGroupChanging(CancelableGroupEventArgs e)
		{
			// Every On* method below follows the same pattern. A null argument is rejected with
			// ArgumentException, the handler is looked up by its key in EventsOptimized, and it is
			// called only if something is subscribed. A derived class that overrides one of these
			// without calling base stops the event from reaching subscribers.
			if (e == null)
				throw new ArgumentException(
					Shared.SR.GetString("LE_V2_Exception_24")
					); //"Unexpected parameters"
			

			// Handlers run synchronously on the calling thread. The caller reads e.Cancel after
			// this returns, so a handler that sets it stops the group from becoming active.
			ActiveGroupChangingEventHandler eventHandler =
				(ActiveGroupChangingEventHandler)this.EventsOptimized[UltraExplorerBar.EVENT_ACTIVEGROUPCHANGING];

			if ( null != eventHandler )
				eventHandler(this,e);
		}
		#endregion //OnActiveGroupChanging	
    
	
		#region OnActiveGroupChanged

		/// <summary>
        /// <p class="body-text-single"><b>Event Info:</b> The ActiveGroupChanged event occurs after the active group has changed.</p>
		/// </summary>
		protected virtual void OnActiveGroupChanged(GroupEventArgs e)
		{
			if (e == null)
				throw new ArgumentException(
					Shared.SR.GetString("LE_V2_Exception_24")
					); //"Unexpected parameters"
			

			ActiveGroupChangedEventHandler eventHandler =
				(ActiveGroupChangedEventHandler)this.EventsOptimized[UltraExplorerBar.EVENT_ACTIVEGROUPCHANGED];

			if ( null != eventHandler )
				eventHandler(this,e);
		}
        #endregion //OnActiveGroupChanged

        #region OnActiveItemChanging

        /// <summary>
        /// <p class="body-text-single"><b>Event Info:</b> The BeforeActiveChanged event occurs before the active item has changed. You can use this event to cancel the change in the active item.</p>
        /// <p class="note"><b>Note:</b> For performance considerations, you should always attempt to use the standard events that are mapped to an UltraExplorerBar action, rather than the Key/Mouse Events. In this way, the events for the action will occur using the most efficient method possible.</p>
        /// </summary>
		protected virtual void OnActiveItemChanging(CancelableItemEventArgs e)
		{
			// The Cancel value set by a handler is checked by the caller after this method
			// returns, and the active item stays the same if it is set.
			if (e == null)
				throw new ArgumentException(
					Shared.SR.GetString("LE_V2_Exception_24")
					); //"Unexpected parameters"
			
			ActiveItemChangingEventHandler eventHandler =
				(ActiveItemChangingEventHandler)this.EventsOptimized[UltraExplorerBar.EVENT_ACTIVEITEMCHANGING];

			if ( null != eventHandler )
				eventHandler(this,e);
		}
        #endregion //OnActiveItemChanging

        #region OnActiveItemChanged

        /// <summary>
        /// <p class="body-text-single"><b>Event Info:</b> The ActiveItemChanged event occurs after the active item has been changed.</p>
        /// </summary>
		protected virtual void OnActiveItemChanged(ItemEventArgs e)
		{
			if (e == null)
				throw new ArgumentException(
					Shared.SR.GetString("LE_V2_Exception_24")
					); //"Unexpected parameters"
			
			ActiveItemChangedEventHandler eventHandler =
				(ActiveItemChangedEventHandler)this.EventsOptimized[UltraExplorerBar.EVENT_ACTIVEITEMCHANGED];

			if ( null != eventHandler )
				eventHandler(this,e);
		}
        #endregion //OnActiveItemChanged

        #region OnContextMenuInitializing

        /// <summary>
        /// <p class="body-text-single"><b>Event Info:</b> The ContextmenuInitializing event occurs when the mouse is right clicked.</p>
        /// </summary>
		protected virtual void OnContextMenuInitializing( CancelableContextMenuInitializingEventArgs e )
		{
			// Subscribers may cancel or change the menu before it is shown. The result is read
			// from e after the handler returns.
			if (e == null)
				throw new ArgumentException(
					Shared.SR.GetString("LE_V2_Exception_24")
					); //"Unexpected parameters"
			

			ContextMenuInitializingEventHandler eventHandler =
				(ContextMenuInitializingEventHandler)this.EventsOptimized[UltraExplorerBar.EVENT_CONTEXTMENUINITIALIZING];

			if ( null != eventHandler )
				eventHandler(this,e);
		}

        #endregion //OnContextMenuInitializing

        #region OnGroupAdding

        /// <summary>
        /// <p class="body-text-single"><b>Event Info:</b> The BeforeGroupAdded event occurs before an item is added to the Groups collection. You can use this event to cancel the addition of the group.</p>
        /// </summary>
		protected virtual void OnGroupAdding(CancelableGroupEventArgs e)
		{
			// Raised before the group joins the collection. Setting Cancel leaves the collection
			// unchanged.
			if (e == null)
				throw new ArgumentException(
					Shared.SR.GetString("LE_V2_Exception_24")
					); //"Unexpected parameters"
			
			GroupAddingEventHandler eventHandler =
				(GroupAddingEventHandler)this.EventsOptimized[UltraExplorerBar.EVENT_GROUPADDING];

			if ( null != eventHandler )
				eventHandler(this,e);
		}
        #endregion //OnGroupAdding

        #region OnGroupAdded

        /// <summary>
        /// <p class="body-text-single"><b>Event Info:</b> The GroupAdded event occurs after a group is added to the Groups collection.</p>
        /// </summary>
		protected virtual void OnGroupAdded(GroupEventArgs e)
		{
			if (e == null)
				throw new ArgumentException(
					Shared.SR.GetString("LE_V2_Exception_24")
					); //"Unexpected parameters"
			

			GroupAddedEventHandler eventHandler =
				(GroupAddedEventHandler)this.EventsOptimized[UltraExplorerBar.EVENT_GROUPADDED];

			if ( null != eventHandler )
				eventHandler(this,e);
		}
        #endregion //OnGroupAdded

        #region OnGroupClick

        /// <summary>
        /// <p class="body-text-single"><b>Event Info:</b> The Group_Click event occurs when the left mouse button is clicked on a group.</p>
        /// <p class="note"><b>Note:</b> For performance considerations, you should always attempt to use the standard events that are mapped to an UltraExplorerBar action, rather than the Key/Mouse Events. In this way, the events for the action will occur using the most efficient method possible.</p>
        /// </summary>
		protected virtual void OnGroupClick(GroupEventArgs e)
		{
			if (e == null)
				throw new ArgumentException(Shared.SR.GetString("LE_V2_Exception_24"));

			GroupClickEventHandler eventHandler = (GroupClickEventHandler)this.EventsOptimized[UltraExplorerBar.EVENT_GROUPCLICK];
			if (null != eventHandler)
				eventHandler(this, e);

		}
        #endregion //OnGroupClick

        #region OnGroupCollapsing

        /// <summary>
        /// <p class="body-text-single"><b>Event Info:</b> The GroupCollapsing event occurs before a group collapses. You can use this event to cancel the collapse.</p>
        /// </summary>
        protected virtual void OnGroupCollapsing(CancelableGroupEventArgs e)
		{
			// Cancelling here keeps the group expanded.
			if (e == null)
				throw new ArgumentException(
					Shared.SR.GetString("LE_V2_Exception_24")
					); //"Unexpected parameters"
			
			GroupCollapsingEventHandler eventHandler =
				(GroupCollapsingEventHandler)this.EventsOptimized[UltraExplorerBar.EVENT_GROUPCOLLAPSING];

			if ( null != eventHandler )
				eventHandler(this,e);
		}
        #endregion //OnGroupCollapsing

        #region OnGroupCollapsed

        /// <summary>
        /// <p class="body-text-single"><b>Event Info:</b> The GroupCollapsed event occurs when a group has been collapsed.</p>
        /// </summary>
        protected virtual void OnGroupCollapsed(GroupEventArgs e)
		{
			if (e == null)
				throw new ArgumentException(
					Shared.SR.GetString("LE_V2_Exception_24")
					); //"Unexpected parameters"
			

			GroupCollapsedEventHandler eventHandler =
				(GroupCollapsedEventHandler)this.EventsOptimized[UltraExplorerBar.EVENT_GROUPCOLLAPSED];

			if ( null != eventHandler )
				eventHandler(this,e);
		}
        #endregion //OnGroupCollapsed

        #region OnGroupDragging

        /// <summary>
        /// <p class="body-text-single"><b>Event Info:</b> The BeforeDrag event occurs before the starting a drag operation on a group.</p>
        /// </summary>
        protected virtual void OnGroupDragging(CancelableGroupEventArgs e)
		{
			// Cancelling here stops the drag from starting.
			if (e == null)
				throw new ArgumentException(
					Shared.SR.GetString("LE_V2_Exception_24")
					); //"Unexpected parameters"
			

			GroupDraggingEventHandler eventHandler =
				(GroupDraggingEventHandler)this.EventsOptimized[UltraExplorerBar.EVENT_GROUPDRAGGING];

			if ( null != eventHandler )
				eventHandler(this,e);
		}
		#endregion //OnGroupDragging

        #region OnGroupDragOver

        /// <summary>
        /// <p class="body-text-single"><b>Event Info:</b> The GroupDragOver event occurs when an item has been dragged over a valid drag target.</p>
        /// </summary>
        protected virtual void OnGroupDragOver(GroupDragOverEventArgs e)
		{
			if (e == null)
				throw new ArgumentException(
					Shared.SR.GetString("LE_V2_Exception_24")
					); //"Unexpected parameters"
			

			GroupDragOverEventHandler eventHandler =
				(GroupDragOverEventHandler)this.EventsOptimized[UltraExplorerBar.EVENT_GROUPDRAGOVER];

			if ( null != eventHandler )
				eventHandler(this, e);
		}
        #endregion //OnGroupDragOver

        #region OnGroupDropped

        /// <summary>
        /// <p class="body-text-single"><b>Event Info:</b> The GroupDropped event occurs immediately after a group is dropped on a valid drop target.</p>
        /// </summary>
        protected virtual void OnGroupDropped(GroupDroppedEventArgs e)
		{
			if (e == null)
				throw new ArgumentException(
					Shared.SR.GetString("LE_V2_Exception_24")
					); //"Unexpected parameters"
			
			GroupDroppedEventHandler eventHandler =
				(GroupDroppedEventHandler)this.EventsOptimized[UltraExplorerBar.EVENT_GROUPDROPPED];

			if ( null != eventHandler )
				eventHandler(this,e);
		}
        #endregion //OnGroupDropped

		#region OnGroupEnteringEditMode

		/// <summary>
		/// Called when the control is about to enter edit mode for the encapsulated editor associated with the group..		
		/// </summary>		
		protected virtual void OnGroupEnteringEditMode( CancelableGroupEventArgs e )
		{
			// Cancelling here keeps the group out of edit mode.
			if (e == null)
				throw new ArgumentException(Shared.SR.GetString(Shared.SR.GetString("LE_V2_Exception_24")));

			GroupEnteringEditModeEventHandler eventHandler = (GroupEnteringEditModeEventHandler)this.EventsOptimized[UltraExplorerBar.EVENT_GROUPENTERINGEDITMODE];

			if (null != eventHandler)
				eventHandler(this, e);
		}

		#endregion //OnGroupEnteringEditMode

		#region OnGroupEnteredEditMode

		/// <summary>
		/// Called when the control has entered edit mode for the encapsulated editor associated with the group.		
		/// </summary>		
		protected virtual void OnGroupEnteredEditMode( GroupEventArgs e )
		{
			if (e == null)
				throw new ArgumentException(Shared.SR.GetString(Shared.SR.GetString("LE_V2_Exception_24")));

			GroupEnteredEditModeEventHandler eventHandler = (GroupEnteredEditModeEventHandler)this.EventsOptimized[UltraExplorerBar.EVENT_GROUPENTEREDEDITMODE];

			if (null != eventHandler)
				eventHandler(this, e);
		}

		#endregion //OnGroupEnteredEditMode

		#region OnGroupExitingEditMode

		/// <summary>
		/// Called when the control is about to exit edit mode for the encapsulated editor associated with the group.		
		/// </summary>		
		protected virtual void OnGroupExitingEditMode( CancelableGroupExitingEditModeEventArgs e )
		{
			// The arguments carry cancel state, so a handler can keep the editor open.
			if (e == null)
				throw new ArgumentException(Shared.SR.GetString("LE_V2_Exception_24"));

			GroupExitingEditModeEventHandler eventHandler = (GroupExitingEditModeEventHandler)this.EventsOptimized[UltraExplorerBar.EVENT_GROUPEXITINGEDITMODE];

			if (null != eventHandler)
				eventHandler(this, e);
		}

		#endregion //OnGroupExitingEditMode

		#region OnGroupExitedEditMode

		/// <summary>
		/// Called when the control has exited edit mode for the encapsulated editor associated with the group.		
		/// </summary>		
		protected virtual void OnGroupExitedEditMode( GroupEventArgs e )
		{
			if (e == null)
				throw new ArgumentException(Shared.SR.GetString("LE_V2_Exception_24"));

			GroupExitedEditModeEventHandler eventHandler = (GroupExitedEditModeEventHandler)this.EventsOptimized[UltraExplorerBar.EVENT_GROUPEXITEDEDITMODE];

			if (null != eventHandler)
				eventHandler(this, e);
		}

		#endregion //OnGroupExitedEditMode

		#region OnGroupExpanding

		/// <summary>
		/// <b>Event Info:</b> The GroupExpanding event occurs before a group expands. You can use this event to cancel the expansion.
		/// </summary>
		protected virtual void OnGroupExpanding( CancelableGroupEventArgs e )
		{
			// Cancelling here keeps the group collapsed.
			if (e == null)
				throw new ArgumentException(
					Shared.SR.GetString("LE_V2_Exception_24")
					); //"Unexpected parameters"
			

			GroupExpandingEventHandler eventHandler =
				(GroupExpandingEventHandler)this.EventsOptimized[UltraExplorerBar.EVENT_GROUPEXPANDING];

			if ( null != eventHandler )
				eventHandler(this,e);
		}
        #endregion //OnGroupExpanding

        #region OnGroupExpanded

        /// <summary>
        /// <p class="body-text-single"><b>Event Info:</b> The GroupExpanded event occurs when a group has been expanded.</p>
        /// </summary>
        protected virtual void OnGroupExpanded( GroupEventArgs e )
		{
			if (e == null)
				throw new ArgumentException(
					Shared.SR.GetString("LE_V2_Exception_24")
					); //"Unexpected parameters"
			

			GroupExpandedEventHandler eventHandler =
				(GroupExpandedEventHandler)this.EventsOptimized[UltraExplorerBar.EVENT_GROUPEXPANDED];

			if ( null != eventHandler )
				eventHandler(this,e);
		}
        #endregion //OnGroupExpanded

        #region OnGroupRemoving

        /// <summary>
        /// <p class="body-text-single"><b>Event Info:</b> The GroupRemoving event occurs before a group is removed from the Groups collection. You can use this event to cancel the removal.</p>
        /// </summary>
        protected virtual void OnGroupRemoving(CancelableGroupEventArgs e)
		{
			// Cancelling here keeps the group in the collection.
			if (e == null)
				throw new ArgumentException(
					Shared.SR.GetString("LE_V2_Exception_24")
					); //"Unexpected parameters"
			

			GroupRemovingEventHandler eventHandler =
				(GroupRemovingEventHandler)this.EventsOptimized[UltraExplorerBar.EVENT_GROUPREMOVING];

			if ( null != eventHandler )
				eventHandler(this,e);
		}
        #endregion //OnGroupRemoving	
    
	
		#region OnGroupRemoved

        /// <summary>
        /// <p class="body-text-single"><b>Event Info:</b> The GroupRemoved event occurs after a group has been removed from the Groups collection.</p>
        /// </summary>
        protected virtual void OnGroupRemoved(GroupEventArgs e)
		{
			if (e == null)
				throw new ArgumentException(
					Shared.SR.GetString("LE_V2_Exception_24")
					); //"Unexpected parameters"
			

			GroupRemovedEventHandler eventHandler =
				(GroupRemovedEventHandler)this.EventsOptimized[UltraExplorerBar.EVENT_GROUPREMOVED];

			if ( null != eventHandler )
				eventHandler(this,e);
		}
        #endregion //OnGroupRemoved

        #region OnItemAdding

        /// <summary>
        /// <p class="body-text-single"><b>Event Info:</b> The BeforeItemAdded event occurs before an item is added to the Items collection. You can use this event to cancel the addition of the item.</p>
        /// </summary>
		protected virtual void OnItemAdding(CancelableItemEventArgs e)
		{
			// Raised before the item joins a group's Items collection. Setting Cancel stops the
			// item from being added.
			if (e == null)
				throw new ArgumentException(
					Shared.SR.GetString("LE_V2_Exception_24")
					); //"Unexpected parameters"
			
			ItemAddingEventHandler eventHandler =
				(ItemAddingEventHandler)this.EventsOptimized[UltraExplorerBar.EVENT_ITEMADDING];

			if ( null != eventHandler )
				eventHandler(this,e);
		}
        #endregion //OnItemAdding

        #region OnItemAdded

        /// <summary>
        /// <p class="body-text-single"><b>Event Info:</b> The ItemAdded event occurs after an item has been added to the Items collection of a group.</p>
        /// </summary>
        protected virtual void OnItemAdded(ItemEventArgs e)
		{
			if (e == null)
				throw new ArgumentException(
					Shared.SR.GetString("LE_V2_Exception_24")
					); //"Unexpected parameters"
			
			ItemAddedEventHandler eventHandler =
				(ItemAddedEventHandler)this.EventsOptimized[UltraExplorerBar.EVENT_ITEMADDED];

			if ( null != eventHandler )
				eventHandler(this,e);
		}
        #endregion //OnItemAdded

        #region OnItemCheckStateChanging

        /// <summary>
        /// <p class="body-text-single"><b>Event Info:</b> The BeforeCheckChanged event occurs before the check value of an item changes. You can use this event to cancel the change in value.</p>
        /// </summary>
		protected virtual void OnItemCheckStateChanging(CancelableItemEventArgs e)
		{
			// Cancelling here keeps the item's current check state.
			if (e == null)
				throw new ArgumentException(
					Shared.SR.GetString("LE_V2_Exception_24")
					); //"Unexpected parameters"
			

			ItemCheckStateChangingEventHandler eventHandler =
				(ItemCheckStateChangingEventHandler)this.EventsOptimized[UltraExplorerBar.EVENT_ITEMCHECKSTATECHANGING];

			if ( null != eventHandler )
				eventHandler(this,e);
		}
        #endregion //OnItemCheckStateChanging

        #region OnItemCheckStateChanged

        /// <summary>
        /// <p class="body-text-single"><b>Event Info:</b> The CheckChanged event occurs after the check state of an item has changed.</p>
        /// </summary>
        protected virtual void OnItemCheckStateChanged(ItemEventArgs e)
		{
			if (e == null)
				throw new ArgumentException(
					Shared.SR.GetString("LE_V2_Exception_24")
					); //"Unexpected parameters"
			

			ItemCheckStateChangedEventHandler eventHandler =
				(ItemCheckStateChangedEventHandler)this.EventsOptimized[UltraExplorerBar.EVENT_ITEMCHECKSTATECHANGED];

			if ( null != eventHandler )
				eventHandler(this,e);
		}
        #endregion //OnItemCheckStateChanged

        #region OnItemClick

        /// <summary>
        /// <p class="body-text-single"><b>Event Info:</b> The Item_Click event occurs when an item is clicked.</p>
        /// <p class="body-text-single"><b>Note:</b> For performance considerations, you should always attempt to use the standard events that are mapped to an UltraExplorerBar action, rather than the Key/Mouse Events. In this way, the events for the action will occur using the most efficient method possible.</p>
        /// </summary>
		protected virtual void OnItemClick( ItemEventArgs e )
		{
			if (e == null)
				throw new ArgumentException(Shared.SR.GetString("LE_V2_Exception_24"));

			ItemClickEventHandler eventHandler = (ItemClickEventHandler)this.EventsOptimized[UltraExplorerBar.EVENT_ITEMCLICK];
			if (null != eventHandler)
				eventHandler(this, e);
		}
        #endregion //OnItemClick

        #region OnItemDoubleClick

		/// <summary>
		/// <p class="body-text-single"><b>Event Info:</b> The ItemDoubleClick event occurs when an item is double clicked.</p>
		/// </summary>
		protected virtual void OnItemDoubleClick( ItemEventArgs e )
		{
			if ( e == null )
			    throw new ArgumentException( Shared.SR.GetString( "LE_V2_Exception_24" ) );
					
			ItemDoubleClickEventHandler eventHandler = (ItemDoubleClickEventHandler)this.EventsOptimized[UltraExplorerBar.EVENT_ITEMDOUBLECLICK];
			if ( null != eventHandler )
			    eventHandler( this, e );
		}

        #endregion //OnItemDoubleClick

        #region OnItemDragging

        /// <summary>
        /// <p class="body-text-single"><b>Event Info:</b> The BeforeDrag event occurs before the starting a drag operation on an item.</p>
        /// </summary>
        protected virtual void OnItemDragging(CancelableItemEventArgs e)
		{
			// Cancelling here stops the item drag from starting.
			if (e == null)
				throw new ArgumentException(
					Shared.SR.GetString("LE_V2_Exception_24")
					); //"Unexpected parameters"
			

			ItemDraggingEventHandler eventHandler =
				(ItemDraggingEventHandler)this.EventsOptimized[UltraExplorerBar.EVENT_ITEMDRAGGING];

			if ( null != eventHandler )
				eventHandler(this,e);
		}
		#endregion //OnItemDragging

        #region OnItemDragOver

        /// <summary>
        /// <p class="body-text-single"><b>Event Info:</b> The ItemDragOver event occurs when an item has been dragged over a valid drag target.</p>
        /// </summary>
        protected virtual void OnItemDragOver(ItemDragOverEventArgs e)
		{
			if (e == null)
				throw new ArgumentException(
					Shared.SR.GetString("LE_V2_Exception_24")
					); //"Unexpected parameters"
			

			ItemDragOverEventHandler eventHandler =
				(ItemDragOverEventHandler)this.EventsOptimized[UltraExplorerBar.EVENT_ITEMDRAGOVER];

			if ( null != eventHandler )
				eventHandler(this, e);
		}
        #endregion //OnItemDragOver

        #region OnItemDropped

        /// <summary>
        /// <p class="body-text-single"><b>Event Info:</b> The ItemDropped event occurs immediately after an item is dropped on a valid drop target.</p>
        /// </summary>
        protected virtual void OnItemDropped(ItemDroppedEventArgs e)
		{
			if (e == null)
				throw new ArgumentException(
					Shared.SR.GetString("LE_V2_Exception_24")
					); //"Unexpected parameters"
			
			ItemDroppedEventHandler eventHandler =
				(ItemDroppedEventHandler)this.EventsOptimized[UltraExplorerBar.EVENT_ITEMDROPPED];

			if ( null != eventHandler )
				eventHandler(this,e);
		}
        #endregion //OnItemDropped

		#region OnItemEnteringEditMode

		/// <summary>
		/// Called when the control is about to enter edit mode for the encapsulated editor associated with the item..		
		/// </summary>		
		protected virtual void OnItemEnteringEditMode( CancelableItemEventArgs e )
		{
			// Cancelling here keeps the item out of edit mode.
			if (e == null)
				throw new ArgumentException(Shared.SR.GetString(Shared.SR.GetString("LE_V2_Exception_24")));

			ItemEnteringEditModeEventHandler eventHandler = (ItemEnteringEditModeEventHandler)this.EventsOptimized[UltraExplorerBar.EVENT_ITEMENTERINGEDITMODE];

			if (null != eventHandler)
				eventHandler(this, e);
		}

		#endregion //OnItemEnteringEditMode

		#region OnItemEnteredEditMode

		/// <summary>
		/// Called when the control has entered edit mode for the encapsulated editor associated with the item.		
		/// </summary>		
		protected virtual void OnItemEnteredEditMode( ItemEventArgs e )
		{
			if (e == null)
				throw new ArgumentException(Shared.SR.GetString(Shared.SR.GetString("LE_V2_Exception_24")));

			ItemEnteredEditModeEventHandler eventHandler = (ItemEnteredEditModeEventHandler)this.EventsOptimized[UltraExplorerBar.EVENT_ITEMENTEREDEDITMODE];

			if (null != eventHandler)
				eventHandler(this, e);
		}

		#endregion //OnItemEnteredEditMode

		#region OnItemExitingEditMode

		/// <summary>
		/// Called when the control is about to exit edit mode for the encapsulated editor associated with the item.		
		/// </summary>		
		protected virtual void OnItemExitingEditMode( CancelableItemExitingEditModeEventArgs e )
		{
			// A handler can cancel to keep the item editor open.
			if (e == null)
				throw new ArgumentException(Shared.SR.GetString("LE_V2_Exception_24"));

			ItemExitingEditModeEventHandler eventHandler = (ItemExitingEditModeEventHandler)this.EventsOptimized[UltraExplorerBar.EVENT_ITEMEXITINGEDITMODE];

			if (null != eventHandler)
				eventHandler(this, e);
		}

		#endregion //OnItemExitingEditMode

		#region OnItemExitedEditMode

		/// <summary>
		/// Called when the control has exited edit mode for the encapsulated editor associated with the item.		
		/// </summary>		
		protected virtual void OnItemExitedEditMode( ItemEventArgs e )
		{
			if (e == null)
				throw new ArgumentException(Shared.SR.GetString("LE_V2_Exception_24"));

			ItemExitedEditModeEventHandler eventHandler = (ItemExitedEditModeEventHandler)this.EventsOptimized[UltraExplorerBar.EVENT_ITEMEXITEDEDITMODE];

			if (null != eventHandler)
				eventHandler(this, e);
		}

		#endregion //OnItemExitedEditMode

		#region OnItemRemoving

		/// <summary>
        /// <p class="body-text-single"><b>Event Info:</b> The BeforeItemRemoved event occurs before an item is removed from the Items collection. You can use this event to cancel the removal of the item.</p>
		/// </summary>
		protected virtual void OnItemRemoving(CancelableItemEventArgs e)
		{
			// Cancelling here keeps the item in its collection.
			if (e == null)
				throw new ArgumentException(
					Shared.SR.GetString("LE_V2_Exception_24")
					); //"Unexpected parameters"
			

			ItemRemovingEventHandler eventHandler =
				(ItemRemovingEventHandler)this.EventsOptimized[UltraExplorerBar.EVENT_ITEMREMOVING];

			if ( null != eventHandler )
				eventHandler(this,e);
		}
		#endregion //OnItemRemoving	

		#region OnItemRemoved

		/// <summary>
        /// <p class="body-text-single"><b>Event Info:</b> The ItemRemoved event occurs after an item has been removed from the Items collection of a group.</p>
		/// </summary>
		protected virtual void OnItemRemoved(ItemEventArgs e)
		{
			if (e == null)
				throw new ArgumentException(
					Shared.SR.GetString("LE_V2_Exception_24")
					); //"Unexpected parameters"
			

			ItemRemovedEventHandler eventHandler =
				(ItemRemovedEventHandler)this.EventsOptimized[UltraExplorerBar.EVENT_ITEMREMOVED];

			if ( null != eventHandler )
				eventHandler(this,e);
		}
        #endregion //OnItemRemoved

        #region OnNavigationContextMenuInitializing
        /// <summary>
        /// Raised before the navigation pane's context menu is shown. Handlers can cancel it or
        /// change it through e.
        /// </summary>
        protected virtual void OnNavigationContextMenuInitializing( CancelableNavigationContextMenuInitializingEventArgs e )
		{
			if (e == null)
				throw new ArgumentException(
					Shared.SR.GetString("LE_V2_Exception_24")
					); //"Unexpected parameters"
			
			NavigationContextMenuInitializingEventHandler eventHandler =
				(NavigationContextMenuInitializingEventHandler)this.EventsOptimized[UltraExplorerBar.EVENT_NAVIGATIONCONTEXTMENUINITIALIZING];

			if ( null != eventHandler )
				eventHandler(this,e);
		}
        #endregion //OnNavigationContextMenuInitializing

        #region OnNavigationOptionsDialogDisplaying

        /// <summary>
        /// <p class="body-text-single"><b>Event Info:</b> The NavigationOptionsDialogDisplaying event occurs before the dialog box for setting Navigation Pane options is displayed.</p>
        /// </summary>
        protected virtual void OnNavigationOptionsDialogDisplaying(CancelableNavigationOptionsDialogDisplayingEventArgs e)
		{
			// Cancelling here stops the Navigation Pane options dialog from opening.
			if (e == null)
				throw new ArgumentException(
					Shared.SR.GetString("LE_V2_Exception_24")
					); //"Unexpected parameters"
			
			NavigationOptionsDialogDisplayingEventHandler eventHandler =
				(NavigationOptionsDialogDisplayingEventHandler)this.EventsOptimized[UltraExplorerBar.EVENT_NAVIGATIONOPTIONSDIALOGDISPLAYING];

			if ( null != eventHandler )
				eventHandler(this,e);
		}
        #endregion //OnNavigationOptionsDialogDisplaying

        #region OnOpenInNewWindow

        /// <summary>
        /// <p class="body-text-single"><b>Event Info:</b> The OpenInNewWindow event occurs when the user context clicks one of the opening nodes in the context menu for a group, or clicks 'Open in New Window' on the shortcut menu.</p>
        /// <p class="body-text-single"><b>Note:</b> For performance considerations, you should always attempt to use the standard events that are mapped to an UltraExplorerBar action, rather than the Key/Mouse Events. In this way, the events for the action will occur using the most efficient method possible.</p>
        /// </summary>
		protected virtual void OnOpenInNewWindow( OpenInNewWindowEventArgs e )
		{
			if (e == null)
				throw new ArgumentException(
					Shared.SR.GetString("LE_V2_Exception_24")
					); 
			

			OpenInNewWindowEventHandler eventHandler =
				(OpenInNewWindowEventHandler)this.EventsOptimized[ UltraExplorerBar.EVENT_OPENINNEWWINDOW ];

			if ( null != eventHandler )
				eventHandler(this,e);
		}
        #endregion //OnOpenInNewWindow

        #region OnSelectedGroupChanging

        /// <summary>
        /// <p class="body-text-single"><b>Event Info:</b> The BeforeSelectedGroupChanged event occurs before a different group becomes selected. You can use this event to cancel the selection change.</p>
        /// </summary>
        protected virtual void OnSelectedGroupChanging(CancelableGroupEventArgs e)
		{
			// Cancelling here keeps the currently selected group.
			if (e == null)
				throw new ArgumentException(
					Shared.SR.GetString("LE_V2_Exception_24")
					); //"Unexpected parameters"
			

			SelectedGroupChangingEventHandler eventHandler =
				(SelectedGroupChangingEventHandler)this.EventsOptimized[UltraExplorerBar.EVENT_SELECTEDGROUPCHANGING];

			if ( null != eventHandler )
				eventHandler(this,e);
		}
        #endregion //OnSelectedGroupChanging	
    
	
		#region OnSelectedGroupChanged

		/// <summary>
        /// <p class="body-text-single"><b>Event Info:</b> The SelectedGroupChanged event occurs after the selected group has changed.</p>
		/// </summary>
		protected virtual void OnSelectedGroupChanged(GroupEventArgs e)
		{
			if (e == null)
				throw new ArgumentException(
					Shared.SR.GetString("LE_V2_Exception_24")
					); //"Unexpected parameters"
			

			SelectedGroupChangedEventHandler eventHandler =
				(SelectedGroupChangedEventHandler)this.EventsOptimized[UltraExplorerBar.EVENT_SELECTEDGROUPCHANGED];

			if ( null != eventHandler )
				eventHandler(this,e);
		}
        #endregion //OnSelectedGroupChanged

        #region OnNavigationPaneCollapsed

        /// <summary>
        /// <p class="body-text-single"><b>Event Info:</b> The NavigationPaneCollapsed event occurs when the Navigation Pane is collapsed.</p>
        /// </summary>
        protected virtual void OnNavigationPaneCollapsed(System.EventArgs e)
		{
			if (e == null)
				throw new ArgumentException(
					Shared.SR.GetString("LE_V2_Exception_24")
					); //"Unexpected parameters"
			
			// Looked up with "as", so an entry of another delegate type yields null and no handler
			// is called instead of throwing.
			EventHandler eventHandler = 
				this.EventsOptimized[UltraExplorerBar.EVENT_NAVIGATIONPANECOLLAPSED] as EventHandler;

			if ( null != eventHandler )
				eventHandler(this,e);
		}
        #endregion //OnNavigationPaneCollapsed	
    
        #region OnNavigationPaneExpanded

        /// <summary>
        /// <p class="body-text-single"><b>Event Info:</b> The NavigationPaneExpanded event occurs when the Navigation Pane is expanded.</p>
        /// </summary>
        protected virtual void OnNavigationPaneExpanded(System.EventArgs e)
		{
			if (e == null)
				throw new ArgumentException(
					Shared.SR.GetString("LE_V2_Exception_24")
					); //"Unexpected parameters"
			
			EventHandler eventHandler = 
				this.EventsOptimized[UltraExplorerBar.EVENT_NAVIGATIONPANEEXPANDED] as EventHandler;

			if ( null != eventHandler )
				eventHandler(this,e);
		}
        #endregion //OnNavigationPaneExpanded	

        #region Nav Pane Flyout
        /// <summary>
        /// Raised after the navigation pane flyout closes. e carries details of the close to
        /// subscribers.
        /// </summary>
        protected virtual void OnNavigationPaneFlyoutClosed(NavigationPaneFlyoutClosedEventArgs e)
        {
            if (e == null)
                throw new ArgumentException(
                    Shared.SR.GetString("LE_V2_Exception_24")
                    ); //"Unexpected parameters"
            
            NavigationPaneFlyoutClosedEventHandler eventHandler = 
                this.EventsOptimized[UltraExplorerBar.EVENT_NAVIGATIONPANEFLYOUTCLOSED] as NavigationPaneFlyoutClosedEventHandler;

            if ( null != eventHandler )
                eventHandler(this,e);
        }
        #endregion
    }

	#endregion // UltraExplorerBar Class

}
