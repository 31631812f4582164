/*
 * Creates, reuses and parents the helper controls that the dock manager places on its host:
 * unpinned tab areas, an auto-hide control, docking areas, dockable windows, floating windows and
 * MDI child forms. Controls reported by the designer through ManagedControlInitialized are sorted
 * into "unused" pools. Most Create methods draw from those pools first, then ask the designer host
 * for a component, and construct the control directly only as a last resort. Tab areas, the
 * auto-hide control and pane containers are moved under their parents through ReparentControl,
 * which keeps form activation intact, batches layout and refreshes native handles after the move.
 * The remaining members decide when tab areas and floating windows are visible, and compute the
 * rectangles left inside the host once docked children have taken their edges.
 */
using System;
using System.Diagnostics;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Configuration;
using System.Drawing;
using System.Reflection;
using System.Runtime.Serialization;
using System.Security;
using System.Security.Permissions;
using System.Windows.Forms;
using Infragistics.Shared;
using Infragistics.Win;

namespace Infragistics.Win.UltraWinDock
{
	/// <summary>
	/// Control that adds dockable window functionality to a parent form or control.
	/// </summary>
    /// <remarks>
    /// <p class="body">
    /// A control that provides dockable window support for controls and forms        
    /// </p>
    /// </remarks>
	public partial class UltraDockManager : UltraComponentControlManagerBase, 
		IUltraLicensedComponent, ISupportInitialize, ISerializable, IDeserializationCallback,
		IImageListProvider, IPersistComponentSettings
    { 
		#region IsInheritedReadOnly

		/// <summary>
		/// True only when a designer's inheritance service marks this manager as InheritedReadOnly;
		/// when no such service is available, as at run time, the result is false.
		/// </summary>
		private bool IsInheritedReadOnly
		{
			get
			{
				IInheritanceService inheritanceService = this.GetService( typeof( IInheritanceService ) ) as IInheritanceService;

				if ( null == inheritanceService )
					return false;

				InheritanceAttribute attribute = inheritanceService.GetInheritanceAttribute( this );

				return attribute == InheritanceAttribute.InheritedReadOnly;
			}
		}

		#endregion // IsInheritedReadOnly

		#region Methods

		#region Internal

		#region ManagedControlInitialized

		/// <summary>
		/// Invoked when a control managed by the UltraDockManager has been initialized.
		/// </summary>
		/// <param name="control">The control that was initialized.</param>
		protected internal override void ManagedControlInitialized( Control control )
		{
			if ( null == control )
				return;

			// Each branch returns as soon as its type matches, so a control is placed in at most
			// one list or field.
			if ( control is UnpinnedTabArea )
			{
				// Tab areas that are not docked are kept for later reuse.
				//
				if ( control.Dock == DockStyle.None )
				{
					this.UnusedUnpinnedTabAreas.Add( control );
					return;
				}

				// A tab area that arrives already docked is put straight into use through
				// SetTabArea instead of going into the unused pool.
				this.SetTabArea( (UnpinnedTabArea)control );
				return;
			}

			if ( control is WindowDockingArea )
			{
				// Repeated notifications for the same control are ignored, so an area already in
				// the active or the unused list is never added twice.
				if ( this.WindowDockingAreas.Contains( control ) || this.UnusedWindowDockingAreas.Contains( control ) )
					return;

				this.UnusedWindowDockingAreas.Add( control );
				// Pooled docking areas are undocked so they take no space on the host until
				// CreateDockingArea hands them out again.
				control.Dock = DockStyle.None;
				return;
			}

			if ( control is DockableWindow )
			{
				// Uses the same duplicate check as docking areas, but a pooled dockable window's
				// Dock value is left unchanged.
				if ( this.DockableWindows.Contains( control ) || this.UnusedDockableWindows.Contains( control ) )
					return;

				this.UnusedDockableWindows.Add( control );
				return;
			}

			// The stored auto-hide control is replaced by this one, and CreateAutoHideControl then
			// reuses it unless it has been disposed.
			if ( control is AutoHideControl )
				this.autoHideControl = (AutoHideControl)control;
		}

		#endregion // ManagedControlInitialized

		#region CreateControl

		/// <summary>
		/// Returns null for a null type, a non-Control type, or when no designer host exists, and
		/// callers then construct the control with new. With a host, the method first looks through
		/// the container for a component whose site name and exact type both match.
		/// </summary>
		private Control CreateControl( Type type, string name )
		{
			if( null == type || !type.IsSubclassOf( typeof(Control) ) )			
				return null;

			IDesignerHost host = this.DesignerHost;
			if ( null != host )
			{
				// first walk the container looking for a match
				//
				foreach( IComponent component in host.Container.Components )
				{
					// Only UnpinnedTabArea and AutoHideControl matches are reused, and only while
					// their Manager is still null. A match of any other type, or one already
					// claimed by a manager, is passed over and the search continues.
					if ( component.Site.Name == name && component.GetType() == type )
					{
						if ( type == typeof( UnpinnedTabArea ) )
						{
							UnpinnedTabArea area = component as UnpinnedTabArea;

							if (null == area || area.Manager != null)
								continue;

							return area;
						}
						else if ( type == typeof( AutoHideControl ) )
						{
							AutoHideControl r = component as AutoHideControl;

							if (null != r && null == r.Manager)
								return r;
						}
					}
				}
				// When nothing reusable is found, the host creates a new sited component under the
				// requested name, so it shares the naming scheme that later searches use.
				return host.CreateComponent( type, name ) as Control;
			}
			return null;
		}

		#endregion // CreateControl

		#region Unpinned TabArea

		/// <summary>
		/// Returns true as soon as any slot in tabAreas is filled; CreateManagedControls uses this
		/// so the four side areas are created only once.
		/// </summary>
		private bool HasUnpinnedTabAreas
		{
			get
			{
				foreach ( UnpinnedTabArea tabArea in this.tabAreas )
				{
					if (null != tabArea)
						return true;
				}

				return false;
			}
		}

		//get the default unpinned tab area name
		internal string GetUnpinnedTabAreaName( DockedSide side )
		{
			Debug.Assert( this.HostControl != null, "No host. unpinned name bad" );
			
			string name = this.HostControl.Name;

			// For example, a host named "Form1" and the Left side give
			// "_Form1UnpinnedTabAreaLeft", which is the site name CreateControl searches for.
			return string.Format( "_{0}UnpinnedTabArea{1}", name, side.ToString() );
		}

		#region CreateUnpinnedTabArea

		private void CreateUnpinnedTabArea( DockedSide side )
		{
			UnpinnedTabArea tabArea = null;

			// The pool is searched for an undisposed area whose Dock already equals this side's
			// DockStyle. A match is taken out of the pool and registered, and the method returns
			// without setting its Owner or reparenting it.
			if ( this.UnusedUnpinnedTabAreas.Count > 0 )
			{
				DockStyle dock = UltraDockManager.DockedSideToDockStyle( side );

				foreach( UnpinnedTabArea ta in this.UnusedUnpinnedTabAreas )
				{
					if ( ta.Dock == dock ) 
					{
						if (ta.IsDisposed)
							continue;

						tabArea = ta;
						break;
					}
				}

				if ( tabArea != null )
				{
					this.UnusedUnpinnedTabAreas.Remove( tabArea );
			
					this.SetTabArea( tabArea );

					return;
				}
			}

			// Otherwise the area is taken from the designer container or host, or built with new
			// when there is no designer. In every case it gets this side's Dock, this manager as
			// Owner, registration, and the host as parent.
			string name = this.GetUnpinnedTabAreaName( side );
			tabArea = CreateControl( typeof( UnpinnedTabArea ), name ) as UnpinnedTabArea;

			if ( null == tabArea )
			{
				tabArea = new UnpinnedTabArea();
				tabArea.Name = name;
			}

			tabArea.Dock = UltraDockManager.DockedSideToDockStyle( side );

			tabArea.Owner = this;		

			this.SetTabArea( tabArea );

			this.ReparentControl( tabArea, this.HostControl );
		}

		#endregion // CreateUnpinnedTabArea

		#endregion // Unpinned TabArea

		#region ReparentControl

		/// <summary>
		/// Moves a control under newParent, or detaches it when newParent is null. Nothing is moved
		/// when a designer host has no root component, when either control is disposed or
		/// disposing, while the manager is unhooking during dispose, when the parent would not
		/// change, or while a nested host designer is closing.
		/// </summary>
		internal void ReparentControl( Control control, Control newParent )
		{
			if ( control == null )
				return;

            if (this.DesignerHost != null && this.DesignerHost.RootComponent == null)
                return;

            if ( control.Disposing || control.IsDisposed )
                return;

            if ( null != newParent && ( newParent.IsDisposed || newParent.Disposing ) )
                return;

			if ( this.isUnhookingDuringDispose )
				return;

			Control parent = Utilities.GetParent( control );

			if ( parent == newParent )
				return;

			if ( this.IsWithinClosingNestedHostDesigner )
				return;

			// Whether the control or the new parent sits on the active form is recorded before the
			// move, because the walk up the Parent chain no longer reaches that form once the
			// control is detached.
			bool hadFocus = this.IsOnActiveForm( control );
			bool newParentHasFocus = this.IsOnActiveForm( newParent );

			if ( parent != null )
			{
				Form form = Utilities.FindForm(parent);

				// At run time, if focus is inside the control being moved, the form's active
				// control is first moved to the control's parent. The active control of any nested
				// container that holds the focus is then cleared, so the form does not keep
				// pointing into a control that is leaving it. Any exception here is swallowed so
				// the move still goes ahead.
				if ( null != form && !this.IsDesignMode && this.ContainsActiveControl( control, form ) )
				{
					try
					{
						Control activeControlParent = Utilities.GetParent( control );

						// The control being set as the form's active control has to belong to the form.
						if ( activeControlParent != form )						
							Utilities.SetActiveControl( form, Utilities.GetParent( control ) );						

						IContainerControl containerControl = Utilities.GetContainerControl( control );
						if ( containerControl != null && containerControl != form &&
							ContainsActiveControl( control ) )
							Utilities.SetActiveControl( containerControl, null );
					}
					catch{}
				}

				// When the control is only detached, it is removed from the old parent's
				// collection. When it moves to a new parent and is a DockControlBase, font-change
				// handling stays off until after Controls.Add and is switched back on further
				// down.
				if ( newParent == null )
					parent.Controls.Remove( control );
				else if ( control is DockControlBase )
				{
					// Temporarily suspend the font change processing while the control
					// is being reparented.
					// 
					( (DockControlBase)control ).suspendOnFontChanged = true;
				}

				control.Parent = null;
			}

			if ( newParent != null )
			{
				// Prevent positioning and sizing of child controls while a certain operation
				// is performed on the container.
				//
				newParent.SuspendLayout();
			
				// Layout is suspended on both the new parent and its form so that adding the
				// control does not lay out either one straight away; ResumeLayout(false) in the
				// finally block lifts the suspension without forcing an immediate layout.
				Form form = Utilities.FindForm( newParent );
				if ( null != form )
					form.SuspendLayout();

				try
				{
					newParent.Controls.Add( control );

					// A new parent that has a handle but is not yet Created would leave the child
					// without one, so at run time a visible child without a handle gets its handle
					// created here.
					if ( !newParent.Created && newParent.IsHandleCreated && !control.IsHandleCreated && control.Visible && !this.DesignMode )
						control.CreateControl();
				}
				finally
				{
					// The form is activated again only at run time, only when the control or the
					// new parent was on the active form before the move, and only if some form is
					// still active.
					if ( null != form )
					{
						newParent.ResumeLayout( false );
					
						form.ResumeLayout( false );

						// No need restore active controls in design mode because we never
						// messed with active controls.
						
						if ( ! this.IsDesignMode &&  ( hadFocus || newParentHasFocus ) && Utilities.ActiveForm != null )
							Utilities.ActivateForm( form );
					}
					else
						newParent.ResumeLayout( false );
					
				}

				if ( control is DockControlBase )
					( (DockControlBase)control ).suspendOnFontChanged = false;	
			}
			else
				control.Parent = null;

            // Tree controls' tool tips remain stale after reparenting, so reset them.
            //
            this.ResetTreeToolTips( control );

            // Setting ScrollBars to some other value and then back leaves the setting as it was.
            // For example, Vertical goes to None and back to Vertical, and Both goes to None and
            // back to Both. ForceRecreateHandleManually uses the same toggle to make the control
            // rebuild its handle.
            if (control is TextBox)
            {
                TextBox textBox = control as TextBox;
                
				if ( textBox.IsHandleCreated )
				{
					// only change the scrollbars if a handle exists for the textbox.
					//
					ScrollBars bars = textBox.ScrollBars;

					textBox.ScrollBars = ( bars == ScrollBars.None ) ?
						ScrollBars.Both : ScrollBars.None;

					textBox.ScrollBars = bars;
				}
                
            }

			// Only a UserControl host at run time has the moved control's native handle rebuilt;
			// other hosts and the designer skip this step.
			if ( ! this.DesignMode && HostControl is UserControl )
				this.RecreateControlHandles( control );
		}

		/// <summary>
		/// Reflection is tried first, and the property toggles below are used only when that call
		/// reports failure.
		/// </summary>
		private void RecreateControlHandles( Control control )
		{
			// If recreating the handle through the control itself fails, 
			// recreate the handle manually.
			// 
			if ( UltraDockManager.IsHandleRecreationNeeded( control ) && ! UltraDockManager.ForceRecreateHandle( control ) )
				UltraDockManager.ForceRecreateHandleManually( control );
		}

		/// <summary>
		/// Each branch sets one property to a different value and then back, so the final value is
		/// unchanged while the setter rebuilds the window handle; MonthCalendar instead assigns
		/// MonthlyBoldedDates to itself. These are the same nine types that
		/// IsHandleRecreationNeeded accepts, and any other type is left untouched.
		/// </summary>
		private static void ForceRecreateHandleManually( Control control )
		{
			// Force the control to recreate it's handle.
			if ( control is TextBox )
			{
				TextBox textBox = control as TextBox;
				if ( textBox != null )
				{
					ScrollBars bars = textBox.ScrollBars;
					if ( bars == ScrollBars.None )
						textBox.ScrollBars = ScrollBars.Both;
					else
						textBox.ScrollBars = ScrollBars.None;

					textBox.ScrollBars = bars;
					return;
				}
			}
			else if ( control is TreeView )
			{
				( (TreeView)control ).CheckBoxes =  ! ((TreeView)control).CheckBoxes;
				( (TreeView)control ).CheckBoxes =  ! ((TreeView)control).CheckBoxes;
				return;
			}
			else if ( control is TrackBar )
			{
				TickStyle tickStyle = ( (TrackBar)control ).TickStyle;

				// For example, TickStyle.BottomRight goes to None and back to BottomRight, while
				// None goes to Both and back to None.
				if ( tickStyle == TickStyle.None )
					( (TrackBar)control ).TickStyle = TickStyle.Both;
				else
					( (TrackBar)control ).TickStyle = TickStyle.None;

				( (TrackBar)control ).TickStyle = tickStyle;
			}
			else if ( control is MonthCalendar )
			{
				( (MonthCalendar)control ).MonthlyBoldedDates = ((MonthCalendar)control).MonthlyBoldedDates;
				return;
			}
			else if ( control is ListView )
			{
				( (ListView)control ).Scrollable =  ! ((ListView)control).Scrollable;
				( (ListView)control ).Scrollable =  ! ((ListView)control).Scrollable;
				return;
			}
			else if ( control is DateTimePicker )
			{
				( (DateTimePicker)control ).ShowCheckBox =  ! ((DateTimePicker)control).ShowCheckBox;
				( (DateTimePicker)control ).ShowCheckBox =  ! ((DateTimePicker)control).ShowCheckBox;
				return;
			}
			else if ( control is RichTextBox )
			{
				RichTextBox richTextBox = control as RichTextBox;
				if ( richTextBox != null )
				{
					RichTextBoxScrollBars bars = richTextBox.ScrollBars;
					if ( bars == RichTextBoxScrollBars.None )
						richTextBox.ScrollBars = RichTextBoxScrollBars.Both;
					else
						richTextBox.ScrollBars = RichTextBoxScrollBars.None;

					richTextBox.ScrollBars = bars;
					return;
				}
			}
			else if ( control is ToolBar )
			{
				( (ToolBar)control ).Divider = ! ( (ToolBar)control ).Divider;
				( (ToolBar)control ).Divider = ! ( (ToolBar)control ).Divider;
				return;
			}
			else if ( control is StatusBar )
			{
				( (StatusBar)control ).SizingGrip = ! ( (StatusBar)control ).SizingGrip;
				( (StatusBar)control ).SizingGrip = ! ( (StatusBar)control ).SizingGrip;
				return;
			}
		}

		/// <summary>
		/// Null controls and controls without a handle give false, since there is no handle to
		/// rebuild.
		/// </summary>
		private static bool IsHandleRecreationNeeded( Control control )
		{
			if ( null == control || ! control.IsHandleCreated )
				return false;

			return control is TextBox || control is TrackBar || control is MonthCalendar
				|| control is ListView || control is RichTextBox || control is DateTimePicker
				|| control is StatusBar || control is ToolBar || control is TreeView;
		}

		/// <summary>
		/// Calls the non-public RecreateHandle method through reflection, asserting member-access
		/// permission where this is allowed. A SecurityException or MissingMethodException gives
		/// false so the caller falls back to manual toggles, and any other exception reaches the
		/// caller.
		/// </summary>
		private static bool ForceRecreateHandle( Control control )
		{
			ReflectionPermission permission = new ReflectionPermission( ReflectionPermissionFlag.MemberAccess );

			try
			{
				if ( Infragistics.Win.Utilities.CanAssert )
					permission.Assert( );

				BindingFlags flags = BindingFlags.NonPublic | BindingFlags.Instance | BindingFlags.InvokeMethod;

				control.GetType( ).InvokeMember( "RecreateHandle", flags, null, control, null );

				return true;
			}
			catch ( SecurityException )
			{
				return false;
			}
			catch ( MissingMethodException )
			{
				return false;
			}
		}

		/// <summary>
		/// Walks down the focus chain: the result is true when the container's active control is
		/// the control itself or lies inside it. If the active control is itself a
		/// ContainerControl, the check repeats one level deeper in that control.
		/// </summary>
		private bool ContainsActiveControl( Control control, ContainerControl container )
		{
			if ( null == control || null == container )
				return false;

			Control activeControl = container.ActiveControl;

			if ( control == activeControl || control.Contains( activeControl ) )
				return true;

			if ( activeControl is ContainerControl )
				return this.ContainsActiveControl( control, activeControl as ContainerControl );

			return false;
		}

        /// <summary>
        /// Walks up from the nearest container's active control through its parents, and returns
        /// true if the control appears on that chain.
        /// </summary>
        private static bool ContainsActiveControl( Control control )
        {
            IContainerControl container = Utilities.GetContainerControl( control );
            if ( null == container )
                return false;

            for ( Control c = container.ActiveControl; null != c; c = Utilities.GetParent( c ) )
            {
                if ( c == control )
                    return true;
            }

            return false;
        }

        /// <summary>
        /// Searches depth first and resets tooltips on every TreeView that has a handle. The search
        /// does not go into a TreeView's children or into any control that has no handle yet.
        /// </summary>
        internal void ResetTreeToolTips( Control control )
        {
            if ( !control.IsHandleCreated )
                return;
            if ( control is TreeView )
            {
                NativeWindowMethods.ResetTreeTooltips(control as TreeView);
                return;
            }

            foreach ( Control c in control.Controls )
                ResetTreeToolTips( c );
        }

		/// <summary>
		/// Walks up the Parent chain from the control and compares each level with Form.ActiveForm.
		/// A null control, no match, or a SecurityException gives false.
		/// </summary>
		private bool IsOnActiveForm( Control control )
		{
			try
			{
				// we need to touch the ActiveForm property here 
				// otherwise we get a security exception when we try later
				// to get the Active form from the host control appears to be.		
				UIPermission uiPermission = new UIPermission( UIPermissionWindow.AllWindows );
				
				if ( Infragistics.Win.Utilities.CanAssert )
					uiPermission.Assert( );

				Form activeForm = System.Windows.Forms.Form.ActiveForm;

				while( control != null)
				{
					if ( activeForm == control )
						return true;

					control = control.Parent;
				}
			}
			catch ( SecurityException )
			{}
		
			return false;
		}

		#endregion // ReparentControl

		#region AutoHideControl

		//get the default auto hide control name
		internal string GetAutoHideControlName()
		{
			Debug.Assert( this.HostControl != null, "No host. ahc name bad" );
			
			string name = this.HostControl.Name;

			// For example, a host named "Form1" gives "_Form1AutoHideControl".
			return string.Format( "_{0}AutoHideControl", name );
		}

		/// <summary>
		/// An existing control that has not been disposed is kept. Otherwise one is found or
		/// created through CreateControl or built with new, then given this manager as Owner, a
		/// copy of AllowDrop, and the host as parent.
		/// </summary>
		private void CreateAutoHideControl()
		{
			// don't recreated if it's there
			//
			if ( null != this.AutoHideControl  && !this.AutoHideControl.IsDisposed)
				return;

			string name = this.GetAutoHideControlName();

			this.autoHideControl = CreateControl( typeof( AutoHideControl ), name ) as AutoHideControl;

			if ( null == this.autoHideControl )
			{
				this.autoHideControl = new AutoHideControl();
				this.autoHideControl.Name = name;
			}
		
			this.autoHideControl.Owner = this;

			this.autoHideControl.AllowDrop = this.AllowDrop;

			// need to parent this autohidecontrol
			//
			this.ReparentControl( this.AutoHideControl, this.HostControl );
		}

		#endregion // AutoHideControl

		#region Create Managed Controls

		private void CreateManagedControls()
		{
			// Tab areas for the four sides are created only when none exist yet, while the
			// auto-hide control is checked on every call.
			if ( !this.HasUnpinnedTabAreas )
			{
				// first intialize the tab areas
				//
				this.CreateUnpinnedTabArea( DockedSide.Left );
				this.CreateUnpinnedTabArea( DockedSide.Right );
				this.CreateUnpinnedTabArea( DockedSide.Top );
				this.CreateUnpinnedTabArea( DockedSide.Bottom );
			}

			// then create the autohide control
			//
			this.CreateAutoHideControl();
		
		}

		#endregion // Create Managed Controls

		#region DockingAreas

        /// <summary>
        /// Returns whether the manager is currently being disposed. 
        /// </summary> 
		internal bool IsDisposing
		{
            get { return this.isDisposing; }
        }		

		#region CreateDockingArea

		private WindowDockingArea CreateDockingArea( bool inherited, bool alwaysCreateNew )
		{
			WindowDockingArea dockingArea = null;

			// With alwaysCreateNew false and a non-empty pool, GetControl chooses a pooled area by
			// the inherited flag. An unusable pick triggers a second call with alwaysCreateNew
			// true, which skips the pool, so the recursion is at most one level deep.
			if ( !alwaysCreateNew && this.UnusedWindowDockingAreas.Count > 0 )
			{
				dockingArea = this.GetControl( this.UnusedWindowDockingAreas, inherited ) as WindowDockingArea;

				// That recursive call already registers the new area and sets its owner, so it is
				// returned as is.
				if ( dockingArea == null || dockingArea.IsDisposed || dockingArea.Disposing)
					return this.CreateDockingArea( inherited, true );
				
			}
			else
			{
				// A fresh area comes from the designer host when there is one, so it is sited in
				// the container; otherwise it is built with new.
				IDesignerHost host = this.DesignerHost;
				if ( null != host )
					dockingArea = host.CreateComponent( typeof( WindowDockingArea ) ) as WindowDockingArea;
				else
					dockingArea = new WindowDockingArea();
			}

			this.InitializeContextMenu( dockingArea );

			if ( this.CanSetAllowDrop )
				this.InitializeAllowDrop( dockingArea, this.AllowDrop );

			// Start out with the host control's font rather than the default control font.
			// 
			if ( null != this.HostControl )
				dockingArea.Font = this.HostControl.Font;

			// Registering the area raises WindowDockingAreas.Count, which InnerDockAreaBounds
			// subtracts from 100 to get its threshold.
			this.WindowDockingAreas.Add( dockingArea );

            dockingArea.Owner = this;

            return dockingArea;
		}
		
		#endregion // CreateDockingArea

		#endregion // DockingAreas

		#region CreateFloatingWindow

		private FloatingWindowContainer CreateUnmanagedFloatingWindowContainer( )
		{
			return new FloatingWindowContainerEx( );
		}

		private FloatingWindowContainer CreateFloatingWindow()
		{
			FloatingWindowContainer floatingWindow = null;

			// Pooled windows are taken from the end of the list. For example, with 3 pooled
			// windows the one at index 2 is reused and removed, so nothing has to shift.
			if ( this.UnusedFloatingWindows.Count > 0 )
			{
				int index = this.UnusedFloatingWindows.Count - 1;
				floatingWindow = this.UnusedFloatingWindows[index] as FloatingWindowContainer;
				this.UnusedFloatingWindows.RemoveAt( index );
			}
			else
			{
				//creation of the FloatingWindowContainerEx class requires us to request 
				//unmanaged code permissions. Before doing so, we must make sure we can do so.
				//
				SecurityPermission secUnmanagedCode = new SecurityPermission( SecurityPermissionFlag.UnmanagedCode );
				
				// The extended container is tried first under an unmanaged-code assertion. If that
				// fails, the assertion is reverted and SafeTopLevelWindows is demanded; when that
				// demand also fails, the method returns null and callers must handle it. Otherwise
				// a plain FloatingWindowContainer is built.
				try
				{
					if ( Infragistics.Win.Utilities.CanAssert )
						secUnmanagedCode.Assert( );
					
					floatingWindow = this.CreateUnmanagedFloatingWindowContainer( );
				}
				catch
				{
					// the demand will not have passed, now assert the higher level
					// security permission.
					//
					CodeAccessPermission.RevertAssert( );
					
					UIPermission secWindow = new UIPermission( UIPermissionWindow.SafeTopLevelWindows );
					
					try
					{
						if ( Infragistics.Win.Utilities.CanAssert )
							secWindow.Assert( );
						
						secWindow.Demand( );
					}
					catch
					{
						return null;
					}

					floatingWindow = new FloatingWindowContainer( );
				}
			}

			if ( this.CanSetAllowDrop )
				this.InitializeAllowDrop( floatingWindow, this.AllowDrop );

			// make sure to have the floating window keep track of the created floating windows
			this.FloatingWindows.Add( floatingWindow );
			
			return floatingWindow;
		}

		#endregion //CreateFloatingWindow

		#region CreateDockableWindow

		/// <summary>
		/// Follows the same pool-then-create pattern as CreateDockingArea, including the single
		/// fallback call with alwaysCreateNew true.
		/// </summary>
		private DockableWindow CreateDockableWindow( bool inherited, bool alwaysCreateNew )
		{
			DockableWindow dockableWindow = null;
			
			if ( !alwaysCreateNew && this.UnusedDockableWindows.Count > 0 )
			{
				dockableWindow = this.GetControl( this.UnusedDockableWindows, inherited ) as DockableWindow;

				if ( dockableWindow == null || dockableWindow.IsDisposed || dockableWindow.Disposing)
					return this.CreateDockableWindow( inherited, true );
					
			}
			else
			{
				IDesignerHost host = this.DesignerHost;
				if ( null != host )
					dockableWindow = host.CreateComponent( typeof( DockableWindow ) ) as DockableWindow;
				else
					dockableWindow = new DockableWindow();
			}

			this.InitializeContextMenu( dockableWindow );

			if ( this.CanSetAllowDrop )
				this.InitializeAllowDrop( dockableWindow, this.AllowDrop );

			// need to track created dockable windows
			//
			this.DockableWindows.Add( dockableWindow );
            
            dockableWindow.Owner = this;

			// The dockable window uses the host control's binding context, 
			// but only when not in design mode.
			//
			if ( null != this.HostControl  && !this.IsDesignMode)
				dockableWindow.BindingContext = this.HostControl.BindingContext;

			return dockableWindow;
		}

		#endregion //CreateDockableWindow		

		#region CreatePaneContainer

		/// <summary>
		/// The pane's window is undocked and shown only when the manager is visible and the pane is
		/// visible. pane.Container is then parented to the docking area, and pane.Control to
		/// pane.Container, in that order.
		/// </summary>
		private void CreatePaneContainer( DockableControlPane pane, WindowDockingArea dockingArea)
		{
			DockableWindow dockableWindow = this.GetPaneContainer( pane );

			// keep it below the panel
			//
			dockableWindow.Dock = DockStyle.None;

			dockableWindow.Visible = this.Visible ? pane.IsVisible : false;

			// now parent the pane's user control to the dockingArea for the pane
			//
			this.ReparentControl( pane.Container, dockingArea );

			// now parent the pane's user control to the container. we are
			// doing it this way to get the pane parented under the FloatingWindow
			// correctly since the pane can be there in certain situaions
			//
			this.ReparentControl( pane.Control, pane.Container );
		}

		#endregion // CreatePaneContainer

		#region Create MDI child forms

		#region CreateMdiChildForm

		private MdiChildFormBase CreateUnmanagedMdiChildForm( DockableControlPane pane )
		{
			return new MdiChildForm( pane, this ); 
		}

		/// <summary>
		/// Uses the same two-step permission fallback as CreateFloatingWindow: the extended form
		/// comes first, then the base form if SafeTopLevelWindows is granted, and otherwise null.
		/// MDI child forms have no reuse pool.
		/// </summary>
		private MdiChildFormBase CreateMdiChildForm( DockableControlPane pane )
		{
			MdiChildFormBase mdiChildForm = null;

			SecurityPermission secUnmanaged = new SecurityPermission( SecurityPermissionFlag.UnmanagedCode );

			try
			{
				if ( Infragistics.Win.Utilities.CanAssert )
					secUnmanaged.Assert();

				mdiChildForm = this.CreateUnmanagedMdiChildForm( pane );

			}
			catch
			{
				// remove the unmanaged assertion
				CodeAccessPermission.RevertAssert();

				// only admit in trusted waters...
				UIPermission secWindow = new UIPermission( UIPermissionWindow.SafeTopLevelWindows );
				try
				{
					if ( Infragistics.Win.Utilities.CanAssert )
						secWindow.Assert( );

					secWindow.Demand( );
				}
				catch
				{
					// no you can't have an mdi child window
					return null;
				}
				
				mdiChildForm = new MdiChildFormBase( pane, this );
			}

			// This should be done after the child form has been created.
			this.InitializeContextMenu( mdiChildForm );

			if ( this.CanSetAllowDrop )
				this.InitializeAllowDrop( mdiChildForm, this.AllowDrop );

			// keep track of our newly created mdiChildForms
			//
			this.MdiChildForms.Add( mdiChildForm );

			return mdiChildForm;
		}

		#endregion // CreateMdiChildForm
		
		#endregion // Create MDI Child Forms

		#region ControlPanes

		#region InitializeControlPanesCollection

		private void InitializeControlPanesCollection()
		{
			this.FindPaneWithCriteria( this.ControlPanes, new DoesPaneMeetCriteria( this.DoesControlPaneExist ) );
		}

		#endregion // InitializeControlPanesCollection

		#endregion // ControlPanes

		#region Initialize

		#region InitializeUnpinnedTabAreas

		/// <summary>
		/// Indexes slots 0 to 3 without a null check, so all four tab areas must already exist when
		/// this runs.
		/// </summary>
		private void InitializeUnpinnedTabAreas()
		{
			for ( int i = 0; i < 4; i ++ )
			{
				UnpinnedTabArea tabArea = this.tabAreas[i];

				tabArea.Enabled = this.Enabled;
                tabArea.Visible = this.IsUnpinnedTabAreaVisible( tabArea );
			}
		}

		#endregion // InitializeUnpinnedTabAreas

		#endregion // Initialize

		#region IsUnpinnedTabAreaVisible

        /// <summary>
        /// The checks run in order: a null area, ShowUnpinnedTabAreas set to False, or a hidden
        /// manager each give false. A resolved value of True always shows the area; otherwise an
        /// area is shown only while it holds tab groups, so an area with 0 groups is hidden.
        /// </summary>
        internal bool IsUnpinnedTabAreaVisible( UnpinnedTabArea tabArea )
        {
            if ( null == tabArea )
                return false;

            if ( this.ShowUnpinnedTabAreas == DefaultableBoolean.False )
                return false;

			// If we are not visible, we are not visible, look no further.
			// 
            if ( !this.Visible )
                return false;

            return this.ShowUnpinnedTabAreasResolved == DefaultableBoolean.True
                ? true
                : tabArea.TabGroups.Count > 0;
        }

		#endregion // IsUnpinnedTabAreaVisible

		#region GetUnpinnedAreaForPane

		/// <summary>
		/// Converts the pane's docked location to a DockStyle and returns the tab area docked on
		/// that side. The result is null when the pane has no DockAreaPane or no tab area matches.
		/// </summary>
		internal UnpinnedTabArea GetUnpinnedAreaForPane( DockableControlPane pane )
		{
			DockAreaPane dockAreaPane = pane.DockAreaPane;

			if ( null == dockAreaPane )
				return null;

			// first get the dock style of the tabarea this pane is docked on
			//
			DockStyle dock = DockAreaPane.DockedLocationToDockStyle( dockAreaPane.DockedLocation );

			// loop through the tab areas to find the right one for this pane
			//
			foreach ( UnpinnedTabArea tabArea in this.UnpinnedTabAreas )
			{
				if ( tabArea.Dock == dock )
					return tabArea;
			}

			// couldn't find dock area
			return null;
		}

		#endregion //GetUnpinnedAreaForPane

		#region ResetUnpinnedTabAreaVisibility

		private void ResetUnpinnedTabAreaVisibility()
		{
			foreach ( UnpinnedTabArea tabArea in this.UnpinnedTabAreas )
			{
                // Unlike InitializeUnpinnedTabAreas, this skips empty slots.
                if (null != tabArea)
                    tabArea.Visible = this.IsUnpinnedTabAreaVisible(tabArea);
			}
		}

		#endregion // ResetUnpinnedTabAreaVisibility

		#region ResetFloatingWindowVisibility

		private void ResetFloatingWindowVisibility( bool show )
		{
			try
			{
				// Graphics caching is started before the loop and always ended in finally, even
				// when setting Visible throws.
				DrawUtility.BeginGraphicsCaching();

				// If host control's form is minimized, make all floating windows invisible.
				//
				bool formMinimized = false;
				// Floating windows are hidden when either the host's form or that form's parent
				// form is minimized.
				if ( null != this.hookedHostControlForm && FormWindowState.Minimized == this.hookedHostControlForm.WindowState )
					formMinimized = true;
				else if ( null != this.hookedHostFormParent && FormWindowState.Minimized == this.hookedHostFormParent.WindowState )
					formMinimized = true;

				foreach ( FloatingWindowContainer floater in this.FloatingWindows )
				{
					if ( null != floater && ! floater.IsDisposed && !floater.Disposing )
					{
						// A window is hidden when show is false, it has no DockAreaPane, the form
						// is minimized, or its pane is not visible. Otherwise it also needs the
						// manager to be visible and ShowFloatingWindows to be set, and at design
						// time HideFloatingWindowsAtDesignTime must be off as well.
						if ( ! show || null == floater.DockAreaPane 
							|| formMinimized 
							|| ! floater.DockAreaPane.IsVisible )
						{
							floater.Visible = false;
						}
						else if ( this.IsDesignMode )
						{
							floater.Visible = show && this.Visible && this.ShowFloatingWindows && ! this.HideFloatingWindowsAtDesignTime;
						}
						else
						{	
							floater.Visible = show && this.Visible && this.ShowFloatingWindows;
						}
					}
				}
			}
			finally
			{ 
				// Finially make sure this get's called otherwise lots of problems
				DrawUtility.EndGraphicsCaching();
			}
		}

		#endregion // ResetFloatingWindowVisibility

		#region Get Container Rectangles

		/// <summary>
		/// Starts from the host's DisplayRectangle and cuts away the thickness of every visible
		/// docked child whose priority level is at least lowestDockAreaValue. Top and Left children
		/// also move the origin. For example, an 800x600 area at 0,0 with a 30-high Top child and a
		/// 50-wide Left child becomes X=50, Y=30, W=750, H=570. Fill and None children are ignored.
		/// </summary>
		internal Rectangle ContainingRect( int lowestDockAreaValue )
		{
			Control parent = this.HostControl;

			if ( null == parent )
				return Rectangle.Empty;

			Rectangle rect = parent.DisplayRectangle;

			for ( int i = 0; i < parent.Controls.Count; i++ )
			{
				Control control = parent.Controls[i];

				if (!control.Visible)
					continue;

				// Just based this off of the priority
				//
				int priority = DockingAreaManager.GetPriorityLevel( control );

				if (priority < lowestDockAreaValue)
					continue;

				Rectangle bounds = control.Bounds;

				switch( control.Dock )
				{					
					case DockStyle.Top:
						rect.Height -= bounds.Height;
						rect.Y += bounds.Height;
						break;
					case DockStyle.Bottom:
						rect.Height -= bounds.Height;
						break;					
					case DockStyle.Left:
						rect.Width -= bounds.Width;
						rect.X += bounds.Width;
						break;
					case DockStyle.Right:
						rect.Width -= bounds.Width;
						break;
				}
			}

			return rect;
		}

		#region OuterUnpinnedTabAreaBounds

		internal Rectangle OuterUnpinnedTabAreaBounds
		{
			get
			{
				// A higher threshold lets fewer children count, so this rectangle is never smaller
				// than the ones built with lower thresholds.
				return this.ContainingRect( 301 );
			}
		}
		
		#endregion // OuterUnpinnedTabAreaBounds

		#region InnerUnpinnedTabAreaBounds

		internal Rectangle InnerUnpinnedTabAreaBounds
		{
			get
			{
				return this.ContainingRect( 199 );
			}
		}

		#endregion // InnerUnpinnedTabAreaBounds

		#region InnerDockAreaBounds

		internal Rectangle InnerDockAreaBounds
		{
			get
			{
				// The threshold falls as docking areas are added; for example, with 3 areas it is
				// 97, so more low-priority children shrink the rectangle.
				return this.ContainingRect( 100 - this.WindowDockingAreas.Count );
			}
		}
		
		#endregion // InnerDockAreaBounds

		#region InnerDockedControlsBounds

		/// <summary>
		/// Finds the innermost edge on each side without any priority filter: the largest Bottom
		/// among Top-docked children, the smallest Top among Bottom-docked ones, and likewise for
		/// Left and Right. For example, Top children with bottoms 25 and 60 give top = 60. A side
		/// with no docked child keeps -1 and falls back to the display rectangle's edge.
		/// </summary>
		internal Rectangle InnerDockedControlsBounds
		{
			get
			{
				if ( null == this.HostControl )
					return Rectangle.Empty;

				ContainerControl hostControl = this.HostControl;
				Rectangle displayRect = hostControl.DisplayRectangle;

				int left = -1, top = -1, right = -1, bottom = -1;

				foreach ( Control c in hostControl.Controls )
				{
                    if (!c.Visible)
                        continue;

					switch ( c.Dock )
					{
						case DockStyle.Top:
							if ( top == -1 || c.Bottom > top )
								top = c.Bottom;
							break;
						case DockStyle.Bottom:
							if ( bottom == -1 || c.Top < bottom )
								bottom = c.Top;
							break;
						case DockStyle.Left:
							if ( left == -1 || c.Right > left )
								left = c.Right;
							break;
						case DockStyle.Right:
							if ( right == -1 || c.Left < right )
								right = c.Left;
							break;
					}
				}

				if ( left == -1 ) 
					left = displayRect.Left;

				if ( right == -1 )
					right = displayRect.Right;

				if ( top == -1 )
					top = displayRect.Top;

				if ( bottom == -1)
					bottom = displayRect.Bottom;

				Rectangle rect = Rectangle.FromLTRB( left, top, right, bottom );

				return rect;
			}
		}
		
		#endregion // InnerDockedControlsBounds

		#endregion // Get Container Rectangles

		#region GetTabArea
		internal UnpinnedTabArea GetTabArea( DockedSide side)
		{
			// The side's enum value is used directly as the array index, so it must fall inside
			// tabAreas.
			return this.tabAreas[ (int)side];
		}
		#endregion

		#endregion // Internal

		#endregion // Methods
	}
}
