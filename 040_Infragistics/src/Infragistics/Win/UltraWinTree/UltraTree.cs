/*
 * Declares the tree control's data-editing events and the protected raisers that fire them. Each
 * event's add and remove accessors store handlers in the shared EventsOptimized store under an
 * EVENT_* key. Each raiser reads the delegate back from that same key, casts it to the event's
 * handler type and calls it only if one is registered. The declared events and their raisers must
 * therefore use the same key and delegate type. The file also sets default values for layout,
 * scrolling, keyboard search and image fields, and the constructor checks the license, sets the
 * WinForms control styles and picks an initial top node.
 */
using System;
using System.ComponentModel;
using Infragistics.Shared;

namespace Infragistics.Win.UltraWinTree
{
    public partial class UltraTree : UltraControlBase, IUltraLicensedComponent, ISelectionManager, ISupportInitialize, IScrollableControl, ISilentTextBoxOwner, IImageListProvider, Design.ITreeDesignInfo, System.Configuration.IPersistComponentSettings, IValidatorClient, Infragistics.Win.Touch.IGestureConsumer
    {
        #region Events

        /// <summary>
        /// DataError handlers are stored under EVENT_DATAERROR. OnDataError reads that key and
        /// casts to DataErrorEventHandler, so the key and the delegate type here must stay in step
        /// with the raiser.
        /// </summary>
        [LocalizedDescription("LD_E_UltraTree_DataError")]
        [LocalizedCategory("LC_Data")]
        public event DataErrorEventHandler DataError
        {
            // Handlers go into EventsOptimized rather than a delegate field, so adding and
            // removing them follow that store's rules for combining and removing delegates under
            // one key.
            add { EventsOptimized.AddHandler(EVENT_DATAERROR, value); }
            remove { EventsOptimized.RemoveHandler(EVENT_DATAERROR, value); }
        }

        /// <summary>
        /// Paired with OnCellValidationError through EVENT_CELLVALIDATIONERROR. Registering a
        /// different delegate type under this key would make the raiser's cast throw.
        /// </summary>
        [LocalizedDescription("LD_E_UltraTree_CellValidationError")]
        [LocalizedCategory("LC_Data")]
        public event CellValidationErrorEventHandler CellValidationError
        {
            add { EventsOptimized.AddHandler(EVENT_CELLVALIDATIONERROR, value); }
            remove { EventsOptimized.RemoveHandler(EVENT_CELLVALIDATIONERROR, value); }
        }

        /// <summary>
        /// Subscribers are stored under EVENT_BEFORENODEUPDATE and invoked by OnBeforeNodeUpdate
        /// with a CancelableNodeEventArgs.
        /// </summary>
        [LocalizedDescription("LD_E_UltraTree_BeforeNodeUpdate")]
        [LocalizedCategory("LC_Data")]
        public event BeforeNodeUpdateEventHandler BeforeNodeUpdate
        {
            add { EventsOptimized.AddHandler(EVENT_BEFORENODEUPDATE, value); }
            remove { EventsOptimized.RemoveHandler(EVENT_BEFORENODEUPDATE, value); }
        }

        /// <summary>
        /// Paired with OnAfterNodeUpdate through EVENT_AFTERNODEUPDATE. The handler receives a
        /// plain NodeEventArgs.
        /// </summary>
        [LocalizedCategory("LC_Data")]
        [LocalizedDescription("LD_E_UltraTree_AfterNodeUpdate")]
        public event AfterNodeUpdateEventHandler AfterNodeUpdate
        {
            add { EventsOptimized.AddHandler(EVENT_AFTERNODEUPDATE, value); }
            remove { EventsOptimized.RemoveHandler(EVENT_AFTERNODEUPDATE, value); }
        }

        /// <summary>
        /// Stored under EVENT_BEFORENODECANCELUPDATE and fired by OnBeforeNodeCancelUpdate with a
        /// CancelableNodeEventArgs.
        /// </summary>
        [LocalizedCategory("LC_Data")]
        [LocalizedDescription("LD_E_UltraTree_BeforeNodeUpdate")]
        public event BeforeNodeCancelUpdateEventHandler BeforeNodeCancelUpdate
        {
            add { EventsOptimized.AddHandler(EVENT_BEFORENODECANCELUPDATE, value); }
            remove { EventsOptimized.RemoveHandler(EVENT_BEFORENODECANCELUPDATE, value); }
        }

