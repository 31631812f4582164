using System;
using System.ComponentModel;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinDock
{
	/// <summary>
	/// Base class for controls that can de docked.
	/// </summary>
	[ComVisible(true)]
	public abstract class DockControlBase : ManagedContainerControlBase, IReceiveMouseMessage, IReceiveKeyMessage, Infragistics.Win.Touch.ISupportTouchMetrics
	{
		#region Private Members

		DragManager dragManager;
		bool dragStarted;
		IAsyncResult pendingVerifyChildElements;

		internal bool skipDestroyComponent = false;

		internal bool suspendOnFontChanged;

		#endregion Private Members

		#region Constructors

		/// <summary>
		/// Initializes a new instance of the <see cref="DockControlBase"/> class.
		/// </summary>
		protected DockControlBase() 
		{
			// the pane control should never receive focus
			this.SetStyle( ControlStyles.Selectable, false );

			SetStyle( ControlStyles.Selectable, false );
		}

		#endregion Constructors

		#region HasControlUIElement

		/// <summary>
		/// Indicates whether the control has a control element.
		/// </summary>
		protected internal abstract bool HasControlUIElement
		{
			get;
		}

		#endregion HasControlUIElement

		#region PotentialStartDrag

		internal bool PotentialStartDrag( DragManager dragManager ) 
		{
			return this.PotentialStartDrag(dragManager, false);
		}

		internal bool PotentialStartDrag(DragManager dragManager, bool preventPaneSelectionOnFocus)
		{
			// The static flag is saved here and restored in the finally block, so it is only
			// overridden while this control is being focused and always reverts, even when
			// focusing throws.
			bool originalPreventPaneSelectionOnFocus = DockManager.PreventPaneSelectionOnFocus;

			try
			{
				DockManager.PreventPaneSelectionOnFocus = preventPaneSelectionOnFocus;

				// The drag manager is stored before the design mode check, so IsInDrag routes
				// input to it in design mode too, where the Selectable style is left alone.
				this.dragManager = dragManager;

				// don't change the selectable style when in design mode
				if ( this.DockManager.IsDesignMode )
					return true;

				// set this style to true so focus can be set to this control
				this.SetStyle( ControlStyles.Selectable, true );

				// This older runtime path sets the active control explicitly before focusing,
				// which appears needed for focus to take there.
				if ( Utilities.IsClr1 )
				{
					// force Focus
					Utilities.SetActiveControl( this, null );
				}

				Utilities.FocusControl( this );

				return true;
			}
			catch
			{
				// On failure the drag manager is cleared so that IsInDrag reports false and no
				// later input is routed to a half-started drag.
				this.dragManager = null;
				return false;
			}
			finally
			{
				DockManager.PreventPaneSelectionOnFocus = originalPreventPaneSelectionOnFocus;
			}
		}
		#endregion PotentialStartDrag

		#region DelayedMouseCapture

		internal void DelayedMouseCapture() 
		{
			// Capture is taken on a later message loop pass rather than right away;
			// InternalCapture checks IsInDrag again because the drag may have ended in the
			// meantime.
			this.BeginInvoke( new MethodInvoker( this.InternalCapture ) );
		}

		private void InternalCapture() 
		{
			if( this.IsInDrag ) 
			{
				this.ControlUIElement.CaptureMouseForElement( this.ControlUIElement );
			}
		}
		#endregion DelayedMouseCapture

		#region StartDrag

		internal bool StartDrag( ) 
		{
			try 
			{
				this.ControlUIElement.CaptureMouseForElement( this.ControlUIElement ); 
			
				// The drag counts as started only if the control really holds capture afterwards,
				// so EndDrag releases capture only when it was taken.
				this.dragStarted = this.Capture;
				return this.dragStarted;
			}
			catch 
			{
				return false;
			}
		}
		#endregion StartDrag

		#region EndDrag

		internal void EndDrag() 
		{
			try 
			{
				this.dragManager = null;

				if( this.dragStarted ) 
				{	
					// clean up mouse capture used during the drag
					this.ControlUIElement.TerminateCapture();
				}

				// reset the drag vars
				this.dragStarted = false;

				// This undoes the Selectable style set in PotentialStartDrag, so the pane is again
				// unfocusable outside a drag; in design mode the style was never changed.
				if( ! this.DockManager.IsDesignMode ) 
				{
					SetStyle( ControlStyles.Selectable, false );
				}
			}
			catch 
			{
			}
		}
		#endregion EndDrag

		#region IsInDrag
		/// <summary>
		/// A pending drag, where the button is down but the move threshold is not yet reached,
		/// counts as being in a drag as well as an active one.
		/// </summary>
		internal bool IsInDrag 
		{
			get 
			{
				DragManager dm = this.DragManager;
				if (null != dm)
				{
					if (!dm.IsDragPending)
						return dm.IsDragging;

					return true;
				}

				return false;
			}
		}


		#endregion IsInDrag

		#region IsDockManagerInDrag

		/// <summary>
		/// This repeats the IsInDrag test against the dock manager's own drag manager, for drags
		/// started by another control.
		/// </summary>
		private bool IsDockManagerInDrag
		{
			get
			{
				DragManager dm = this.DockManager != null ? this.DockManager.DragManager : null;
				if (null != dm)
				{
					if (!dm.IsDragPending)
						return dm.IsDragging;

					return true;
				}

				return false;
			}
		}


		#endregion IsDockManagerInDrag

		#region DockManager
		private UltraDockManager DockManager
		{
			get
			{
				return this.Owner as UltraDockManager;
			}
		}

		#endregion DockManager

		#region DragManager

		private DragManager DragManager
		{
			get
			{
				return this.dragManager;
			}
		}


		#endregion DragManager

		#region ControlElement
		internal ControlUIElementBase ControlElement
		{
			get
			{
				return this.ControlUIElement;
			}
		}


		#endregion ControlElement

		#region IsVerifyChildElementsPending

		internal bool IsVerifyChildElementsPending
		{
			get
			{
				// A finished or absent async result means no verify is queued, so
				// WaitToVerifyChildElements may post a new one.
				return null != this.pendingVerifyChildElements && false == this.pendingVerifyChildElements.IsCompleted;
			}
		}


		#endregion IsVerifyChildElementsPending

		#region OnKeyDown

		/// <summary>
		/// Called when a key is first pressed
		/// </summary>
		protected override void OnKeyDown( KeyEventArgs e ) 
		{
			if( this.IsInDrag ) 
			{
				this.DragManager.KeyDown(e);
			}
			
			if (e.Handled)
				return;
			
			base.OnKeyDown( e );
		}
		#endregion OnKeyDown

		#region OnKeyUp

		/// <summary>
		/// Called when a key is released
		/// </summary>
		protected override void OnKeyUp( KeyEventArgs e ) 
		{
			if( this.IsInDrag )
			{
				this.DragManager.KeyUp(e);
			}
				
			if (e.Handled)
				return;

			base.OnKeyUp( e );
		}
		#endregion OnKeyUp

		#region OnLostFocus

		/// <summary>
		/// Called when the control loses focus. This is overridden to notify the associated DragManager.
		/// </summary>
		/// <param name="e"></param>
		protected override void OnLostFocus(System.EventArgs e)
		{
			if (this.IsInDrag && !this.DockManager.IsDesignMode)
			{
				this.DragManager.LostFocus(e);
			}

			base.OnLostFocus(e);
		}

		#endregion OnLostFocus

		#region OnMouseDown

		/// <summary>
		/// Called when a mouse button is first pressed
		/// </summary>
		protected override void OnMouseDown( MouseEventArgs e ) 
		{
			if( this.IsInDrag ) 
			{
				this.DragManager.MouseDown(e);
			}
			
			base.OnMouseDown (e);

			DragManager dm = this.DragManager;
			// If a drag is still pending after the base handling while the left button is no
			// longer down, the pending drag is cancelled, passing whether this control holds
			// focus.
			if ( null != dm && dm.IsDragPending && 0 == ( Control.MouseButtons & MouseButtons.Left ) )
				dm.CancelDrag( this.Focused );
		}
		#endregion OnMouseDown

		#region OnMouseMove

		/// <summary>
		/// Called when a mouse is moved
		/// </summary>
		protected override void OnMouseMove( MouseEventArgs e ) 
		{
			base.OnMouseMove (e);

			if( this.IsInDrag ) 
			{
				this.DragManager.MouseMove(e);
			}
			else if (this.IsDockManagerInDrag)
			{
				DockManager.DragManager.MouseMove(e);
			}
		}
		#endregion OnMouseMove

		#region OnMouseUp

		/// <summary>
		/// Called when a mouse button is released
		/// </summary>
		protected override void OnMouseUp( MouseEventArgs e ) 
		{
			base.OnMouseUp (e);

			if( this.IsInDrag ) 
			{
				this.DragManager.MouseUp(e);
			}

		}
		#endregion OnMouseUp

		#region SetVisibleCore

		/// <summary>
		/// Sets a control's visible state
		/// </summary>
		protected override void SetVisibleCore(bool value)
		{
			// Check to see if the visible state changed. If it did then we need
			// to re-position the windows in the dock manager.
			//
			bool verifyFillPane = value != this.Visible;

			// While dragging, the pane is kept visible whatever value is asked for, so hiding it
			// mid drag does not destroy the drag source; verifyFillPane was computed from the
			// requested value beforehand.
			if (IsInDrag)
				base.SetVisibleCore(true);
			else
				base.SetVisibleCore(value);

			// When this control changes its state then re-position the windows.
			//
			if (verifyFillPane && null != DockManager)
				DockManager.VerifyFillPane(false);
		}
		#endregion SetVisibleCore

		#region OnGotFocus

		/// <summary>
		/// Raises the <see cref="M:System.Windows.Forms.Control.OnGotFocus(System.EventArgs)"/> event.
		/// </summary>
		/// <param name="e">An <see cref="T:System.EventArgs"/> that contains the event data. </param>
		protected override void OnGotFocus(EventArgs e)
		{
			base.OnGotFocus(e);
		}


		#endregion OnGotFocus

		#region OnClick

		/// <summary>
		/// Called when the control is clicked.
		/// </summary>
		/// <param name="e"></param>
		protected override void OnClick(System.EventArgs e)
		{
			if (this.IsInDrag)
				this.dragManager.Click();

			base.OnClick(e);
		}

		#endregion OnClick
		
		#region OnDoubleClick

		/// <summary>
		/// Called when the control is double clicked.
		/// </summary>
		/// <param name="e"></param>
		protected override void OnDoubleClick(System.EventArgs e)
		{
			base.OnDoubleClick(e);
		}

		#endregion OnDoubleClick

		#region ProcessTabKey

		/// <summary>
		/// Processes tab key presses
		/// </summary>
		protected override bool ProcessTabKey(bool forward)
		{
			// Returning false means this pane never moves focus on Tab itself.
			return false;
		}

		#endregion

		#region ProcessMnemonic

		/// <summary>
		/// Processes a mnemonic character.
		/// </summary>
		/// <param name="charCode">The character to process.</param>
		/// <returns>true if the character was processed as a mnemonic by the control; otherwise, false.</returns>
		[System.Security.Permissions.UIPermission( System.Security.Permissions.SecurityAction.LinkDemand, Window=System.Security.Permissions.UIPermissionWindow.AllWindows)]
		protected override bool ProcessMnemonic(char charCode)
		{
			// Mnemonics go through the dock manager when there is one, which receives this pane as
			// the source.
			if (null != this.DockManager)
				return this.DockManager.ProcessMnemonic(charCode, this);

			return base.ProcessMnemonic(charCode);

		}

		#endregion ProcessMnemonic

		#region Drag and Drop

		#region OnDragOver

		/// <summary>
		/// <see cref="System.Windows.Forms.Control.OnDragOver"/>
		/// </summary>
		protected override void OnDragOver(DragEventArgs drgevent)
		{
			if (null != this.DockManager)
				this.DockManager.ProcessDragDropAction( this, drgevent, DragDropAction.DragOver );

			base.OnDragOver(drgevent);
		}
		#endregion OnDragOver
	
		#region OnDragEnter
		/// <summary>
		/// <see cref="System.Windows.Forms.Control.OnDragEnter"/>
		/// </summary>
		protected override void OnDragEnter(DragEventArgs drgevent)
		{
			if (null != this.DockManager)
				this.DockManager.ProcessDragDropAction( this, drgevent, DragDropAction.DragEnter );

			base.OnDragEnter (drgevent);
		}
		#endregion OnDragEnter
	
		#region OnDragLeave
		/// <summary>
		/// <see cref="System.Windows.Forms.Control.OnDragLeave"/>
		/// </summary>
		protected override void OnDragLeave(EventArgs e)
		{
			// DragLeave has no DragEventArgs, so null is passed for the event data.
			if (null != this.DockManager)
				this.DockManager.ProcessDragDropAction(this, null, DragDropAction.DragLeave);

			base.OnDragLeave (e);
		}
		#endregion OnDragLeave

		#region OnDragDrop
		/// <summary>
		/// <see cref="System.Windows.Forms.Control.OnDragDrop"/>
		/// </summary>
		protected override void OnDragDrop(DragEventArgs drgevent)
		{
			if (null != this.DockManager)
				this.DockManager.ProcessDragDropAction( this, drgevent, DragDropAction.DragDrop );

			base.OnDragDrop(drgevent);
		}
		#endregion OnDragDrop

		#endregion drag and drop

		#region OnResize

		/// <summary>
		/// Raises the <see cref="M:System.Windows.Forms.Control.OnResize(System.EventArgs)"/> event.
		/// </summary>
		/// <param name="e">An <see cref="T:System.EventArgs"/> that contains the event data. </param>
		protected override void OnResize( EventArgs e )
		{
			base.OnResize (e);

			if (this.Created && this.IsHandleCreated && false == this.IsDisposed && false == this.Disposing)
			{
				this.WaitToVerifyChildElements();
			}
		}


		/// <summary>
		/// This runs asynchronously, so each guard is checked again; the control may have been
		/// disposed, emptied or hidden since it was queued.
		/// </summary>
		private void DelayVerifyChildElements( )
		{
			if ( this.Disposing || this.IsDisposed || !this.IsHandleCreated )
				return;

			// If there are no child controls then no need to verify the child elements.
			//
			if ( !this.HasChildren )
				return;
			
			// Verification is skipped unless the elements were marked dirty, for example by the
			// child control handlers below.
			if ( this.ControlUIElement == null || !this.ControlUIElement.ChildElementsDirty )
				return;

			// If the control is not visible then the child elements will be verified when
			// it becomes visible.
			//
			if ( !this.Visible )
				return;

			this.ControlUIElement.VerifyChildElements( );
		}
		#endregion OnResize

		#region OnLayout

		/// <summary>
		/// Raises the <see cref="M:System.Windows.Forms.Control.OnLayout(System.Windows.Forms.LayoutEventArgs)"/> event.
		/// </summary>
		/// <param name="e">A <see cref="T:System.Windows.Forms.LayoutEventArgs"/> that contains the event data. </param>
		protected override void OnLayout(LayoutEventArgs e)
		{
			base.OnLayout (e);

			if (!IsDisposed && !Disposing && this.HasControlUIElement)
			{
				// The element's rectangle is assigned only when it differs, so an unchanged layout
				// does not cause extra element work.
				if ( this.ControlUIElement.Rect != this.ClientRectangle )
					this.ControlUIElement.Rect = this.ClientRectangle;

				this.WaitToVerifyChildElements( );
			}
		}
		#endregion OnLayout


		/// <summary>
		/// At most one verify is queued at a time; nothing is queued while the dock manager's
		/// layout is suspended, without a handle (BeginInvoke needs one), or without children.
		/// </summary>
		internal void WaitToVerifyChildElements()
		{
			if ( this.IsVerifyChildElementsPending )
				return;

			if (!this.IsDisposed && !this.Disposing && this.HasChildren && this.IsHandleCreated && null != this.DockManager && !this.DockManager.IsLayoutSuspended )
			{
				this.pendingVerifyChildElements = this.BeginInvoke( new MethodInvoker( this.DelayVerifyChildElements ) );
			}
		}

		#region OnControlAdded

		/// <summary>
		/// Called after a control is added.
		/// </summary>
		/// <param name="e"></param>
		protected override void OnControlAdded(ControlEventArgs e)
		{
			base.OnControlAdded(e);

			if (!this.IsDisposed && !this.Disposing && this.HasControlUIElement)
			{
				this.ControlUIElement.DirtyChildElements(false);

				this.WaitToVerifyChildElements();
			}

			// The handler is attached to every added child, even when this control is disposing,
			// and detached in OnControlRemoved so that removed children keep no reference to this
			// pane.
			e.Control.VisibleChanged += new EventHandler( this.OnChildControlVisibleChanged );
		}

		#endregion OnControlAdded

		#region OnControlRemoved

		/// <summary>
		/// Called after an existing control is removed.
		/// </summary>
		/// <param name="e"></param>
		protected override void OnControlRemoved(ControlEventArgs e)
		{
			base.OnControlRemoved(e);

			e.Control.VisibleChanged -= new EventHandler( this.OnChildControlVisibleChanged );

			if (!this.IsDisposed && !this.Disposing && this.HasControlUIElement)
			{
				this.ControlUIElement.DirtyChildElements(false);

				this.WaitToVerifyChildElements();
			}
		}

		private void OnChildControlVisibleChanged( object sender, EventArgs e )
		{
			if (!this.IsDisposed && !this.Disposing && this.HasControlUIElement)
			{
				this.ControlUIElement.DirtyChildElements(false);

				this.WaitToVerifyChildElements();
			}
		}

		#endregion OnControlRemoved

		// Escape is treated as an input key while a drag is in progress.
		//
		#region IsInputKey

		/// <summary>
		/// Determines if the specified key is a regular input key or a special key that requires preprocessing.
		/// </summary>
		/// <param name="keyData">One of the <see cref="T:System.Windows.Forms.Keys"/> values. </param>
		/// <returns>
		/// true if the specified key is a regular input key; otherwise, false.
		/// </returns>
		protected override bool IsInputKey(Keys keyData)
		{
            // The test is bitwise, so Escape combined with modifier keys also counts as an input
            // key during a drag.
            if ( Keys.Escape == ( Keys.Escape & keyData ) && this.IsInDrag)
                return true;

			return base.IsInputKey(keyData);
		}


		#endregion IsInputKey

		#region SetContainerControlState
		
		internal void SetContainerControlState( bool setOn )
		{
			this.SetStyle( ControlStyles.ContainerControl, setOn );
		}

		#endregion SetContainerControlState

		#region OnFontChanged

		/// <summary>
		/// Called when the font of the parent control is changed.
		/// </summary>
		/// <param name="e"></param>
		protected override void OnFontChanged(EventArgs e)
		{
			// The base handling is skipped while font change processing is suspended.
			// 
			if ( !this.suspendOnFontChanged )
				base.OnFontChanged( e );
		}

		#endregion // OnFontChanged

		#region OwnerChanged

		/// <summary>
		/// Called when the owner of the control changes.
		/// </summary>
		protected override void OwnerChanged( )
		{
			// Don't set the container style by default.
			// 
			if ( null != this.DockManager && this.DockManager.IsDesignMode )
				this.SetStyle( ControlStyles.ContainerControl, true );
			else
				this.SetStyle( ControlStyles.ContainerControl, false );

			// UpdateStyles applies the changed ContainerControl style to the existing window
			// before the base owner change handling runs.
			this.UpdateStyles( );

			base.OwnerChanged( );
		}

		#endregion // OwnerChanged

		#region IReceiveMouseMessage Interface
		void IReceiveMouseMessage.MouseDown(MouseEventArgs e)
		{
			this.OnMouseDown( e );
		}

		void IReceiveMouseMessage.MouseMove(MouseEventArgs e)
		{
			this.OnMouseMove( e );
		}

		void IReceiveMouseMessage.MouseUp(MouseEventArgs e)
		{
			this.OnMouseUp( e );
		}

		void IReceiveMouseMessage.DoubleClick(MouseEventArgs e)
		{
			this.OnDoubleClick(EventArgs.Empty);
		}
		#endregion IReceiveMouseMessage Interface

		#region IReceiveKeyMessage Interface
		void IReceiveKeyMessage.KeyDown(KeyEventArgs e)
		{
			this.OnKeyDown(e);
		}

		void IReceiveKeyMessage.KeyUp(KeyEventArgs e)
		{
			this.OnKeyUp(e);
		}
		#endregion IReceiveKeyMessage Interface

		#region DestroyComponent

		internal void DestroyComponent( )
		{
			System.ComponentModel.Design.IDesignerHost dh =
				this.GetService( typeof( System.ComponentModel.Design.IDesignerHost ) ) as System.ComponentModel.Design.IDesignerHost;

			// This assumes a designer host service is present, which is only the case while the
			// control is sited in a designer.
			dh.DestroyComponent( this );
		}
		#endregion // DestroyComponent

		#region Touch Support

		internal bool AreTouchMetricsEnabled
		{
			get
			{
				UltraDockManager mgr = this.DockManager;
				if ( mgr == null )
					return false;

				return mgr.AreTouchMetricsEnabled;
			}
		}

		/// <summary>
		/// Invokes <see cref="ControlUIElement"/>.<see cref="ControlUIElement.AdjustForTouchMode"/>
		/// </summary>
		/// <param name="extent"></param>
		/// <returns></returns>
		internal int AdjustForTouchMode( int extent )
		{
			return this.AdjustForTouchMode( extent, 0 );
		}

		/// <summary>
		/// Invokes <see cref="ControlUIElement"/>.<see cref="ControlUIElement.AdjustForTouchMode"/>
		/// </summary>
		/// <param name="extent"></param>
		/// <param name="padding"></param>
		/// <returns></returns>
		internal int AdjustForTouchMode( int extent, int padding )
		{
			return this.AdjustForTouchMode( extent, true, padding );
		}

		/// <summary>
		/// Invokes <see cref="ControlUIElement"/>.<see cref="ControlUIElement.AdjustForTouchMode"/>
		/// </summary>
		/// <param name="extent"></param>
		/// <param name="adjustByWidth"></param>
		/// <param name="padding"></param>
		/// <returns></returns>
		internal int AdjustForTouchMode( int extent, bool adjustByWidth = true, int padding = 0 )
		{
			ControlUIElementBase control = this.ControlUIElement;

			if ( control != null )
				return control.AdjustForTouchMode( extent, adjustByWidth, padding );

			// Without a control element no touch scaling is applied, so the result is only the
			// extent plus padding; for example 20 with padding 4 gives 24.
			return extent + padding;
		}

		/// <summary>
		/// Infrastructure: Adjusts the size based on the Touch mode
		/// </summary>
		/// <param name="size"></param>
		/// <returns></returns>
		internal System.Drawing.Size AdjustForTouchMode( System.Drawing.Size size )
		{
			ControlUIElementBase control = this.ControlUIElement;

			if ( control != null )
				return control.AdjustForTouchMode( size );

			return size;
		}

		void Infragistics.Win.Touch.ISupportTouchMetrics.OnTouchProviderRegistrationChanged( Infragistics.Win.Touch.ITouchProvider touchProvider, int touchProviderListVersion )
		{
			this.OnTouchProviderRegistrationChanged( touchProvider, touchProviderListVersion );
		}

		void Infragistics.Win.Touch.ISupportTouchMetrics.OnTouchProviderStateChange( bool invalidate )
		{
			this.OnTouchProviderStateChange( invalidate );
		}

		private Infragistics.Win.Touch.ITouchProvider touchProvider;
		/// <summary>
		/// A value of -1 marks that no provider registration has been received yet.
		/// </summary>
		private int touchProviderListVersion = -1;

		/// <summary>
		/// Notification from <see cref="Infragistics.Win.Touch.ITouchProvider"/> to notify that the registration changed.
		/// </summary>
		/// <param name="touchProvider"></param>
		/// <param name="touchProviderListVersion"></param>
		/// <remarks>
		/// <para><seealso cref="Infragistics.Win.Touch.ITouchProvider"/></para>
		/// </remarks>
		[EditorBrowsable( EditorBrowsableState.Never )]
		protected internal virtual void OnTouchProviderRegistrationChanged( Touch.ITouchProvider touchProvider, int touchProviderListVersion )
		{
			this.touchProvider = touchProvider;
			this.touchProviderListVersion = touchProviderListVersion;

			// Need to dirty metrics, invalidate etc... when touchProvider changes
			//
			this.DockManager.OnTouchModeChanged( );
		}

		/// <summary>
		/// Notification from <see cref="Infragistics.Win.Touch.ITouchProvider"/> to notify that the results of the <see cref="Infragistics.Win.Touch.ITouchProvider.TouchEnabled"/> changed.
		/// </summary>
		/// <param name="invalidate"></param>
		/// <remarks>
		/// <para><seealso cref="Infragistics.Win.Touch.ITouchProvider"/></para>
		/// </remarks>
		[EditorBrowsable( EditorBrowsableState.Never )]
		protected internal virtual void OnTouchProviderStateChange( bool invalidate )
		{
			// Need to dirty metrics, invalidate etc... when the touch state changes
			// 
			this.DockManager.OnTouchModeChanged();
		}

		#endregion // Touch Support
	}
}
