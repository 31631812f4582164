/*
 * Holds the tool tip settings for one element (plain and formatted text, title, image, enabled
 * flag, text style and two appearances) and raises a property-change notification through its
 * SubObjectBase base when a setting changes. The two appearances live in AppearanceHolder objects
 * that are created on first use. Their own change events come back through OnSubObjectPropChanged
 * and are raised again under the matching property id. Each setting has a ShouldSerialize/Reset
 * pair for the component model, and the combined ShouldSerialize reports whether any setting
 * differs from its default. The nested converter lets design-time code serialization rebuild an
 * instance through the four-argument constructor.
 */
using System;
using System.ComponentModel;
using Infragistics.Shared;

namespace Infragistics.Win.UltraWinToolTip
{
	/// <summary>
	/// Encapsulates the tool tip information associated with a UIElement. 
	/// </summary>
	[ System.ComponentModel.TypeConverter(typeof(UltraToolTipInfo.UltraToolTipInfoConverter)) ]
	[ System.Runtime.InteropServices.ComVisible(true)]
	public class UltraToolTipInfo : Infragistics.Shared.SubObjectBase
	{
		#region Member Variables
	
		/// <summary>
		/// Starts empty, and the setter turns null into empty, so values set through the property
		/// or the constructor are never null.
		/// </summary>
		private string									toolTipText			= string.Empty;
		/// <summary>
		/// Same rule as toolTipText: starts empty and the setter stores null as empty.
		/// </summary>
		private string									toolTipTextFormatted = string.Empty;
		/// <summary>
		/// Stays null until the Appearance getter or setter first runs; HasAppearance treats null
		/// as no appearance, so serialization checks never create it.
		/// </summary>
		private AppearanceHolder						appearanceHolder;
		/// <summary>
		/// Created on demand exactly like appearanceHolder, but reported under the
		/// ToolTipTitleAppearance property id.
		/// </summary>
		private AppearanceHolder						toolTipTitleAppearanceHolder;
		private ToolTipImage							toolTipImage;		
		/// <summary>
		/// Unlike the text fields this may be null: it starts null and ResetToolTipTitle sets it
		/// back to null.
		/// </summary>
		private string									toolTipTitle;		
		private DefaultableBoolean						enabled;
		private ToolTipTextStyle						toolTipTextStyle;

		#endregion	// Member Variables

		#region Constructors

		/// <summary>
		/// Creates a UltraToolTipInfo object.
		/// </summary>
		public UltraToolTipInfo()
		{
		}

		/// <summary>
		/// Creates a UltraToolTipInfo object.
		/// </summary>
		public UltraToolTipInfo(string toolTipText, ToolTipImage toolTipImage, string toolTipTitle, DefaultableBoolean enabled)
		{
			// Text goes through the property so null becomes empty and a notification is raised;
			// the other three values are stored directly with no notification.
			this.ToolTipText = toolTipText;
			this.toolTipImage = toolTipImage;
			this.toolTipTitle = toolTipTitle;		
			this.enabled = enabled;		
		}

		#endregion // Constructors

		#region Properties
		#region Appearance

		/// <summary>
		/// Returns or sets the object that controls the formatting attributes for the tool tip.
		/// </summary>
		[ LocalizedDescription("LD_UltraToolTip_P_Appearance")]
		[ LocalizedCategory("LC_Appearance")]
		public Infragistics.Win.AppearanceBase Appearance
		{
			get
			{
				// The holder is created and subscribed before returning, so later edits made on
				// the returned appearance are reported back through OnSubObjectPropChanged.
				if ( this.appearanceHolder == null )
				{
					this.appearanceHolder = new AppearanceHolder();
					this.appearanceHolder.SubObjectPropChanged += this.SubObjectPropChangeHandler;
				}

				return this.appearanceHolder.Appearance;
			}

			set
			{
				// Acts only when there is no holder yet, the holder has no appearance, or the
				// value differs; assigning the appearance already held does nothing and raises no
				// notification.
				if ( this.appearanceHolder == null ||
					 ! this.appearanceHolder.HasAppearance ||
					value != this.appearanceHolder.Appearance )
				{
					if ( this.appearanceHolder == null )
					{
						this.appearanceHolder = new AppearanceHolder();
						this.appearanceHolder.SubObjectPropChanged += this.SubObjectPropChangeHandler;
					}		
					this.appearanceHolder.Appearance = value;
					// Raised after the holder is updated so listeners read the new appearance.
					this.NotifyPropChange(ToolTipPropertyIds.Appearance);
				}
			}
		}

