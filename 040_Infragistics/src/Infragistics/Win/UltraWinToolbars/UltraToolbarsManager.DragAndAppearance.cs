/*
 * Works out where a dragged tool is during toolbar customization and records that in
 * ToolDragPointInfo, and also resolves the appearance of the manager, its dock areas and its menu
 * checkmarks. The one-argument UpdateToolDragPointInfo turns a screen point into a window handle
 * with WindowFromPoint. It then looks for a drop surface in a fixed order: the customize dialog,
 * the mini toolbar designer, the docked areas, floating windows and finally popups. Next it finds
 * the tool element under the point, applies the dragged tool's visibility rules and works out the
 * insertion point. It hands the result to the six-argument overload, which stores it and repaints
 * only what changed. The appearance resolvers layer style roles and control settings in the order
 * given by ResolutionOrderInfo, then fill fixed defaults for any flags still left in
 * requestedProps.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing;
using System.Windows.Forms;

using Infragistics.Shared;
using Infragistics.Shared.Serialization;

using Infragistics.Win;
using Infragistics.Win.AppStyling;

using Infragistics.Win.UltraWinToolbars.Design;

namespace Infragistics.Win.UltraWinToolbars
{
    public partial class UltraToolbarsManager : UltraComponentControlManagerBase, 
		IUltraLicensedComponent, ISupportInitialize, IToolsCollectionOwner, IExtenderProvider, IMessageFilter, IImageListProvider, IPopupItemProvider, IToolbarsManager, ICodeDomSerializableEX, IValidatorClient, System.Configuration.IPersistComponentSettings, IHandleUserPreferenceChanged
    {

        #region Docking/Floating/DockableWindow Methods


		#region UpdateToolDragPointInfo

		/// <summary>
		/// Updates <see cref="ToolDragPointInfo"/> object given the drag point (in screen coordinates).
		/// </summary>
		/// <param name="point">In screen coordinates.</param>
		private void UpdateToolDragPointInfo( Point point )
		{
			// Every later hit test compares window handles against this one, so a zero handle from
			// a failed lookup matches no surface and the point ends up as a no-drop zone.
			IntPtr hWnd = WindowFromPoint( point );

			// Set by the checks below when the point is over a surface that exists but cannot take
			// the dragged tool; the final call passes it on so the drop can be refused.
			bool isOverNoDropZone = false;
			
			// A point over the customize dialog is recorded as a no-drop zone with no tools. This
			// only applies when the dialog's own window is the one under the cursor, so a toolbar
			// window in front of the dialog still gets hit-tested.
			if ( this.Customizing && null != this.customizeDialog && this.customizeDialog.IsPointOverCustomizer( point ) )
			{
				if ( this.customizeDialog.IsCustomizeDialogHandle( hWnd ) )
				{
					this.UpdateToolDragPointInfo( point, 
						null, null, false, false, true );

					return;
				}
			}

			// These two locals are filled by whichever search below finds a surface; every later
			// search is skipped once controlElement is set.
			ControlUIElementBase controlElement = null;
			Point dragPointControlAreaClient = Point.Empty;

			// Check for toolbars in mini toolbar window.
			//
			if ( null != this.miniToolbarDesigner )
			{
				// While the mini toolbar designer is active, only a dock area inside a
				// MiniToolbarWindow counts. The handle must belong to the dock area itself, and
				// its parents are walked to find the hosting window.
				Control control = Control.FromHandle( hWnd );
				UltraToolbarsDockArea dockArea = control as UltraToolbarsDockArea;

				MiniToolbarWindow miniToolbarWindow = null;

				if ( null != control )
				{
					miniToolbarWindow = control as MiniToolbarWindow;

					while ( null == miniToolbarWindow && null != control.Parent )
					{
						control = control.Parent;
						miniToolbarWindow = control as MiniToolbarWindow;
					}
				}

				// Anything else under the cursor in this mode, including a non-dock-area control
				// inside the mini toolbar window, is a no-drop zone.
				if ( null == miniToolbarWindow || null == dockArea )
				{
					this.UpdateToolDragPointInfo( point, 
						null, null, false, false, true );

					return;
				}

				Rectangle dockAreaRectangle = dockArea.RectangleToScreen( dockArea.ClientRectangle );

				if ( null == miniToolbarWindow || ! dockAreaRectangle.Contains( point ) )
				{
					this.UpdateToolDragPointInfo( point, 
						null, null, false, false, true );

					return;
				}

				// In mini toolbar mode, the drop is refused unless the dragged tool may appear on
				// toolbars.
				controlElement = dockArea.ControlElement;
				dragPointControlAreaClient = dockArea.PointToClient( point );
				isOverNoDropZone = !this.toolBeingDragged.IsVisibleOnToolbars;
			}

			if ( null == controlElement )
			{
				// Searches the first four entries of dockAreas. Only areas that are non-null and
				// have a created handle are tested, because RectangleToScreen and PointToClient
				// need a handle.
				for ( int i = 0; i < 4; i++ ) 
				{
					if ( null != this.dockAreas[ i ] && this.dockAreas[ i ].IsHandleCreated )
					{
						Rectangle screenRect = this.dockAreas[ i ].RectangleToScreen( this.dockAreas[ i ].ControlElement.Rect );
						if ( screenRect.Contains( point ) )
						{
							// A point inside a docked area's rectangle may actually be over a
							// backstage view or popup lying on top of it. The handle check catches
							// that, and the loop is abandoned so that the popup search further
							// down handles the point instead.
							bool dockAreaOwnedByBackStage = false;
							foreach ( PopupControlBase popup in this.PopupControls )
							{
								BackStageViewControl backStage = popup as BackStageViewControl;
								if (backStage != null && backStage.DockArea.Handle == hWnd)
								{
									dockAreaOwnedByBackStage = true;
									break;
								}
								else if (popup != null && popup.Handle == hWnd)
								{
									dockAreaOwnedByBackStage = true;
									break;

								}
							}
							if (dockAreaOwnedByBackStage)
								break;
							
							// Tools that can appear on neither toolbars nor ribbon groups cannot
							// be dropped in a dock area at all; the element checks below may
							// override this for specific regions.
							if ( ! this.toolBeingDragged.IsVisibleOnToolbars && ! this.toolBeingDragged.IsVisibleOnRibbonGroup )
								isOverNoDropZone = true;

							UIElement elementAtPoint =
								this.dockAreas[ i ].ControlElement.ElementFromPoint( this.dockAreas[ i ].PointToClient( point ) );

							if ( null != elementAtPoint )
							{
								ApplicationMenuButtonUIElementBase applButton = 
									elementAtPoint.GetAncestor( typeof( ApplicationMenuButtonUIElementBase ) ) as ApplicationMenuButtonUIElementBase;

								if ( null != applButton )
								{
									// Over the application menu button, the verdict depends on
									// whether the customizer can affect the ribbon. If it can, the
									// tool must be allowed on menus or on toolbars; if it cannot,
									// the zone is not marked no-drop here.
									if ( ! this.CanCustomizerAffectRibbon )
										isOverNoDropZone = false;
									else
										isOverNoDropZone = ! this.toolBeingDragged.IsVisibleOnMenus && ! this.toolBeingDragged.IsVisibleOnToolbars;
								}
								else
								{
									// Over a popup tool, the menu visibility flag decides the
									// verdict. Over a navigation toolbar, the toolbar visibility
									// flag decides it. Any other element keeps the value set
									// above.
									PopupToolUIElement popupTool =
										elementAtPoint.GetAncestor( typeof( PopupToolUIElement ) ) as PopupToolUIElement;

									if ( null != popupTool )
										isOverNoDropZone = ! this.toolBeingDragged.IsVisibleOnMenus;
									else
									{
										NavigationToolbarUIElement navigationToolbarUIElement = 
											elementAtPoint.GetAncestor( typeof( NavigationToolbarUIElement ) ) as NavigationToolbarUIElement;

										if ( null != navigationToolbarUIElement )
											isOverNoDropZone = ! this.toolBeingDragged.IsVisibleOnToolbars;						
									}
								}
							}

							
							controlElement = this.dockAreas[ i ].ControlElement;
							dragPointControlAreaClient = this.dockAreas[ i ].PointToClient( point );
							break;
						}
					}
				}
			}

			// The ribbon side effects of hovering happen only when a drop is allowed: switching to
			// the hovered tab and dropping down the application menu.
			if ( ! isOverNoDropZone && null != controlElement )
			{
				UIElement elementAtPoint = controlElement.ElementFromPoint( dragPointControlAreaClient );

				if ( null != elementAtPoint )
				{
					if ( this.CanCustomizerAffectRibbon )
					{
						// If the mouse is over ribbon tab, then switch to the tab.
						//
						RibbonTabItemUIElement ribbonTabElement =
							elementAtPoint.GetAncestor( typeof( RibbonTabItemUIElement ) ) as RibbonTabItemUIElement;

						// The designer's add-tab is excluded, so hovering over it does not select
						// it.
						if ( null != ribbonTabElement && ribbonTabElement.TabItem != this.Ribbon.DesignerAddTab )
							this.Ribbon.SelectTabViaDesigner( ribbonTabElement.TabItem );

						ApplicationMenuButtonUIElementBase applMenuButton = 
							elementAtPoint.GetAncestor( typeof( ApplicationMenuButtonUIElementBase ) ) as ApplicationMenuButtonUIElementBase;

						if ( null != applMenuButton && ! this.Ribbon.ApplicationMenu.IsOpen && this.CanCustomizerAffectRibbon )
						{
							// Open toolbar submenus are closed before the application menu is
							// dropped down beneath the button's rectangle, so only one menu stays
							// open during the drag.
							this.CloseAllOpenToolbarSubmenus( );
							this.Ribbon.ApplicationMenu.MenuAgent.DropDown(
								applMenuButton.Rect );
						}
					}
				}
			}

			if ( null == controlElement && null != this.floatingWindows )
			{
				// A floating window matches when either the window or its dock area is the handle
				// under the cursor. The point must also lie inside the dock area's element
				// rectangle.
				foreach ( FloatingToolbarWindowBase floatingWindow in this.floatingWindows )
				{
					if ( floatingWindow.Handle == hWnd || floatingWindow.DockArea.Handle == hWnd )
					{
						Rectangle screenRect = floatingWindow.DockArea.RectangleToScreen( floatingWindow.DockArea.ControlElement.Rect );

						if ( screenRect.Contains( point ) )
						{
							controlElement = floatingWindow.DockArea.ControlElement;
							dragPointControlAreaClient = floatingWindow.DockArea.PointToClient( point );
							break;
						}
					}
				}
			}

			if ( null == controlElement )
			{
				// Last search: popups. Each popup picks the handle that represents it. An
				// application menu is matched by its own handle but hit-tested through its first
				// child, which the code casts to UltraToolbarsDockArea. A backstage view uses its
				// dock area's handle. A popup whose first child is exactly an
				// UltraToolbarsDockArea (subclasses fail the GetType comparison) uses that child's
				// handle. Any other popup uses its own handle.
				foreach ( PopupControlBase popup in this.PopupControls )
				{
					IntPtr popupHWND = IntPtr.Zero;

					if (popup != null)
					{
						if (popup is ApplicationMenuControl)
						{
							popupHWND = popup.Handle;
							if(popupHWND == hWnd)
							{
								// An application menu match ends the loop here. The dragged tool
								// must be allowed on toolbars, otherwise the point is marked
								// no-drop and no surface is chosen.
								popupHWND = ((UltraToolbarsDockArea)popup.Controls[0]).Handle;

								if (!this.toolBeingDragged.IsVisibleOnToolbars)
								{
									isOverNoDropZone = true;
									break;
								}

								controlElement = ((UltraToolbarsDockArea)popup.Controls[0]).ControlElement;
								dragPointControlAreaClient = ((UltraToolbarsDockArea)popup.Controls[0]).PointToClient(point);
								break;
							}

						}
						else if ( popup is BackStageViewControl )
						{
							var backStage = popup as BackStageViewControl;

							if ( backStage != null )
							{
								popupHWND = backStage.DockArea.Handle;
							}
						}
						else if (( popup.Controls.Count > 0 ) &&
							     ( popup.Controls[ 0 ].GetType() == typeof( UltraToolbarsDockArea ) ) )
						{
							popupHWND = ( ( UltraToolbarsDockArea )( popup.Controls[ 0 ] ) ).Handle;
						}
						else
						{
							popupHWND = popup.Handle;
						}
					}


					// Every other matched popup first needs the dragged tool to be allowed on
					// menus. Popups hosting a dock area also need it to be allowed on toolbars.
					if (popupHWND == hWnd)
					{
						if ( ! this.toolBeingDragged.IsVisibleOnMenus )
						{
							isOverNoDropZone = true;
							break;
						}

						if ( ! (popup is ApplicationMenuControl)
							&& popup.Controls.Count > 0 
							&& popup.Controls[ 0 ].GetType() == typeof( UltraToolbarsDockArea ) )
						{
							if ( ! this.toolBeingDragged.IsVisibleOnToolbars )
							{
								isOverNoDropZone = true;
								break;
							}

							controlElement = ( ( UltraToolbarsDockArea )( popup.Controls[ 0 ] ) ).ControlElement;
							dragPointControlAreaClient = ( ( UltraToolbarsDockArea )( popup.Controls[ 0 ] ) ).PointToClient( point );
							break;
						}
						else
						{
                            // The back stage doesn't have a control element of its own, so the
                            // dock area it hosts is used instead.
                            BackStageViewControl backStage = popup as BackStageViewControl;
                            if (backStage != null)
                            {
                                UltraToolbarsDockArea dock = backStage.DockArea;
                                controlElement = dock.ControlElement;
                                dragPointControlAreaClient = dock.PointToClient(point);
                                break;
                            }

							// A plain popup menu is hit-tested through its own control element and
							// client coordinates.
							controlElement = popup.ControlElement;
							dragPointControlAreaClient = popup.PointToClient( point );
							break;
						}
					}
				}
			}

			// No surface was found, so the drag info is cleared and marked no-drop.
			if ( null == controlElement )
			{
				UpdateToolDragPointInfo( point,
					null, null, false, false, true );

				return;
			}

			UIElement elementUnderPoint = controlElement.ElementFromPoint( dragPointControlAreaClient );

			// Quick-customize elements, and anything inside them, never act as a drop target.
			if ( null == elementUnderPoint || elementUnderPoint is QuickCustomizeToolUIElement || null != elementUnderPoint.GetAncestor( typeof( QuickCustomizeToolUIElement ) ) )
			{
				UpdateToolDragPointInfo( point,
					null, null, false, false, true );

				return;
			}

			// Get the tool at the drag point.
			//
			ToolBase toolUnderPoint = null;
			IProvideToolCustomizeInfo iProvideToolCustomizeInfo = null;

			// The element's context can be a tool or a menu item; a menu item is reduced to its
			// tool. IsSubclassOf is false for the exact base type, so only derived types match
			// these two checks.
			if ( elementUnderPoint.GetContext( ).GetType( ).IsSubclassOf( typeof( ToolBase ) ) )
				toolUnderPoint = elementUnderPoint.GetContext( ) as ToolBase;

			if ( elementUnderPoint.GetContext( ).GetType( ).IsSubclassOf( typeof( MenuItemBase ) ) )
				toolUnderPoint = ( (MenuItemBase)elementUnderPoint.GetContext( ) ).Tool;

			if ( null == toolUnderPoint )
			{
				// If the element's own context did not give a tool, a context of type ToolBase is
				// requested with the second argument true, and then one of type MenuItemBase.
				object context = elementUnderPoint.GetContext( typeof( ToolBase ), true );
				if ( null != context )
					toolUnderPoint = context as ToolBase;
				else
				{
					context = elementUnderPoint.GetContext( typeof( MenuItemBase ), true );
					if ( null != context )
						toolUnderPoint = ((MenuItemBase)context).Tool;
				}
			}

			// When section header navigation button of a task pane toolbar is shown,
			// we want disallow dragging of that button or dropping other tools over
			// it. Checking for the toolbar instead of the header navigation button
			// itself as there are many elements displaying the navigation button and
			// so it would be a hassle to check for all of them and it would also
			// mean that if we were to add additional element displaying the button
			// we would have to update this code as well.
			//
			if ( toolUnderPoint is TaskPaneToolbarLabelTool )
			{
				// When the task pane allows navigation via menu and customization, the label tool
				// is swapped for the navigation menu tool and its element. Later checks then judge
				// that tool instead of the label.
				UltraTaskPaneToolbar taskPaneToolbar = ((TaskPaneToolbarLabelTool)toolUnderPoint).OwningTaskPaneToolbar;
				if ( null != taskPaneToolbar && taskPaneToolbar.AllowNavigationViaMenuResolved && taskPaneToolbar.SettingsResolved.AllowCustomizeResolved )
				{
					toolUnderPoint = taskPaneToolbar.NavigationMenuTool;
					elementUnderPoint = toolUnderPoint.UIElement;
					if ( null == elementUnderPoint ) // Can't happen.
					{
						UpdateToolDragPointInfo( point,
							null, null, false, false, true );

						return;
					}
				}
			}
			
			// Check to see if the ui element under point belongs to one of the stand-alone UI elements.
			//
			if ( toolUnderPoint == null )
				iProvideToolCustomizeInfo = elementUnderPoint as IProvideToolCustomizeInfo;

			// Special tools reject the drop, with two exceptions. The task pane menu tool passes
			// through. A new-tool placeholder is replaced by its VirtualTool, so the drop goes to
			// the position it stands for.
			if ( toolUnderPoint != null && toolUnderPoint.IsSpecialTool && false == toolUnderPoint is TaskPaneToolbarMenuTool )
			{
				if ( toolUnderPoint is NewToolPlaceHolderTool )
				{
					iProvideToolCustomizeInfo = ((NewToolPlaceHolderTool)toolUnderPoint).VirtualTool;
					toolUnderPoint = null;
				}
				else
				{
					UpdateToolDragPointInfo( point, 
					null, null, false, false, true ); 
					
					return;
				}
			}

			if (toolUnderPoint == null && iProvideToolCustomizeInfo == null)
			{
				UpdateToolDragPointInfo(point, null ,null, false, false, true);
				return;
			}

			// Hovering over the dragged tool itself is flagged separately with
			// isOverToolBeingDragged, and no insertion point is shown.
			if ( toolUnderPoint == toolBeingDragged )
			{
				UpdateToolDragPointInfo( point, 
				null, null, false, true, true );

				return;
			}

            // VirtualTool gives a real tool and an IProvideToolCustomizeInfo location the same
            // interface for the owner and insertion checks below.
            VirtualTool vToolUnderPoint = null;

			if ( toolUnderPoint != null)
				vToolUnderPoint = new VirtualTool( toolUnderPoint );
			else
				vToolUnderPoint = new VirtualTool( iProvideToolCustomizeInfo );
			

			// The owner checks run in order: ribbon group, vertical toolbar, the specific toolbar,
			// the specific menu, then customization allowed. The first three keep vToolUnderPoint
			// in the record; the last two clear it.
			if ( vToolUnderPoint.OwnerIsRibbonGroup )
			{
				if ( ! this.toolBeingDragged.IsVisibleOnRibbonGroup
					|| ! this.CanCustomizerAffectRibbon )
				{
					this.UpdateToolDragPointInfo( point, vToolUnderPoint,
						null, false, false, true );
					return;
				}
			}

			if ( vToolUnderPoint.OwnerIsToolbar && vToolUnderPoint.OwningToolbar.IsVertical )
			{
				if ( ! this.toolBeingDragged.IsVisibleOnVerticalToolbars )
				{
					this.UpdateToolDragPointInfo( point, vToolUnderPoint,
						null, false, false, true );
					return;
				}
			}

			if ( vToolUnderPoint.Owner is UltraToolbarBase && ! this.toolBeingDragged.IsVisibleOnToolbar( (UltraToolbarBase)vToolUnderPoint.Owner ) )
			{
				this.UpdateToolDragPointInfo( point, vToolUnderPoint,
					null, false, false, true );
				return;
			}

			if ( vToolUnderPoint.OwnerIsMenu && ! this.toolBeingDragged.IsVisibleOnMenu( vToolUnderPoint.OwningMenu ) )
			{
				this.UpdateToolDragPointInfo( point, 
					null, null, false, false, true );
				return;
			}

			if ( vToolUnderPoint.OwnerIsToolbar && ! vToolUnderPoint.OwningToolbar.AllowCustomizeResolved )
			{
				this.UpdateToolDragPointInfo( point, 
					null, null, false, false, true );
				return;
			}

			// Find the wrapping ui element of the tool under the drag point.
			//
			while ( elementUnderPoint != null && false == elementUnderPoint.Parent is ToolbarUIElement
				// Also allow to drag tools over ribbon groups.
				//
				&& ! ( elementUnderPoint.Parent is RibbonGroupUIElement )
				
				// Menu items can be customized as well.
				//
				&& false == elementUnderPoint.Parent is MenuItemAreaUIElement )
				elementUnderPoint = elementUnderPoint.Parent;

			// If element being dragged is in another container, get the hell outta here.
			//
			if ( elementUnderPoint == null )
			{
				// The walk up the parents stops at the element that sits directly in a toolbar,
				// ribbon group or menu item area. If no such ancestor exists, the point is outside
				// any tool container and becomes a no-drop zone.
				UpdateToolDragPointInfo( point, 
					null, null, false, false, true );

				return;
			}


			// Determine the tool owner that controls the insertion point.
			// Insertion point can be across from the middle of tool or from the
			// first pixel of the following tool.
			//
			VirtualTool vInsertionPointTool = vToolUnderPoint;
			// By default the insertion mark goes before the tool under the point. These locals may
			// move it to the next sibling or to the far end.
			bool drawInsertionPointAfterTool = false;
			Rectangle insertionPointItemBounds = elementUnderPoint.Rect;
			bool drawInsertionPointAtFarEnd = false;

			if ( vToolUnderPoint.IsTool )
			{
				// When the insertion mark is drawn vertically, the tools run side by side, so X is
				// compared with the horizontal midpoint; otherwise Y is compared with the vertical
				// midpoint. Example: Left 100 and Width 40 give a midpoint of 120, so X 125 means
				// after and X 115 means before.
				if ( vToolUnderPoint.DrawInsertionPointVertically )
					drawInsertionPointAfterTool = ( dragPointControlAreaClient.X > insertionPointItemBounds.Left + insertionPointItemBounds.Width / 2 );
				else 
					drawInsertionPointAfterTool = ( dragPointControlAreaClient.Y > insertionPointItemBounds.Top + insertionPointItemBounds.Height / 2 );

				if ( drawInsertionPointAfterTool )
				{
					// Determine the new insertion tool using the UI element tree.
					//
					int beingDraggedItemIndex = elementUnderPoint.Parent.ChildElements.IndexOf( elementUnderPoint );
					UIElementsCollection ancestorsChildren = elementUnderPoint.Parent.ChildElements;

					UIElement nextElement = null;
					ToolBase nextTool = null;

					// The next sibling only counts when it exists and is not a quick-customize
					// element; its tool comes from a ToolBase or MenuItemBase context.
					if ( beingDraggedItemIndex + 1 < ancestorsChildren.Count )
					{
						nextElement = ancestorsChildren[ beingDraggedItemIndex + 1 ];
						
						// If the tool right after it is not a quickcustomize tool ui element
						//
						if ( nextElement.GetType() != typeof(QuickCustomizeToolUIElement))
						{
							if ( nextElement.GetContext( ).GetType( ).IsSubclassOf( typeof( ToolBase ) ) )
								nextTool = nextElement.GetContext( ) as ToolBase;
							else if ( nextElement.GetContext( ).GetType( ).IsSubclassOf( typeof( MenuItemBase ) ) )
								nextTool = ((MenuItemBase)nextElement.GetContext( )).Tool;
						}
					}

					// If there is no next tool, the insertion tool stays the tool under the point
					// and the far-end flag draws the mark after it, at the end of the row.
					if ( null != nextTool )
						vInsertionPointTool = new VirtualTool( nextTool );
					else
						drawInsertionPointAtFarEnd = true;
				}
			}

			// Tools over a task pane toolbar are not dropped there.
			// 
			if (vToolUnderPoint != null && 
				vToolUnderPoint.OwnerIsToolbar && 
				vToolUnderPoint.OwningToolbar.OwningTaskPaneToolbar != null)
			{
				// Tools owned by a toolbar belonging to a task pane toolbar keep their insertion
				// info but are marked no-drop, so the mark can still be tracked while the drop is
				// refused.
				isOverNoDropZone = true;
			}

			UpdateToolDragPointInfo( point,
				vToolUnderPoint,
				vInsertionPointTool, drawInsertionPointAtFarEnd, false, isOverNoDropZone );
		}

		/// <summary>
		/// Stores the drag point details in <see cref="ToolDragPointInfo"/> and invalidates
		/// the elements whose insertion point display has changed.
		/// </summary>
		private void UpdateToolDragPointInfo( Point dragPoint, VirtualTool vtoolUnderPoint, VirtualTool vtoolContainingInsertionPoint, bool drawInsertionPointAtFarEnd, bool isOverToolBeingDragged, bool isOverNoDropZone )
		{
			// The previous insertion tool and far-end flag are read before the new values are
			// assigned, so a change can be detected and only the affected parents repainted.
			VirtualTool oldInsertionPointTool = this.ToolDragPointInfo.VToolContainingInsertionPoint;
			bool oldDrawInsertionPointAtFarEnd = this.ToolDragPointInfo.DrawInsertionPointAtFarEnd;

			this.ToolDragPointInfo.DragPoint = dragPoint;
			this.ToolDragPointInfo.VToolUnderDragPoint = vtoolUnderPoint;
			this.ToolDragPointInfo.VToolContainingInsertionPoint = vtoolContainingInsertionPoint;
			this.ToolDragPointInfo.DrawInsertionPointAtFarEnd = drawInsertionPointAtFarEnd;
			this.ToolDragPointInfo.IsOverToolBeingDragged = isOverToolBeingDragged;
			this.ToolDragPointInfo.IsOverNoDropZone = isOverNoDropZone;

			VirtualTool newInsertionPointTool = this.ToolDragPointInfo.VToolContainingInsertionPoint;

			// A different insertion tool invalidates both the old and the new tool's parent
			// element. The old parent repaint erases the old mark, and the new parent repaint
			// draws the new one. Tools without a UI element are skipped.
			if ( ! object.ReferenceEquals( newInsertionPointTool, oldInsertionPointTool ) )
			{
				// Erase the old insertion point and draw the new one.
				//
				if ( null != oldInsertionPointTool && null != oldInsertionPointTool.UIElement )
					oldInsertionPointTool.UIElement.Parent.Invalidate( );

				if ( null != newInsertionPointTool && null != newInsertionPointTool.UIElement )
					newInsertionPointTool.UIElement.Parent.Invalidate( );
			}
			else if ( this.ToolDragPointInfo.DrawInsertionPointAtFarEnd != oldDrawInsertionPointAtFarEnd
				&& null != newInsertionPointTool && null != newInsertionPointTool.UIElement )
			{
				// Same insertion tool but a changed far-end flag: only that tool's parent needs
				// repainting to move the mark.
				newInsertionPointTool.UIElement.Parent.Invalidate( );
			}
		}

		#endregion // UpdateToolDragPointInfo


		#region VerifyNotAlreadyManaged

		/// <summary>
		/// Verifies that a different instance of toolbar manager hasn't already been set up
		/// to manage the specified container control. If one has, then we raise an exception.
		/// </summary>
		/// <param name="containerControl">The container control to check.</param>
		private void VerifyNotAlreadyManaged( System.Windows.Forms.Control containerControl )
		{
			#region Backward-Compat

			// Two places are searched for another IToolbarsManager whose DockWithinContainer is
			// the same control: the components of this.container, then the designer host's
			// container. The manager itself is skipped by reference.
			bool managed = false;

			// Search in other components sited on the same container.
			//
			if ( null != this.container )
			{
				// The non-generic IEnumerator does not implement IDisposable, so the enumerator is
				// disposed through a cast when it supports it.
				IEnumerator enumer = this.container.Components.GetEnumerator();
				while ( enumer.MoveNext() )
				{
					System.ComponentModel.IComponent otherComponent = (System.ComponentModel.IComponent)enumer.Current;

					Infragistics.Win.UltraWinToolbars.IToolbarsManager manager = otherComponent as Infragistics.Win.UltraWinToolbars.IToolbarsManager;
					if ( manager != null && ! object.ReferenceEquals( manager, this ) 
						&& object.ReferenceEquals( manager.DockWithinContainer, containerControl ) )
					{
						managed = true;
						break;
					}
				}

				// Dispose the enumerator if it is disposable.
				//
				IDisposable disp = enumer as IDisposable;
				if ( disp != null )
					disp.Dispose();
			}

			// Search in the form.
			//
			if ( ! managed )
			{
				// The designer host is only searched when the first search found nothing.
				IDesignerHost designerHost = this.DesignerHost;
				if ( designerHost != null )
				{
					for ( int i = 0; i < designerHost.Container.Components.Count; i++ )
					{
						IToolbarsManager manager = designerHost.Container.Components[i] as Infragistics.Win.UltraWinToolbars.IToolbarsManager;
						if ( manager != null && ! object.ReferenceEquals( manager, this ) 
							&& object.ReferenceEquals( manager.DockWithinContainer, containerControl ) )
						{
							managed = true;
							break;
						}
					}
				}
			}

			// Finding a second manager for the same container makes this method throw
			// NotSupportedException with a localized message; otherwise it returns without effect.
			if ( managed )
                throw new NotSupportedException(Shared.SR.GetString("LE_V2_Exception_110") );

			#endregion // Backward-Compat
		}

		#endregion // VerifyNotAlreadyManaged

		#region VerifyActiveTaskPaneToolbar

		/// <summary>
		/// When the last active task pane is no longer active, the first task pane toolbar whose
		/// content control received Enter and whose form is active becomes LastActiveTaskPane. If
		/// none qualifies, the old value is kept.
		/// </summary>
		private void VerifyActiveTaskPaneToolbar()
		{
			if ( !this.IsTaskPaneToolbarActive( this.LastActiveTaskPane ) )
			{
				foreach ( UltraToolbar tb in this.Toolbars )
				{
					UltraTaskPaneToolbar tp = tb as UltraTaskPaneToolbar;
					if ( tp != null && tp.WasEnterInvokedForContentControl && this.IsToolbarFormActiveHelper( tp ) )
					{
						this.LastActiveTaskPane = tp;
						break;
					}
				}
			}
		}

		#endregion // VerifyActiveTaskPaneToolbar

		#region VerifyDesignerDesignModeState

		/// <summary>
		/// Asks the manager's designer, if the host has one that implements
		/// IUltraToolbarsManagerDesigner, to check its design mode state. Outside a designer host
		/// this does nothing.
		/// </summary>
		private void VerifyDesignerDesignModeState()
		{
			IDesignerHost designerHost = this.DesignerHost;
			if ( designerHost != null )
			{
				IUltraToolbarsManagerDesigner designer = designerHost.GetDesigner( this ) as IUltraToolbarsManagerDesigner;
				if ( designer != null )
					designer.VerifyDesignModeState( );
			}
		}

		#endregion // VerifyDesignerDesignModeState

		#region VerifyRedrawOn

		/// <summary>
		/// Acts only while setRedrawPending is set. It turns redraw back on and resumes layout with
		/// a forced layout pass on a maximized form of the active MDI child manager.
		/// </summary>
		private void VerifyRedrawOn()
		{
			if ( this.setRedrawPending )
			{
				this.SetRedraw( true );

                if (this.ActiveMdiChildManager != null)
                {
                    Form form = this.ActiveMdiChildManager.FindForm();
                    if (form != null && form.WindowState == FormWindowState.Maximized)
                        form.ResumeLayout(true);
                }

			}

		}

		#endregion // VerifyRedrawOn

        

		#region WindowFromPoint

		/// <summary>
		/// Helper method to get back window handle (HWND) at a given screen point
		/// </summary>
		/// <param name="point">Point of which to get the window from</param>
		/// <returns>Returns the window handle (HWND) at specified point. Returns IntPtr.Zero, if an error occurs.</returns>
		private static IntPtr WindowFromPoint( Point point )
		{
			// Wraps the native lookup so that any exception becomes IntPtr.Zero, which matches no
			// window in the hit tests.
			IntPtr hWnd;
			try
			{
				hWnd = NativeWindowMethods.WindowFromPointApi(point);
			}
			catch
			{
				hWnd = IntPtr.Zero;
			}
			return hWnd;
		}

		#endregion // WindowFromPoint

        #region HideRibbonKeyTips

        /// <summary>
        /// Returns true only when key tips were shown and hidden here. Key tips of an open popup or
        /// application menu are left alone, and false is returned for them.
        /// </summary>
        private bool HideRibbonKeyTips()
        {

            if (this.AreKeyTipsShown)
            {
                // Key tips of open menus are left to the menus.
                // 
                PopupControlBase popup = this.CurrentPopupControl;
                if (!(popup is PopupMenuControl || popup is ApplicationMenuControl))
                {
                    this.Ribbon.KeyTipManager.HideKeyTips();
                    return true;
                }
            }

            return false;
        }

        #endregion // HideRibbonKeyTips

		#endregion // Docking/Floating/DockableWindow Methods


        #region ResolveAppearance/ResolveDockAreaAppearance/ResolveMenuItemCheckMarkAppearance Methods

        /// <summary>
        /// Resolves default appearance information.
        /// </summary>
        /// <param name="appearance">Output appearance.</param>
        /// <param name="requestedProps">Requested properties.</param>
        public void ResolveAppearance( ref AppearanceData appearance, ref AppearancePropFlags requestedProps )
        {
            // Public entry point with no style role, so only the control appearance and the
            // defaults below take part.
            this.ResolveAppearance( (UIRole)null, ref appearance, ref requestedProps );
        }

        /// <summary>
        /// Sources are applied in priority order: the role's Normal state if the style comes first,
        /// then the control's Appearance, then the role if the style comes last. Each MergeData or
        /// ResolveAppearance call works only on flags still present in requestedProps.
        /// </summary>
        internal void ResolveAppearance( UIRole role, ref AppearanceData appearance, ref AppearancePropFlags requestedProps )
        {
            ResolutionOrderInfo resOrder = StyleUtils.GetResolutionOrder( this );

            if ( null != role && resOrder.UseStyleBefore )
                role.ResolveAppearance( ref appearance, ref requestedProps, RoleState.Normal );

            if ( resOrder.UseControlInfo && this.HasAppearance )
                this.Appearance.MergeData( ref appearance, ref requestedProps );

            if ( null != role && resOrder.UseStyleAfter )
                role.ResolveAppearance( ref appearance, ref requestedProps, RoleState.Normal );

            #region Backward-Compat

            // Defaults apply only to flags that are still requested and still unset. Example:
            // BackColor|ForeColor requested and Appearance setting only ForeColor gives
            // DefaultBackColor, and requestedProps ends with both flags cleared.
            if ( ( requestedProps & AppearancePropFlags.BackColor ) != 0 && ! appearance.HasPropertyBeenSet( AppearancePropFlags.BackColor ) ) 
			{
				appearance.BackColor = DefaultBackColor;
				requestedProps &= ~AppearancePropFlags.BackColor;
			}

			if ( ( requestedProps & AppearancePropFlags.ForeColor ) != 0 && ! appearance.HasPropertyBeenSet( AppearancePropFlags.ForeColor ) ) 
			{
				appearance.ForeColor = DefaultForeColor;
				requestedProps &= ~AppearancePropFlags.ForeColor;
			}
            
            #endregion // Backward-Compat
        }

        /// <summary>
        /// Resolves dock area appearance.
        /// </summary>
        /// <param name="dockedPosition">The position of the Docker.</param>
        /// <param name="appearance">AppearanceData to be resolved.</param>
        /// <param name="requestedProps">The AppearancePropFlags to be resolved.</param>
        public void ResolveDockAreaAppearance( DockedPosition dockedPosition, ref AppearanceData appearance, ref AppearancePropFlags requestedProps )
        {
            // Floating dock areas use the floating role and the toolbar appearance manager
            // settings, in the same before/after order, then the toolbar defaults, and return
            // early.
            if ( DockedPosition.Floating == dockedPosition )
            {
                ResolutionOrderInfo resOrder = StyleUtils.GetResolutionOrder( this );
                UIRole role = StyleUtils.GetRole( this, StyleUtils.Role.ToolbarDockAreaFloating );

                if ( resOrder.UseStyleBefore )
                    role.ResolveAppearance( ref appearance, ref requestedProps, RoleState.Normal );

                if ( resOrder.UseControlInfo )
                    this.ResolveToolbarAppearanceManagerSettings( ref appearance, ref requestedProps );

                if ( resOrder.UseStyleAfter )
                    role.ResolveAppearance( ref appearance, ref requestedProps, RoleState.Normal );

                // Apply the defaults.
                //
                this.ResolveToolbarAppearanceDefaults( null, ref appearance, ref requestedProps );
                
                return;
            }

            // Top is the default role, so Top and any position not listed in the switch resolve
            // with the top dock area role.
            StyleUtils.Role uiRole = StyleUtils.Role.ToolbarDockAreaTop;
            switch ( dockedPosition )
            {
                case DockedPosition.Bottom:
                    uiRole = StyleUtils.Role.ToolbarDockAreaBottom;
                    break;
                case DockedPosition.Left:
                    uiRole = StyleUtils.Role.ToolbarDockAreaLeft;
                    break;
                case DockedPosition.Right:
                    uiRole = StyleUtils.Role.ToolbarDockAreaRight;
                    break;
            }

            this.ResolveDockAreaAppearanceHelper( 
                StyleUtils.GetRole( this, uiRole ), 
                dockedPosition, ref appearance, ref requestedProps );
        }

		/// <summary>
		/// Resolves menu item checkmark appearance.
		/// </summary>
		/// <param name="popupMenuTool">The popup menu tool instance were trying to resolve the 
		/// appearance for.</param>
		/// <param name="appearance">The appearance we're trying to resolve.</param>
		/// <param name="requestedProps">The properties that we are trying to resolve.</param>
		/// <param name="drawAsActive">True if drawn as active (mouse over)</param>
		/// <remarks>
		/// 	<para class="body">Pass in a combination of AppearancePropFlags for the requestedProps parameter to indicate to what degree the various properties should be resolved. For example, you would pass AppearancePropFlags.ForeColor|AppearancePropFlags.BackColor to resolve only those two properties, saving the overhead of resolving any other properties. When calling this method you will want to pass the "AppearancePropFlags.Xxx" part of the UIElement.NeedsXxx property (e.g. UIElement.NeedsForeColor) to indicate to which level the appearance should be resolved.</para>
		///		<para class="body">Note that this method won't necessarily resolve all the specified properties as we've determined it is more efficient to resolve a "batch" of properties at once, skipping groups of properties that are not needed or which have already been resolved. So the requestedProps parameter will be updated to reflect which properties were NOT resolved, so you can call this routine again to resolve the additional missing properties. If no properties remain in the requestedProps parameter mask, it means all desired properties were resolved.</para>
		///		<para class='body'>Also, be sure to initialize any valuetype fields of the appearance parameter you wish to resolve to their default states before calling this routine. You can do this by calling the AppearanceData class object's 'Reset' method.</para>
		/// </remarks>
		public void ResolveMenuItemCheckMarkAppearance( PopupMenuTool popupMenuTool, ref AppearanceData appearance, ref AppearancePropFlags requestedProps, bool drawAsActive )
		{
			// A null popup menu tool gives null settings, so only the manager-wide menu settings
			// and the style role apply.
			MenuSettings ms = null;
			if ( null != popupMenuTool )
				ms = popupMenuTool.Settings;

			this.ResolveMenuItemCheckMarkAppearance( ms, ref appearance, ref requestedProps, drawAsActive );
		}

		internal void ResolveMenuItemCheckMarkAppearance( SettingsBase menuSettings, ref AppearanceData appearance, ref AppearancePropFlags requestedProps, bool drawAsActive )
		{
			// Layers run from most to least specific: hot-tracked state, checked state, normal
			// role state, then fixed style colors. Because resolved flags drop out of
			// requestedProps, earlier layers win.
			ResolutionOrderInfo resOrder = StyleUtils.GetResolutionOrder( this );
			UIRole role = StyleUtils.GetRole( this, StyleUtils.Role.MenuCheckMark );

			#region MouseOver Appearance

			// The hot-tracked layer applies only when drawn as active and the resolved style is
			// not Office2000. The menu's own settings come before the manager's MenuSettings, so
			// the menu-level hot-track appearance wins.
			if ( drawAsActive && this.StyleResolved != ToolbarStyle.Office2000 )
			{
				if ( resOrder.UseStyleBefore )
					role.ResolveAppearance( ref appearance, ref requestedProps, RoleState.HotTracked );

				if ( resOrder.UseControlInfo )
				{
					if ( null != menuSettings && menuSettings.HasHotTrackAppearance )
						menuSettings.HotTrackAppearance.MergeData( ref appearance, ref requestedProps );

					if ( this.MenuSettings.HasHotTrackAppearance )
						this.MenuSettings.HotTrackAppearance.MergeData( ref appearance, ref requestedProps );
				}

				if ( resOrder.UseStyleAfter )
					role.ResolveAppearance( ref appearance, ref requestedProps, RoleState.HotTracked );
			}

			#endregion // MouseOver Appearance

			#region Checked Appearance

            {
                // The checked layer always runs; only the menu's own pressed appearance feeds it,
                // never the manager-wide settings.
                if (resOrder.UseStyleBefore)
                    role.ResolveAppearance(ref appearance, ref requestedProps, RoleState.Checked);

                if (resOrder.UseControlInfo && null != menuSettings && menuSettings.HasPressedAppearance)
                    menuSettings.PressedAppearance.MergeData(ref appearance, ref requestedProps);

                if (resOrder.UseStyleAfter)
                    role.ResolveAppearance(ref appearance, ref requestedProps, RoleState.Checked);
            }

            #endregion // Checked Appearance

            #region Normal Appearance

            // The role's normal state is used in either style position, after all control settings
            // have had their turn.
            if (resOrder.UseStyleBefore || resOrder.UseStyleAfter)
            {
                role.ResolveAppearance(ref appearance, ref requestedProps, RoleState.Normal);
            }

            #endregion // Normal Appearance

            #region Backward-Compat

            ToolbarStyle style = this.StyleResolved;

            // The fixed fallbacks depend on the style. Styles in the list get a color-table back
            // color, and the rest use the MS colors, which differ between active and inactive.
            // Border colors follow the same pattern, with WindowsVista listed only for the border.
            if ( this.IsNonOffice2000Style )
            {
                if ( ( requestedProps & AppearancePropFlags.BackColor ) != 0 )
                {
                    switch (style)
                    {
                        case ToolbarStyle.VisualStudio2005:
                            {
                                // Calculate the brushes.
                                //
                                if ( drawAsActive )
                                    appearance.BackColor = XPItemColor.HighlightMouseOver;
                                else
                                    appearance.BackColor = XPItemColor.HighlightStateToolPressed;
                            }
                            break;
                        case ToolbarStyle.Office2007:
                            appearance.BackColor = Office2007ColorTable.Colors.ContextMenuImageBackColor;
                            break;
                        case ToolbarStyle.ScenicRibbon:
                            appearance.BackColor = ScenicRibbonColorTable.Colors.ContextMenuImageBackColor;
                            break;
                        case ToolbarStyle.Office2010:
                            appearance.BackColor = Office2010ColorTable.Colors.ContextMenuImageBackColor;
                            break;
                        case ToolbarStyle.Office2013:
                            appearance.BackColor = Office2013ColorTable.Colors.ContextMenuImageBackColor;
                            break;
                        default:
                            if (drawAsActive)
                                appearance.BackColor = this.MSColors.MenuItemCheckmarkHighlight;
                            else
                                appearance.BackColor = this.MSColors.MenuItemCheckmark;
                            break;
                    }

                    requestedProps &= ~AppearancePropFlags.BackColor;
                }

                // Non-Office2000 styles always fall back to a flat checkmark background.
                if ( ( requestedProps & AppearancePropFlags.BackGradientStyle ) != 0 )
                {
                    appearance.BackGradientStyle = GradientStyle.None;
                    requestedProps &= ~AppearancePropFlags.BackGradientStyle;
                }

                if ( ( requestedProps & AppearancePropFlags.BorderColor ) != 0 )
                {
                    switch (style)
                    {
                        case ToolbarStyle.VisualStudio2005:
                            appearance.BorderColor = XPItemColor.HighlightBorder;
                            break;
                        case ToolbarStyle.Office2007:
                            appearance.BorderColor = Office2007ColorTable.Colors.ContextMenuImageBorderColor;
                            break;                        
                        case ToolbarStyle.WindowsVista:
                            appearance.BorderColor = WindowsVistaColorTable.Colors.MenuItemCheckmarkBorder;
                            break;
                        case ToolbarStyle.ScenicRibbon:
                            appearance.BorderColor = ScenicRibbonColorTable.Colors.ContextMenuImageBorderColor;
                            break;
                        case ToolbarStyle.Office2010:
                            appearance.BorderColor = Office2010ColorTable.Colors.ContextMenuImageBorderColor;
                            break;
                        case ToolbarStyle.Office2013:
                            appearance.BorderColor = Office2013ColorTable.Colors.ContextMenuImageBorderColor;
                            break;
                        default:
                            if (drawAsActive)
                                appearance.BorderColor = this.MSColors.ToolBorderMouseDown;
                            else
                                appearance.BorderColor = this.MSColors.ToolBorder;
                            break;
                    }

                    requestedProps &= ~AppearancePropFlags.BorderColor;
                }
            }
            else
            {
                // Apply the defaults.
                //
                if ( ( requestedProps & AppearancePropFlags.BackColor ) != 0 )
                {
                    // The other branch uses system control colors, and when not active adds a 50
                    // percent hatch against a white second color.
                    appearance.BackColor = SystemColors.Control;
                    requestedProps &= ~AppearancePropFlags.BackColor;
                }

                if ( ( requestedProps & AppearancePropFlags.BorderColor3DBase ) != 0 )
                {
                    appearance.BorderColor3DBase = SystemColors.Control;
                    requestedProps &= ~AppearancePropFlags.BorderColor3DBase;
                }

                if ( ( requestedProps & AppearancePropFlags.BackGradientStyle ) != 0 )
                {
                    appearance.BackGradientStyle = GradientStyle.None;
                    requestedProps &= ~AppearancePropFlags.BackGradientStyle;
                }

                if ( ! drawAsActive )
                {
                    if ( ( requestedProps & AppearancePropFlags.BackColor2 ) != 0 )
                    {
                        appearance.BackColor2 = Color.White;
                        requestedProps &= ~AppearancePropFlags.BackColor2;
                    }

                    if ( ( requestedProps & AppearancePropFlags.BackHatchStyle ) != 0 )
                    {
                        appearance.BackHatchStyle = BackHatchStyle.Percent50;
                        requestedProps &= ~AppearancePropFlags.BackHatchStyle;
                    }
                }
            }

            #endregion // Backward-Compat
		}

		#endregion // ResolveAppearance/ResolveDockAreaAppearance/ResolveMenuItemCheckMarkAppearance Methods
    }

}