        /// <summary>
        /// Stored under EVENT_AFTERNODECANCELUPDATE and fired by OnAfterNodeCancelUpdate.
        /// </summary>
        [LocalizedCategory("LC_Data")]
        [LocalizedDescription("LD_E_UltraTree_AfterNodeCancelUpdate")]
        public event AfterNodeCancelUpdateEventHandler AfterNodeCancelUpdate
        {
            add { EventsOptimized.AddHandler(EVENT_AFTERNODECANCELUPDATE, value); }
            remove { EventsOptimized.RemoveHandler(EVENT_AFTERNODECANCELUPDATE, value); }
        }

        /// <summary>
        /// Uses the generic EventHandler&lt;T&gt; rather than a custom delegate type, so
        /// OnAfterCheckSynchronizationComplete casts to that same generic type when it reads the
        /// store.
        /// </summary>
        [LocalizedDescription("LD_UltraTree_E_AfterCheckSynchronizationComplete")]
        public event EventHandler<AfterCheckSynchronizationCompleteEventArgs> AfterCheckSynchronizationComplete
        {
            add { EventsOptimized.AddHandler(EVENT_AFTERCHECKSYNCHRONIZATIONCOMPLETE, value); }
            remove { EventsOptimized.RemoveHandler(EVENT_AFTERCHECKSYNCHRONIZATIONCOMPLETE, value); }
        }

        #endregion

        #region Event raisers

        /// <summary>
        /// Every raiser in this region follows the same pattern: fetch the delegate from
        /// EventsOptimized by key, cast it, and invoke it only when non-null. An override that does
        /// not call the base method stops all subscribers from being notified.
        /// </summary>
        protected virtual void OnAfterActivate(NodeEventArgs e)
        {
            // A missing key yields null, and casting null succeeds, so an event with no
            // subscribers falls through the null check without error.
            AfterNodeChangedEventHandler handler = (AfterNodeChangedEventHandler)EventsOptimized[EVENT_AFTERACTIVATE];
            if (handler != null)
                handler(this, e);
        }

        protected virtual void OnAfterCheck(NodeEventArgs e)
        {
            AfterNodeChangedEventHandler handler = (AfterNodeChangedEventHandler)EventsOptimized[EVENT_AFTERCHECK];
            if (handler != null)
                handler(this, e);
        }

        protected virtual void OnAfterCollapse(NodeEventArgs e)
        {
            AfterNodeChangedEventHandler handler = (AfterNodeChangedEventHandler)EventsOptimized[EVENT_AFTERCOLLAPSE];
            if (handler != null)
                handler(this, e);
        }

        protected virtual void OnAfterCopy(AfterCopyEventArgs e)
        {
            AfterCopyEventHandler handler = (AfterCopyEventHandler)EventsOptimized[EVENT_AFTERCOPY];
            if (handler != null)
                handler(this, e);
        }

        protected virtual void OnAfterCut(AfterCutEventArgs e)
        {
            AfterCutEventHandler handler = (AfterCutEventHandler)EventsOptimized[EVENT_AFTERCUT];
            if (handler != null)
                handler(this, e);
        }

        /// <summary>
        /// Takes a plain EventArgs, but the store entry is cast to ChangedEventHandler, so handlers
        /// registered for this key must be of that type.
        /// </summary>
        protected virtual void OnAfterDelete(EventArgs e)
        {
            ChangedEventHandler handler = (ChangedEventHandler)EventsOptimized[EVENT_AFTERDELETE];
            if (handler != null)
                handler(this, e);
        }

        protected virtual void OnAfterExpand(NodeEventArgs e)
        {
            AfterNodeChangedEventHandler handler = (AfterNodeChangedEventHandler)EventsOptimized[EVENT_AFTEREXPAND];
            if (handler != null)
                handler(this, e);
        }

        protected virtual void OnAfterLabelEdit(NodeEventArgs e)
        {
            AfterNodeChangedEventHandler handler = (AfterNodeChangedEventHandler)EventsOptimized[EVENT_AFTERLABELEDIT];
            if (handler != null)
                handler(this, e);
        }

        protected virtual void OnAfterPaste(AfterPasteEventArgs e)
        {
            AfterPasteEventHandler handler = (AfterPasteEventHandler)EventsOptimized[EVENT_AFTERPASTE];
            if (handler != null)
                handler(this, e);
        }