		/// <summary>
		/// Reports false when the holder was never created, so ShouldSerializeAppearance,
		/// ResetAppearance and OnSubObjectPropChanged can test it without creating a holder the way
		/// the Appearance getter would.
		/// </summary>
		internal bool HasAppearance
		{
			get
			{
				return this.appearanceHolder != null ?
					this.appearanceHolder.HasAppearance : false;
			}
		}

		[ EditorBrowsable( EditorBrowsableState.Never ) ]
		public bool ShouldSerializeAppearance()
		{
			if ( this.HasAppearance )
				return this.appearanceHolder.ShouldSerialize();

			return false;
		}

		[ EditorBrowsable( EditorBrowsableState.Advanced ) ]
		public void ResetAppearance()
		{
			// With no appearance set there is nothing to clear, and no notification is raised.
			if ( this.HasAppearance )
			{
				this.appearanceHolder.Reset();
				this.NotifyPropChange( ToolTipPropertyIds.Appearance );
			}
		}
	
		#endregion Appearance
		#region Enabled

		/// <summary>
		/// Returns or sets whether this UltraToolTipInfo is enabled; if false, the tip will not show for this item.
		/// </summary>
		[ LocalizedDescription("LD_UltraToolTip_P_Enabled")]
		[ LocalizedCategory("LC_Behavior")]
		public Infragistics.Win.DefaultableBoolean Enabled
		{
			get
			{				
				return this.enabled;				
			}
			set
			{
				// Setting the current value again raises no notification; the same guard is used
				// by the image, title and text style setters.
				if ( this.enabled != value )
				{
					this.enabled = value;
					this.NotifyPropChange( ToolTipPropertyIds.Enabled );
				}
			}
		}

		#region ShouldSerialize

		[ EditorBrowsable( EditorBrowsableState.Never ) ]
		public bool ShouldSerializeEnabled() 
		{ 
			// Only a value other than DefaultableBoolean.Default is written out.
			return this.enabled != Infragistics.Win.DefaultableBoolean.Default;
		}

		#endregion ShouldSerialize
		#region Reset

		[ EditorBrowsable( EditorBrowsableState.Never ) ]
		public void ResetEnabled()
		{
			// Goes through the property, so a notification is raised only when the value actually
			// changes.
			this.Enabled = Infragistics.Win.DefaultableBoolean.Default;
		}

		#endregion Reset

		#endregion Enabled
		#region ToolTipTitleAppearance

		/// <summary>
		/// Returns or sets the object that controls the formatting attributes for the title area of the tool tip.
		/// </summary>
		[ LocalizedDescription("LD_UltraToolTip_P_ToolTipTitleAppearance")]
		[ LocalizedCategory("LC_Appearance")]
		public Infragistics.Win.AppearanceBase ToolTipTitleAppearance
		{
			// Mirrors Appearance, with its own holder, so the title area can be formatted
			// separately from the body.
			get
			{
				if ( this.toolTipTitleAppearanceHolder == null )
				{
					this.toolTipTitleAppearanceHolder = new AppearanceHolder();
					this.toolTipTitleAppearanceHolder.SubObjectPropChanged += this.SubObjectPropChangeHandler;
				}

				return this.toolTipTitleAppearanceHolder.Appearance;
			}

			set
			{
				// Same guard as the Appearance setter: re-assigning the held appearance is a
				// no-op.
				if ( this.toolTipTitleAppearanceHolder == null ||
					 ! this.toolTipTitleAppearanceHolder.HasAppearance ||
					value != this.toolTipTitleAppearanceHolder.Appearance )
				{
					if ( this.toolTipTitleAppearanceHolder == null )
					{
						this.toolTipTitleAppearanceHolder = new AppearanceHolder();
						this.toolTipTitleAppearanceHolder.SubObjectPropChanged += this.SubObjectPropChangeHandler;
					}

					this.toolTipTitleAppearanceHolder.Appearance = value;
					this.NotifyPropChange(ToolTipPropertyIds.ToolTipTitleAppearance);
				}
			}
		}

		internal bool HasToolTipTitleAppearance
		{
			get
			{
				return this.toolTipTitleAppearanceHolder != null ?
					this.toolTipTitleAppearanceHolder.HasAppearance : false;
			}
		}

