/*
 * Adds the pane events of the dock manager, a central dispatcher that raises them, and the
 * begin/end initialization logic. Each event keeps its handlers in the component's Events list
 * under a static key. FireEvent maps a DockManagerEventIds value to the matching protected On*
 * method, and the EventManager's in-progress count brackets every dispatch. At design time,
 * BeginInit clears the collections when the designer is not loading and reloads a binary snapshot
 * for inherited managers. EndInit, outside design mode, initializes the component, takes that
 * snapshot when the license context reports design-time use, and records the current pane ids. It
 * then queues an AllowDrop check on the host's message loop and adds a message filter for Form
 * hosts.
 */
using System;
using System.Collections;
using System.Drawing.Drawing2D;
using System.Configuration;	
using System.Configuration.Provider;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.IO;
using System.Runtime.Serialization;
using System.Security;
using System.Security.Permissions;
using System.Windows.Forms;

using Infragistics.Shared;

using Infragistics.Win;
using Infragistics.Win.Layout;


namespace Infragistics.Win.UltraWinDock
{
	#region UltraDockManager Class
	/// <summary>
	/// Represents the UltraWinDock component.
	/// </summary>
	public partial class UltraDockManager : UltraComponentControlManagerBase, 
        IUltraLicensedComponent, 
        ISupportInitialize, 
        ISerializable, 
        IDeserializationCallback, 
        IImageListProvider,
        IPersistComponentSettings

