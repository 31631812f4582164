namespace Infragistics.Win.UltraWinToolbars
{
	using System;
	using System.Text;
    using System.ComponentModel;
    using Infragistics.Win;
    using Infragistics.Shared;
	using Infragistics.Win.UIAutomation;

	using System.Security.Permissions;

    using System.Timers;
    using System.Windows.Forms;
    
    #region UltraToolbarsManager
	/// <summary>
	/// A docking and tool management component.
	/// </summary>
	public partial class UltraToolbarsManager : UltraComponentControlManagerBase, IUltraLicensedComponent, IToolsCollectionOwner, System.ComponentModel.ISupportInitialize, IExtenderProvider, IMessageFilter, IImageListProvider, IPopupItemProvider, IToolbarsManager, Infragistics.Shared.Serialization.ICodeDomSerializableEX, Infragistics.Shared.Serialization.ICodeDomSerializable, IValidatorClient, System.Configuration.IPersistComponentSettings, IHandleUserPreferenceChanged
	{
		#region Building with Ribbon
        #region OnAfterRibbonGroupDropDown
        /// <summary>Raises the AfterRibbonGroupDropDown event.</summary>
        /// <param name="e">Event arguments</param>
        /// <seealso cref="RibbonGroupEventArgs"/>
        /// <seealso cref="UltraToolbarsManager.AfterRibbonGroupDropDown"/>
        protected virtual void OnAfterRibbonGroupDropDown( RibbonGroupEventArgs e )
        {
            // A null argument is rejected before any lookup, so neither subscribers nor the tool
            // ever see a null argument object.
            if (null == e)
                throw new ArgumentException(Shared.SR.GetString("LE_V2_Exception_95"));

            // Handlers are stored in the component's Events list under a per-event key. The lookup
            // yields null when nobody has subscribed, and otherwise a single multicast delegate
            // holding every subscriber in the order they were added.
            RibbonGroupEventHandler eventHandler = (RibbonGroupEventHandler)Events[EVENT_AFTERRIBBONGROUPDROPDOWN];
            // The delegate is fetched into a local before the test, so the test and the call act
            // on the same instance even if a handler is removed in between.
            if (null != eventHandler)
                eventHandler(this, e);
        }
        #endregion //OnAfterRibbonGroupDropDown

        #region OnAfterRibbonTabCloseUp
        /// <summary>Raises the AfterRibbonTabCloseUp event.</summary>
        /// <param name="e">Event arguments</param>
        /// <seealso cref="RibbonTabEventArgs"/>
        /// <seealso cref="UltraToolbarsManager.AfterRibbonTabCloseUp"/>
        protected virtual void OnAfterRibbonTabCloseUp( RibbonTabEventArgs e )
        {
            if (null == e)
                throw new ArgumentException(Shared.SR.GetString("LE_V2_Exception_95"));

            // The close-up, drop-down and selected notices for ribbon tabs all share
            // RibbonTabEventHandler, but each has its own key. Keep these keys distinct, or
            // subscribers of one notice would receive the others.
            RibbonTabEventHandler eventHandler = (RibbonTabEventHandler)Events[EVENT_AFTERRIBBONTABCLOSEUP];
            if (null != eventHandler)
                eventHandler(this, e);
        }
        #endregion //OnAfterRibbonTabCloseUp

        #region OnAfterRibbonTabDropDown
        /// <summary>Raises the AfterRibbonTabDropDown event.</summary>
        /// <param name="e">Event arguments</param>
        /// <seealso cref="RibbonTabEventArgs"/>
        /// <seealso cref="UltraToolbarsManager.AfterRibbonTabDropDown"/>
        protected virtual void OnAfterRibbonTabDropDown( RibbonTabEventArgs e )
        {
            if (null == e)
                throw new ArgumentException(Shared.SR.GetString("LE_V2_Exception_95"));

            RibbonTabEventHandler eventHandler = (RibbonTabEventHandler)Events[EVENT_AFTERRIBBONTABDROPDOWN];
            if (null != eventHandler)
                eventHandler(this, e);
        }
        #endregion //OnAfterRibbonTabDropDown

        #region OnAfterRibbonTabSelected
        /// <summary>Raises the AfterRibbonTabSelected event.</summary>
        /// <param name="e">Event arguments</param>
        /// <seealso cref="RibbonTabEventArgs"/>
        /// <seealso cref="UltraToolbarsManager.AfterRibbonTabSelected"/>
        protected virtual void OnAfterRibbonTabSelected( RibbonTabEventArgs e )
        {
            if (null == e)
                throw new ArgumentException(Shared.SR.GetString("LE_V2_Exception_95"));

            RibbonTabEventHandler eventHandler = (RibbonTabEventHandler)Events[EVENT_AFTERRIBBONTABSELECTED];
            if (null != eventHandler)
                eventHandler(this, e);
        }
        #endregion //OnAfterRibbonTabSelected
		#endregion //Building with Ribbon	
	
        #region OnAfterTaskPaneToolSelected
        /// <summary>Raises the AfterTaskPaneToolSelected event.</summary>
        /// <param name="e">Event arguments</param>
        /// <seealso cref="TaskPaneToolbarEventArgs"/>
        /// <seealso cref="UltraToolbarsManager.AfterTaskPaneToolSelected"/>
        protected virtual void OnAfterTaskPaneToolSelected( TaskPaneToolbarEventArgs e )
        {
            if (null == e)
                throw new ArgumentException(Shared.SR.GetString("LE_V2_Exception_95"));

            // Only subscribers are notified here; the argument is not forwarded to any tool.
            TaskPaneToolbarEventHandler eventHandler = (TaskPaneToolbarEventHandler)Events[EVENT_AFTERTASKPANETOOLSELECTED];
            if (null != eventHandler)
                eventHandler(this, e);
        }
        #endregion //OnAfterTaskPaneToolSelected
	
        #region OnAfterToolActivate
        /// <summary>Raises the AfterToolActivate event.</summary>
        /// <param name="e">Event arguments</param>
        /// <seealso cref="ToolEventArgs"/>
        /// <seealso cref="Infragistics.Win.UltraWinToolbars.UltraToolbarsManager.AfterToolActivate"/>
        protected virtual void OnAfterToolActivate( ToolEventArgs e )
        {
            // The null test must stay ahead of the dispatch, because e.Tool is read
            // unconditionally further down.
            if (null == e)
                throw new ArgumentException(Shared.SR.GetString("LE_V2_Exception_95"));

            // Subscribers run first and the tool runs second. Both receive the same argument
            // object, so anything a handler writes into it is visible to the tool.
            ToolEventHandler eventHandler = (ToolEventHandler)Events[EVENT_AFTERTOOLACTIVATE];
            if (null != eventHandler)
                eventHandler(this, e);

            // This forwards the notice to the tool that raised it. It is reached whether or not
            // anyone subscribed, so the tool's own logic never depends on the application
            // listening.
            e.Tool.OnAfterToolActivate(e);
        }
        #endregion //OnAfterToolActivate

        #region OnAfterToolCloseup
        /// <summary>Raises the AfterToolCloseup event.</summary>
        /// <param name="e">Event arguments</param>
        /// <seealso cref="ToolDropdownEventArgs"/>
        /// <seealso cref="Infragistics.Win.UltraWinToolbars.UltraToolbarsManager.AfterToolCloseup"/>
        protected virtual void OnAfterToolCloseup( ToolDropdownEventArgs e )
        {
            if (null == e)
                throw new ArgumentException(Shared.SR.GetString("LE_V2_Exception_95"));

            // The manager-level subscribers are called before the tool and before the
            // recently-used state is touched below.
            ToolDropdownEventHandler eventHandler = (ToolDropdownEventHandler)Events[EVENT_AFTERTOOLCLOSEUP];
            if (null != eventHandler)
                eventHandler(this, e);

            // The tool handles its own close-up before the manager changes menu state, so it still
            // sees the state as it was while the menu was open.
            e.Tool.OnAfterToolCloseup(e);
            
            // force disabling of non recently used menu items
            if (e.Tool != null && e.Tool.IsRootTool)
                this.HideNonRecentlyUsedItems = true;
        }
        #endregion //OnAfterToolCloseup

        #region OnAfterToolDeactivate
        /// <summary>Raises the AfterToolDeactivate event.</summary>
        /// <param name="e">Event arguments</param>
        /// <seealso cref="ToolEventArgs"/>
        /// <seealso cref="Infragistics.Win.UltraWinToolbars.UltraToolbarsManager.AfterToolDeactivate"/>
        protected virtual void OnAfterToolDeactivate( ToolEventArgs e )
        {
            if (null == e)
                throw new ArgumentException(Shared.SR.GetString("LE_V2_Exception_95"));

            // The order matches OnAfterToolActivate: subscribers first, then the tool itself.
            ToolEventHandler eventHandler = (ToolEventHandler)Events[EVENT_AFTERTOOLDEACTIVATE];
            if (null != eventHandler)
                eventHandler(this, e);

            e.Tool.OnAfterToolDeactivate(e);
        }
        #endregion //OnAfterToolDeactivate

        #region OnAfterToolDragEnd
        /// <summary>Raises the <seealso cref="UltraToolbarsManager.AfterToolDragEnd"/> event.</summary>
        /// <param name="e">Event data</param>
        /// <seealso cref="AfterToolDragEventArgs"/>
        /// <seealso cref="UltraToolbarsManager.AfterToolDragEnd"/>
        protected virtual void OnAfterToolDragEnd( AfterToolDragEventArgs e )
        {
            if (null == e)
                throw new ArgumentException(Shared.SR.GetString("LE_V2_Exception_95"));

            // Drag end goes to subscribers only; no tool receives it from here.
            AfterToolDragEventHandler eventHandler = (AfterToolDragEventHandler)Events[EVENT_AFTERTOOLDRAGEND];
            if (null != eventHandler)
                eventHandler(this, e);
        }
        #endregion //OnAfterToolDragEnd

        #region OnAfterToolDropdown
        /// <summary>Raises the AfterToolDropdown event.</summary>
        /// <param name="e">Event arguments</param>
        /// <seealso cref="ToolDropdownEventArgs"/>
        /// <seealso cref="UltraToolbarsManager.AfterToolDropdown"/>
        protected virtual void OnAfterToolDropdown( ToolDropdownEventArgs e )
        {
            if (null == e)
                throw new ArgumentException(Shared.SR.GetString("LE_V2_Exception_95"));

            // For the after-drop-down notice, the subscribers' handlers have finished before the
            // tool's handler runs.
            ToolDropdownEventHandler eventHandler = (ToolDropdownEventHandler)Events[EVENT_AFTERTOOLDROPDOWN];
            if (null != eventHandler)
                eventHandler(this, e);

            e.Tool.OnAfterToolDropdown(e);
        }
        #endregion //OnAfterToolDropdown
	
        #region OnAfterToolEnterEditMode
        /// <summary>Raises the <seealso cref="UltraToolbarsManager.AfterToolEnterEditMode"/> event.</summary>
        /// <param name="e">Event data</param>
        /// <seealso cref="AfterToolEnterEditModeEventArgs"/>
        /// <seealso cref="UltraToolbarsManager.AfterToolEnterEditMode"/>
        protected virtual void OnAfterToolEnterEditMode( AfterToolEnterEditModeEventArgs e )
        {
            if (null == e)
                throw new ArgumentException(Shared.SR.GetString("LE_V2_Exception_95"));

            // Edit-mode notices follow the subscribers-then-tool order, so the tool's entry
            // handling runs after the application has reacted.
            AfterToolEnterEditModeEventHandler eventHandler = (AfterToolEnterEditModeEventHandler)Events[EVENT_AFTERTOOLENTEREDITMODE];
            if (null != eventHandler)
                eventHandler(this, e);

            e.Tool.OnAfterToolEnterEditMode(e);
        }		
	    #endregion //OnAfterToolEnterEditMode	
	
        #region OnAfterToolExitEditMode
        /// <summary>Raises the <seealso cref="UltraToolbarsManager.AfterToolExitEditMode"/> event.</summary>
        /// <param name="e">Event data</param>
        /// <seealso cref="AfterToolExitEditModeEventArgs"/>
        /// <seealso cref="UltraToolbarsManager.AfterToolExitEditMode"/>
        protected virtual void OnAfterToolExitEditMode( AfterToolExitEditModeEventArgs e )
        {
            if (null == e)
                throw new ArgumentException(Shared.SR.GetString("LE_V2_Exception_95"));

            // Exit from edit mode uses the same subscribers-then-tool order as entry.
            AfterToolExitEditModeEventHandler eventHandler = (AfterToolExitEditModeEventHandler)Events[EVENT_AFTERTOOLEXITEDITMODE];
            if (null != eventHandler)
                eventHandler(this, e);

            e.Tool.OnAfterToolExitEditMode(e);
        }		
	    #endregion //OnAfterToolExitEditMode	

        #region OnAfterToolbarReset
        /// <summary>Raises the AfterToolbarReset event.</summary>
        /// <param name="e">Event arguments</param>
        /// <seealso cref="UltraToolbarsManager.AfterToolbarReset"/>
        protected virtual void OnAfterToolbarReset( ToolbarEventArgs e )
        {
            if (null == e)
                throw new ArgumentException(Shared.SR.GetString("LE_V2_Exception_95"));

            // Toolbar-level notices are not forwarded to any tool, because the argument carries a
            // toolbar rather than a tool.
            ToolbarEventHandler eventHandler = (ToolbarEventHandler)Events[EVENT_AFTERTOOLBARRESET];
            if (null != eventHandler)
                eventHandler(this, e);
        }
        #endregion //OnAfterToolbarReset

        #region OnBeforeComponentReset
        /// <summary>Raises the BeforeComponentReset event.</summary>
        /// <param name="e">Event arguments</param>
        /// <seealso cref="System.ComponentModel.CancelEventArgs"/>
        /// <seealso cref="UltraToolbarsManager.BeforeComponentReset"/>
        protected virtual void OnBeforeComponentReset( System.ComponentModel.CancelEventArgs e )
        {
            // This is a cancelable notice: a handler can set e.Cancel, and the caller has to read
            // that flag after this method returns.
            if (null == e)
                throw new ArgumentException(Shared.SR.GetString("LE_V2_Exception_95"));

            // No default action is taken here. Any reset is left to the caller, which can honour
            // e.Cancel.
            System.ComponentModel.CancelEventHandler eventHandler = (System.ComponentModel.CancelEventHandler)Events[EVENT_BEFORECOMPONENTRESET];
            if (null != eventHandler)
                eventHandler(this, e);
        }
        #endregion //OnBeforeComponentReset

        #region OnBeforeDisplayCustomizeDialog
        /// <summary>Raises the <seealso cref="UltraToolbarsManager.BeforeDisplayCustomizeDialog"/> event.</summary>
        /// <param name="e">Event data</param>
        /// <seealso cref="BeforeDisplayCustomizeDialogEventArgs"/>
        /// <seealso cref="UltraToolbarsManager.BeforeDisplayCustomizeDialog"/>
        protected virtual void OnBeforeDisplayCustomizeDialog( BeforeDisplayCustomizeDialogEventArgs e )
        {
            if (null == e)
                throw new ArgumentException(Shared.SR.GetString("LE_V2_Exception_95"));

            // Subscribers may change the argument before the dialog is shown. The caller reads the
            // argument back after this returns.
            BeforeDisplayCustomizeDialogEventHandler eventHandler = (BeforeDisplayCustomizeDialogEventHandler)Events[EVENT_BEFOREDISPLAYCUSTOMIZEDIALOG];
            if (null != eventHandler)
                eventHandler(this, e);
        }		
	    #endregion //OnBeforeDisplayCustomizeDialog

        #region OnBeforeDisplayMoreItemsDialog
        /// <summary>Raises the BeforeDisplayMoreItemsDialog event</summary>
        /// <param name="e">Event arguments</param>
        /// <seealso cref="CancelableToolEventArgs"/>
        /// <seealso cref="UltraToolbarsManager.BeforeDisplayMoreItemsDialog"/>
        protected virtual void OnBeforeDisplayMoreItemsDialog( CancelableToolEventArgs e )
        {
            if (null == e)
                throw new ArgumentException(Shared.SR.GetString("LE_V2_Exception_95"));

            // This is cancelable through CancelableToolEventArgs, but it is not forwarded to the
            // tool, unlike OnBeforeToolActivate.
            CancelableToolEventHandler eventHandler = (CancelableToolEventHandler)Events[EVENT_BEFOREDISPLAYMOREITEMSDIALOG];
            if (null != eventHandler)
                eventHandler(this, e);
        }		
		#endregion //OnBeforeDisplayMoreItemsDialog

        #region OnBeforeApplicationMenuDropDown
        /// <summary>Raises the BeforeApplicationMenuDropDown event</summary>
        /// <param name="e">Event arguments</param>
        /// <seealso cref="System.ComponentModel.CancelEventArgs"/>
        /// <seealso cref="UltraToolbarsManager.BeforeApplicationMenuDropDown"/>
        protected virtual void OnBeforeApplicationMenuDropDown( System.ComponentModel.CancelEventArgs e )
        {
            if (null == e)
                throw new ArgumentException(Shared.SR.GetString("LE_V2_Exception_95"));

            // The application-menu drop-down is looked up under the FILEMENU key. Whatever
            // registers this event must use that same key, or its handlers are never found here.
            System.ComponentModel.CancelEventHandler eventHandler = (System.ComponentModel.CancelEventHandler)Events[EVENT_BEFOREFILEMENUDROPDOWN];
            if (null != eventHandler)
                eventHandler( this, e );
        } 
        #endregion //OnBeforeApplicationMenuDropDown

        #region OnBeforeAutoHideRibbonDropDown
        /// <summary>Raises the BeforeAutoHideRibbonDropDown event</summary>
        /// <param name="e">Event arguments</param>
        /// <seealso cref="System.ComponentModel.CancelEventArgs"/>
        /// <seealso cref="UltraToolbarsManager.BeforeAutoHideRibbonDropDown"/>
        protected virtual void OnBeforeAutoHideRibbonDropDown(System.ComponentModel.CancelEventArgs e)
        {
            if (null == e)
                throw new ArgumentException(Shared.SR.GetString("LE_V2_Exception_95"));

            // Cancelable in the same way as the other CancelEventArgs notices: a handler's Cancel
            // value is left for the caller to act on.
            System.ComponentModel.CancelEventHandler eventHandler = (System.ComponentModel.CancelEventHandler)Events[EVENT_BEFOREAUTOHIDERIBBONDROPDOWN];
            if (null != eventHandler)
                eventHandler(this, e);
        }
        #endregion //OnBeforeAutoHideRibbonDropDown

        #region OnBeforeMiniToolbarShown
        /// <summary>Raises the <seealso cref="UltraToolbarsManager.BeforeMiniToolbarShown"/> event.</summary>
        /// <param name="e">Event data</param>
        /// <seealso cref="BeforeMiniToolbarShownEventArgs"/>
        /// <seealso cref="UltraToolbarsManager.BeforeMiniToolbarShown"/>
        protected virtual void OnBeforeMiniToolbarShown(BeforeMiniToolbarShownEventArgs e)
        {
            if (null == e)
                throw new ArgumentException(Shared.SR.GetString("LE_V2_Exception_95"));

            // Subscribers get the argument before the mini toolbar is shown, and the caller reads
            // any changes afterwards.
            BeforeMiniToolbarShownEventHandler eventHandler = (BeforeMiniToolbarShownEventHandler)Events[EVENT_BEFOREMINITOOLBARSHOWN];
            if (null != eventHandler)
                eventHandler(this, e);
        }
        #endregion //OnBeforeMiniToolbarShown

        #region OnBeforeNavigation
        /// <summary>Raises the <seealso cref="UltraToolbarsManager.BeforeNavigation"/> event.</summary>
        /// <param name="e">Event data</param>
        /// <seealso cref="BeforeNavigationEventArgs"/>
        /// <seealso cref="UltraToolbarsManager.BeforeNavigation"/>
        protected virtual void OnBeforeNavigation(BeforeNavigationEventArgs e)
        {
            if (null == e)
                throw new ArgumentException(Shared.SR.GetString("LE_V2_Exception_95"));

            // Only subscribers are notified; navigation goes ahead or not depending on how the
            // caller treats the returned argument.
            BeforeNavigationEventHandler eventHandler = (BeforeNavigationEventHandler)Events[EVENT_BEFORENAVIGATION];
            if (null != eventHandler)
                eventHandler(this, e);
        }
        #endregion OnBeforeNavigation

        #region OnBeforeRibbonGroupDropDown
        /// <summary>Raises the BeforeRibbonGroupDropDown event.</summary>
        /// <param name="e">Event arguments</param>
        /// <seealso cref="BeforeRibbonGroupDropDownEventArgs"/>
        /// <seealso cref="UltraToolbarsManager.BeforeRibbonGroupDropDown"/>
        protected virtual void OnBeforeRibbonGroupDropDown( BeforeRibbonGroupDropDownEventArgs e )
        {
            if (null == e)
                throw new ArgumentException(Shared.SR.GetString("LE_V2_Exception_95"));

            // This is raised before a ribbon group drops down. The argument is handed back to the
            // caller unchanged by this method apart from what handlers write.
            BeforeRibbonGroupDropDownEventHandler eventHandler = (BeforeRibbonGroupDropDownEventHandler)Events[EVENT_BEFORERIBBONGROUPDROPDOWN];
            if (null != eventHandler)
                eventHandler(this, e);
        }
        #endregion //OnBeforeRibbonGroupDropDown

        #region OnBeforeRibbonTabDropDown
        /// <summary>Raises the BeforeRibbonTabDropDown event.</summary>
        /// <param name="e">Event arguments</param>
        /// <seealso cref="BeforeRibbonTabDropDownEventArgs"/>
        /// <seealso cref="UltraToolbarsManager.BeforeRibbonTabDropDown"/>
        protected virtual void OnBeforeRibbonTabDropDown( BeforeRibbonTabDropDownEventArgs e )
        {
            if (null == e)
                throw new ArgumentException(Shared.SR.GetString("LE_V2_Exception_95"));

            // The before and after notices for ribbon tab drop-downs use different handler types
            // and keys. The after notice is raised from OnAfterRibbonTabDropDown.
            BeforeRibbonTabDropDownEventHandler eventHandler = (BeforeRibbonTabDropDownEventHandler)Events[EVENT_BEFORERIBBONTABDROPDOWN];
            if (null != eventHandler)
                eventHandler(this, e);
        }
        #endregion //OnBeforeRibbonTabDropDown

        #region OnBeforeRibbonTabSelected
        /// <summary>Raises the BeforeRibbonTabSelected event.</summary>
        /// <param name="e">Event arguments</param>
        /// <seealso cref="BeforeRibbonTabSelectedEventArgs"/>
        /// <seealso cref="UltraToolbarsManager.BeforeRibbonTabSelected"/>
        protected virtual void OnBeforeRibbonTabSelected( BeforeRibbonTabSelectedEventArgs e )
        {
            if (null == e)
                throw new ArgumentException(Shared.SR.GetString("LE_V2_Exception_95"));

            // Raised before tab selection; the matching after notice is OnAfterRibbonTabSelected.
            BeforeRibbonTabSelectedEventHandler eventHandler = (BeforeRibbonTabSelectedEventHandler)Events[EVENT_BEFORERIBBONTABSELECTED];
            if (null != eventHandler)
                eventHandler(this, e);
        }
        #endregion //OnBeforeRibbonTabSelected
	
        #region OnBeforeShortcutKeyProcessed
        /// <summary>
        /// Raised before a shortcut key is processed by the UltraToolbarsManager.
        /// </summary>
        /// <param name="e">Event data.</param>
        /// <seealso cref="UltraToolbarsManager.BeforeShortcutKeyProcessed"/>
        protected virtual void OnBeforeShortcutKeyProcessed(BeforeShortcutKeyProcessedEventArgs e)
        {
            if (null == e)
                throw new ArgumentException(Shared.SR.GetString("LE_V2_Exception_95"));

            // Subscribers see the key before the manager processes it. The caller decides from the
            // argument whether processing continues.
            BeforeShortcutKeyProcessedEventHandler eventHandler = (BeforeShortcutKeyProcessedEventHandler)Events[EVENT_BEFORESHORTCUTKEYPROCESSED];
            if (null != eventHandler)
                eventHandler(this, e);
        }
        #endregion //OnBeforeShortcutKeyProcessed

        #region OnBeforeTaskPaneToolSelected
        /// <summary>Raises the BeforeTaskPaneToolSelected event.</summary>
        /// <param name="e">Event arguments</param>
        /// <seealso cref="BeforeTaskPaneToolSelectedEventArgs"/>
        /// <seealso cref="UltraToolbarsManager.BeforeTaskPaneToolSelected"/>
        protected virtual void OnBeforeTaskPaneToolSelected( BeforeTaskPaneToolSelectedEventArgs e )
        {
            if (null == e)
                throw new ArgumentException(Shared.SR.GetString("LE_V2_Exception_95"));

            // The before notice only reaches subscribers; the after counterpart,
            // OnAfterTaskPaneToolSelected, also reaches subscribers only.
            BeforeTaskPaneToolSelectedEventHandler eventHandler = (BeforeTaskPaneToolSelectedEventHandler)Events[EVENT_BEFORETASKPANETOOLSELECTED];
            if (null != eventHandler)
                eventHandler(this, e);
        }
        #endregion //OnBeforeTaskPaneToolSelected

        #region OnBeforeToolActivate
        /// <summary>Raises the BeforeToolActivate event.</summary>
        /// <param name="e">Event arguments</param>
        /// <seealso cref="CancelableToolEventArgs"/>
        /// <seealso cref="UltraToolbarsManager.BeforeToolActivate"/>
        protected virtual void OnBeforeToolActivate( CancelableToolEventArgs e )
        {
            // The null test precedes the dereference of e.Tool below.
            if (null == e)
                throw new ArgumentException(Shared.SR.GetString("LE_V2_Exception_95"));

            // Subscribers run before the tool. If a handler sets Cancel, the tool still receives
            // the call and sees the flag already set.
            CancelableToolEventHandler eventHandler = (CancelableToolEventHandler)Events[EVENT_BEFORETOOLACTIVATE];
            if (null != eventHandler)
                eventHandler(this, e);

            // The tool is told after the subscribers, with the same cancelable argument, so it can
            // act on or change the Cancel value before the caller reads it.
            e.Tool.OnBeforeToolActivate(e);
        }
        #endregion //OnBeforeToolActivate

        #region OnBeforeToolDragBegin
        /// <summary>Raises the <seealso cref="UltraToolbarsManager.BeforeToolDragBegin"/> event.</summary>
        /// <param name="e">Event data</param>
        /// <seealso cref="CancelableToolEventArgs"/>
        /// <seealso cref="UltraToolbarsManager.BeforeToolDragBegin"/>
        protected virtual void OnBeforeToolDragBegin( CancelableToolEventArgs e )
        {
            if (null == e)
                throw new ArgumentException(Shared.SR.GetString("LE_V2_Exception_95"));

            // Drag begin is cancelable but reaches subscribers only; no tool is notified from
            // here.
            CancelableToolEventHandler eventHandler = (CancelableToolEventHandler)Events[EVENT_BEFORETOOLDRAGBEGIN];
            if (null != eventHandler)
                eventHandler(this, e);
        }
        #endregion //OnBeforeToolDragBegin

        #region OnBeforeToolDropdown
        /// <summary>Raises the BeforeToolDropdown event.</summary>
        /// <param name="e">Event arguments</param>
        /// <seealso cref="BeforeToolDropdownEventArgs"/>
        /// <seealso cref="UltraToolbarsManager.BeforeToolDropdown"/>
        protected virtual void OnBeforeToolDropdown( BeforeToolDropdownEventArgs e )
        {
            if (null == e)
                throw new ArgumentException(Shared.SR.GetString("LE_V2_Exception_95"));

            // The order is subscribers first, then the tool, with the same argument object shared
            // between them.
            BeforeToolDropdownEventHandler eventHandler = (BeforeToolDropdownEventHandler)Events[EVENT_BEFORETOOLDROPDOWN];
            if (null != eventHandler)
                eventHandler(this, e);

            // The tool's own before-drop-down handler runs last, so its view of the argument
            // includes every subscriber's changes.
            e.Tool.OnBeforeToolDropdown(e);
        }
        #endregion //OnBeforeToolDropdown

        #region OnBeforeToolbarListDropdown
        /// <summary>Raises the BeforeToolbarListDropdown event.</summary>
        /// <param name="e">Event arguments</param>
        /// <seealso cref="BeforeToolbarListDropdownEventArgs"/>
        /// <seealso cref="UltraToolbarsManager.BeforeToolbarListDropdown"/>
        protected virtual void OnBeforeToolbarListDropdown( BeforeToolbarListDropdownEventArgs e )
        {
            if (null == e)
                throw new ArgumentException(Shared.SR.GetString("LE_V2_Exception_95"));

            // Toolbar list drop-down is not tool-specific, so nothing is forwarded beyond the
            // subscribers.
            BeforeToolbarListDropdownEventHandler eventHandler = (BeforeToolbarListDropdownEventHandler)Events[EVENT_BEFORETOOLBARLISTDROPDOWN];
            if (null != eventHandler)
                eventHandler(this, e);
        }
        #endregion //OnBeforeToolbarListDropdown

        #region OnBeforeToolbarReset
        /// <summary>Raises the BeforeToolbarReset event.</summary>
        /// <param name="e">Event arguments</param>
        /// <seealso cref="CancelableToolbarEventArgs"/>
        /// <seealso cref="UltraToolbarsManager.BeforeToolbarReset"/>
        protected virtual void OnBeforeToolbarReset( CancelableToolbarEventArgs e )
        {
            if (null == e)
                throw new ArgumentException(Shared.SR.GetString("LE_V2_Exception_95"));

            // Cancelable per toolbar; the matching after notice is OnAfterToolbarReset.
            CancelableToolbarEventHandler eventHandler = (CancelableToolbarEventHandler)Events[EVENT_BEFORETOOLBARRESET];
            if (null != eventHandler)
                eventHandler(this, e);
        }
        #endregion //OnBeforeToolbarReset

        #region OnBeforeToolEnterEditMode
        /// <summary>Raises the <seealso cref="UltraToolbarsManager.BeforeToolEnterEditMode"/> event.</summary>
        /// <param name="e">Event data</param>
        /// <seealso cref="BeforeToolEnterEditModeEventArgs"/>
        /// <seealso cref="UltraToolbarsManager.BeforeToolEnterEditMode"/>
        protected virtual void OnBeforeToolEnterEditMode( BeforeToolEnterEditModeEventArgs e )
        {
            if (null == e)
                throw new ArgumentException(Shared.SR.GetString("LE_V2_Exception_95"));

            // Subscribers can act on the argument before the tool handles its own entry into edit
            // mode.
            BeforeToolEnterEditModeEventHandler eventHandler = (BeforeToolEnterEditModeEventHandler)Events[EVENT_BEFORETOOLENTEREDITMODE];
            if (null != eventHandler)
                eventHandler(this, e);

            // This is reached even when there are no subscribers, so the tool always gets its
            // before-enter notice.
            e.Tool.OnBeforeToolEnterEditMode(e);
        }		
	    #endregion //OnBeforeToolEnterEditMode	
	
        #region OnBeforeToolExitEditMode
        /// <summary>Raises the <seealso cref="UltraToolbarsManager.BeforeToolExitEditMode"/> event.</summary>
        /// <param name="e">Event data</param>
        /// <seealso cref="BeforeToolExitEditModeEventArgs"/>
        /// <seealso cref="UltraToolbarsManager.BeforeToolExitEditMode"/>
        protected virtual void OnBeforeToolExitEditMode( BeforeToolExitEditModeEventArgs e )
        {
            if (null == e)
                throw new ArgumentException(Shared.SR.GetString("LE_V2_Exception_95"));

            // Subscribers first, then the tool, as for entry into edit mode.
            BeforeToolExitEditModeEventHandler eventHandler = (BeforeToolExitEditModeEventHandler)Events[EVENT_BEFORETOOLEXITEDITMODE];
            if (null != eventHandler)
                eventHandler(this, e);

            // The tool sees the argument only after every subscriber has run.
            e.Tool.OnBeforeToolExitEditMode(e);
        }		
	    #endregion //OnBeforeToolExitEditMode

        #region OnDesignerHostTransactionClose
        /// <summary>This may happen after a transaction is closed.</summary>
        /// <param name="sender">Sender</param>
        /// <param name="e">Event arguments</param>
        private void OnDesignerHostTransactionClose( object sender, System.ComponentModel.Design.DesignerTransactionCloseEventArgs e )
        {
            // if the transaction wasn't committed, then we don't have to do anything
            if (!e.TransactionCommitted)
                return;

            // if dockWithinContainer doesn't exist, then we don't have to do anything
            if (dockWithinContainer == null)
                return;

            // iterate through all the child dock areas within the dock within container
            // and set their toolbars managers
            foreach (Control c in dockWithinContainer.Controls)
            {
                // Controls in the container that are not dock areas become null here and are
                // skipped.
                UltraToolbarsDockArea dockArea = c as UltraToolbarsDockArea;

                // A manager is assigned only to dock areas that have none, so a dock area already
                // bound to another manager keeps it.
                if (dockArea != null && dockArea.ToolbarsManager == null)
                    dockArea.ToolbarsManager = this;

                // we need to dirty all the dock areas, because when a user changes the BackgroundImage
                // or BackgroundImageStretched properties, we need to set these dirty with the ToolbarsManager
                this.DirtyAllElements();
            }
                
        }
        #endregion //OnDesignerHostTransactionClose

        #region OnDesignerHostTransactionClosing
        /// <summary>This happens before a transaction is closed.</summary>
        /// <param name="sender">Sender</param>
        /// <param name="e">Event arguments</param>
        private void OnDesignerHostTransactionClosing( object sender, System.ComponentModel.Design.DesignerTransactionCloseEventArgs e )
        {
        }
        #endregion //OnDesignerHostTransactionClosing

        #region OnGalleryToolActiveItemChange
        /// <summary>
        /// Raises the <see cref="GalleryToolActiveItemChange"/> event.
        /// </summary>
        /// <param name="e">An <see cref="GalleryToolItemEventArgs"/> containing the event data.</param>
        protected internal virtual void OnGalleryToolActiveItemChange(GalleryToolItemEventArgs e)
        {
            // The null test guards the dereference of e.GalleryTool further down.
            if (null == e)
                throw new ArgumentException(Shared.SR.GetString("LE_V2_Exception_95"));

            // Gallery notices follow the same order as tool notices: subscribers first, then the
            // gallery tool.
            GalleryToolItemEventHandler eventHandler = (GalleryToolItemEventHandler)Events[EVENT_GALLERYTOOLACTIVEITEMCHANGE];
            if (null != eventHandler)
                eventHandler(this, e);

            // This forwards the notice to the gallery tool carried by the argument, not to e.Tool.
            e.GalleryTool.OnGalleryToolActiveItemChange(e);
        }
        #endregion OnGalleryToolActiveItemChange

        #region OnGalleryToolFilterChange
        /// <summary>
        /// Raises the <see cref="GalleryToolFilterChange"/> event.
        /// </summary>
        /// <param name="e">An <see cref="GalleryToolFilterChangeEventArgs"/> containing the event data.</param>
        protected internal virtual void OnGalleryToolFilterChange(GalleryToolFilterChangeEventArgs e)
        {
            if (null == e)
                throw new ArgumentException(Shared.SR.GetString("LE_V2_Exception_95"));

            // Subscribers see the filter change before the gallery tool applies its own handling.
            GalleryToolFilterChangeEventHandler eventHandler = (GalleryToolFilterChangeEventHandler)Events[EVENT_GALLERYTOOLFILTERCHANGE];
            if (null != eventHandler)
                eventHandler(this, e);

            // The gallery tool is notified even when nobody has subscribed.
            e.GalleryTool.OnGalleryToolFilterChange(e);
        }
        #endregion OnGalleryToolFilterChange

        #region OnGalleryToolItemClick
        /// <summary>
        /// Raises the <see cref="GalleryToolItemClick"/> event.
        /// </summary>
        /// <param name="e">An <see cref="GalleryToolItemEventArgs"/> containing the event data.</param>
        protected internal virtual void OnGalleryToolItemClick(GalleryToolItemEventArgs e)
        {
            if (null == e)
                throw new ArgumentException(Shared.SR.GetString("LE_V2_Exception_95"));

            // Item click reaches subscribers first and the gallery tool second, through the same
            // argument object.
            GalleryToolItemEventHandler eventHandler = (GalleryToolItemEventHandler)Events[EVENT_GALLERYTOOLITEMCLICK];
            if (null != eventHandler)
                eventHandler(this, e);

            // The gallery tool's item-click logic runs after the application's handlers.
            e.GalleryTool.OnGalleryToolItemClick(e);
        }
        #endregion OnGalleryToolItemClick	

		#region OnProcessEscapeKey
		/// <summary>
		/// Called when the manager needs to cancel the last action due to a User "Escape" key press.
		/// </summary>
		protected virtual void OnProcessEscapeKey()
		{
			// No default implementation.
		}
		#endregion // OnProcessEscapeKey

		#region OnQuickAccessToolbarModified
        /// <summary>
        /// Raised when the <b>QuickAccessToolbar</b> is modified by the end user.
        /// </summary>
        /// <param name="e">Event Data.</param>
        /// <seealso cref="QuickAccessToolbar"/>
        /// <seealso cref="QuickAccessToolbarModifiedEventArgs"/>
        /// <seealso cref="UltraToolbarsManager.QuickAccessToolbarModified"/>
        protected virtual void OnQuickAccessToolbarModified(QuickAccessToolbarModifiedEventArgs e)
        {
            if (null == e)
                throw new ArgumentException(Shared.SR.GetString("LE_V2_Exception_95"));

            // This only notifies subscribers; by this point the toolbar has already been modified.
            QuickAccessToolbarModifiedEventHandler eventHandler = (QuickAccessToolbarModifiedEventHandler)Events[EVENT_QUICKACCESSTOOLBARMODIFIED];
            if (null != eventHandler)
                eventHandler(this, e);
        }
        #endregion //OnQuickAccessToolbarModified

        #region OnTaskPaneToolResize
        /// <summary>Raised after a TaskPaneTool is resized.</summary>
        /// <param name="e">Event data.</param>
        /// <seealso cref="TaskPaneToolResizeEventArgs"/>
        /// <seealso cref="TaskPaneTool.PreferredSizeAfterUserResize"/>
        /// <seealso cref="UltraToolbarsManager.TaskPaneToolResize"/>
        protected virtual void OnTaskPaneToolResize(TaskPaneToolResizeEventArgs e)
        {
            if (null == e)
                throw new ArgumentException(Shared.SR.GetString("LE_V2_Exception_95"));

            // Resize notices go to subscribers only. The size the user chose is carried by the
            // argument.
            TaskPaneToolResizeEventHandler eventHandler = (TaskPaneToolResizeEventHandler)Events[EVENT_TASKPANETOOLRESIZE];
            if (null != eventHandler)
                eventHandler(this, e);
        }
        #endregion //OnTaskPaneToolResize

        #region OnTearawayToolbarCreated
        /// <summary>Raises the TearawayToolbarCreated event</summary>
        /// <param name="e">An TearawayToolbarCreatedEventArgs containing the event data.</param>
        protected virtual void OnTearawayToolbarCreated(TearawayToolbarCreatedEventArgs e)
        {
            if (null == e)
                throw new ArgumentException(Shared.SR.GetString("LE_V2_Exception_95"));

            // Subscribers receive the new tearaway toolbar through the argument.
            TearawayToolbarCreatedEventHandler eventHandler = (TearawayToolbarCreatedEventHandler)Events[EVENT_TEARAWAYTOOLBARCREATED];
            if (null != eventHandler)
                eventHandler(this, e);
        }
		#endregion // OnTearawayToolbarCreated

        #region OnToolbarModified
        /// <summary>
        /// Raised when a toolbar is modified.
        /// </summary>
        /// <param name="e">An <see cref="ToolbarModifiedEventArgs"/> containing the event data.</param>
        protected virtual void OnToolbarModified(ToolbarModifiedEventArgs e)
        {
            if (null == e)
                throw new ArgumentException(Shared.SR.GetString("LE_V2_Exception_95"));

            // Subscribers only; the toolbar's change has already been applied.
            ToolbarModifiedEventHandler eventHandler = (ToolbarModifiedEventHandler)Events[EVENT_TOOLBARMODIFIED];
            if (null != eventHandler)
                eventHandler(this, e);
        }
        #endregion OnToolbarModified
        
		#region OnToolClick
		/// <summary>
		/// Raises the ToolClick event
		/// </summary>
		/// <param name="e">An ToolClickEventArgs containing the event data.</param>
		protected virtual void OnToolClick(ToolClickEventArgs e)
        {
            if (null == e)
                throw new ArgumentException(Shared.SR.GetString("LE_V2_Exception_95"));

            // Subscribers run before the tool's own click handling.
            ToolClickEventHandler eventHandler = (ToolClickEventHandler)Events[EVENT_TOOLCLICK];
			if (null != eventHandler)
				eventHandler(this, e);

            // The tool gets the click last, whether or not anyone subscribed.
            e.Tool.OnToolClick(e);
		}
		#endregion // OnToolClick

		#region OnToolDoubleClick
		/// <summary>
		/// Raises the ToolDoubleClick event
		/// </summary>
		/// <param name="e">An ToolEventArgs containing the event data.</param>
		protected virtual void OnToolDoubleClick(ToolEventArgs e)
        {
            if (null == e)
                throw new ArgumentException(Shared.SR.GetString("LE_V2_Exception_95"));

            // Double-click follows the same subscribers-then-tool order as a single click.
            ToolEventHandler eventHandler = (ToolEventHandler)Events[EVENT_TOOLDOUBLECLICK];
			if (null != eventHandler)
				eventHandler(this, e);

	        // The tool is notified after the subscribers.
	        e.Tool.OnToolDoubleClick(e);
		}
		#endregion // OnToolDoubleClick

        #region OnToolEditError
        /// <summary>
        /// Raised when an error occurs while trying to edit a tool's value.
        /// </summary>
        /// <param name="e">Event data</param>
        protected virtual void OnToolEditError(ToolEditErrorEventArgs e)
        {
            if (null == e)
                throw new ArgumentException(Shared.SR.GetString("LE_V2_Exception_95"));

            // Subscribers see the edit error first, and the tool then receives the same argument.
            ToolEditErrorEventHandler eventHandler = (ToolEditErrorEventHandler)Events[EVENT_TOOLEDITERROR];
            if (null != eventHandler)
                eventHandler(this, e);

            // The tool's error handling runs after the application's.
            e.Tool.OnToolEditError(e);
        }
        #endregion OnToolEditError

        #region OnToolKeyDown
        /// <summary>Raises the ToolKeyDown event</summary>
        /// <param name="e">Event arguments</param>
        /// <seealso cref="ToolKeyEventArgs"/>
        /// <seealso cref="UltraToolbarsManager.ToolKeyDown"/>
        protected virtual void OnToolKeyDown( ToolKeyEventArgs e )
        {
            if (null == e)
                throw new ArgumentException(Shared.SR.GetString("LE_V2_Exception_95"));

            // Key notices follow the subscribers-then-tool order, sharing one argument object.
            ToolKeyEventHandler eventHandler = (ToolKeyEventHandler)Events[EVENT_TOOLKEYDOWN];
            if (null != eventHandler)
                eventHandler(this, e);

            // The tool handles the key after the subscribers.
            e.Tool.OnToolKeyDown(e);
        }
        #endregion //OnToolKeyDown

        #region OnToolKeyPress
        /// <summary>
        /// Raises the <see cref="ToolKeyPress"/> event.
        /// </summary>
        /// <param name="e">
        /// A <see cref="ToolKeyPressEventArgs"/> that contains the event data.
        /// </param>
        /// <seealso cref="ToolKeyPress"/>
        protected virtual void OnToolKeyPress(ToolKeyPressEventArgs e)
        {
            if (null == e)
                throw new ArgumentException(Shared.SR.GetString("LE_V2_Exception_95"));

            // Key press is dispatched to subscribers before the tool.
            ToolKeyPressEventHandler eventHandler = (ToolKeyPressEventHandler)Events[EVENT_TOOLKEYPRESS];
            if (null != eventHandler)
                eventHandler(this, e);

            // The tool receives the key press last.
            e.Tool.OnToolKeyPress(e);
        }
        #endregion //OnToolKeyPress

        #region OnToolKeyUp
        /// <summary>Raises the ToolKeyUp event</summary>
        /// <param name="e">Event arguments</param>
        /// <seealso cref="ToolKeyEventArgs"/>
        /// <seealso cref="UltraToolbarsManager.ToolKeyUp"/>
        protected virtual void OnToolKeyUp( ToolKeyEventArgs e )
        {
            if (null == e)
                throw new ArgumentException(Shared.SR.GetString("LE_V2_Exception_95"));

            // Key up uses the same order as key down.
            ToolKeyEventHandler eventHandler = (ToolKeyEventHandler)Events[EVENT_TOOLKEYUP];
            if (null != eventHandler)
                eventHandler(this, e);

            // The tool handles key up after the subscribers.
            e.Tool.OnToolKeyUp(e);
        }
        #endregion //OnToolKeyUp

        #region OnToolValueChanged
        /// <summary>Raises the ToolValueChanged event</summary>
        /// <param name="e">Event arguments</param>
        /// <seealso cref="ToolEventArgs"/>
        /// <seealso cref="UltraToolbarsManager.ToolValueChanged"/>
        protected virtual void OnToolValueChanged( ToolEventArgs e )
        {
            // The tooltip is hidden before the null test, so it is hidden even when the call then
            // throws. When there is an MDI parent manager, its tooltip is the one hidden rather
            // than this manager's.
            if (null != this.MdiParentManagerInternal)
                this.MdiParentManagerInternal.HideToolTip();
            else
                this.HideToolTip();

            // Unlike the other methods, this null test comes after the tooltip work.
            if (null == e)
                throw new ArgumentException(Shared.SR.GetString("LE_V2_Exception_95"));

            // Subscribers run first and the tool second, as for the other tool notices.
            ToolEventHandler eventHandler = (ToolEventHandler)Events[EVENT_TOOLVALUECHANGED];
            if (null != eventHandler)
                eventHandler(this, e);

            // The tool is notified of its new value after the subscribers.
            e.Tool.OnToolValueChanged(e);
        }
		#endregion //OnToolValueChanged

        #region OnBeforeApplicationMenu2010Displayed
        /// <summary>
        /// Raises the  <see cref="BeforeApplicationMenu2010Displayed"/> event
        /// </summary>
        /// <param name="e"><see cref="BeforeApplicationMenu2010DisplayedEventArgs"/> that contains the event data.</param>
        /// <seealso cref="BeforeApplicationMenu2010DisplayedEventArgs"/>
        /// <seealso cref="UltraToolbarsManager.BeforeApplicationMenu2010Displayed"/>
        protected virtual void OnBeforeApplicationMenu2010Displayed(BeforeApplicationMenu2010DisplayedEventArgs e)
        {
            if (null == e)
                throw new ArgumentException(Shared.SR.GetString("LE_V2_Exception_95"));

            // Subscribers get the argument before the menu is shown.
            BeforeApplicationMenu2010DisplayedEventHandler eventHandler = (BeforeApplicationMenu2010DisplayedEventHandler)Events[EVENT_BEFOREAPPLICATIONMENU2010DISPLAYED];
            if (null != eventHandler)
                eventHandler(this, e);
        }
        #endregion

        #region OnAfterApplicationMenu2010Displayed
        /// <summary>
        /// Raises the <see cref="AfterApplicationMenu2010Displayed"/> event
        /// </summary>
        /// <param name="e"><see cref="System.EventArgs"/> that contains the event data.</param>
        /// <seealso cref="UltraToolbarsManager.AfterApplicationMenu2010Displayed"/>
        protected virtual void OnAfterApplicationMenu2010Displayed(System.EventArgs e)
        {
            if (null == e)
                throw new ArgumentException(Shared.SR.GetString("LE_V2_Exception_95"));

            // The argument carries no data beyond EventArgs, but a null value is still rejected
            // above.
            System.EventHandler eventHandler = (System.EventHandler)Events[EVENT_AFTERAPPLICATIONMENU2010DISPLAYED];
            if (null != eventHandler)
                eventHandler(this, e);
        }
        #endregion

        #region OnAfterApplicationMenu2010Closed
        /// <summary>
        /// Raises the <see cref="AfterApplicationMenu2010Closed"/> event
        /// </summary>
        /// <param name="e"><see cref="System.EventArgs"/> that contains the event data.</param>
        /// <seealso cref="UltraToolbarsManager.AfterApplicationMenu2010Closed"/>
        protected virtual void OnAfterApplicationMenu2010Closed(System.EventArgs e)
        {
            if (null == e)
                throw new ArgumentException(Shared.SR.GetString("LE_V2_Exception_95"));

            // Closed and displayed use separate keys, even though both use System.EventHandler.
            System.EventHandler eventHandler = (System.EventHandler)Events[EVENT_AFTERAPPLICATIONMENU2010CLOSED];
            if (null != eventHandler)
                eventHandler(this, e);
        }
        #endregion

        #region OnBeforeApplicationMenu2010Closed
        /// <summary>
        /// Raises the <see cref="BeforeApplicationMenu2010Closed"/> event
        /// </summary>
        /// <param name="e"><see cref="BeforeApplicationMenu2010ClosedEventArgs"/> that contains the event data.</param>
        /// <seealso cref="UltraToolbarsManager.BeforeApplicationMenu2010Closed"/>
        protected virtual void OnBeforeApplicationMenu2010Closed(BeforeApplicationMenu2010ClosedEventArgs e)
        {
            if (null == e)
                throw new ArgumentException(Shared.SR.GetString("LE_V2_Exception_95"));

            // Subscribers get the argument before the menu closes, and the caller reads it
            // afterwards.
            BeforeApplicationMenu2010ClosedEventHandler eventHandler = (BeforeApplicationMenu2010ClosedEventHandler)Events[EVENT_BEFOREAPPLICATIONMENU2010CLOSED];
            if (null != eventHandler)
                eventHandler(this, e);
        } 
        #endregion

        #region OnBeforeRibbonCustomizationDialogDisplayed
        /// <summary>
        /// Raises the BeforeRibbonCustomizationDialogDisplayed event
        /// </summary>
        /// <param name="e">An BeforeRibbonCustomizationDialogDisplayedEventArgs containing the event data.</param>
        protected virtual void OnBeforeRibbonCustomizationDialogDisplayed(BeforeRibbonCustomizationDialogDisplayedEventArgs e)
        {
            if (null == e)
                throw new ArgumentException(Shared.SR.GetString("LE_V2_Exception_95"));

            // Only subscribers are notified before the customization dialog is displayed.
            BeforeRibbonCustomizationDialogDisplayedEventHandler eventHandler = (BeforeRibbonCustomizationDialogDisplayedEventHandler)Events[EVENT_BEFORERIBBONCUSTOMIZATIONDIALOGDISPLAYED];

            if (null != eventHandler)
                eventHandler(this, e);
        }
        #endregion OnBeforeRibbonCustomizationDialogDisplayed

        #region OnAfterRibbonCustomizationDialogClosed
        /// <summary>
        /// Raises the AfterRibbonCustomizationDialogClosed event
        /// </summary>
        /// <param name="e">An AfterRibbonCustomizationDialogClosedEventArgs containing the event data.</param>
        protected virtual void OnAfterRibbonCustomizationDialogClosed( AfterRibbonCustomizationDialogClosedEventArgs e )
        {
            if (null == e)
                throw new ArgumentException(Shared.SR.GetString("LE_V2_Exception_95"));

            // Only subscribers are notified after the dialog closes.
            AfterRibbonCustomizationDialogClosedEventHandler eventHandler = (AfterRibbonCustomizationDialogClosedEventHandler)Events[EVENT_AFTERRIBBONCUSTOMIZATIONDIALOGCLOSED];
            
            if (null != eventHandler)
                eventHandler(this, e);
        }
        #endregion OnAfterRibbonCustomizationDialogClosed		

		#region OnLoadHelperComplete
		/// <summary>
		/// This event is not raised.
		/// </summary>
		/// <param name="e">Empty event arg.</param>
		[EditorBrowsable(EditorBrowsableState.Never)]
		protected virtual void OnLoadHelperComplete(EventArgs e)
		{
			// Although the summary says this event is not raised, calling this method still
			// rejects a null argument and invokes any subscribers.
			if (null == e)
				throw new ArgumentException(Shared.SR.GetString("LE_V2_Exception_95"));

			EventHandler eventHandler = (EventHandler)Events[EVENT_LOADHELPERCOMPLETE];
			if (null != eventHandler)
				eventHandler(this, e);
		}
		#endregion OnLoadHelperComplete

		#region OnRestored
		/// <summary>
		/// This event is not raised.
		/// </summary>
		/// <param name="e">Empty event arg.</param>
		[EditorBrowsable(EditorBrowsableState.Never)]
		protected virtual void OnRestored(EventArgs e)
		{
			if (null == e)
				throw new ArgumentException(Shared.SR.GetString("LE_V2_Exception_95"));

			// This behaves like OnLoadHelperComplete: if it is called, subscribers run despite the
			// summary.
			EventHandler eventHandler = (EventHandler)Events[EVENT_RESTORED];
			if (null != eventHandler)
				eventHandler(this, e);
		}
		#endregion OnRestored
    
		#region AfterComponentReset

		/// <summary>
		/// Occurs after the component has been reset.
		/// </summary>
		[LocalizedDescription("LD_UltraToolbarsManager_E_AfterComponentReset")]
		public event EventHandler AfterComponentReset
		{
			// Subscriptions are kept in the shared Events list under this key rather than in a
			// field, so there is no per-event storage when nobody subscribes.
			add
			{
				this.Events.AddHandler(EVENT_AFTERCOMPONENTRESET, value);
			}
			// Removing a handler that was never added leaves the list unchanged.
			remove
			{
				this.Events.RemoveHandler(EVENT_AFTERCOMPONENTRESET, value);
			}
		}
		#endregion //AfterComponentReset	
    
		#region AfterCustomizeDialogClosed

		/// <summary>
		/// Occurs after the 'customization' dialog is closed.
		/// </summary>
		[LocalizedDescription("LD_UltraToolbarsManager_E_AfterCustomizeDialogClosed")]
		public event EventHandler AfterCustomizeDialogClosed
		{
			add
			{
				this.Events.AddHandler(EVENT_AFTERCUSTOMIZEDIALOGCLOSED, value);
			}
			remove
			{
				this.Events.RemoveHandler(EVENT_AFTERCUSTOMIZEDIALOGCLOSED, value);
			}
		}
		#endregion //AfterCustomizeDialogClosed		
	
		#region AfterFileMenuCloseUp

		/// <summary>
		/// Occurs after the FileMenu dropdown has been closed.
		/// </summary>
		[LocalizedDescription("LD_MouseHookEventArgs_E_AfterApplicationMenuCloseUp")]
		public event EventHandler AfterApplicationMenuCloseUp
		{
			// AfterApplicationMenuCloseUp is stored under the FILEMENU close-up key. Any code that
			// raises it has to look up the same key.
			add
			{
				this.Events.AddHandler(EVENT_AFTERFILEMENUCLOSEUP, value);
			}
			remove
			{
				this.Events.RemoveHandler(EVENT_AFTERFILEMENUCLOSEUP, value);
			}
		}

		#endregion //AfterFileMenuCloseUp
	
		#region AfterFileMenuDropDown

		/// <summary>
		/// Occurs after the FileMenu is displayed.
		/// </summary>
		[LocalizedDescription("LD_MouseHookEventArgs_E_AfterApplicationMenuDropDown")]
		public event EventHandler AfterApplicationMenuDropDown
		{
			// AfterApplicationMenuDropDown uses the FILEMENU drop-down key, which is distinct from
			// the before key read in OnBeforeApplicationMenuDropDown.
			add
			{
				this.Events.AddHandler(EVENT_AFTERFILEMENUDROPDOWN, value);
			}
			remove
			{
				this.Events.RemoveHandler(EVENT_AFTERFILEMENUDROPDOWN, value);
			}
		}

		#endregion //AfterFileMenuDropDown	
		#region AfterMiniToolbarHidden

		/// <summary>
		/// Occurs after the mini-toolbar for the active text box editor is hidden.
		/// </summary>
		[LocalizedDescription("LD_UltraToolbarsManager_E_AfterMiniToolbarHidden")]
		public event Infragistics.Win.UltraWinToolbars.AfterMiniToolbarHiddenEventHandler AfterMiniToolbarHidden
		{
			// The handler is stored under its own key. Whatever raises this event must cast the
			// stored delegate to AfterMiniToolbarHiddenEventHandler.
			add
			{
				this.Events.AddHandler(EVENT_AFTERMINITOOLBARHIDDEN, value);
			}
			remove
			{
				this.Events.RemoveHandler(EVENT_AFTERMINITOOLBARHIDDEN, value);
			}
		}
	
		#endregion AfterMiniToolbarHidden		
	}
    #endregion //UltraToolbarsManager
}