        /// <summary>
        /// Runs in two steps. Subscribers are notified first, and only then are newly selected
        /// nodes flagged for resizing, so handlers run before the size flags are set.
        /// </summary>
        protected virtual void OnAfterSelect(SelectEventArgs e)
        {
            AfterNodeSelectEventHandler handler = (AfterNodeSelectEventHandler)EventsOptimized[EVENT_AFTERSELECT];
            if (handler != null)
                handler(this, e);

            // An empty NewSelections list, for example when selection is only cleared, ends the
            // method here with no size recalculation and no redraw.
            if (e.NewSelections.Count == 0)
                return;

            bool needsRefresh = false;
            foreach (UltraTreeNode node in e.NewSelections)
            {
                // Only nodes with HasSelectedNodeAppearance are flagged. For example, with three
                // new selections of which one has that appearance, needsRefresh becomes true and
                // only that one node gets RecalcSize.
                if (node.HasSelectedNodeAppearance)
                {
                    needsRefresh = true;
                    node.RecalcSize = true;
                }
            }

            // UIElement can be null, so it is checked first. Child elements are dirtied once after
            // the loop rather than once per flagged node, and not at all if no node needed it.
            if (needsRefresh && this.UIElement != null)
                this.UIElement.DirtyChildElements();
        }

        /// <summary>
        /// The same args object goes to every subscriber and back to the caller, so whatever
        /// handlers set on it can be read by the caller after this returns.
        /// </summary>
        protected virtual void OnBeforeActivate(CancelableNodeEventArgs e)
        {
            BeforeNodeChangedEventHandler handler = (BeforeNodeChangedEventHandler)EventsOptimized[EVENT_BEFOREACTIVATE];
            if (handler != null)
                handler(this, e);
        }

        protected virtual void OnBeforeCheck(BeforeCheckEventArgs e)
        {
            BeforeCheckEventHandler handler = (BeforeCheckEventHandler)EventsOptimized[EVENT_BEFORECHECK];
            if (handler != null)
                handler(this, e);
        }

        protected virtual void OnBeforeCollapse(CancelableNodeEventArgs e)
        {
            BeforeNodeChangedEventHandler handler = (BeforeNodeChangedEventHandler)EventsOptimized[EVENT_BEFORECOLLAPSE];
            if (handler != null)
                handler(this, e);
        }

        protected virtual void OnBeforeCopy(BeforeCopyEventArgs e)
        {
            BeforeCopyEventHandler handler = (BeforeCopyEventHandler)EventsOptimized[EVENT_BEFORECOPY];
            if (handler != null)
                handler(this, e);
        }

        protected virtual void OnBeforeCut(BeforeCutEventArgs e)
        {
            BeforeCutEventHandler handler = (BeforeCutEventHandler)EventsOptimized[EVENT_BEFORECUT];
            if (handler != null)
                handler(this, e);
        }

        /// <summary>
        /// Takes BeforeNodesDeletedEventArgs and casts the stored delegate to
        /// BeforeNodeDeleteChangedEventHandler, the type that must be registered under
        /// EVENT_BEFOREDELETE.
        /// </summary>
        protected virtual void OnBeforeDelete(BeforeNodesDeletedEventArgs e)
        {
            BeforeNodeDeleteChangedEventHandler handler = (BeforeNodeDeleteChangedEventHandler)EventsOptimized[EVENT_BEFOREDELETE];
            if (handler != null)
                handler(this, e);
        }

        protected virtual void OnBeforeExpand(CancelableNodeEventArgs e)
        {
            BeforeNodeChangedEventHandler handler = (BeforeNodeChangedEventHandler)EventsOptimized[EVENT_BEFOREEXPAND];
            if (handler != null)
                handler(this, e);
        }

        protected virtual void OnBeforeLabelEdit(CancelableNodeEventArgs e)
        {
            BeforeNodeChangedEventHandler handler = (BeforeNodeChangedEventHandler)EventsOptimized[EVENT_BEFORELABELEDIT];
            if (handler != null)
                handler(this, e);
        }

        protected virtual void OnBeforePaste(BeforePasteEventArgs e)
        {
            BeforePasteEventHandler handler = (BeforePasteEventHandler)EventsOptimized[EVENT_BEFOREPASTE];
            if (handler != null)
                handler(this, e);
        }

        protected virtual void OnBeforeSelect(BeforeSelectEventArgs e)
        {
            BeforeNodeSelectEventHandler handler = (BeforeNodeSelectEventHandler)EventsOptimized[EVENT_BEFORESELECT];
            if (handler != null)
                handler(this, e);
        }

