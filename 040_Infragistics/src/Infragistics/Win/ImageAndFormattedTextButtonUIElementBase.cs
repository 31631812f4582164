using System;
using System.Drawing;
using System.Drawing.Imaging;

namespace Infragistics.Win
{    
	/// <summary>
	/// An UIElement that represents an image (based on an image or html text) as well as text on a button.
	/// </summary>
	[System.Runtime.InteropServices.ComVisible(true)]
	public abstract class ImageAndFormattedTextButtonUIElementBase : ButtonUIElementBase
	{
		#region ImageAndFormattedTextUIElementEx class

		/// <summary>
		/// Private subclass whose only job is to hand image attribute adjustment back to the owning
		/// button.
		/// </summary>
		private sealed class ImageAndFormattedTextUIElementEx : ImageAndFormattedTextUIElement 
		{
            private ImageAndFormattedTextButtonUIElementBase owner;

			/// -----------------------------------------------------------------------------
			/// <summary>
			/// Constructor.
			/// </summary>
			/// -----------------------------------------------------------------------------
			internal ImageAndFormattedTextUIElementEx( ImageAndFormattedTextButtonUIElementBase owner, IUIElementImageAndFormattedTextProvider imageAndFormattedTextProvider, UIElement parent ) : base ( imageAndFormattedTextProvider, parent )
			{
				this.owner = owner;
			}		
            
			/// -----------------------------------------------------------------------------
			/// <summary>
			/// Overridden. Delegates to the owning button element.
			/// </summary>
			/// -----------------------------------------------------------------------------
			protected internal override void AdjustImageAttributes( ref UIElementDrawParams drawParams, ImageAttributes attributes )
			{
				// Forwarding lets classes derived from the button, not from this private element,
				// change how the image is drawn; every element created here routes through its
				// owner.
				owner.AdjustImageAttributes( ref drawParams, attributes );
			}
			        
		}

		#endregion ImageAndFormattedTextUIElementEx class

		#region Private members

		private ImageAndFormattedTextUIElement imageAndFormattedTextElement = null;
		private UIElementButtonStyle style = UIElementButtonStyle.Button;
		private bool useDefaultAppearance = true;

		#endregion Private members

		#region Constructor

		/// <summary>
		/// The constructor.
		/// </summary>
		/// <param name="parent">The parent element.</param>
		protected ImageAndFormattedTextButtonUIElementBase( UIElement parent ) : base( parent )
		{
		}

		/// <summary>
		/// The constructor.
		/// </summary>
		/// <param name="parent">The parent element.</param>
		/// <param name="buttonType">Type of the button.</param>
        protected ImageAndFormattedTextButtonUIElementBase(UIElement parent, UIElementButtonType buttonType)
            : base(parent)
        {
            // The base constructor taking only the parent is used, then the type is applied
            // through the property.
            base.ButtonType = buttonType;
        }

		#endregion Constructor

		#region Public methods, properties

		/// <summary>
		/// Indicates whether default appearance should be used by this element.
		/// </summary>
		public bool UseDefaultAppearance
		{
			get
			{ 
				return this.useDefaultAppearance; 
			}

			set
			{ 
				this.useDefaultAppearance = value; 
			}
		}
		
		/// -----------------------------------------------------------------------------
		/// <summary>
		/// Gets or sets the <see cref="UIElementButtonStyle"/> of the element.
		/// </summary>
		/// <remarks>
		/// <para class="body">
		/// <b>ButtonStyle</b> is one of the UIElementButtonStyle enum values, which determines how the element is drawn when the user clicks on it with the mouse.
		/// The default value of the property is <b>UIElementButtonStyle.Button</b>.
		/// </para>
		/// </remarks>
		public UIElementButtonStyle Style
		{
			get
			{ 
				return this.style; 
			}

			set
			{ 
				// Setting the same style again returns early so no relayout is triggered.
				if ( this.style == value )
					return;

				this.style = value;

				// Child elements are not dirtied during a draw pass, so a style change made while
				// drawing takes effect on the next layout instead of invalidating elements
				// mid-paint.
				if ( !this.IsDrawing )
					this.DirtyChildElements();
			}
		}

        /// <summary>
        /// Returns the same value as the <see cref="Style"/> property (overridden).
        /// </summary>
        public override UIElementButtonStyle ButtonStyle
        {
            // ButtonStyle is read-only here; changes go through Style so the dirty logic above
            // always runs.
            get { return this.Style; }
        }

		/// <summary>
		/// Gets the <see cref="ImageAndFormattedTextUIElement"/> element.
		/// </summary>
		public ImageAndFormattedTextUIElement ImageAndFormattedTextElement
		{
			get
			{
				// The child is rebuilt when missing or disposed, otherwise it is kept and only
				// given the current Provider, so a derived class whose Provider value changes is
				// picked up on the next access without recreating the element.
				if ( this.imageAndFormattedTextElement == null ||
					this.imageAndFormattedTextElement.Disposed )
					this.imageAndFormattedTextElement = new ImageAndFormattedTextButtonUIElementBase.ImageAndFormattedTextUIElementEx( this, this.Provider, this );
				else
					this.imageAndFormattedTextElement.InitProvider( this.Provider );
				return this.imageAndFormattedTextElement;
			}
		}

		#endregion Public methods, properties

        #region Protected/Internal methods, properties

        /// <summary>
        /// Abstract property - must be implemented by derived class.
        /// </summary>
        protected abstract IUIElementImageAndFormattedTextProvider Provider
        {
            // Read on every access to ImageAndFormattedTextElement, so it should be cheap and
            // never null when layout runs.
            get;
        }

		#endregion Protected/Internal methods, properties

        #region Private methods, properties

        #region AdjustImageAttributes

        /// <summary>
        /// This is called from the ImageAndFormattedTextUIElementEx to allow the derived class to affect the attributes used to draw the image.
        /// </summary>
        /// <param name="drawParams">The draw parameters.</param>
        /// <param name="attributes">The attributes used to draw the image.</param>
        protected internal virtual void AdjustImageAttributes(ref UIElementDrawParams drawParams, System.Drawing.Imaging.ImageAttributes attributes)
        {
        }

        #endregion AdjustImageAttributes

		/// <summary>
		/// Overridden. Positions the image element.
		/// </summary>
		protected override void PositionChildElements()
		{
            // Clearing first keeps the collection at exactly one child after each layout pass,
            // even though the same element instance is usually added back.
            this.ChildElements.Clear();

            // get the region of the button that we areallowed to draw within
            Rectangle clientRect = this.RectInsideButtonBorders;

            // The child covers only the area inside the button borders, so the image and text
            // never draw over the border.
            this.ImageAndFormattedTextElement.Rect = clientRect;
			
			this.ChildElements.Add( this.ImageAndFormattedTextElement );
		}

        /// -----------------------------------------------------------------------------
        /// <summary>
        /// Overridden. Sets the element's appearance values.
        /// </summary>
        /// <param name="appearance">The appearance to set the display properties on.</param>
        /// <param name="requestedProps">The properties that are expected to be resolved</param>
        /// -----------------------------------------------------------------------------
        protected override void InitAppearance(ref AppearanceData appearance, ref AppearancePropFlags requestedProps)
        {
            // With default appearance turned off, the base resolution is skipped entirely and the
            // requested properties stay unresolved at this level.
            if (!this.useDefaultAppearance)
                return;

            base.InitAppearance(ref appearance, ref requestedProps);
        }

        #endregion Private methods, properties
    }
}
