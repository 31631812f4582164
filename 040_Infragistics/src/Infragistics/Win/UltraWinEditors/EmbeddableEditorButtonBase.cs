using System;
using System.ComponentModel;
using System.Drawing;
using Infragistics.Shared;
using Infragistics.Win;
using UIE = Infragistics.Win.UltraWinEditors;

namespace Infragistics.Win.UltraWinEditors
{
	/// <summary>
	/// A class that represents base editor button functionality, providing the base for
	/// embeddable editors that display editor buttons.
	/// </summary>
	/// <remarks>
	/// <p class="body">This class provides properties and methods for working with an editor button collection for an embeddable editor.
	/// Developers can use the <b>ButtonsLeft</b> and <b>ButtonsRight</b> properties of this class to access the editor button collection.</p>
	/// </remarks>
	[ System.Runtime.InteropServices.ComVisible(true)]
	public abstract class EmbeddableEditorButtonBase : EmbeddableEditorBase
	{
		
		#region Member Variables

		private EditorButtonsCollection		buttonsLeft;
		private EditorButtonsCollection		buttonsRight;

		private EditorButtonEventHandler				editorButtonClick;
		private EditorButtonEventHandler				afterEditorButtonCloseUp;
		private BeforeEditorButtonDropDownEventHandler beforeEditorButtonDropDown;

		private SpinButtonClickEventHandler				editorSpinButtonClick;

		private InitializeCheckStateEventHandler	initializeEditorButtonCheckState;
		private BeforeCheckStateChangedEventHandler		beforeEditorButtonCheckStateChanged;
		private EditorButtonEventHandler				afterEditorButtonCheckStateChanged;

		private EditorButtonEventHandler						editorButtonAdded;

		/// <summary>
		/// The counter only ever has to differ from its previous value, so it starts at
		/// int.MinValue and wraps around instead of overflowing. The accessible object's copy
		/// starts at int.MaxValue, so its first lookup always rebuilds its button cache.
		/// </summary>
		private int editorButtonVersion = int.MinValue;

		#endregion //Member Variables
	
		#region Constructors

		/// <summary>
		/// Class constructor.
		/// </summary>
		protected EmbeddableEditorButtonBase( ) : base( )
		{
		}

		/// <summary>
		/// Constructor.
		/// </summary>
		/// <param name="defaultOwner">Owner.</param>
		protected EmbeddableEditorButtonBase( EmbeddableEditorOwnerBase defaultOwner )
			: base( defaultOwner )
		{
		}

		#endregion Constructors

		#region ButtonsLeft

