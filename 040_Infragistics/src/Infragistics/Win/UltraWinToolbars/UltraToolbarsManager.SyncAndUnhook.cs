#region Using directives
using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Windows.Forms;
using Infragistics.Shared;
using IntPtr = System.IntPtr;
using Infragistics.Shared.Serialization;
using Infragistics.Win.UltraWinToolbars.Design;
using System.Drawing;
using System.Reflection;
using System.Configuration;
#endregion Using directives
namespace Infragistics.Win.UltraWinToolbars
{
	#region UltraToolbarsManager
    /// <summary>
    /// Control which provides a central UI. This control is responsible for the display and the positioning of its associated toolbars.
    /// </summary>
    public partial class UltraToolbarsManager : UltraComponentControlManagerBase,
	    Infragistics.Shared.IUltraLicensedComponent,
	    ISupportInitialize,
		IToolsCollectionOwner, 
		System.ComponentModel.IExtenderProvider,
		IMessageFilter,
		IImageListProvider,
		IPopupItemProvider,
		IToolbarsManager,
		Infragistics.Shared.Serialization.ICodeDomSerializableEX,
		IValidatorClient,
	    System.Configuration.IPersistComponentSettings, IHandleUserPreferenceChanged 
    {
		#region NonPublic Properties/Methods

		#region ShowFloatingWindows

		/// <summary>
		/// Shows or hides every floating toolbar window. A show request may be turned into a hide
		/// by the MDI, design mode, window state and active form checks below. Reentrant calls are
		/// ignored.
		/// </summary>
		private void ShowFloatingWindows( bool show )
		{
			if (this.showingFloatingWindows)
				return;

			bool modal = false;

			if (show)
			{
				// Only show the floating windows if there is no mdi
				// parent manager.
				if (this.mdiParentManager != null)
				{
					// With an MDI parent manager the floating windows are always hidden, even when
					// the caller asked to show them.
					show = false;
				}
				else if (!this.DesignMode)
				{
					// Outside design mode the windows are shown only when the form is not
					// minimized and is the active form; when a form is found its Visible state
					// must also be true.
					show = this.FormWindowState != FormWindowState.Minimized && this.IsFormActiveInternal;

					Form target = this.FindForm();
					if (target != null)
					{
						if (show)
							show = target.Visible;
						modal = target.Modal;
					}
				}
			}

			// The flag is set before the loop so a nested call raised while windows are being
			// shown or hidden returns at the top instead of walking the same collection again. It
			// is cleared in the finally block whatever the loop does.
			this.showingFloatingWindows = show;

			try
			{
				if (this.floatingWindows != null)
				{
				    foreach ( FloatingToolbarWindowBase floatingWindow in this.floatingWindows )
				    {
						if (show)
						{
							// The floating toolbar windows are created in the hidden state
							// so they are shown non-activatingly so they do not steal focus.
							if (this.floatingWindowBeingDragged != floatingWindow)
							{
								// For modal forms, toggling the Enabled state while the window is
								// hidden changes an internal form state such that the window will
								// not be closed once it is shown.
								if (!floatingWindow.Visible && modal)
								{
								    // Toggling Enabled only while the window is still hidden and
								    // the form is modal; a window that is already visible is left
								    // alone.
								    floatingWindow.Enabled = false;
								    floatingWindow.Enabled = true;
								}

								// A floating window being dragged is skipped so showing it again
								// does not disturb the drag in progress.
								floatingWindow.ShowNoActivate();
							}
						}
						else
						{
							// Close any open submenus when hiding the floating windows since
							// they are owned by the main form and could otherwise stay open.
							// 
							floatingWindow.Toolbar.CancelPendingSubmenuDropDowns( );
							// Submenus are closed before the window is hidden so none stay open
							// without a visible owner toolbar.
							floatingWindow.Toolbar.CloseOpenSubmenuTools( null );

							floatingWindow.Visible = false;
						}
				    }
				}
			}
			finally
			{
				this.showingFloatingWindows = false;

				// Runs after the flag is reset so the fade timer sees the final visibility of the
				// windows.
				this.CheckFloatingToolbarFadeTimerState( );
			}
		}
		
		#endregion // ShowFloatingWindows	
            
        #region SyncAssociatedObjectsEnabledState

		/// <summary>
		/// Sets the Enabled property of the dock areas and the floating windows to the enabled state of this component
		/// </summary>
        private void SyncAssociatedObjectsEnabledState()
        {
			// The cached value is stored even when there is no container, so it stays current
			// before the dock areas exist.
			this.isEnabled = this.Enabled;

			if ( null == this.dockWithinContainer )
				return;

			// Layout is suspended while the four dock areas change so the container lays out once,
			// when ResumeLayout(true) runs in the finally block.
			this.dockWithinContainer.SuspendLayout( );

			try
			{
				// The dock areas array always holds four slots, one per docked edge; empty slots
				// are skipped.
				for ( int i = 0; i < 4; i++ )
				{
					if (this.dockAreas[i] != null)
					    this.dockAreas[i].Enabled = this.Enabled;
				}

				this.DirtyAllElements();
			}
			finally
			{
				this.dockWithinContainer.ResumeLayout(true);
			}

			if (this.floatingWindows != null)
			{
				// Floating windows are updated outside the layout suspension because they are not
				// children of the container.
				foreach (FloatingToolbarWindowBase floatingWindow in this.floatingWindows)
					floatingWindow.Enabled = this.Enabled;
			}
        }
        #endregion // SyncAssociatedObjectsEnabledState

		#region SyncAssociatedObjectsVisibleState

		/// <summary>
		/// The dock areas follow the component's Visible state; the floating windows follow it too,
		/// through the same checks ShowFloatingWindows applies to a show request.
		/// </summary>
		internal void SyncAssociatedObjectsVisibleState()
		{
			if ( null == this.dockWithinContainer )
				return;
			
			this.dockWithinContainer.SuspendLayout();

			try
			{
				for ( int i = 0; i < 4; i++ )
				{
					if (this.dockAreas[i] != null)
						this.dockAreas[i].Visible = this.Visible;
				}
			}
			finally
			{
				this.dockWithinContainer.ResumeLayout(true);
			}

			// Called even when no dock area changed, so floating windows hide or show with the
			// component.
			this.ShowFloatingWindows( this.Visible );
		}
		#endregion // SyncAssociatedObjectsVisibleState

		#region ToggleFirstMenuItemFocus

		/// <summary>
		/// Moves focus to or away from the first menu item, as the menu key does. Returns false
		/// when a popup is open or there is no menu to activate, so the key can be handled
		/// elsewhere.
		/// </summary>
		private bool ToggleFirstMenuItemFocus( )
		{
			if ( this.CurrentPopupControl != null )
				return false;

            // A visible ribbon takes the menu key over the toolbars.
            if (this.HasRibbon && this.Ribbon.VisibleResolved)
            {
                this.Ribbon.ToggleItemWithFocus();

                return true;
            }

			UltraToolbar toolbarToUse;
			ToolBase firstMenuToActivate = this.GetToolbarToolToActivate( out toolbarToUse );

			if ( null == firstMenuToActivate )
				return false;

			ToolBase activeTool = this.ActiveTool;

			// Pressing the key again while the first menu is already active clears the active
			// tool, so the key acts as a toggle.
			if ( firstMenuToActivate == activeTool )
			{
				// Also reset the tool owner with capture since it may have
				// been set when the menu key was pressed.
				// 
				this.ToolOwnerWithCapture = null;
				this.InternalSetActiveTool( null, false, false );
			}
			else
			{
				// Turn off the toolbar's AutoDropDownMode and set the tool owner
				// with capture so it can be reset if something else takes the capture.
				// 
				toolbarToUse.AutoDropDownMode = false;
				this.ToolOwnerWithCapture = toolbarToUse;

				this.InternalSetActiveTool( firstMenuToActivate, true, false );
			}
            
			return true;
		}
		#endregion // ToggleFirstMenuItemFocus

		#region ToggleFloatingWindowEnabledSettings

		/// <summary>
		/// Turns each floating window off and on again. An empty or null collection does nothing.
		/// </summary>
		private void ToggleFloatingWindowEnabledSettings( )
		{
			if ( null != this.floatingWindows && this.floatingWindows.Count > 0 )
			{
				foreach ( FloatingToolbarWindowBase floatingWdw in this.floatingWindows )
				{
					floatingWdw.Enabled = false;
					floatingWdw.Enabled = true;
				}
			}
		}
		#endregion // ToggleFloatingWindowEnabledSettings

         #region ToolTipDisplayModeDelayTimerExpired

		private void ToolTipDisplayModeDelayTimerExpired( object source, EventArgs e )
		{
			// A tick that arrives after the timer was stopped is ignored.
			if ( false == this.ToolTipDisplayModeDelayTimer.Enabled )
				return;

			this.ToolTipDisplayModeDelayTimer.Enabled = false;

            // If the tool we are currently showing ToolTips for still supports ToolTips, continue in immediate mode.
            // Otherwise, turn immediate mode off.
            ToolBase toolUnderPoint = this.ToolFromPoint( Control.MousePosition );

            // Immediate tooltip mode stays on while the mouse remains over a tool that still shows
            // tooltips. The timer stays stopped either way.
            if ( toolUnderPoint != null && toolUnderPoint.ShouldDisplayToolTip )
                return;

			this.immediateToolTipDisplayMode = false;
			this.HideToolTip(true);
		}
		#endregion // ToolTipDisplayModeDelayTimerExpired

		#region TransferToolbarDragMouseCapture

		// The user can click on a dockarea other than the one where the toolbar
		// is being dragged and since that dockarea will have capture, it will not notify the
		// uielement. We should transfer the capture to the dockarea under the mouse so it will
		// notify the original dockarea's element.
		//
		private void TransferToolbarDragMouseCapture(UltraToolbarsDockArea dockAreaUnderMouse)
		{
			// Capture is handed over only while a toolbar drag is in progress and the clicked dock
			// area holds capture.
			if ( null == dockAreaUnderMouse || 
				false == dockAreaUnderMouse.Capture || 
				null == this.ToolbarBeingDragged )
				return;

			// get the element associated with the dockarea that was clicked 
			// on while the there is a tool being dragged
			UltraToolbarsDockAreaUIElement uiDockAreaUnderMouse = dockAreaUnderMouse.ControlElement as UltraToolbarsDockAreaUIElement;

			// get the dockareas for this manager so we can find the
			// dockarea associated with the toolbar that was being dragged
			UltraToolbarsDockArea[] dockAreas = this.GetDockAreas();

			// The clicked area's element is told about every other dock area except its own, so
			// the element that started the drag can still be notified.
			for ( int i = 0; i < dockAreas.Length; i++ )
			{
				UltraToolbarsDockArea dockArea = dockAreas[i];

				// skip nulls (this shouldn't be null but just in case) or
				// the dockarea associated with the element that is now
				// having the capture
				if ( null == dockArea ||
					null == dockArea.ControlElement ||
					dockArea.ControlElement == uiDockAreaUnderMouse )
					continue;

				// transfer the mouse capture to the dockarea
				uiDockAreaUnderMouse.TransferToolbarDragCapture( 
					dockArea.ControlElement as UltraToolbarsDockAreaUIElement );
			}
		}
		#endregion // TransferToolbarDragMouseCapture	
    
		#region TryProcessShortcut

		/// <summary>
		/// Looks for a tool bound to the key in priority order and fires its action. Returns true
		/// only when a tool was found and the BeforeShortcutKeyProcessed event was not cancelled.
		/// </summary>
		private bool TryProcessShortcut( int keyCode, Keys modifierKeys )
		{
			// We should only react to shortcut keys if the form is active.
			//
			if ( false == this.IsFormActiveInternal )
				return false;

			ToolBase toolWithShortcut = null;

			SystemMenuTool sysMenuTool = this.SystemMenu;

			// The system menu tools take priority, followed by the tools
			// and then the merged tools.
			//
			if ( null != sysMenuTool )
			    toolWithShortcut = sysMenuTool.Tools.GetToolWithShortcut( keyCode, modifierKeys );

			// A shortcut on a system menu tool hides the same shortcut on a regular or merged
			// tool.
			if (toolWithShortcut == null)
                toolWithShortcut = this.Tools.GetToolWithShortcut(keyCode, modifierKeys);

			if ( null == toolWithShortcut && null != this.mergedTools )
				toolWithShortcut = this.mergedTools.GetToolWithShortcut( keyCode, modifierKeys );

			if ( toolWithShortcut != null )
			{
				// Don't process the shortcut while a popup is displayed.
				//
				if (this.PopupControls.Count > 0)
				{
					// We need to support shortcut keys in backstage view
					if (!(this.CurrentPopupControl is BackStageViewControl))
						return false;
				}

				// Handlers may cancel the shortcut; a cancelled shortcut returns false so the key
				// can still reach other handlers.
				BeforeShortcutKeyProcessedEventArgs e = new BeforeShortcutKeyProcessedEventArgs( toolWithShortcut );
				this.FireEvent( ToolbarEventIds.BeforeShortcutKeyProcessed, e );

				if ( !e.Cancel )
				{
					// Key tips are hidden first so they do not stay on screen after the tool runs.
					if (this.HasRibbon && this.Ribbon.VisibleResolved && this.Ribbon.HasKeyTipManager)
						this.Ribbon.KeyTipManager.HideKeyTips();

					toolWithShortcut.OnShortcutKeyPressed( );

					return true;
				}
			}

			return false;
		}
		#endregion // TryProcessShortcut
    
		#region UnhookActiveMdiChildEvents

		/// <summary>
		/// Removes the handlers from the tracked MDI child and clears the field, so a second call
		/// does nothing.
		/// </summary>
		private void UnhookActiveMdiChildEvents( )
		{
			if ( null != this.hookedActiveMdiChild )
			{
				this.hookedActiveMdiChild.Resize -= new EventHandler( this.OnActiveMdiChildResize );
				this.hookedActiveMdiChild.Disposed -= new EventHandler( this.OnActiveMdiChildDisposed );
				this.hookedActiveMdiChild.Closed -= new EventHandler( this.OnActiveMdiChildClosed );
				this.hookedActiveMdiChild.TextChanged -= new EventHandler( this.OnActiveMdiChildTextChanged );
				this.hookedActiveMdiChild = null;
			}
		}
        #endregion // UnhookActiveMdiChildEvents    
     
		#region UnhookComponentChangeService

		private void UnhookComponentChangeService()
		{
			// Without the hooked flag the handlers were never added and the service lookup is
			// skipped.
			if (false == this.hookedIntoComponentChangeService)
				return;

			IComponentChangeService changeService = 
				this.GetService( typeof( IComponentChangeService ) ) as  IComponentChangeService;

			if ( null != changeService )
			{
				// The flag is cleared only when the service is found; if the service is gone the
				// flag stays set and a later call can try again.
				this.hookedIntoComponentChangeService = false;
				changeService.ComponentRemoving -= new ComponentEventHandler( this.OnComponentRemoving );
				changeService.ComponentRename -= new ComponentRenameEventHandler( this.OnComponentRename );
				changeService.ComponentAdded -= new ComponentEventHandler( this.OnComponentAdded );
				changeService.ComponentChanged -= new ComponentChangedEventHandler( this.OnComponentChanged );
				changeService.ComponentChanging -= new ComponentChangingEventHandler( this.OnComponentChanging );
			}
		}
        #endregion // UnhookComponentChangeService    
     
        #region UnhookDesignerEvents

        private void UnhookDesignerEvents()
		{
			this.UnhookComponentChangeService( );
			this.UnhookDesignerHost();
		}
        #endregion // UnhookDesignerEvents
        
		#region UnhookDesignerHost

		private void UnhookDesignerHost()
		{
			if (this.DesignerHost != null)
			{
				this.DesignerHost.Activated       -= new EventHandler(this.OnDesignerHost_Activated);
				this.DesignerHost.Deactivated     -= new EventHandler(this.OnDesignerHost_Deactivated);
				this.DesignerHost.LoadComplete    -= new EventHandler(this.OnDesignerHost_LoadComplete);
			}
		}
        #endregion // UnhookDesignerHost
        
		#region UnhookDockAreas

		/// <summary>
		/// Detaches every dock area from this manager and empties its slot.
		/// </summary>
		private void UnhookDockAreas()
		{
			for (int i = 0; i < 4; i++)
			{
				UltraToolbarsDockArea dockArea = this.dockAreas[i];

				if (dockArea != null)
				{
					dockArea.ToolbarsManager = null;
					this.dockAreas[i] = null;
				}
			}
		}
        #endregion // UnhookDockAreas

		#region UnhookEditorEvents

        /// <summary>
        /// Removes every handler added to an embeddable editor; the dropdown handlers are removed
        /// only when the editor supports dropdowns.
        /// </summary>
        internal void UnhookEditorEvents(EmbeddableEditorBase editor)
		{
            editor.AfterEnterEditMode -= new EventHandler(this.OnEditor_AfterEnterEditMode);
            editor.AfterExitEditMode -= new EventHandler(this.OnEditor_AfterExitEditMode);
            editor.BeforeEnterEditMode -= new CancelEventHandler(this.OnEditor_BeforeEnterEditMode);
            editor.KeyDown -= new KeyEventHandler(this.OnEditor_KeyDown);
            editor.KeyPress -= new KeyPressEventHandler(this.OnEditor_KeyPress);
            editor.KeyUp -= new KeyEventHandler(this.OnEditor_KeyUp);
            editor.ValueChanged -= new EventHandler(this.OnEditor_ValueChanged);

			editor.BeforeExitEditMode -= new Infragistics.Win.BeforeExitEditModeEventHandler( this.OnEditor_BeforeExitEditMode	);

            //Unhook from the dropdown when the editor supports it
            if (editor.SupportsDropDown)
            {
                editor.BeforeDropDown -= new CancelEventHandler(this.OnEditor_BeforeDropDown);
                editor.AfterDropDown -= new EventHandler(this.OnEditor_AfterDropdown);
                editor.AfterCloseUp -= new EventHandler(this.OnEditor_AfterCloseup);

                editor.SelectionChanged -= new EventHandler(this.OnEditor_SelectionChanged);
            }
		}
		#endregion //UnhookEditorEvents

		#region UnhookFormEvents
		/// <summary>
		/// Removes every handler added to the hosting container, form or WPF window, then clears
		/// the tracked container.
		/// </summary>
		private void UnhookFormEvents()
		{
            if (this.onParentChangedForm != null)
            {
                this.onParentChangedForm.ParentChanged -= new EventHandler(this.OnFormParentChanged);
                this.onParentChangedForm = null;
            }

            // The container is read into a local so the handlers can still be removed after the
            // MDI parent events are released.
            ContainerControl cc = this.hookedContainerControl;
            this.UnhookMdiParentEvents();

			if ( null != this.dockWithinContainer )
			{
				this.dockWithinContainer.Resize -= new EventHandler( this.OnDockWithinContainerResized );
			}

			if (null != cc)
			{
				cc.Layout -= new LayoutEventHandler(this.OnFormLayout);
				cc.Move -= new EventHandler(this.OnFormMove);
				cc.Resize -= new EventHandler(this.OnFormResize);
				cc.Paint -= new System.Windows.Forms.PaintEventHandler(this.OnFormPaint);
				cc.ParentChanged -= new EventHandler( this.OnFormParentChanged );
				cc.PaddingChanged -= new EventHandler( this.OnFormPaddingChanged ); 

				// The SizeChanged event was hooked because the Layout event does
				// not fire when a control is docked and the size of the form changes.
				cc.SizeChanged -= new EventHandler( this.OnContainerSizeChanged ); 
			}

			Form cForm = cc as Form;
			if (null != cForm)
			{
                cForm.Activated -= new EventHandler(this.OnFormActivated);
				cForm.Closed -= new EventHandler(this.OnFormClosed);
                cForm.Deactivate -= new EventHandler(this.OnFormDeactivate);
				cForm.MdiChildActivate -= new EventHandler(this.OnFormMdiChildActivated);
				cForm.MenuStart -= new EventHandler(this.OnFormMenuStart);
				cForm.SizeChanged -= new EventHandler(this.OnFormSizeChanged);
				cForm.LocationChanged -= new EventHandler(this.OnFormLocationChanged);
                cForm.Disposed -= new EventHandler(this.OnFormDisposed);

				cForm.Load -= new EventHandler( this.OnModalFormLoad ); 
				
				cForm.TextChanged -= new EventHandler(this.OnFormTextChanged);

				// Reset the cached FormWindowState back to Normal when we unhook from the form.
				// 
				this.cachedFormWindowState = FormWindowState.Normal;
			}
				// Unhook from the events of a hosting WPF window when the
				// container is not actually a form.
			else if (null != cc)
			{
				// WPF window handlers were attached by reflection, so they are removed the same
				// way, by event and method name.
				object wpfWindow = WPFInteropUtilities.GetWpfWindow( cc );
				if (null != wpfWindow)
				{
					WPFInteropUtilities.RemoveEventHanderViaReflection(
						wpfWindow, "Activated", this, "OnFormActivated",
						BindingFlags.Instance | BindingFlags.NonPublic,
						new Type[] { typeof(object), typeof(EventArgs) },
						new ParameterModifier[0]);
					WPFInteropUtilities.RemoveEventHanderViaReflection(
						wpfWindow, "Closed", this, "OnFormClosed",
						BindingFlags.Instance | BindingFlags.NonPublic,
						new Type[] { typeof(object), typeof(EventArgs) },
						new ParameterModifier[0]);
					WPFInteropUtilities.RemoveEventHanderViaReflection(
						wpfWindow, "Deactivated", this, "OnFormDeactivate",
						BindingFlags.Instance | BindingFlags.NonPublic,
						new Type[] { typeof(object), typeof(EventArgs) },
						new ParameterModifier[0]);
					WPFInteropUtilities.RemoveEventHanderViaReflection(
						wpfWindow, "Loaded", this, "OnFormLoad",
						BindingFlags.Instance | BindingFlags.NonPublic,
						new Type[] { typeof(object), typeof(EventArgs) },
						new ParameterModifier[0]);
					WPFInteropUtilities.RemoveEventHanderViaReflection(
						wpfWindow, "LocationChanged", this, "OnFormLocationChanged",
						BindingFlags.Instance | BindingFlags.NonPublic,
						new Type[] { typeof(object), typeof(EventArgs) },
						new ParameterModifier[0]);
					WPFInteropUtilities.RemoveEventHanderViaReflection(
						wpfWindow, "SizeChanged", this, "OnFormSizeChanged",
						BindingFlags.Instance | BindingFlags.NonPublic,
						new Type[] { typeof(object), typeof(EventArgs) },
						new ParameterModifier[0]);
				}
			}

            this.hookedContainerControl = null;
		}
		#endregion // UnhookFormEvents

		#region UnhookEndInitForm
		/// <summary>
		/// Removes the initialization handlers from the form and clears the field; any hooked MDI
		/// parent is released as well.
		/// </summary>
		private void UnhookEndInitForm()
		{
			if ( null != this.hookedEndInitForm )
			{
				this.hookedEndInitForm.Load -= new EventHandler( OnFormLoad );
				this.hookedEndInitForm.HandleCreated -= new EventHandler( OnFormHandleCreated );
				this.hookedEndInitForm.MdiChildActivate -= new System.EventHandler( this.OnFormMdiChildActivated );
				this.hookedEndInitForm = null;

                // Whenever we are hooking into a form, in case of mdi child form, we need to 
                // hook into the mdi parent as well, so unhook from it here too.
				this.UnhookMdiParentEvents( );
			}
		}
		#endregion // UnhookEndInitForm

		#region UnhookEndInitUserControl
		private void UnhookEndInitUserControl()
		{
			if ( null != this.hookedUserControl )
			{
				this.hookedUserControl.Load   -= new EventHandler(this.OnFormLoad);
                this.hookedUserControl.HandleCreated -= new EventHandler(this.OnFormHandleCreated);

				this.hookedUserControl = null;
			}
		}
		#endregion // UnhookEndInitUserControl

        #region UnhookMdiParentEvents

        /// <summary>
        /// The same handler serves MDI child activation, activation and deactivation, so all three
        /// must be removed.
        /// </summary>
        private void UnhookMdiParentEvents()
        {
            if (null == this.hookedMdiParent)
                return;

            this.hookedMdiParent.MdiChildActivate -= new System.EventHandler( this.OnMdiParentFormActivationChanged );
            this.hookedMdiParent.Activated -= new System.EventHandler( this.OnMdiParentFormActivationChanged );
            this.hookedMdiParent.Deactivate -= new System.EventHandler( this.OnMdiParentFormActivationChanged );

            this.hookedMdiParent = null;
        }

        #endregion // UnhookMdiParentEvents

		#region UnregisterDockWithinContainer
		private void UnregisterDockWithinContainer()
		{
			if ( null != this.dockWithinContainer )
			{
				// Unregister the docking area parent for the dockWithinContainer so it
				// can be registered again with another manager.
				//
				try
				{
					// Failures while unregistering are ignored so unhooking can continue.
					Infragistics.Win.UltraWinDock.DockingAreaManager.UnregisterDockingAreaParent( this.dockWithinContainer );
				}
				catch { }
			}
		}
		#endregion // UnregisterDockWithinContainer

		#region UpdateFormRegion

		/// <summary>
		/// Applies the form region unless region updates are suppressed; the updating flag is
		/// restored to its prior value afterwards, so nested calls keep the outer state.
		/// </summary>
		internal void UpdateFormRegion()
		{
            // We don't want to call into updating unless we really need to because there are
            // cases where this would be called by the Paint event of the control, which can become
            // a recursive loop where the form is constantly repainting forever.
            if (this.preventSettingRoundedFormRegion)
                return;

            // We need to guard against reentrance because there is a chance that this might be getting
            // called repeatedly and creating a loop.
            bool oldUpdateFormRegion = this.updatingFormRegion;
            try
            {
                this.updatingFormRegion = true;

                this.UpdateFormRegionImpl();
            }
            finally
            {
                this.updatingFormRegion = oldUpdateFormRegion;
            }
        }

		/// <summary>
		/// Updates the form region to apply our glass style.
		/// </summary>
        private void UpdateFormRegionImpl()
		{
			Form f = this.dockWithinContainer as Form;

			if (f == null)
				return;

            bool hasGlassArea;

            // A standard, minimized or maximized child form counts as having glass, so any custom
            // region is removed.
            if (this.currentFormDisplayStyle != FormDisplayStyle.Standard &&
    		    f.WindowState != FormWindowState.Minimized &&
                (f.WindowState != FormWindowState.Maximized || f.TopLevel) )
				hasGlassArea = this.HasGlassArea;
            else
                hasGlassArea = true;

            bool nonThemed = this.CurrentToolbarFormBorderStyle == ToolbarFormBorderStyle.NonThemed;

            // With glass and themed borders, a region set earlier is removed; if none was set
            // nothing changes.
            if ( hasGlassArea && !nonThemed )
			{
				if ( this.regionSet )
				{
					this.regionSet = false;
					f.Region = null;
				}
				else
					return;
				return;
			}

			Size formSize = f.Size;
			Rectangle rectForm;
			Region region;
			int borderWidth;

			// We don't want to draw the rounded corners if the form is in a TabbedMdi, since
			// you can't close, restore or maximize because these buttons are gone.
			if (!this.IsTabbedMdiChild && this.StyleResolved != ToolbarStyle.Office2013 && !nonThemed)
			{
				// Example: a maximized 800 by 600 form with a border width of 4 gets a region from
				// (4,4) sized 792 by 592, which trims the border off the screen.
				rectForm = new Rectangle(0, 0, formSize.Width, formSize.Height);
				region = null;

				if (f.WindowState == FormWindowState.Maximized)
				{
					borderWidth = this.RoundedFormBorderWidth;
					rectForm.Inflate(-borderWidth, -borderWidth);

					region = new Region(rectForm);
				}
				else if (this.CurrentFormDisplayStyle == FormDisplayStyle.StandardWithRibbon)
					region = this.CreateRoundedRegion(rectForm, Corners.Top, false);
				else
					region = this.CreateRoundedRegion(rectForm, Corners.All, false);

				// A SecurityException leaves regionSet false, so the next call will not try to
				// clear a region that was never applied.
				try
				{
					f.Region = region;

					this.regionSet = true;
				}
				catch (System.Security.SecurityException)
				{
				}

				return;
			}

			// Office2013, tabbed MDI children and non-themed borders get a square region instead
			// of rounded corners.
			rectForm = new Rectangle(Point.Empty, formSize);
            Region rgnForm = null;

			if (f.WindowState == FormWindowState.Maximized)
			{
				borderWidth = this.RoundedFormBorderWidth;
				rectForm.Inflate(-borderWidth, -borderWidth);

				rgnForm = new Region(rectForm);
			}
			else
				rgnForm = new Region(rectForm);

            try
            {
                f.Region = rgnForm;
                this.regionSet = true;
            }
            catch (System.Security.SecurityException)
            {
            }
		}

		#endregion // UpdateFormRegion

		#region UpdateMdiParentInvalidationFlags

		private void UpdateMdiParentInvalidationFlags( WmPaintEvents paintEvent )
		{
            // Flags build up through OR until they are consumed elsewhere; a flag is never cleared
            // here.
            this.mdiParentInvalidateFlags |= paintEvent;
		}
        #endregion // UpdateMdiParentInvalidationFlags

		#endregion // NonPublic Properties/Methods
    }
	#endregion // UltraToolbarsManager
}