		[ EditorBrowsable( EditorBrowsableState.Never ) ]
		public bool ShouldSerializeToolTipTitleAppearance()
		{
			if ( this.HasToolTipTitleAppearance )
				return this.toolTipTitleAppearanceHolder.ShouldSerialize();

			return false;
		}

		[ EditorBrowsable( EditorBrowsableState.Advanced ) ]
		public void ResetToolTipTitleAppearance()
		{
			// Does nothing, and raises nothing, when no title appearance has been set.
			if ( this.HasToolTipTitleAppearance )
			{
				this.toolTipTitleAppearanceHolder.Reset();
				this.NotifyPropChange( ToolTipPropertyIds.ToolTipTitleAppearance );
			}
		}
	
		#endregion ToolTipTitleAppearance
		#region ToolTipImage
				
		/// <summary>
		/// Returns or sets the graphic that will appear with your tool tip.
		/// </summary>
		[ LocalizedDescription("LD_UltraToolTip_P_ToolTipImage")]
		[LocalizedCategory("LC_Appearance")]
		public ToolTipImage ToolTipImage
		{
			get
			{				
				return this.toolTipImage;				
			}
			set
			{
				if ( this.toolTipImage != value )
				{
					this.toolTipImage = value;
					this.NotifyPropChange( ToolTipPropertyIds.ToolTipImage );
				}
			}
		}

		#region ShouldSerialize

		[ EditorBrowsable( EditorBrowsableState.Never ) ]
		public bool ShouldSerializeToolTipImage() 
		{	
			// Only an image other than ToolTipImage.Default is written out.
			return this.toolTipImage != Infragistics.Win.ToolTipImage.Default;
		}

		#endregion ShouldSerialize
		#region Reset

		[ EditorBrowsable( EditorBrowsableState.Never ) ]		
		public void ResetToolTipImage()
		{
			this.ToolTipImage = Infragistics.Win.ToolTipImage.Default;
		}

		#endregion Reset

		#endregion ToolTipImage
		#region ToolTipTitle

		/// <summary>
		/// Returns or sets caption text that appears with or in place of the item tool tip in the set tip area.
		/// </summary>
		[ LocalizedDescription("LD_UltraToolTip_P_ToolTipTitle")]
		[ System.ComponentModel.Localizable(true)]
		[ System.ComponentModel.Editor( typeof( Infragistics.Win.Design.MultiLineTextEditor )	, typeof( System.Drawing.Design.UITypeEditor ) ) ]
		[LocalizedCategory("LC_Appearance")]
		public string ToolTipTitle
		{
			get
			{				
				return this.toolTipTitle;				
			}
			set
			{
				// String inequality compares content, so assigning an equal string raises no
				// notification.
				if ( this.toolTipTitle != value )
				{
					this.toolTipTitle = value;
					this.NotifyPropChange( ToolTipPropertyIds.ToolTipTitle );
				}
			}
		}

		#region ShouldSerialize

		[ EditorBrowsable( EditorBrowsableState.Never ) ]
		public bool ShouldSerializeToolTipTitle() 
		{
			// Null and empty both count as no title.
			return null != this.toolTipTitle && this.toolTipTitle.Length > 0;
		}

		#endregion ShouldSerialize
		#region Reset

		[ EditorBrowsable( EditorBrowsableState.Never ) ]
		public void ResetToolTipTitle()
		{
			// Resets to null rather than to empty, unlike ResetToolTipText;
			// ShouldSerializeToolTipTitle treats the two alike.
			this.ToolTipTitle = null;
		}

		#endregion Reset

		#endregion ToolTipTitle
		#region ToolTipText

		/// <summary>
		/// Specifies tool tip text for the item.
		/// </summary>
		[ LocalizedDescription("LD_UltraToolTip_P_ToolTipText")]
		[ System.ComponentModel.Localizable(true)]
		[ System.ComponentModel.Editor( typeof( Infragistics.Win.Design.MultiLineTextEditor )	, typeof( System.Drawing.Design.UITypeEditor ) ) ]
		[LocalizedCategory("LC_Appearance")]
		public string ToolTipText
		{
			get
			{				
				return this.toolTipText;				
			}
			set
			{
				if ( this.toolTipText != value )
				{
					// Null is stored as empty, which keeps the field's non-null rule.
					this.toolTipText = value ?? string.Empty;					
					this.NotifyPropChange( ToolTipPropertyIds.ToolTipText );
				}
			}
		}