        protected virtual void OnPasteError(PasteErrorEventArgs e)
        {
            PasteErrorEventHandler handler = (PasteErrorEventHandler)EventsOptimized[EVENT_PASTEERROR];
            if (handler != null)
                handler(this, e);
        }

        protected virtual void OnScroll(TreeScrollEventArgs e)
        {
            TreeScrollEventHandler handler = (TreeScrollEventHandler)EventsOptimized[EVENT_SCROLL];
            if (handler != null)
                handler(this, e);
        }

        /// <summary>
        /// Takes no arguments and builds a fresh EventArgs on each call, and only when a handler is
        /// registered.
        /// </summary>
        protected virtual void OnSelectionDragStart()
        {
            EventHandler handler = (EventHandler)EventsOptimized[EVENT_SELECTIONDRAGSTART];
            if (handler != null)
                handler(this, new EventArgs());
        }

        protected virtual void OnValidateLabelEdit(ValidateLabelEditEventArgs e)
        {
            ValidateLabelEditEventHandler handler = (ValidateLabelEditEventHandler)EventsOptimized[EVENT_VALIDATELABELEDIT];
            if (handler != null)
                handler(this, e);
        }

        protected virtual void OnAfterNodeLayoutItemResize(AfterNodeLayoutItemResizeEventArgs e)
        {
            AfterNodeLayoutItemResizeEventHandler handler = (AfterNodeLayoutItemResizeEventHandler)EventsOptimized[EVENT_AFTERNODELAYOUTITEMRESIZE];
            if (handler != null)
                handler(this, e);
        }

        protected virtual void OnAfterSortChange(AfterSortChangeEventArgs e)
        {
            AfterSortChangeEventHandler handler = (AfterSortChangeEventHandler)EventsOptimized[EVENT_AFTERSORTCHANGE];
            if (handler != null)
                handler(this, e);
        }

        protected virtual void OnBeforeNodeLayoutItemResize(BeforeNodeLayoutItemResizeEventArgs e)
        {
            BeforeNodeLayoutItemResizeEventHandler handler = (BeforeNodeLayoutItemResizeEventHandler)EventsOptimized[EVENT_BEFORENODELAYOUTITEMRESIZE];
            if (handler != null)
                handler(this, e);
        }

        protected virtual void OnBeforeSortChange(BeforeSortChangeEventArgs e)
        {
            BeforeSortChangeEventHandler handler = (BeforeSortChangeEventHandler)EventsOptimized[EVENT_BEFORESORTCHANGE];
            if (handler != null)
                handler(this, e);
        }

        protected virtual void OnInitializeDataNode(InitializeDataNodeEventArgs e)
        {
            InitializeDataNodeEventHandler handler = (InitializeDataNodeEventHandler)EventsOptimized[EVENT_INITIALIZEDATANODE];
            if (handler != null)
                handler(this, e);
        }

        protected virtual void OnBeforeDataNodesCollectionPopulated(BeforeDataNodesCollectionPopulatedEventArgs e)
        {
            BeforeDataNodesCollectionPopulatedEventHandler handler = (BeforeDataNodesCollectionPopulatedEventHandler)EventsOptimized[EVENT_BEFORENODESCOLLECTIONPOPULATED];
            if (handler != null)
                handler(this, e);
        }

        protected virtual void OnAfterDataNodesCollectionPopulated(AfterDataNodesCollectionPopulatedEventArgs e)
        {
            AfterDataNodesCollectionPopulatedEventHandler handler = (AfterDataNodesCollectionPopulatedEventHandler)EventsOptimized[EVENT_AFTERNODESCOLLECTIONPOPULATED];
            if (handler != null)
                handler(this, e);
        }

        protected virtual void OnColumnSetGenerated(ColumnSetGeneratedEventArgs e)
        {
            ColumnSetGeneratedEventHandler handler = (ColumnSetGeneratedEventHandler)EventsOptimized[EVENT_COLUMNSETGENERATED];
            if (handler != null)
                handler(this, e);
        }

        /// <summary>
        /// Unlike the other raisers, this one is internal and not virtual, so derived controls
        /// cannot override it or call it from outside the assembly.
        /// </summary>
        internal void OnBeforeDataSourceChanged(Design.DataSourceEventArgs e)
        {
            Design.DataSourceEventHandler handler = (Design.DataSourceEventHandler)EventsOptimized[EVENT_BEFOREDATASOURCECHANGED];
            if (handler != null)
                handler(this, e);
        }