		/// <summary>
		/// Returns a collection of editor buttons.
		/// </summary>
		[LocalizedDescription("LD_EmbeddableEditorButtonBase_P_ButtonsLeft")]
		[LocalizedCategory("LC_Appearance")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public EditorButtonsCollection ButtonsLeft
		{
			// The collection is created lazily on first access. Its change handlers are attached
			// exactly once, when it is created.
			get
			{
				if ( this.buttonsLeft == null )
				{
					this.buttonsLeft = new EditorButtonsCollection( );
					this.buttonsLeft.CollectionClearing += new EventHandler( this.OnEditorButtonCollectionClearing );
					this.buttonsLeft.ItemRemoved		+= new EditorButtonEventHandler ( this.OnEditorButtonItemRemoved );
					this.buttonsLeft.ItemAdded			+= new EditorButtonEventHandler ( this.OnEditorButtonItemAdded );

					this.buttonsLeft.SubObjectPropChanged += this.SubObjectPropChangeHandler;
				}

				return this.buttonsLeft;
			}
		}

		/// <summary>
		/// Determines if <see cref="EmbeddableEditorButtonBase.ButtonsLeft"/> is to be serialized.
		/// </summary>
		/// <returns>True if <see cref="EmbeddableEditorButtonBase.ButtonsLeft"/> should be serialized.</returns>
		protected virtual bool ShouldSerializeButtonsLeft( )
		{
			// This reads the field directly, not the property, so asking whether to serialize
			// never creates an empty collection. Both a null collection and an empty one report
			// false.
			return this.buttonsLeft != null && this.buttonsLeft.Count > 0;
		}

		/// <summary>
		/// Returns true if <see cref="EmbeddableEditorButtonBase.ButtonsLeft"/> has changed from its default value.
		/// </summary>
		/// <remarks>
		/// <p class="body">Returns true if the developer has one or more elements in the <see cref="EmbeddableEditorButtonBase.ButtonsLeft"/> collection.</p>
		/// </remarks>
		[Browsable( false ), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public bool HasButtonsLeft
		{
			get
			{
				return this.ShouldSerializeButtonsLeft( );
			}
		}

		/// <summary>
		/// Resets the <see cref="EmbeddableEditorButtonBase.ButtonsLeft"/> collection to its default state.
		/// </summary>
		[ EditorBrowsable( EditorBrowsableState.Advanced ) ]
		public void ResetButtonsLeft( )
		{
			// When the collection was never created, there is nothing to reset, and none is
			// created.
			if ( null != this.buttonsLeft )
				this.buttonsLeft.Clear( );
		}

		/// <summary>
		/// Returns whether there are any ButtonsLeft to be displayed.
		/// </summary>
		internal virtual bool HasButtonsLeftForDisplay
		{
			get
			{
				// This goes through the internal virtual accessor, so derived editors that
				// substitute their own button collection are honored.
				return null != this.ButtonsLeftInternal && this.ButtonsLeftInternal.Count > 0;
			}
		}

		#endregion ButtonsLeft

		#region ButtonsRight

		/// <summary>
		/// Returns a collection of editor buttons.
		/// </summary>
		[LocalizedDescription("LD_EmbeddableEditorButtonBase_P_ButtonsRight")]
		[LocalizedCategory("LC_Appearance")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public EditorButtonsCollection ButtonsRight
		{
			get
			{
				// The collection is created lazily on first access. Its change handlers are
				// attached exactly once, when it is created.
				if ( this.buttonsRight == null )
				{
					this.buttonsRight = new EditorButtonsCollection( );
					this.buttonsRight.CollectionClearing += new EventHandler( this.OnEditorButtonCollectionClearing );
					this.buttonsRight.ItemRemoved		+= new EditorButtonEventHandler ( this.OnEditorButtonItemRemoved );
					this.buttonsRight.ItemAdded			+= new EditorButtonEventHandler ( this.OnEditorButtonItemAdded );

					this.buttonsRight.SubObjectPropChanged += this.SubObjectPropChangeHandler;
				}

				return this.buttonsRight;
			}
		}

		/// <summary>
		/// Determines if <see cref="EmbeddableEditorButtonBase.ButtonsRight"/> is to be serialized.
		/// </summary>
		/// <returns>True if <see cref="EmbeddableEditorButtonBase.ButtonsRight"/> should be serialized.</returns>
		protected virtual bool ShouldSerializeButtonsRight( )
		{
			// This reads the field directly, so it never creates the collection. Both null and
			// empty report false.
			return this.buttonsRight != null && this.buttonsRight.Count > 0;
		}

		/// <summary>
		/// Returns true if <see cref="EmbeddableEditorButtonBase.ButtonsRight"/> has changed from its default value.
		/// </summary>
		/// <remarks>
		/// <p class="body">Returns true if the developer has one or more elements in the <see cref="EmbeddableEditorButtonBase.ButtonsRight"/> collection.</p>
		/// </remarks>
		[Browsable( false )]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public bool HasButtonsRight
		{
			get
			{
				return this.ShouldSerializeButtonsRight( );
			}
		}

		/// <summary>
		/// Resets the <see cref="EmbeddableEditorButtonBase.ButtonsRight"/> collection to its default state.
		/// </summary>
		[ EditorBrowsable( EditorBrowsableState.Advanced ) ]
		public void ResetButtonsRight( )
		{
			// When the collection was never created, there is nothing to reset, and none is
			// created.
			if ( null != this.buttonsRight )
				this.buttonsRight.Clear( );
		}

		/// <summary>
		/// Returns whether there are any ButtonsRight to be displayed.
		/// </summary>
		internal virtual bool HasButtonsRightForDisplay
		{
			get
			{
				// This goes through the internal virtual accessor, so derived editors can supply a
				// different collection.
				return null != this.ButtonsRightInternal && this.ButtonsRightInternal.Count > 0;
			}
		}

		#endregion ButtonsRight

		internal int EditorButtonVersion
		{
			get { return this.editorButtonVersion; }
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		internal virtual EditorButtonsCollection ButtonsRightInternal
		{
			get
			{
				return this.ButtonsRight;
			}
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		internal virtual EditorButtonsCollection ButtonsLeftInternal
		{
			get
			{
				return this.ButtonsLeft;
			}
		}


		#region Infrastructure

		private void OnEditorButtonCollectionClearing( object sender, EventArgs e )
		{
			EditorButtonsCollection collection = sender as EditorButtonsCollection;
			
			// Every button still in the collection is unhooked and detached from this editor
			// before the collection empties. This mirrors the per-item work done in
			// OnEditorButtonItemRemoved.
			foreach ( EditorButtonBase button in collection )
			{
				this.EditorButtonRemoved(button);
			}

			// The version is bumped and the edited element's children are dirtied, so cached
			// accessible objects and the layout are rebuilt without the removed buttons.
			this.BumpEditorButtonVersion();
			
			if ( null != this.ElementBeingEdited )
				this.ElementBeingEdited.DirtyChildElements( true );
		}

		/// <summary>
		/// This is the reverse of OnEditorButtonItemAdded and must stay in step with it. Each
		/// handler attached there is detached here, so a removed button no longer forwards events
		/// to this editor. Removal works with a new delegate instance because delegates compare
		/// equal by target and method.
		/// </summary>
		private void EditorButtonRemoved(EditorButtonBase editorButton)
		{
			// A null editor detaches the button from this editor.
			editorButton.InitializeEditor(null);

			if ( editorButton is EditorButton )
				((EditorButton)editorButton).Click -= new UIE.EditorButtonEventHandler( this.internalEditorButtonClick );

			if (editorButton is DropDownEditorButtonBase)
			{
				((DropDownEditorButtonBase)editorButton).BeforeDropDown -= new UIE.BeforeEditorButtonDropDownEventHandler( this.internalEditorButtonDropDown );
				((DropDownEditorButtonBase)editorButton).AfterCloseUp -= new UIE.EditorButtonEventHandler( this.internalEditorButtonAfterCloseUp );
			}

			if ( editorButton is SpinEditorButton )
				((SpinEditorButton)editorButton).SpinButtonClick -= new SpinButtonClickEventHandler( this.internalEditorButtonSpinClick );

			if ( editorButton is StateEditorButton )
			{
				((StateEditorButton)editorButton).InitializeCheckState -= new UIE.InitializeCheckStateEventHandler( this.internalInitEditorButtonCheckState );

				((StateEditorButton)editorButton).BeforeCheckStateChanged -= new BeforeCheckStateChangedEventHandler( this.internalBeforeCheckStateChanged );
				((StateEditorButton)editorButton).AfterCheckStateChanged -= new UIE.EditorButtonEventHandler( this.internalAfterCheckStateChanged );
			}
		}

		private void OnEditorButtonItemRemoved(object sender, EditorButtonEventArgs e)
		{
			this.EditorButtonRemoved(e.Button);

			this.BumpEditorButtonVersion();

			if ( null != this.ElementBeingEdited )
				this.ElementBeingEdited.DirtyChildElements( true );
		}

		private void OnEditorButtonItemAdded(object sender, EditorButtonEventArgs e)
		{
			// The button is bound to this editor first, then its events are hooked.
			// EditorButtonAdded is raised only after that, so subscribers see a fully wired
			// button.
			e.Button.InitializeEditor( this );

			// A button can match several of these type tests, so each check is independent rather
			// than an else-if chain.
			if ( e.Button is EditorButton )
				((EditorButton)e.Button).Click += new UIE.EditorButtonEventHandler( this.internalEditorButtonClick );
	
			if ( e.Button is DropDownEditorButtonBase )
			{
				((DropDownEditorButtonBase)e.Button).BeforeDropDown += new UIE.BeforeEditorButtonDropDownEventHandler( this.internalEditorButtonDropDown );
				((DropDownEditorButtonBase)e.Button).AfterCloseUp += new UIE.EditorButtonEventHandler( this.internalEditorButtonAfterCloseUp );
			}

			if ( e.Button is SpinEditorButton )
				((SpinEditorButton)e.Button).SpinButtonClick += new SpinButtonClickEventHandler( this.internalEditorButtonSpinClick );

			if ( e.Button is StateEditorButton )
			{
				((StateEditorButton)e.Button).InitializeCheckState += new UIE.InitializeCheckStateEventHandler( this.internalInitEditorButtonCheckState );

				((StateEditorButton)e.Button).BeforeCheckStateChanged += new BeforeCheckStateChangedEventHandler( this.internalBeforeCheckStateChanged );
				((StateEditorButton)e.Button).AfterCheckStateChanged += new UIE.EditorButtonEventHandler( this.internalAfterCheckStateChanged );
			}

			this.OnEditorButtonAdded( new EditorButtonEventArgs( e.Button, null ) );

			// The version bump comes after the added event, so accessible caches are rebuilt on
			// the next lookup.
			this.BumpEditorButtonVersion();

			if ( null != this.ElementBeingEdited )
				this.ElementBeingEdited.DirtyChildElements( true );
		}

		/// <summary>
		/// Calculates the amount of area that editor buttons are going to occupy
		/// </summary>
		/// <returns>Amount of extent eaten up by the editor buttons.</returns>
		protected internal int CalculateButtonExtent( EmbeddableEditorOwnerBase owner, object ownerContext ) 
		{
			// With no buttons on either side, the result is 0 and no EditorButtonInfo is created.
			if ( !this.HasButtonsLeftForDisplay && !this.HasButtonsRightForDisplay )
				return 0;

			int extentToReturn = 0;

			// One EditorButtonInfo is shared by both sides and disposed once both are measured.
			using ( EditorButtonInfo buttonInfo = new EditorButtonInfo( owner, ownerContext ) )
			{
				if ( this.HasButtonsLeftForDisplay )
					extentToReturn += EmbeddableEditorButtonBase.CalculateButtonExtentHelper( buttonInfo, this.ButtonsLeftInternal );

				if ( this.HasButtonsRightForDisplay )
					extentToReturn += EmbeddableEditorButtonBase.CalculateButtonExtentHelper( buttonInfo, this.ButtonsRightInternal );
			}

			return extentToReturn;
		}

		private static int CalculateButtonExtentHelper( EditorButtonInfo buttonInfo, EditorButtonsCollection buttons ) 
		{
			int extentToReturn = 0;

			foreach( EditorButtonBase button in buttons )
			{
				if ( button.Visible )
				{
					// The preferred size must be cached before WidthResolved is read. Hidden
					// buttons add nothing. Example: visible widths 16 and 20 with a hidden 18 give
					// 36.
					button.CachePreferredSize( buttonInfo );
				
					extentToReturn += button.WidthResolved;
				}
			}

			return extentToReturn;
		}

		/// <summary>
		/// Initializes from another control's properties.
		/// </summary>
		/// <param name="source">Source editor.</param>
		protected override void InitializeFrom( EmbeddableEditorBase source )
		{

			EmbeddableEditorButtonBase sourceButtonsBase = source as EmbeddableEditorButtonBase;
			if ( null != sourceButtonsBase )
			{
				// Copying happens when either side has buttons. An empty source therefore still
				// overwrites a target that has buttons, and nothing is created when both are
				// empty.
				if ( sourceButtonsBase.HasButtonsLeft || this.HasButtonsLeft )
					this.ButtonsLeft.InitializeFrom( sourceButtonsBase.ButtonsLeft );

				if ( sourceButtonsBase.HasButtonsRight || this.HasButtonsRight )
					this.ButtonsRight.InitializeFrom( sourceButtonsBase.ButtonsRight );
			}

			// Buttons are copied before the base class copies its own state.
			base.InitializeFrom( source );
		}

		/// <summary>
		/// Called when object is being disposed.
		/// </summary>
		protected override void OnDispose( )
		{
			if ( null != this.buttonsLeft )
			{
				// The property-change handler is detached before disposal so the disposed
				// collection cannot call back into this editor. The fields are nulled so the
				// serialization checks report false afterwards.
				this.buttonsLeft.SubObjectPropChanged -= this.SubObjectPropChangeHandler;
				this.buttonsLeft.Dispose();
				this.buttonsLeft = null;
			}

			if ( null != this.buttonsRight )
			{
				this.buttonsRight.SubObjectPropChanged -= this.SubObjectPropChangeHandler;
				this.buttonsRight.Dispose( );
				this.buttonsRight = null;
			}

			base.OnDispose( );
		}

		/// <summary>
		/// Handler called when one of the contained objects fires its PropChange event.
		/// </summary>
		/// <param name="propChange">Information about the property change.</param>
		protected override void OnSubObjectPropChanged(PropChangeInfo propChange)
		{
			// A change inside a button collection is re-raised under that collection's property
			// id. The base class still receives it in every case.
			if ( propChange.Source == this.buttonsLeft )
			{
				this.NotifyPropChange( (Enum)EditorButtonPropertyId.ButtonsLeft, propChange);
			}
			else
			if ( propChange.Source == this.buttonsRight )
			{
				this.NotifyPropChange( (Enum)EditorButtonPropertyId.ButtonsRight, propChange);
			}

			base.OnSubObjectPropChanged ( propChange );
		}

		private void BumpEditorButtonVersion()
		{
			// Wrapping from int.MaxValue to int.MinValue keeps the increment from overflowing.
			// Callers only compare versions for inequality, so wrapping is harmless.
			if ( this.editorButtonVersion == int.MaxValue )
				this.editorButtonVersion = int.MinValue;
			else
				this.editorButtonVersion++;
		}

		#endregion Infrastructure    

		#region Event Subscriptions

		private void internalInitEditorButtonCheckState( object sender, InitializeCheckStateEventArgs e )
		{
			this.OnInitializeEditorButtonCheckState( e );
		}

		private void internalEditorButtonClick( object sender, EditorButtonEventArgs e )
		{
			this.OnEditorButtonClick( e );
		}

		private void internalEditorButtonDropDown( object sender, BeforeEditorButtonDropDownEventArgs e )
		{
			this.OnBeforeEditorButtonDropDown( e );
		}

		private void internalEditorButtonAfterCloseUp( object sender, EditorButtonEventArgs e )
		{
			this.OnAfterEditorButtonCloseUp( e );
		}

		private void internalEditorButtonSpinClick( object sender, SpinButtonClickEventArgs e )
		{
			this.OnEditorSpinButtonClick( e );
		}

		private void internalBeforeCheckStateChanged( object sender, BeforeCheckStateChangedEventArgs e )
		{
			this.OnBeforeEditorButtonCheckStateChanged( e );
		}

		private void internalAfterCheckStateChanged( object sender, EditorButtonEventArgs e )
		{
			this.OnAfterEditorButtonCheckStateChanged( e );
		}

		#endregion Event Subscriptions

		#region Events

		/// <summary>
		/// Occurs when an editor button is clicked on. Event is raised only for instances of EditorButton class.
		/// </summary>
		/// <seealso cref="UIE.EditorButton"/>
		public event EditorButtonEventHandler EditorButtonClick
		{
			add
			{
				// The first subscriber is stored directly and later ones are combined.
				// Delegate.Remove returns null once the last handler is removed, which sets the
				// field back to null.
				if (null == this.editorButtonClick)
					this.editorButtonClick = value;
				else
					this.editorButtonClick = (UIE.EditorButtonEventHandler)Delegate.Combine(this.editorButtonClick, value);
			}
			remove
			{
				if (null != this.editorButtonClick)
					this.editorButtonClick = (UIE.EditorButtonEventHandler)Delegate.Remove(this.editorButtonClick, value);
			}
		}

		/// <summary>
		/// Occurs when one of the spin value buttons has been clicked.
		/// </summary>
		/// <remarks>
		/// <p class="body">This event is only raised for editors that have a <see cref="UIE.SpinEditorButton"/> in <see cref="EmbeddableEditorButtonBase.ButtonsRight"/> or <see cref="EmbeddableEditorButtonBase.ButtonsLeft"/>.</p>
		/// </remarks>
		public event SpinButtonClickEventHandler EditorSpinButtonClick
		{
			add
			{
				if (null == this.editorSpinButtonClick)
					this.editorSpinButtonClick = value;
				else
					this.editorSpinButtonClick = (UIE.SpinButtonClickEventHandler)Delegate.Combine(this.editorSpinButtonClick, value);
			}
			remove
			{
				if (null != this.editorSpinButtonClick)
					this.editorSpinButtonClick = (UIE.SpinButtonClickEventHandler)Delegate.Remove(this.editorSpinButtonClick, value);
			}
		}

		/// <summary>
		/// Occurs after a drop down area has been closed up.
		/// </summary>
		/// <seealso cref="UIE.DropDownEditorButtonBase"/>
		public event EditorButtonEventHandler AfterEditorButtonCloseUp
		{
			add
			{
				if (null == this.afterEditorButtonCloseUp)
					this.afterEditorButtonCloseUp = value;
				else
					this.afterEditorButtonCloseUp = (UIE.EditorButtonEventHandler)Delegate.Combine(this.afterEditorButtonCloseUp, value);
			}
			remove
			{
				if (null != this.afterEditorButtonCloseUp)
					this.afterEditorButtonCloseUp = (UIE.EditorButtonEventHandler)Delegate.Remove(this.afterEditorButtonCloseUp, value);
			}
		}

		/// <summary>
		/// Occurs before the drop down area is shown.
		/// </summary>
		public event BeforeEditorButtonDropDownEventHandler BeforeEditorButtonDropDown
		{
			add
			{
				if (null == this.beforeEditorButtonDropDown)
					this.beforeEditorButtonDropDown = value;
				else
					this.beforeEditorButtonDropDown = (UIE.BeforeEditorButtonDropDownEventHandler)Delegate.Combine(this.beforeEditorButtonDropDown, value);
			}
			remove
			{
				if (null != this.beforeEditorButtonDropDown)
					this.beforeEditorButtonDropDown = (UIE.BeforeEditorButtonDropDownEventHandler)Delegate.Remove(this.beforeEditorButtonDropDown, value);
			}
		}
		
		/// <summary>
		/// Occurs when an editor button check state needs to be initialized.
		/// </summary>
		public event InitializeCheckStateEventHandler InitializeEditorButtonCheckState
		{
			add
			{
				if (null == this.initializeEditorButtonCheckState)
					this.initializeEditorButtonCheckState = value;
				else
					this.initializeEditorButtonCheckState = (UIE.InitializeCheckStateEventHandler)Delegate.Combine(this.initializeEditorButtonCheckState, value);
			}
			remove
			{
				if (null != this.initializeEditorButtonCheckState)
					this.initializeEditorButtonCheckState = (UIE.InitializeCheckStateEventHandler)Delegate.Remove(this.initializeEditorButtonCheckState, value);
			}
		}
		
		/// <summary>
		/// Occurs when an editor button is about to change states.
		/// </summary>
		public event BeforeCheckStateChangedEventHandler BeforeEditorButtonCheckStateChanged
		{
			add
			{
				if (null == this.beforeEditorButtonCheckStateChanged)
					this.beforeEditorButtonCheckStateChanged = value;
				else
					this.beforeEditorButtonCheckStateChanged = (UIE.BeforeCheckStateChangedEventHandler)Delegate.Combine(this.beforeEditorButtonCheckStateChanged, value);
			}
			remove
			{
				if (null != this.beforeEditorButtonCheckStateChanged)
					this.beforeEditorButtonCheckStateChanged = (UIE.BeforeCheckStateChangedEventHandler)Delegate.Remove(this.beforeEditorButtonCheckStateChanged, value);
			}
		}

		/// <summary>
		/// Occurs after an editor button has changed states.
		/// </summary>
		public event EditorButtonEventHandler AfterEditorButtonCheckStateChanged
		{
			add
			{
				if (null == this.afterEditorButtonCheckStateChanged)
					this.afterEditorButtonCheckStateChanged = value;
				else
					this.afterEditorButtonCheckStateChanged = (UIE.EditorButtonEventHandler)Delegate.Combine(this.afterEditorButtonCheckStateChanged, value);
			}
			remove
			{
				if (null != this.afterEditorButtonCheckStateChanged)
					this.afterEditorButtonCheckStateChanged = (UIE.EditorButtonEventHandler)Delegate.Remove(this.afterEditorButtonCheckStateChanged, value);
			}
		}

        /// <summary>
        /// Occurs when an editor button is added to the EditorButtonsCollection.
        /// </summary>
		/// <remarks>
		/// <p class="body">The <b>EditorButtonAdded</b> event is raised when an editor button is added to the <see cref="UIE.EditorButtonsCollection"/> in the ButtonsLeft or ButtonsRight properties of the <see cref="UIE.EmbeddableEditorButtonBase"/> object.</p>
		/// </remarks>
		public event EditorButtonEventHandler EditorButtonAdded
		{
			add
			{
				if (null == this.editorButtonAdded)
					this.editorButtonAdded = value;
				else
					this.editorButtonAdded = (UIE.EditorButtonEventHandler)Delegate.Combine(this.editorButtonAdded, value);
			}
			remove
			{
				if (null != this.editorButtonAdded)
					this.editorButtonAdded = (UIE.EditorButtonEventHandler)Delegate.Remove(this.editorButtonAdded, value);
			}
		}

	
		#endregion Events

		#region Firing Events

		/// <summary>
		/// Called before the check state of the StateEditorButton changes.
		/// </summary>
		/// <param name="e">BeforeCheckStateChangedEventArgs associated with this event.</param>
		protected virtual void OnBeforeEditorButtonCheckStateChanged( BeforeCheckStateChangedEventArgs e )
		{
			// Nothing is raised when no handler is attached, so the event args keep whatever
			// values they were created with.
			if ( null != this.beforeEditorButtonCheckStateChanged )
				this.beforeEditorButtonCheckStateChanged( this, e );
		}

		/// <summary>
		/// Called after the editor button has changed states.
		/// </summary>
		/// <param name="e">EditorButtonEventArgs associated with this event.</param>
		protected virtual void OnAfterEditorButtonCheckStateChanged( EditorButtonEventArgs e )
		{
			if ( null != this.afterEditorButtonCheckStateChanged )
				this.afterEditorButtonCheckStateChanged( this, e );
		}

		/// <summary>
		/// Called when an editor button has been clicked on.
		/// </summary>
		/// <param name="e">EditorButtonEventArgs associated with this event.</param>
		protected virtual void OnEditorButtonClick( EditorButtonEventArgs e )
		{
			if ( null != this.editorButtonClick )
				this.editorButtonClick( this, e );
		}

		/// <summary>
		/// Called when a state editor button needs to determine its initial check state.
		/// </summary>
		/// <param name="e">InitializeCheckStateEventArgs associated with this event.</param>
		protected virtual void OnInitializeEditorButtonCheckState( InitializeCheckStateEventArgs e )
		{
			if ( null != this.initializeEditorButtonCheckState )
				this.initializeEditorButtonCheckState( this, e );
		}

		/// <summary>
		/// Called when one of the spin value button has been clicked.
		/// </summary>
		/// <param name="e">SpinButtonClickEventArgs associated with this event.</param>
		protected virtual void OnEditorSpinButtonClick( SpinButtonClickEventArgs e )
		{
			if ( null != this.editorSpinButtonClick )
				this.editorSpinButtonClick( this, e );
		}

		/// <summary>
		/// Called when an editor button's drop down area is about to be shown.
		/// </summary>
		/// <param name="e">BeforeEditorButtonDropDownEventArgs associated with this event.</param>
		protected virtual void OnBeforeEditorButtonDropDown( BeforeEditorButtonDropDownEventArgs e )
		{
			if ( null != this.beforeEditorButtonDropDown )
				this.beforeEditorButtonDropDown( this, e );
		}

		/// <summary>
		/// Called when an editor button's drop down area has been closed up.
		/// </summary>
		/// <param name="e">EditorButtonEventArgs associated with this event.</param>
		protected virtual void OnAfterEditorButtonCloseUp( EditorButtonEventArgs e )
		{	
			if ( null != this.afterEditorButtonCloseUp )
				this.afterEditorButtonCloseUp( this, e );
		}

		/// <summary>
		/// Called when an editor button has been added to the editor button collection. 
		/// </summary>
		/// <param name="e">An EditorButtonEventArgs that contains the event data.</param>
		internal virtual void OnEditorButtonAdded( EditorButtonEventArgs e )
		{
			// Only additions raise this event; removals and clears do not.
			if ( null != this.editorButtonAdded )
				this.editorButtonAdded( this, e );
		}

		#endregion Firing Events

		#region CreateAccessibilityInstance

		/// <summary>
		/// Creates an accessible instance used by accessibility client applications.
		/// </summary>
		/// <param name="parent">Parent accessible object.</param>
		/// <param name="owner">Object that owns the editor.</param>
		/// <param name="ownerContext">Context exposed for use by the owner of the editor when rendering and other related processing.</param>
		/// <returns>An accessible object.</returns>
		public override System.Windows.Forms.AccessibleObject CreateAccessibilityInstance( System.Windows.Forms.AccessibleObject parent, EmbeddableEditorOwnerBase owner, object ownerContext )
		{
			// The wrapper object is created here, but only its AccessibleObject is handed to the
			// caller.
			EmbeddableEditorButtonBase.EditorWithButtonsAccessibleObject editorAccessibleObject = new EmbeddableEditorButtonBase.EditorWithButtonsAccessibleObject( parent, this, owner, ownerContext );
			return editorAccessibleObject.AccessibleObject;
		}
		#endregion  // CreateAccessibilityInstance

		#region GetMinimumTouchFriendlyHeight

		/// <summary>
		/// Returns the minimum height that the editor elements associated with this editor object should have when touch metrics are enabled.
		/// </summary>
		/// <param name="owner">Object that owns the editor.</param>
		/// <param name="ownerContext">Context exposed for use by the owner of the editor when rendering and other related processing.</param>
		public int GetMinimumTouchFriendlyHeight(EmbeddableEditorOwnerBase owner, object ownerContext)
		{
			bool touchMetricsEnabled = this.AreTouchMetricsEnabled(owner, ownerContext);
			// When touch metrics are off, there is no minimum and the result is 0.
			if (!touchMetricsEnabled)
				return 0;

			// The result is never smaller than the touch element height. Example: touch height 40
			// and a button preferring 44 give 44.
			Size size = Touch.TouchUtilities.GetTouchElementSize();
			int height = size.Height;

			// cache the editor button buttons before calculating their minimum
			// touch friendly heights
			foreach (EditorButtonBase editorButton in ButtonsLeftInternal)
			{
				editorButton.CachePreferredSize(owner, ownerContext);
				height = Math.Max(height, editorButton.PreferredSize.Height);
			}

			foreach (EditorButtonBase editorButton in ButtonsRightInternal)
			{
				editorButton.CachePreferredSize(owner, ownerContext);
				height = Math.Max(height, editorButton.PreferredSize.Height);
			}

			return height;
		}

		#endregion GetMinimumTouchFriendlyHeight

		#region HasAnySpinButtons
		/// <summary>
		/// Returns a boolean indicating if the editor supports spin buttons.
		/// </summary>
		/// <returns>A boolean indicating if there are any visible <see cref="SpinEditorButton"/> instances in either button collection.</returns>
		protected virtual bool HasAnySpinButtons()
		{
			// Only visible spin buttons count. The right side is checked first.
			if (this.HasAnySpinButtons(this.ButtonsRightInternal))
				return true;

			if (this.HasAnySpinButtons(this.ButtonsLeftInternal))
				return true;

			return false;
		}

		private bool HasAnySpinButtons(EditorButtonsCollection editorButtonsCollection)
		{
			foreach (EditorButtonBase button in editorButtonsCollection)
			{
				if (button is SpinEditorButton && button.Visible)
					return true;
			}

			return false;
		}
		#endregion //HasAnySpinButtons

		#region UIA Support

		/// <summary>
		/// A class that provides access to an editor that embeds editor buttons using the UIAutomation Framework
		/// </summary>
		public abstract class EmbeddableEditorButtonBaseUIAProviderStub : EmbeddableEditorBase.EmbeddableEditorUIAProviderStub
		{
			#region Member Variables
			
			private EditorButtonsCollection.EditorButtonsCollectionUIAProviderStub buttonsLeftStub;
			private EditorButtonsCollection.EditorButtonsCollectionUIAProviderStub buttonsRightStub;
			#endregion //Member Variables

			#region Constructor

			internal EmbeddableEditorButtonBaseUIAProviderStub(
				Infragistics.Win.UIAutomation.Stubs.FragmentUIAProviderStub parent,
				Infragistics.Win.UIAutomation.Stubs.FragmentRootUIAProviderStub fragmentRoot, 
				EmbeddableEditorBase editor,
				EmbeddableEditorOwnerBase editorOwner,
				object editorOwnerContext)
				: base(parent, fragmentRoot, editor, editorOwner, editorOwnerContext) { }

			#endregion //Constructor
			
			#region Base Class Overrides

			#region GetChildProviderFromUIElement

			/// <summary>
			/// Override. Checks the UIElement and all of its children for an attached context, and if the specified context is found, returns the Child ProviderStub that implements the IRawElementProviderSimple for the element.
			/// </summary>
			/// <param name="element">UIElement</param>
			/// <returns>FragmentUIAProviderStub. In the case of this class it also implements IRawElementProviderSimple</returns>
			protected override Infragistics.Win.UIAutomation.Stubs.FragmentUIAProviderStub GetChildProviderFromUIElement(UIElement element)
			{
				// A button is found through the context attached to the element, not through the
				// element's type.
				EditorButtonBase button = element.GetContext(typeof(EditorButtonBase)) as EditorButtonBase;

				if (button != null)
				{
					EmbeddableEditorButtonBase editor = (EmbeddableEditorButtonBase)this.Editor;

					//In which collection is the button
					bool IsLeft = false;
					int index = -1;

					// The button is searched for on the left first and on the right only if not
					// found there. An index of -1 means it is in neither collection, so the base
					// lookup is used.
					if (editor.HasButtonsLeftForDisplay)
						index = editor.ButtonsLeftInternal.IndexOf(button);

					if (index == -1 && editor.HasButtonsRightForDisplay)
					{
						index = editor.ButtonsRightInternal.IndexOf(button);

						if (index != -1)
							IsLeft = true;
					}

					if (index != -1)
					{
						EditorButtonBase.EditorButtonBaseUIAProviderStub buttonStub = !IsLeft ? this.ButtonsLeft.GetEditorButton(index) : this.ButtonsRight.GetEditorButton(index);

						return buttonStub == null ? null : buttonStub.GetChildProviderFromUIElement(element);
					}
				}

				return base.GetChildProviderFromUIElement(element);
			}
			#endregion //GetChildProviderFromUIElement

			#region GetChildUIElement
			
			/// <summary>
			/// Override. Returns the UIElement associated with the supplied Child Provider Stub.
			/// </summary>
			/// <param name="child">FragmentUIAProviderStub. In the case of this class it also implements IRawElementProviderSimple</param>
			/// <returns>The UI Element, if found. Otherwise null.</returns>
			protected internal override UIElement GetChildUIElement(Infragistics.Win.UIAutomation.Stubs.FragmentUIAProviderStub child)
			{
				
				EditorButtonBase.EditorButtonBaseUIAProviderStub childStub = child as EditorButtonBase.EditorButtonBaseUIAProviderStub;

				if (childStub != null)
				{
					EditorButtonBase editorButton = childStub.Button;

					//Get the element that uses the editor button's type
					UIElement element = this.UIElement;

					// The element is located by the button's element type together with the button
					// as context. The result is null when the editor has no element.
					return element != null ? element.GetDescendant(editorButton.UIElementType, editorButton) : null;
				}
				
				return base.GetChildUIElement(child);
			}
			#endregion //GetChildUIElement 
 
			#endregion //Base Class Overrides

			#region Properties

			/// <summary>
			/// Returns the StubsManager for this EmbeddableEditorButtonBaseUIAProviderStub. The ButtonsLeft collection stub.
			/// </summary>
			protected EditorButtonsCollection.EditorButtonsCollectionUIAProviderStub ButtonsLeft
			{
				get
				{
					// The collection stubs are created lazily and reused afterwards.
					if (this.buttonsLeftStub == null)
						this.buttonsLeftStub = new Infragistics.Win.UltraWinEditors.EditorButtonsCollection.EditorButtonsCollectionUIAProviderStub(
							EditorButtonsCollection.EditorButtonsCollectionUIAProviderStub.ButtonCollection.Left,
							this, this.FragmentRootStub);

					return this.buttonsLeftStub;
				}
			}

			/// <summary>
			/// Returns the StubsManager for this EmbeddableEditorButtonBaseUIAProviderStub. The ButtonsRight collection stub.
			/// </summary>
			protected EditorButtonsCollection.EditorButtonsCollectionUIAProviderStub ButtonsRight
			{
				get
				{
					if (this.buttonsRightStub == null)
						this.buttonsRightStub = new Infragistics.Win.UltraWinEditors.EditorButtonsCollection.EditorButtonsCollectionUIAProviderStub(
							EditorButtonsCollection.EditorButtonsCollectionUIAProviderStub.ButtonCollection.Right,
							this, this.FragmentRootStub);

					return this.buttonsRightStub;
				}
			}
			#endregion //Properties
		}
		#endregion //UIA Support

		#region EditorWithButtonsAccessibleObject

		/// <summary>
		/// Accessible object that represents an editor with editor buttons.
		/// </summary>
		protected class EditorWithButtonsAccessibleObject : EmbeddableEditorBase.EmbeddableEditorAccessibleObject
		{
			#region Private Vars

			private System.Windows.Forms.AccessibleObject[] buttons;
			private int editorButtonVersion = int.MaxValue;

			#endregion //Private Vars

			#region Constructor
			/// <summary>
			/// Initializes a new <see cref="EditorWithButtonsAccessibleObject"/> class.
			/// </summary>
			/// <param name="parent">Parent accessible object.</param>
			/// <param name="editor">Editor instance</param>
			/// <param name="owner">The object that owns the editor</param>
			/// <param name="ownerContext">The context in which the editor should be rendered</param>
			public EditorWithButtonsAccessibleObject(System.Windows.Forms.AccessibleObject parent, EmbeddableEditorButtonBase editor, EmbeddableEditorOwnerBase owner, object ownerContext)
				: base(parent, editor, owner, ownerContext)
			{
			}
			#endregion // Constructor

			#region Private Properties
			private int ButtonCount
			{
				get
				{
					// The count covers every button in both collections, visible or not, so it
					// matches the number of slots filled below.
					return this.ButtonLeftCount + this.ButtonRightCount;
				}
			}
			/// <summary>
			/// Gets the number of editor buttons on editor
			/// </summary>
			protected int ButtonLeftCount
			{
				get
				{
					EmbeddableEditorButtonBase editor = this.Editor as EmbeddableEditorButtonBase;

					// This returns 0 when the collection is empty or absent, without counting it.
					if (!editor.HasButtonsLeftForDisplay)
						return 0;

					return editor.ButtonsLeftInternal.Count;
				}
			}
			/// <summary>
			/// Gets the number of editor buttons on editor
			/// </summary>
			protected int ButtonRightCount
			{
				get
				{
					EmbeddableEditorButtonBase editor = this.Editor as EmbeddableEditorButtonBase;

					if (!editor.HasButtonsRightForDisplay)
						return 0;

					return editor.ButtonsRightInternal.Count;
				}
			}

			#endregion //Private Properties

			#region Protected Methods

			/// <summary>
			/// Gets the editor button for given index
			/// </summary>
			/// <param name="index">The index of editor button to retrieve</param>
			protected System.Windows.Forms.AccessibleObject GetEditorButtonLeft(int index)
			{
				return this.GetEditorButton(index);
			}
			/// <summary>
			/// Gets the editor button for given index
			/// </summary>
			/// <param name="index">The index of editor button to retrieve</param>
			protected System.Windows.Forms.AccessibleObject GetEditorButtonRight(int index)
			{
				// Right buttons sit after the left ones in the shared array. With 2 left buttons,
				// right index 1 maps to slot 3.
				return this.GetEditorButton(this.ButtonLeftCount + index);
			}

			#endregion //Protected Methods

			#region Private Methods

			private System.Windows.Forms.AccessibleObject GetEditorButton(int index)
			{
				EmbeddableEditorButtonBase editor = this.Editor as EmbeddableEditorButtonBase;
				// An editor of another type yields no buttons.
				if (editor == null)
				{
					return null;
				}

				// The cached accessible buttons are rebuilt whenever the editor's version has
				// moved since the last build. Any add, remove or clear bumps the version, so a
				// stale array is never indexed.
				if (editor.EditorButtonVersion != this.editorButtonVersion)
				{
					this.editorButtonVersion = editor.EditorButtonVersion;
					this.buttons = null;

					int buttonCount = this.ButtonCount;

					if (buttonCount > 0)
					{
						this.buttons = new System.Windows.Forms.AccessibleObject[buttonCount];
						int newIndex = 0;

						// Left buttons are stored first and right buttons after them.
						// GetEditorButtonRight depends on this order when it offsets its index by
						// ButtonLeftCount.
						if (editor.HasButtonsLeftForDisplay)
						{
							for (int i = 0; i < editor.ButtonsLeftInternal.Count; i++)
								buttons[newIndex++] = editor.ButtonsLeftInternal[i].CreateAccessibilityInstance(this);
						}

						if (editor.HasButtonsRightForDisplay)
						{
							for (int i = 0; i < editor.ButtonsRightInternal.Count; i++)
								buttons[newIndex++] = editor.ButtonsRightInternal[i].CreateAccessibilityInstance(this);
						}
					}
					else
					{
						buttons = null;
					}
				}

				// This is null when neither collection has buttons.
				if ( buttons == null )
					return null;

				if ( index >= buttons.Length )
					return null;

				return buttons[index];
			}

			/// <summary>
			/// Returns the associated UIElement if one is found
			/// </summary>
			/// <param name="child">The child accessible object.</param>
			/// <returns>The UI Element, if found. Otherwise null.</returns>
			protected internal override UIElement GetChildUIElement(AccessibleObjectWrapper child)
			{
				EditorButtonBase.EditorButtonBaseAccessibleObject childWrapper = child as EditorButtonBase.EditorButtonBaseAccessibleObject;
				if (childWrapper != null)
				{
					EditorButtonBase editorButton = childWrapper.Button;

					UIElement element = this.UIElement;

					// The child's element is searched below this editor's element by type and
					// button context. The result is null when the editor has no element.
					return element != null ? element.GetDescendant(editorButton.UIElementType, editorButton) : null;

				}
				return base.GetChildUIElement(child);
			}
			#endregion //Private Methods
		}
		#endregion //EditorWithButtonsAccessibleObject
	}
}