		#region ShouldSerialize

		[ EditorBrowsable( EditorBrowsableState.Never ) ]
		public bool ShouldSerializeToolTipText() 
		{			
			// Text is written out only when it has at least one character.
			return null != this.toolTipText && this.toolTipText.Length > 0;
		}

		#endregion ShouldSerialize
		#region Reset

		[ EditorBrowsable( EditorBrowsableState.Never ) ]
		public void ResetToolTipText()
		{
			this.ToolTipText = string.Empty;
		}

		#endregion Reset

		#endregion ToolTipText

		#endregion Properties
		#region Methods

		/// <summary>
		/// Reached when a subscribed holder reports a change; the source is compared with each
		/// holder's root appearance to pick which property id to raise again.
		/// </summary>
		protected override void OnSubObjectPropChanged(Infragistics.Shared.PropChangeInfo propChange)
		{
			// HasAppearance also ensures the holder exists before RootAppearance is read.
			if ( this.HasAppearance &&
				propChange.Source == this.appearanceHolder.RootAppearance )
				this.NotifyPropChange( ToolTipPropertyIds.Appearance, propChange );

			if ( this.HasToolTipTitleAppearance &&
				propChange.Source == this.toolTipTitleAppearanceHolder.RootAppearance )
				this.NotifyPropChange( ToolTipPropertyIds.ToolTipTitleAppearance, propChange );
		}

		[ EditorBrowsable( EditorBrowsableState.Never ) ]
		public bool ShouldSerialize()
		{	
			// Short-circuit OR: true as soon as any one setting, including the Tag, differs from
			// its default; false only when every check is false.
			return this.ShouldSerializeAppearance() ||			
				this.ShouldSerializeToolTipImage() ||
				this.ShouldSerializeToolTipTitle() ||
				this.ShouldSerializeToolTipTitleAppearance() ||
				this.ShouldSerializeToolTipText() ||
				
				this.ShouldSerializeEnabled() ||

				this.ShouldSerializeTag() ||

				this.ShouldSerializeToolTipTextFormatted() ||

				this.ShouldSerializeToolTipTextStyle()
				;
		}

		/// <summary>
		/// Resets the appearances, image, title, text, enabled flag and Tag, in that order; each
		/// step raises its own notification only when something changes.
		/// </summary>
		[ EditorBrowsable( EditorBrowsableState.Never ) ]
		internal void Reset()
		{	
			this.ResetAppearance();			
			this.ResetToolTipImage();
			this.ResetToolTipTitle();
			this.ResetToolTipTitleAppearance();
			this.ResetToolTipText();						
			this.ResetEnabled();			

			this.ResetTag();
		}

		public override string ToString()
		{
			// For text "Hello" this returns "ToolTipText: Hello"; with empty text it returns an
			// empty string.
			return ! this.ShouldSerializeToolTipText()
				? string.Empty
				: "ToolTipText: " + this.toolTipText;
		}

		#endregion Methods
        #region ToolTipTextFormatted

        /// <summary>
        /// Specifies tool tip text for the item, including inline formatting.
        /// </summary>
        [LocalizedDescription("LD_UltraToolTip_P_ToolTipTextFormatted")]
        [System.ComponentModel.Localizable(true)]
        [System.ComponentModel.Editor("Infragistics.Win.FormattedLinkLabel.Design.FormattedTextUITypeEditor, Infragistics4.Win.v14.2.Design, Version=14.2.20142.2034, Culture=neutral, PublicKeyToken=7dd5c3163f2cd0cb", typeof(System.Drawing.Design.UITypeEditor))]
        [LocalizedCategory("LC_Appearance")]
        public string ToolTipTextFormatted
        {
            get
            {
                return this.toolTipTextFormatted;
            }
            set
            {
                // Compared before null is turned into empty, using the same pattern as
                // ToolTipText.
                if (this.toolTipTextFormatted != value)
                {
                    this.toolTipTextFormatted = value ?? String.Empty;
                    this.NotifyPropChange(ToolTipPropertyIds.ToolTipTextFormatted);
                }
            }
        }

        #region ShouldSerialize