        protected virtual void OnBeforeColumnMoved(BeforeColumnMovedEventArgs e)
        {
            BeforeColumnMovedEventHandler handler = (BeforeColumnMovedEventHandler)EventsOptimized[EVENT_BEFORECOLUMNMOVED];
            if (handler != null)
                handler(this, e);
        }

        protected virtual void OnAfterColumnMoved(AfterColumnMovedEventArgs e)
        {
            AfterColumnMovedEventHandler handler = (AfterColumnMovedEventHandler)EventsOptimized[EVENT_AFTERCOLUMNMOVED];
            if (handler != null)
                handler(this, e);
        }

        protected virtual void OnBeforeNodeLayoutItemSpanResize(BeforeNodeLayoutItemSpanResizeEventArgs e)
        {
            BeforeNodeLayoutItemSpanResizeEventHandler handler = (BeforeNodeLayoutItemSpanResizeEventHandler)EventsOptimized[EVENT_BEFORENODELAYOUTITEMSPANRESIZE];
            if (handler != null)
                handler(this, e);
        }

        protected virtual void OnAfterNodeLayoutItemSpanResize(AfterNodeLayoutItemSpanResizeEventArgs e)
        {
            AfterNodeLayoutItemSpanResizeEventHandler handler = (AfterNodeLayoutItemSpanResizeEventHandler)EventsOptimized[EVENT_AFTERNODELAYOUTITEMSPANRESIZE];
            if (handler != null)
                handler(this, e);
        }

        protected virtual void OnBeforeCellActivate(BeforeCellActivateEventArgs e)
        {
            BeforeCellActivateEventHandler handler = (BeforeCellActivateEventHandler)EventsOptimized[EVENT_BEFORECELLACTIVATE];
            if (handler != null)
                handler(this, e);
        }

        protected virtual void OnBeforeCellDeactivate(BeforeCellDeactivateEventArgs e)
        {
            BeforeCellDeactivateEventHandler handler = (BeforeCellDeactivateEventHandler)EventsOptimized[EVENT_BEFORECELLDEACTIVATE];
            if (handler != null)
                handler(this, e);
        }

        protected virtual void OnAfterCellActivate(EventArgs e)
        {
            EventHandler handler = (EventHandler)EventsOptimized[EVENT_AFTERCELLACTIVATE];
            if (handler != null)
                handler(this, e);
        }

        protected virtual void OnBeforeCellEnterEditMode(BeforeCellEnterEditModeEventArgs e)
        {
            BeforeCellEnterEditModeEventHandler handler = (BeforeCellEnterEditModeEventHandler)EventsOptimized[EVENT_BEFORECELLENTEREDITMODE];
            if (handler != null)
                handler(this, e);
        }

        protected virtual void OnAfterCellEnterEditMode(AfterCellEnterEditModeEventArgs e)
        {
            AfterCellEnterEditModeEventHandler handler = (AfterCellEnterEditModeEventHandler)EventsOptimized[EVENT_AFTERCELLENTEREDITMODE];
            if (handler != null)
                handler(this, e);
        }

        protected virtual void OnBeforeCellExitEditMode(BeforeCellExitEditModeEventArgs e)
        {
            BeforeCellExitEditModeEventHandler handler = (BeforeCellExitEditModeEventHandler)EventsOptimized[EVENT_BEFORECELLEXITEDITMODE];
            if (handler != null)
                handler(this, e);
        }

        protected virtual void OnAfterCellExitEditMode(AfterCellExitEditModeEventArgs e)
        {
            AfterCellExitEditModeEventHandler handler = (AfterCellExitEditModeEventHandler)EventsOptimized[EVENT_AFTERCELLEXITEDITMODE];
            if (handler != null)
                handler(this, e);
        }

        protected virtual void OnCellValueChanged(CellValueChangedEventArgs e)
        {
            CellValueChangedEventHandler handler = (CellValueChangedEventHandler)EventsOptimized[EVENT_CELLVALUECHANGED];
            if (handler != null)
                handler(this, e);
        }

        protected virtual void OnDataError(DataErrorEventArgs e)
        {
            DataErrorEventHandler handler = (DataErrorEventHandler)EventsOptimized[EVENT_DATAERROR];
            if (handler != null)
                handler(this, e);
        }