	{
		#region Public Members

		#region ControlPane events

		/// <summary>
		/// Occurs when a splitter bar is double-clicked.
		/// </summary>
		[LocalizedDescription("LD_MenuItemInfo_E_DoubleClickSplitterBar")]
		[LocalizedCategory("LC_Action")]
		public event PanesEventHandler DoubleClickSplitterBar
		{
			add
			{
				// The handler is combined into the EventHandlerList under the same static key that
				// OnDoubleClickSplitterBar reads, so adding and raising must use matching keys.
				this.Events.AddHandler(UltraDockManager.EventDoubleClickSplitterBar, value );
			}
			remove
			{
				this.Events.RemoveHandler(UltraDockManager.EventDoubleClickSplitterBar, value );
			}
		}

		/// <summary>
		/// Occurs when a <see cref="DockableControlPane"/> is initialized.
		/// </summary>
		[LocalizedCategory("LC_Behavior")]
		[LocalizedDescription("LD_MenuItemInfo_E_InitializePane")]
		public event InitializePaneEventHandler InitializePane
		{
			add
			{
				// Subscribers see the pane before OnInitializePane marks it initialized; that call
				// happens whether or not any handler is attached.
				this.Events.AddHandler(UltraDockManager.EventInitializePane, value );
			}
			remove
			{
				this.Events.RemoveHandler(UltraDockManager.EventInitializePane, value );
			}
		}

		/// <summary>
		/// Occurs when a <see cref="DockableControlPane"/> is activated.
		/// </summary>
		[LocalizedDescription("LD_MenuItemInfo_E_PaneActivate")]
		[LocalizedCategory("LC_Focus")]
		public event ControlPaneEventHandler PaneActivate
		{
			add
			{
				this.Events.AddHandler(UltraDockManager.EventPaneActivate, value );
			}
			remove
			{
				this.Events.RemoveHandler(UltraDockManager.EventPaneActivate, value );
			}
		}

		/// <summary>
		/// Occurs when a <see cref="DockableControlPane"/> is deactivated.
		/// </summary>
		[LocalizedDescription("LD_MenuItemInfo_E_PaneDeactivate")]
		[LocalizedCategory("LC_Focus")]
		public event ControlPaneEventHandler PaneDeactivate
		{
			add
			{
				this.Events.AddHandler(UltraDockManager.EventPaneDeactivate, value );
			}
			remove
			{
				this.Events.RemoveHandler(UltraDockManager.EventPaneDeactivate, value );
			}
		}

		/// <summary>
		/// Occurs before a flyout is shown.
		/// </summary>
		[LocalizedDescription("LD_UltraDockManager_E_BeforeShowFlyout")]
		[LocalizedCategory("LC_Action")]
		public event CancelableControlPaneEventHandler BeforeShowFlyout 
		{
			add
			{
				// Handlers receive cancelable arguments; because they share one args object, a
				// later handler can overwrite an earlier handler's Cancel value.
				this.Events.AddHandler(UltraDockManager.EventBeforeShowFlyout, value );
			}
			remove
			{
				this.Events.RemoveHandler(UltraDockManager.EventBeforeShowFlyout, value );
			}
		}

		/// <summary>
		/// Occurs after a flyout has been hidden.
		/// </summary>
		[LocalizedCategory("LC_Action")]
		[LocalizedDescription("LD_UltraDockManager_E_AfterHideFlyout")]
		public event ControlPaneEventHandler AfterHideFlyout 
		{
			add
			{
				this.Events.AddHandler(UltraDockManager.EventAfterHideFlyout, value );
			}
			remove
			{
				this.Events.RemoveHandler(UltraDockManager.EventAfterHideFlyout, value );
			}
		}

		/// <summary>
		/// Occurs before the pane navigator is displayed.
		/// </summary>
		[LocalizedCategory("LC_Action")]
		[LocalizedDescription("LD_UltraDockManager_E_BeforeNavigatorDisplayed")]
		public event BeforeNavigatorDisplayedHandler BeforeNavigatorDisplayed 
		{
			add
			{
				this.Events.AddHandler(UltraDockManager.EventBeforeNavigatorDisplayed, value );
			}
			remove
			{
				this.Events.RemoveHandler(UltraDockManager.EventBeforeNavigatorDisplayed, value );
			}
		}

		/// <summary>
		/// Occurs as an item is being initialized for the pane navigator.
		/// </summary>
		[LocalizedDescription("LD_UltraDockManager_E_InitializeNavigatorItem")]
		[LocalizedCategory("LC_Action")]
		public event InitializeNavigatorItemHandler InitializeNavigatorItem 
		{
			add
			{
				this.Events.AddHandler(UltraDockManager.EventInitializeNavigatorItem, value );
			}
			remove
			{
				this.Events.RemoveHandler(UltraDockManager.EventInitializeNavigatorItem, value );
			}
		}

		/// <summary>
		/// Occurs as the description of an item of the pane navigator is being initialized.
		/// </summary>
		[LocalizedCategory("LC_Action")]
		[LocalizedDescription("LD_UltraDockManager_E_InitializeNavigatorItemDescription")]
		public event InitializeNavigatorItemDescriptionHandler InitializeNavigatorItemDescription 
		{
			add
			{
				this.Events.AddHandler(UltraDockManager.EventInitializeNavigatorItemDescription, value );
			}
			remove
			{
				this.Events.RemoveHandler(UltraDockManager.EventInitializeNavigatorItemDescription, value );
			}
		}

		/// <summary>
		/// Occurs after the pane navigator has been closed.
		/// </summary>
		[LocalizedCategory("LC_Action")]
		[LocalizedDescription("LD_UltraDockManager_E_AfterNavigatorClosed")]
		public event AfterNavigatorClosedHandler AfterNavigatorClosed 
		{
			add
			{
				this.Events.AddHandler(UltraDockManager.EventAfterNavigatorClosed, value );
			}
			remove
			{
				this.Events.RemoveHandler(UltraDockManager.EventAfterNavigatorClosed, value );
			}
		}




		/// <summary>
		/// Occurs when a <see cref="DockableControlPane"/> is displayed on the screen
		/// </summary>
		[LocalizedCategory("LC_Action")]
		[LocalizedDescription("LD_UltraDockManager_E_PaneDisplayed")]
		public event PaneDisplayedEventHandler PaneDisplayed
		{
			add
			{
				this.Events.AddHandler(UltraDockManager.EventPaneDisplayed, value );
			}
			remove
			{
				this.Events.RemoveHandler(UltraDockManager.EventPaneDisplayed, value );
			}

		}

		/// <summary>
		/// Occurs when a Pane is hidden.
		/// </summary>
		[LocalizedCategory("LC_Action")]
		[LocalizedDescription("LD_UltraDockManager_E_PaneHidden")]
		public event PaneHiddenEventHandler PaneHidden
		{
			add
			{
				this.Events.AddHandler(UltraDockManager.EventPaneHidden, value );
			}
			remove
			{
				this.Events.RemoveHandler(UltraDockManager.EventPaneHidden, value );
			}
		}		




		#endregion ControlPane events

		#region Event firing

		/// <summary>
		/// Central dispatcher for the events listed below. It returns quietly when the EventManager
		/// refuses the id or the id is not a named enum member. Otherwise it counts the event as in
		/// progress for the whole dispatch and uncounts it in the finally block, so the count stays
		/// balanced even when a handler throws. Ids with no case in either switch pass through with
		/// only the count bumped and dropped.
		/// </summary>
		internal void FireEvent( DockManagerEventIds id, EventArgs e )
		{
			if ( false == this.EventManager.CanFireEvent( id ) )
				return;

			// Rejects integers cast to the enum that match no named member, for example
			// (DockManagerEventIds)9999, before anything is counted or raised.
			if ( false == Enum.IsDefined( typeof( DockManagerEventIds ), id ) )
				return;

			this.EventManager.IncrementInProgress( id );

			try
			{
				// Only these six ids schedule a delayed invalidation of the overlay control, and
				// they do so before the handlers run. BeforeShowFlyout therefore schedules it even
				// if a handler later cancels the flyout.
				switch ( id )
				{
					case DockManagerEventIds.AfterDockChange:
					case DockManagerEventIds.AfterPaneButtonClick:
					case DockManagerEventIds.AfterSplitterDrag:
					case DockManagerEventIds.AfterToggleDockState:
					case DockManagerEventIds.BeforeShowFlyout:
					case DockManagerEventIds.AfterHideFlyout:
						this.DelayInvalidateOverlayControl();
						break;
				}

				// Each case converts e with 'as', so arguments of the wrong type become null and
				// the On* method throws ArgumentException. For example, PaneActivate fired with
				// args that are not ControlPaneEventArgs reaches OnPaneActivate as null and
				// throws; the finally block still decrements the count.
				switch ( id )
				{
					case DockManagerEventIds.AfterDockChange:
						this.OnAfterDockChange( e as PaneEventArgs );
						break;
					case DockManagerEventIds.AfterPaneButtonClick:
						this.OnAfterPaneButtonClick( e as PaneButtonEventArgs );
						break;
					case DockManagerEventIds.AfterSplitterDrag:
						this.OnAfterSplitterDrag( e as PanesEventArgs );
						break;
					case DockManagerEventIds.BeforeDockChange:
						this.OnBeforeDockChange( e as BeforeDockChangeEventArgs );
						break;
					case DockManagerEventIds.BeforeDockChangeStart:
						this.OnBeforeDockChangeStart( e as CancelablePaneEventArgs );
						break;
					case DockManagerEventIds.BeforeSplitterDrag:
						this.OnBeforeSplitterDrag( e as CancelablePanesEventArgs );
						break;
					case DockManagerEventIds.DoubleClickSplitterBar:
						this.OnDoubleClickSplitterBar( e as PanesEventArgs );
						break;
					case DockManagerEventIds.InitializePane:
						this.OnInitializePane( e as InitializePaneEventArgs );
						break;
					case DockManagerEventIds.PaneActivate:
						this.OnPaneActivate( e as ControlPaneEventArgs );
						break;
					case DockManagerEventIds.PaneDeactivate:
						this.OnPaneDeactivate( e as ControlPaneEventArgs );
						break;
					case DockManagerEventIds.BeforePaneButtonClick:
						this.OnBeforePaneButtonClick( e as CancelablePaneButtonEventArgs );
						break;
					case DockManagerEventIds.BeforeToggleDockState:
						this.OnBeforeToggleDockState( e as CancelablePaneEventArgs );
						break;
					case DockManagerEventIds.AfterToggleDockState:
						this.OnAfterToggleDockState( e as PaneEventArgs );
						break;
					case DockManagerEventIds.BeforeShowFlyout:
						this.OnBeforeShowFlyout( e as CancelableControlPaneEventArgs );
						break;
					case DockManagerEventIds.AfterHideFlyout:
						this.OnAfterHideFlyout( e as ControlPaneEventArgs );
						break;
					case DockManagerEventIds.BeforeNavigatorDisplayed:
						this.OnBeforeNavigatorDisplayed( e as BeforeNavigatorDisplayedEventArgs );
						break;
					case DockManagerEventIds.InitializeNavigatorItem:
						this.OnInitializeNavigatorItem( e as InitializeNavigatorItemEventArgs );
						break;
					case DockManagerEventIds.InitializeNavigatorItemDescription:
						this.OnInitializeNavigatorItemDescription( e as InitializeNavigatorItemDescriptionEventArgs );
						break;
					case DockManagerEventIds.AfterNavigatorClosed:
						this.OnAfterNavigatorClosed( e as AfterNavigatorClosedEventArgs );
						break;
					case DockManagerEventIds.PaneDisplayed:
						this.OnPaneDisplayed( e as PaneDisplayedEventArgs );
						break;
					case DockManagerEventIds.PaneHidden:
						this.OnPaneHidden( e as PaneHiddenEventArgs );
						break;
				}
			}
			finally
			{
				this.EventManager.DecrementInProgress( id );
			}
		}

		/// <summary>
		/// Called when the mouse enters an element.
		/// </summary>
		protected override void OnMouseEnterElement( UIElementEventArgs e )
		{
			// The internal hover handling runs first and unconditionally, so it still happens when
			// the public MouseEnterElement event is suppressed by the EventManager.
			this.InternalMouseEnterElement( e );

			if ( false == this.EventManager.CanFireEvent( DockManagerEventIds.MouseEnterElement ) )
				return;

			if ( null == e )
				throw new ArgumentException( Infragistics.Shared.SR.GetString( "LE_V2_Exception_50" ) );

			// Uses the same in-progress bracketing as FireEvent; the base class raises the public
			// event inside it.
			this.EventManager.IncrementInProgress( DockManagerEventIds.MouseEnterElement );

			try
			{
				base.OnMouseEnterElement( e );
			}
			finally
			{
				this.EventManager.DecrementInProgress( DockManagerEventIds.MouseEnterElement );
			}
		}

		/// <summary>
		/// Called when the mouse leaves an element.
		/// </summary>
		protected override void OnMouseLeaveElement( UIElementEventArgs e )
		{
			// Runs internal leave handling before the suppression check, mirroring
			// OnMouseEnterElement.
			this.InternalMouseLeaveElement( e );

			if ( false == this.EventManager.CanFireEvent( DockManagerEventIds.MouseLeaveElement ) )
				return;

			if ( null == e )
				throw new ArgumentException( Infragistics.Shared.SR.GetString( "LE_V2_Exception_50" ) );

			// The count is dropped in the finally block even if a handler of the base event
			// throws.
			this.EventManager.IncrementInProgress( DockManagerEventIds.MouseLeaveElement );

			try
			{
				base.OnMouseLeaveElement( e );
			}
			finally
			{
				this.EventManager.DecrementInProgress( DockManagerEventIds.MouseLeaveElement );
			}
		}

		/// <summary>
		/// Raises the AfterDockChange event.
		/// </summary>
		protected virtual void OnAfterDockChange( PaneEventArgs e )
		{
			// Every raiser in this region rejects null arguments with ArgumentException before
			// looking up handlers.
			if ( null == e )
				throw new ArgumentException( Infragistics.Shared.SR.GetString( "LE_V2_Exception_50" ) );

			// The lookup yields null when nobody has subscribed, so the raise is skipped rather
			// than calling a null delegate.
			PaneEventHandler handler = this.Events[ UltraDockManager.EventAfterDockChange ] as PaneEventHandler;
			if ( null != handler )
				handler( this, e );
		}

		/// <summary>
		/// Raises the AfterPaneButtonClick event.
		/// </summary>
		protected virtual void OnAfterPaneButtonClick( PaneButtonEventArgs e )
		{
			if ( null == e )
				throw new ArgumentException( Infragistics.Shared.SR.GetString( "LE_V2_Exception_50" ) );

			PaneButtonEventHandler handler = this.Events[ UltraDockManager.EventAfterPaneButtonClick ] as PaneButtonEventHandler;
			if ( null != handler )
				handler( this, e );
		}

		/// <summary>
		/// Raises the AfterSplitterDrag event.
		/// </summary>
		protected virtual void OnAfterSplitterDrag( PanesEventArgs e )
		{
			if ( null == e )
				throw new ArgumentException( Infragistics.Shared.SR.GetString( "LE_V2_Exception_50" ) );

			PanesEventHandler handler = this.Events[ UltraDockManager.EventAfterSplitterDrag ] as PanesEventHandler;
			if ( null != handler )
				handler( this, e );
		}

		/// <summary>
		/// Raises the AfterToggleDockState event.
		/// </summary>
		protected virtual void OnAfterToggleDockState( PaneEventArgs e )
		{
			if ( null == e )
				throw new ArgumentException( Infragistics.Shared.SR.GetString( "LE_V2_Exception_50" ) );

			PaneEventHandler handler = this.Events[ UltraDockManager.EventAfterToggleDockState ] as PaneEventHandler;
			if ( null != handler )
				handler( this, e );
		}

		/// <summary>
		/// Raises the <see cref="AfterNavigatorClosed"/> event.
		/// </summary>
		protected virtual void OnAfterNavigatorClosed( AfterNavigatorClosedEventArgs e )
		{
			if ( null == e )
				throw new ArgumentException( Infragistics.Shared.SR.GetString( "LE_V2_Exception_50" ) );

			AfterNavigatorClosedHandler handler = this.Events[ UltraDockManager.EventAfterNavigatorClosed ] as AfterNavigatorClosedHandler;
			if ( null != handler )
				handler( this, e );
		}

		/// <summary>
		/// Raises the BeforeDockChangeStart event.
		/// </summary>
		protected virtual void OnBeforeDockChangeStart( CancelablePaneEventArgs e )
		{
			if ( null == e )
				throw new ArgumentException( Infragistics.Shared.SR.GetString( "LE_V2_Exception_50" ) );

			// The raiser never reads the Cancel flag itself; whoever fired the event must inspect
			// e after this returns to honour a cancellation.
			CancelablePaneEventHandler handler = this.Events[ UltraDockManager.EventBeforeDockChangeStart ] as CancelablePaneEventHandler;
			if ( null != handler )
				handler( this, e );
		}

		/// <summary>
		/// Raises the BeforeDockChange event.
		/// </summary>
		protected virtual void OnBeforeDockChange( BeforeDockChangeEventArgs e )
		{
			if ( null == e )
				throw new ArgumentException( Infragistics.Shared.SR.GetString( "LE_V2_Exception_50" ) );

			// BeforeDockChangeEventArgs is handed to every subscriber in turn, so handlers see
			// changes made by earlier ones.
			BeforeDockChangeEventHandler handler = this.Events[ UltraDockManager.EventBeforeDockChange ] as BeforeDockChangeEventHandler;
			if ( null != handler )
				handler( this, e );
		}

		/// <summary>
		/// Raises the BeforePaneButtonClick event.
		/// </summary>
		protected virtual void OnBeforePaneButtonClick( CancelablePaneButtonEventArgs e )
		{
			if ( null == e )
				throw new ArgumentException( Infragistics.Shared.SR.GetString( "LE_V2_Exception_50" ) );

			// As with the other cancelable events, the click is only stopped if the code that
			// fired it checks the args afterwards.
			CancelablePaneButtonEventHandler handler = this.Events[ UltraDockManager.EventBeforePaneButtonClick ] as CancelablePaneButtonEventHandler;
			if ( null != handler )
				handler( this, e );
		}

		/// <summary>
		/// Raises the BeforeSplitterDrag event.
		/// </summary>
		protected virtual void OnBeforeSplitterDrag( CancelablePanesEventArgs e )
		{
			if ( null == e )
				throw new ArgumentException( Infragistics.Shared.SR.GetString( "LE_V2_Exception_50" ) );

			// Handlers can cancel the drag through the shared args; this method only delivers
			// them.
			CancelablePanesEventHandler handler = this.Events[ UltraDockManager.EventBeforeSplitterDrag ] as CancelablePanesEventHandler;
			if ( null != handler )
				handler( this, e );
		}

		/// <summary>
		/// Raises the BeforeToggleDockState event.
		/// </summary>
		protected virtual void OnBeforeToggleDockState( CancelablePaneEventArgs e )
		{
			if ( null == e )
				throw new ArgumentException( Infragistics.Shared.SR.GetString( "LE_V2_Exception_50" ) );

			CancelablePaneEventHandler handler = this.Events[ UltraDockManager.EventBeforeToggleDockState ] as CancelablePaneEventHandler;
			if ( null != handler )
				handler( this, e );
		}

		/// <summary>
		/// Raises the <see cref="BeforeNavigatorDisplayed"/> event.
		/// </summary>
		protected virtual void OnBeforeNavigatorDisplayed( BeforeNavigatorDisplayedEventArgs e )
		{
			if ( null == e )
				throw new ArgumentException( Infragistics.Shared.SR.GetString( "LE_V2_Exception_50" ) );

			// The args object reaches subscribers unchanged by this method; any settings they make
			// are read by the code that fired the event.
			BeforeNavigatorDisplayedHandler handler = this.Events[ UltraDockManager.EventBeforeNavigatorDisplayed ] as BeforeNavigatorDisplayedHandler;
			if ( null != handler )
				handler( this, e );
		}

		/// <summary>
		/// Raises the <see cref="DoubleClickSplitterBar"/> event.
		/// </summary>
		protected virtual void OnDoubleClickSplitterBar( PanesEventArgs e )
		{
			if ( null == e )
				throw new ArgumentException( Infragistics.Shared.SR.GetString( "LE_V2_Exception_50" ) );

			PanesEventHandler handler = this.Events[ UltraDockManager.EventDoubleClickSplitterBar ] as PanesEventHandler;
			if ( null != handler )
				handler( this, e );
		}

		/// <summary>
		/// Raises the <see cref="PaneActivate"/> event.
		/// </summary>
		protected virtual void OnPaneActivate( ControlPaneEventArgs e )
		{
			if ( null == e )
				throw new ArgumentException( Infragistics.Shared.SR.GetString( "LE_V2_Exception_50" ) );

			ControlPaneEventHandler handler = this.Events[ UltraDockManager.EventPaneActivate ] as ControlPaneEventHandler;
			if ( null != handler )
				handler( this, e );
		}

		/// <summary>
		/// Raises the <see cref="PaneDeactivate"/> event.
		/// </summary>
		protected virtual void OnPaneDeactivate( ControlPaneEventArgs e )
		{
			if ( null == e )
				throw new ArgumentException( Infragistics.Shared.SR.GetString( "LE_V2_Exception_50" ) );

			ControlPaneEventHandler handler = this.Events[ UltraDockManager.EventPaneDeactivate ] as ControlPaneEventHandler;
			if ( null != handler )
				handler( this, e );
		}

		/// <summary>
		/// Raises the <see cref="InitializePane"/> event and marks the pane as initialized.
		/// </summary>
		protected virtual void OnInitializePane( InitializePaneEventArgs e )
		{
			if ( null == e )
				throw new ArgumentException( Infragistics.Shared.SR.GetString( "LE_V2_Exception_50" ) );

			// Handlers run before the pane is marked initialized, so they can still adjust it
			// while it is uninitialized.
			InitializePaneEventHandler handler = this.Events[ UltraDockManager.EventInitializePane ] as InitializePaneEventHandler;
			if ( null != handler )
				handler( this, e );

			// Called even with no subscribers. If a handler throws, this line is not reached and
			// the pane stays uninitialized.
			e.Pane.Initialized();
		}

		/// <summary>
		/// Raises the <see cref="BeforeShowFlyout"/> event.
		/// </summary>
		protected virtual void OnBeforeShowFlyout( CancelableControlPaneEventArgs e )
		{
			if ( null == e )
				throw new ArgumentException( Infragistics.Shared.SR.GetString( "LE_V2_Exception_50" ) );

			// FireEvent has already scheduled the overlay invalidation by the time these handlers
			// run, whatever they decide.
			CancelableControlPaneEventHandler handler = this.Events[ UltraDockManager.EventBeforeShowFlyout ] as CancelableControlPaneEventHandler;
			if ( null != handler )
				handler( this, e );
		}

		/// <summary>
		/// Raises the <see cref="AfterHideFlyout"/> event.
		/// </summary>
		protected virtual void OnAfterHideFlyout( ControlPaneEventArgs e )
		{
			if ( null == e )
				throw new ArgumentException( Infragistics.Shared.SR.GetString( "LE_V2_Exception_50" ) );

			ControlPaneEventHandler handler = this.Events[ UltraDockManager.EventAfterHideFlyout ] as ControlPaneEventHandler;
			// Raised after hiding; FireEvent also schedules an overlay invalidation for this id.
			if ( null != handler )
				handler( this, e );
		}

		/// <summary>
		/// Raises the <see cref="InitializeNavigatorItem"/> event.
		/// </summary>
		protected virtual void OnInitializeNavigatorItem( InitializeNavigatorItemEventArgs e )
		{
			if ( null == e )
				throw new ArgumentException( Infragistics.Shared.SR.GetString( "LE_V2_Exception_50" ) );

			// The item args go to each subscriber in turn; this method only delivers them.
			InitializeNavigatorItemHandler handler = this.Events[ UltraDockManager.EventInitializeNavigatorItem ] as InitializeNavigatorItemHandler;
			if ( null != handler )
				handler( this, e );
		}

		/// <summary>
		/// Raises the <see cref="InitializeNavigatorItemDescription"/> event.
		/// </summary>
		protected virtual void OnInitializeNavigatorItemDescription( InitializeNavigatorItemDescriptionEventArgs e )
		{
			if ( null == e )
				throw new ArgumentException( Infragistics.Shared.SR.GetString( "LE_V2_Exception_50" ) );

			// Delivered like the item event, with the description args passed through unchanged.
			InitializeNavigatorItemDescriptionHandler handler = this.Events[ UltraDockManager.EventInitializeNavigatorItemDescription ] as InitializeNavigatorItemDescriptionHandler;
			if ( null != handler )
				handler( this, e );
		}

		/// <summary>
		/// Raises the <see cref="PaneDisplayed"/> event.
		/// </summary>
		protected virtual void OnPaneDisplayed( PaneDisplayedEventArgs e )
		{
			if ( null == e )
				throw new ArgumentException( Infragistics.Shared.SR.GetString( "LE_V2_Exception_50" ) );

			PaneDisplayedEventHandler handler = this.Events[ UltraDockManager.EventPaneDisplayed ] as PaneDisplayedEventHandler;
			if ( null != handler )
				handler( this, e );
		}

		/// <summary>
		/// Raises the <see cref="PaneHidden"/> event.
		/// </summary>
		protected virtual void OnPaneHidden( PaneHiddenEventArgs e )
		{
			if ( null == e )
				throw new ArgumentException( Infragistics.Shared.SR.GetString( "LE_V2_Exception_50" ) );

			PaneHiddenEventHandler handler = this.Events[ UltraDockManager.EventPaneHidden ] as PaneHiddenEventHandler;
			if ( null != handler )
				handler( this, e );
		}

		#endregion Event firing

		#region About

		/// <summary>
		/// Used at design time to show the About dialog.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		[DesignOnly(true)]
		[LocalizedDescription("LD_MenuItemInfo_P_About")]
		[LocalizedCategory("LC_Design")]
		[Editor(typeof(AboutDialogEditor), typeof(System.Drawing.Design.UITypeEditor))]
		[MergableProperty(false)]
		[ParenthesizePropertyName(true)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public object About
		{
			// Always returns null; the property exists so the About editor attribute gives the
			// designer something to attach to. It is hidden from code serialization.
			get { return null; }
		}

		#endregion About

		/// <summary>
		/// Returns true while the collections are being cleared during initialization.
		/// </summary>
		internal bool IsInitializingCollections
		{
			get
			{
				// True only while BeginInit is clearing DockAreas, ControlPanes and the tab
				// groups.
				return this.initializingCollections;
			}
		}

		/// <summary>
		/// Gets a reference to the license instance associated with the UltraDockManager.
		/// </summary>
		/// <seealso cref="IUltraLicensedComponent.License"/>
		UltraLicense IUltraLicensedComponent.License
		{
			// Explicit implementation, so the license is reachable only through the interface.
			get { return this.license; }
		}

		#region IImageListProvider.ImageList

		ImageList IImageListProvider.ImageList
		{
			// Explicit implementation exposing the stored image list only through
			// IImageListProvider.
			get { return this.imageList; }
		}

		#endregion // IImageListProvider.ImageList


		#region InheritedPanes

		/// <summary>
		/// Returns true only when three things hold: the id list exists, this manager is an
		/// inherited design component, and the pane's InternalIdString is in the list. In this file
		/// the list is filled only by EndInit outside design mode. ArrayList.Contains compares with
		/// Equals, so matching is by string value.
		/// </summary>
		internal bool IsInheritedPane( DockablePaneBase pane )
		{
			if ( null == this.inheritedPaneIds )
				return false;

			if ( false == this.IsInheritedDesignComponent( this ) )
				return false;

			return this.inheritedPaneIds.Contains( pane.InternalIdString );
		}


		#endregion Base.InheritedPanes


		/// <summary>
		/// At design time, a repeat BeginInit after the designer has loaded resets the collections.
		/// Inherited managers then restore the snapshot taken in EndInit. In every mode the
		/// initializing flags are then raised and the base class is told.
		/// </summary>
		void ISupportInitialize.BeginInit()
		{
			if ( this.DesignMode )
			{
				IDesignerHost designerHost = this.DesignerHost;
				bool isInherited = this.IsInheritedDesignComponent( this );

				// Elapsed time since the previous BeginInit; the stamp is updated immediately, so
				// two calls 0.5 seconds apart give 0.5, which is not over 2, and skip the reset.
				TimeSpan ts = DateTime.Now - this.timeOfPrevBeginInit;
				this.timeOfPrevBeginInit = DateTime.Now;
				bool isCalledMoreThanOnce = ts.TotalSeconds > 2;

				// The reset needs a designer host that has finished loading plus a gap of more
				// than two seconds since the last BeginInit.
				if ( designerHost != null && false == designerHost.Loading && isCalledMoreThanOnce )
				{
					// Raised around the clears so that IsInitializingCollections reports true
					// while collection code reacts to the removals.
					this.initializingCollections = true;
					this.DockAreas.Clear( );
					this.ControlPanes.Clear( );

					// tabAreas may never have been created, and null entries are skipped; only the
					// tab groups are cleared, not the areas.
					if ( null != this.tabAreas )
					{
						foreach ( UnpinnedTabArea tabArea in this.tabAreas )
						{
							if ( null != tabArea )
								tabArea.TabGroups.Clear( );
						}
					}

					this.initializingCollections = false;

					// If it's inherited, restore the saved state of the manager.
					//
					if ( isInherited )
					{
						// Marks the reload as base-class settings for code that checks this flag;
						// the finally block resets it even if loading throws.
						this.loadingBaseClassSettings = true;

						try
						{
							this.LoadManagerSettings();
						}
						finally
						{
							this.loadingBaseClassSettings = false;
						}

					}
				}
			}

			// Set in design and run modes alike, after any design-time reset, and before
			// OnBeginInit notifies the control manager.
			this.initializing = true;
			this.initializingComponent = true;

			// Notify the controlmanager that initialization has been started.
			this.OnBeginInit();
		}

		/// <summary>
		/// Replaces any earlier snapshot with a new in-memory binary save of the manager. The
		/// serialization permission is asserted only when Utilities.CanAssert allows it. A
		/// SecurityException is swallowed, and the new stream is kept either way.
		/// </summary>
		private void SaveManagerSettings()
		{
			this.DeleteSavedManagerSettings();

			this.msDockManager = new MemoryStream ();
			
			try
			{
				SecurityPermission perm = new SecurityPermission(SecurityPermissionFlag.SerializationFormatter);
				if (Utilities.CanAssert)
					perm.Assert();

				// Leaves the stream position at the end of the written data; LoadManagerSettings
				// rewinds before reading.
				this.SaveAsBinary(this.msDockManager);
				
			}
			catch (SecurityException)
			{
			}
		}

		/// <summary>
		/// Does nothing when no snapshot exists, for example before the first design-time EndInit
		/// or after DeleteSavedManagerSettings.
		/// </summary>
		private void LoadManagerSettings()
		{
			if (null == this.msDockManager)
				return;

			// Rewinds because the stream was left at its end after writing; without this
			// LoadFromBinary would start reading at the end of the data.
			this.msDockManager.Position = 0;

			this.LoadFromBinary(this.msDockManager);
		}

		private void DeleteSavedManagerSettings()
		{
			if (null == this.msDockManager)
				return;

			// Closing frees the buffer, and the null makes LoadManagerSettings return early until
			// a new snapshot is saved.
			this.msDockManager.Close();
			this.msDockManager = null;
		}

		#region AllowDrop

		/// <summary>
		/// Queues CheckDragDropCallBack on the host's UI thread. A pending, not yet completed
		/// BeginInvoke blocks a second one. Without a host nothing happens. Without a window handle
		/// the work waits for HandleCreated, because Control.BeginInvoke needs a handle.
		/// </summary>
		private void CheckDragDropAllowed()
		{
			if (this.checkDragDropInvoke != null
				&& this.checkDragDropInvoke.IsCompleted == false)
			{
				return;
			}

			if (this.HostControl == null)
				return;

			if (this.HostControl.IsHandleCreated == false)
			{
				this.HostControl.HandleCreated += new EventHandler(this.HostControlHandleCreated);
			}
			else
			{
				// The IAsyncResult is kept so the completion check above can detect a call still
				// waiting in the message queue.
				this.checkDragDropInvoke = this.HostControl.BeginInvoke(new MethodInvoker(this.CheckDragDropCallBack));
			}
		}

		private void HostControlHandleCreated(object sender, EventArgs e)
		{
			// Unsubscribes so the handler runs once per subscription; the invoke itself targets
			// HostControl rather than sender.
			Control senderControl = sender as Control;
			if (senderControl != null)
				senderControl.HandleCreated -= new EventHandler(this.HostControlHandleCreated);

			this.checkDragDropInvoke = this.HostControl.BeginInvoke(new MethodInvoker(this.CheckDragDropCallBack));
		}

		/// <summary>
		/// Runs later from the message loop, and only outside design mode while not disposing.
		/// </summary>
		private void CheckDragDropCallBack()
		{
			if (this.DesignMode == false && this.IsDisposing == false)
			{
				// Shows the error only when AllowDrop is true and CanSetAllowDrop is false: (false
				// || false) == false is true. With AllowDrop false the test is (true) == false,
				// which is false, so InitializeAllowDrop(false) runs.
				if ((this.AllowDrop == false || this.CanSetAllowDrop) == false)
				{
					string title = Infragistics.Shared.SR.GetString("AllowDropErrorMessageTitle");
					string message = Infragistics.Shared.SR.GetString("AllowDropErrorMessage");
				
					// The host control is passed as the owner window of the message box.
					Infragistics.Win.UltraMessageBox.UltraMessageBoxManager.Show((IWin32Window)this.HostControl, message, title, MessageBoxButtons.OK, MessageBoxIcon.Error);
				}
				else
				{
					this.InitializeAllowDrop(this.AllowDrop);
				}
			}
		}

		#endregion AllowDrop

		/// <summary>
		/// Outside design mode this finishes setup, takes the design-time snapshot, records pane
		/// ids and schedules the AllowDrop check. OnEndInit runs in every mode.
		/// </summary>
		void ISupportInitialize.EndInit()
		{
			// Do nothing in design mode.
			//
			if ( false == this.DesignMode )
			{
				// Graphics caching brackets InitializeComponent, and the finally block ends it
				// even if initialization throws.
				DrawUtility.BeginGraphicsCaching();

				try
				{
					// Initialize the component. At this point all the controls and panes
					// should be added to their corrsponding collections.
					//
					this.InitializeComponent();
				}
				finally
				{
					DrawUtility.EndGraphicsCaching();
				}

				// The snapshot is taken only when the license context reports design-time usage;
				// any exception is swallowed so the rest of EndInit still runs.
				try
				{
					if ( System.ComponentModel.LicenseManager.CurrentContext.UsageMode == LicenseUsageMode.Designtime )
						this.SaveManagerSettings();
				}
				catch { }

				// Refreshes panesCollection before its values are enumerated below.
				this.UpdatePanesCollection();

				// Reuses the existing list when there is one; otherwise it creates one sized to
				// the current pane count.
				if ( null == this.inheritedPaneIds )
					this.inheritedPaneIds = new System.Collections.ArrayList( this.panesCollection.Count );
				else
					this.inheritedPaneIds.Clear( );

				// Every pane present at the end of initialization is recorded, so IsInheritedPane
				// matches exactly these ids.
				foreach ( DockablePaneBase pane in this.panesCollection.Values )
				{
					this.inheritedPaneIds.Add( pane.InternalIdString );
				}

				// Queued rather than done inline, so the check runs after the current message
				// finishes.
				this.CheckDragDropAllowed();

				// If we are hosted in a form then add the message filter.
				if ( this.HostControl is Form )
				{
					// Added only when the host is a Form; other host controls get no message
					// filter here.
					this.AddMessageFilter();
				}


			}

			// Notify the controlmanager that initialization has been completed.
			this.OnEndInit();
		}

		#endregion Public Members
	}

	#endregion UltraDockManager Class
}