        [EditorBrowsable(EditorBrowsableState.Never)]
        public bool ShouldSerializeToolTipTextFormatted()
        {
            // Formatted text is written out only when non-empty.
            return null != this.toolTipTextFormatted && this.toolTipTextFormatted.Length > 0;
        }

        #endregion ShouldSerialize

        #region Reset

        [EditorBrowsable(EditorBrowsableState.Never)]
        public void ResetToolTipTextFormatted()
        {
            this.ToolTipTextFormatted = String.Empty;
        }

        #endregion Reset

        #endregion ToolTipTextFormatted
        #region ToolTipTextStyle

        /// <summary>
        /// Determines how to interpret the unformatted or formatted tool tip text.
        /// </summary>
        [LocalizedDescription("LD_UltraToolTip_P_ToolTipTextStyle")]
        [LocalizedCategory("LC_Appearance")]
        public ToolTipTextStyle ToolTipTextStyle
        {
            get
            {
                return this.toolTipTextStyle;
            }
            set
            {
                // An unchanged value returns early with no notification.
                if (toolTipTextStyle == value)
                    return;

                this.toolTipTextStyle = value;
                this.NotifyPropChange(ToolTipPropertyIds.ToolTipTextStyle);
            }
        }

        #region ShouldSerialize

        [EditorBrowsable(EditorBrowsableState.Never)]
        public bool ShouldSerializeToolTipTextStyle()
        {
            // Only a style other than ToolTipTextStyle.Default is written out.
            return this.toolTipTextStyle != Infragistics.Win.ToolTipTextStyle.Default;
        }

        #endregion ShouldSerialize

        #region Reset

        [EditorBrowsable(EditorBrowsableState.Never)]
        public void ResetToolTipTextStyle()
        {
            this.ToolTipTextStyle = Infragistics.Win.ToolTipTextStyle.Default;
        }

        #endregion Reset
        #region UltraToolTipInfoConverter

        /// <summary>
        /// Gives UltraToolTipInfo an expandable entry in property grids and lets designer code
        /// serialization describe an instance as a constructor call.
        /// </summary>
        public sealed class UltraToolTipInfoConverter : ExpandableObjectConverter
        {
            public override bool CanConvertTo( ITypeDescriptorContext context,
                                              Type destinationType)
            {
                // Advertising InstanceDescriptor is what allows the designer to emit constructor
                // code for this object.
                if (destinationType == typeof(System.ComponentModel.Design.Serialization.InstanceDescriptor))
                    return true;

                return base.CanConvertTo (context, destinationType);
            }

            public override object ConvertTo  (  ITypeDescriptorContext context, 
                                                 System.Globalization.CultureInfo  culture, 
                                                 object  value, 
                                                 Type  destinationType)
            {
                // The as cast yields null for any other type, and that case falls through to the
                // base conversion.
                UltraToolTipInfo toolTipInfo = value as UltraToolTipInfo;

                if (destinationType == typeof(System.ComponentModel.Design.Serialization.InstanceDescriptor)
                    && toolTipInfo != null)
                {
					// Order must match the public constructor's parameters (text, image, title,
					// enabled) and the values array below; GetConstructor uses it to find that
					// constructor.
					Type[] types = new Type[] { 
                        typeof( string ),
                        typeof( ToolTipImage ),
						typeof( string ),		
						typeof( DefaultableBoolean )
					};

                    object[] toolTipInfoValues = new object[] { 
                        toolTipInfo.ToolTipText,						
                        toolTipInfo.ToolTipImage,
						toolTipInfo.ToolTipTitle,
						toolTipInfo.Enabled
					};

                    System.Reflection.ConstructorInfo constructorInfo = value.GetType().GetConstructor( types );

                    // Passing false marks the description as incomplete, so the serializer also
                    // writes the remaining non-default properties, such as the appearances,
                    // formatted text and text style, as separate statements.
                    System.ComponentModel.Design.Serialization.InstanceDescriptor instanceDescriptor = new System.ComponentModel.Design.Serialization.InstanceDescriptor ( constructorInfo, 
                        (System.Collections.ICollection)toolTipInfoValues, false );

                    if ( null != instanceDescriptor )
                        return instanceDescriptor;
                }

                // Other targets, such as string, use the base conversion.
                return base.ConvertTo (context, culture, value, destinationType);
            }		
        }

        #endregion UltraToolTipInfoConverter

        #endregion ToolTipTextStyle				
    }
}