        protected virtual void OnCellValidationError(CellValidationErrorEventArgs e)
        {
            CellValidationErrorEventHandler handler = (CellValidationErrorEventHandler)EventsOptimized[EVENT_CELLVALIDATIONERROR];
            if (handler != null)
                handler(this, e);
        }

        protected virtual void OnBeforeNodeUpdate(CancelableNodeEventArgs e)
        {
            BeforeNodeUpdateEventHandler handler = (BeforeNodeUpdateEventHandler)EventsOptimized[EVENT_BEFORENODEUPDATE];
            if (handler != null)
                handler(this, e);
        }

        protected virtual void OnAfterNodeUpdate(NodeEventArgs e)
        {
            AfterNodeUpdateEventHandler handler = (AfterNodeUpdateEventHandler)EventsOptimized[EVENT_AFTERNODEUPDATE];
            if (handler != null)
                handler(this, e);
        }

        protected virtual void OnBeforeNodeCancelUpdate(CancelableNodeEventArgs e)
        {
            BeforeNodeCancelUpdateEventHandler handler = (BeforeNodeCancelUpdateEventHandler)EventsOptimized[EVENT_BEFORENODECANCELUPDATE];
            if (handler != null)
                handler(this, e);
        }

        protected virtual void OnAfterNodeCancelUpdate(NodeEventArgs e)
        {
            AfterNodeCancelUpdateEventHandler handler = (AfterNodeCancelUpdateEventHandler)EventsOptimized[EVENT_AFTERNODECANCELUPDATE];
            if (handler != null)
                handler(this, e);
        }

        /// <summary>
        /// The cast target is the generic EventHandler&lt;T&gt;, which matches the delegate type
        /// declared for AfterCheckSynchronizationComplete above.
        /// </summary>
        protected virtual void OnAfterCheckSynchronizationComplete(AfterCheckSynchronizationCompleteEventArgs e)
        {
            EventHandler<AfterCheckSynchronizationCompleteEventArgs> handler = (EventHandler<AfterCheckSynchronizationCompleteEventArgs>)EventsOptimized[EVENT_AFTERCHECKSYNCHRONIZATIONCOMPLETE];
            if (handler != null)
                handler(this, e);
        }

        #endregion

        #region Fields

        /// <summary>
        /// Internal rather than private, so other types in the assembly can read or change the
        /// keyboard search interval directly.
        /// </summary>
        internal int keyboardSearchInterval = 500;
        private int imagePadding = 3;
        private int indent = 19;
        /// <summary>
        /// Scrolling starts at Scrollbar.Default, and both line settings, showLines and
        /// showRootLines, start on.
        /// </summary>
        private Scrollbar scrollable = Scrollbar.Default;
        private bool showLines = true;
        private bool showRootLines = true;
        /// <summary>
        /// Color.Empty leaves these colors unset instead of choosing a specific color.
        /// </summary>
        private System.Drawing.Color nodeConnectorColor = System.Drawing.Color.Empty;
        private System.Drawing.Color expansionIndicatorColor = System.Drawing.Color.Empty;
        private bool hideSelection = true;
        /// <summary>
        /// Left and right node images default to 16 by 16.
        /// </summary>
        private System.Drawing.Size leftImagesSize = new System.Drawing.Size(16, 16);
        private System.Drawing.Size rightImagesSize = new System.Drawing.Size(16, 16);
        /// <summary>
        /// The escaped literal is a single backslash character.
        /// </summary>
        private string pathSeparator = "\\";
        /// <summary>
        /// Both flags start true, so the scrollbars are marked as needing calculation from the
        /// start.
        /// </summary>
        private bool recalcVScrollbars = true;
        private bool recalcHScrollbars = true;
        private bool allowKeyboardSearch = true;
        /// <summary>
        /// Keyboard search starts with an empty search string, and timerCount holds
        /// Environment.TickCount taken when the control is constructed.
        /// </summary>
        private string keyboardSearchString = "";
        private int timerCount = Environment.TickCount;
        private bool allowAutoDragScrolling = true;
        private int autoDragExpandDelay = 2000;
        private System.Drawing.Color imageTransparentColor = System.Drawing.Color.Empty;
        private int metricsVersion = 1;
        private string settingsKey = string.Empty;
        private UpdateMode updateMode = Infragistics.Win.UltraWinTree.UpdateMode.OnActiveNodeChangeOrLostFocus;
        private ScrollBounds scrollBounds = Infragistics.Win.UltraWinTree.ScrollBounds.Default;
        /// <summary>
        /// canBeSelectedVersion, horizontalScrollPositionTarget and columnSetVersion start at
        /// int.MinValue, the lowest possible int.
        /// </summary>
        private int canBeSelectedVersion = int.MinValue;
        private System.Drawing.Size expansionIndicatorSize = defaultExpansionIndicatorSize;
        private int expansionIndicatorPadding = -1;
        /// <summary>
        /// 255 is the top of the 0 to 255 alpha range, meaning fully opaque. The current value and
        /// the target start equal. The current value is internal, while the target is private.
        /// </summary>
        internal short expansionIndicatorAlpha = 255;
        private short expansionIndicatorAlphaTarget = 255;
        private int horizontalScrollPositionTarget = int.MinValue;
        /// <summary>
        /// The image array and the stream array both have four slots, and every slot starts null.
        /// </summary>
        private System.Drawing.Image[] cachedBitmaps = new System.Drawing.Image[4];
        private System.IO.Stream[] cachedBitmapStreams = new System.IO.Stream[4];
        private int columnSetVersion = int.MinValue;

        #endregion

        #region Constructor

        /// <summary>
        /// Construction order: check the license, set the control styles, then choose the first top
        /// node if any nodes already exist.
        /// </summary>
        public UltraTree()
        {
            // Only FileNotFoundException is swallowed, and it leaves the license field unassigned.
            // Any other exception from LicenseManager.Validate propagates out of the constructor.
            // A result that is not an UltraLicense becomes null through the as cast.
            try
            {
                license = LicenseManager.Validate(typeof(UltraTree), this) as UltraLicense;
            }
            catch (System.IO.FileNotFoundException)
            {
            }

            // AllPaintingInWmPaint does all painting, including the background, in WM_PAINT.
            // ResizeRedraw repaints the control whenever it is resized.
            SetStyle(System.Windows.Forms.ControlStyles.AllPaintingInWmPaint, true);
            SetStyle(System.Windows.Forms.ControlStyles.ResizeRedraw, true);
            SetStyle(System.Windows.Forms.ControlStyles.Selectable, true);
            // The built-in OptimizedDoubleBuffer is switched off explicitly. StandardClick and
            // StandardDoubleClick let the base control raise Click and DoubleClick.
            // SupportsTransparentBackColor allows a BackColor with alpha below 255.
            SetStyle(System.Windows.Forms.ControlStyles.OptimizedDoubleBuffer, false);
            SetStyle(System.Windows.Forms.ControlStyles.StandardClick, true);
            SetStyle(System.Windows.Forms.ControlStyles.StandardDoubleClick, true);
            SetStyle(System.Windows.Forms.ControlStyles.SupportsTransparentBackColor, true);

            // Both null and an empty collection are guarded, so InternalTopNode is set only when
            // at least one node exists, and then to the first one.
            if (nodes != null && nodes.Count > 0)
                InternalTopNode = nodes[0];
        }

        #endregion

        #region Properties

        /// <summary>
        /// Design-only and hidden from code and serialization. The getter always returns null.
        /// </summary>
        [LocalizedDescription("LD_UltraTree_P_About")]
        [DesignOnly(true)]
        [Editor(typeof(AboutDialogEditor), typeof(System.Drawing.Design.UITypeEditor))]
        [LocalizedCategory("LC_Design")]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [ParenthesizePropertyName(true)]
        public object About
        {
            get { return null; }
        }

        /// <summary>
        /// Explicit interface implementation, reachable only through IUltraLicensedComponent. It
        /// returns whatever the constructor stored, which is null if validation threw
        /// FileNotFoundException.
        /// </summary>
        UltraLicense IUltraLicensedComponent.License
        {
            get { return license; }
        }

        /// <summary>
        /// Created on first access and cached afterwards, so every access returns the same delegate
        /// instance bound to OnSubObjectPropChanged.
        /// </summary>
        protected SubObjectPropChangeEventHandler SubObjectPropChangeHandler
        {
            get
            {
                if (subObjectPropChangeHandler == null)
                    subObjectPropChangeHandler = new SubObjectPropChangeEventHandler(OnSubObjectPropChanged);
                return subObjectPropChangeHandler;
            }
        }

        #endregion
    }
}
