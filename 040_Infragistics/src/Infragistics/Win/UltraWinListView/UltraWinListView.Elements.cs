using System;
using System.Drawing;
using System.ComponentModel;
using System.Runtime.Serialization;
using System.Security.Permissions;
using Infragistics.Shared;
using Infragistics.Shared.Serialization;
using System.Collections.ObjectModel;
using Infragistics.Win.UltraWinListView.Automation;
using Infragistics.Win.Design;

namespace Infragistics.Win.UltraWinListView
{
	#region UltraListViewIconicViewSettingsBase

	/// <summary>
	/// A base class used for things common to both the thumbnails and tiles settings objects. You will only ever see objects of type <see cref="UltraListViewThumbnailsSettings"/> and <see cref="UltraListViewTilesSettings"/>, both of which actually inherit from this type.
	/// </summary>
	[ SerializableAttribute() ]
	[ System.Runtime.InteropServices.ComVisible( true ) ]
	public abstract class UltraListViewIconicViewSettingsBase : UltraListViewSettingsBase
	{
		#region Private Variables

		private TextAreaAlignment textAreaAlignment;

		// constants
		#region Constants

		internal static readonly int defaultMaxLines = -1;
		internal static readonly ItemAlignment defaultAlignment = ItemAlignment.LeftToRight;

		#endregion Constants
		private ItemAlignment alignment = UltraListViewIconicViewSettingsBase.defaultAlignment;
		private Size itemSize = Size.Empty;
		private int maxLines = UltraListViewIconicViewSettingsBase.defaultMaxLines;
		private Size spacing = Size.Empty;

		#endregion Private Variables

		#region Constructors

		/// <summary>
		/// Initializes a new <see cref="UltraListViewIconicViewSettingsBase"/> instance that is not associated with a control.
		/// </summary>
		public UltraListViewIconicViewSettingsBase( ) : base( )
		{			
		}

		/// <summary>
		/// Initializes a new <see cref="UltraListViewIconicViewSettingsBase"/> instance.
		/// </summary>
		/// <param name="control"></param>
		internal UltraListViewIconicViewSettingsBase( UltraListView control ) : base( control ) { }

		#endregion Constructors

		#region Alignment

		/// <summary>
		/// Determines how items are aligned in the view (default is LeftToRight)
		/// </summary>
		[LocalizedDescription("UltraListViewIconicViewSettingsBase_P_Alignment")]
		[LocalizedCategory("LC_Behavior")]
		public ItemAlignment Alignment
		{
			get
			{
				
				return this.alignment;
			}
			set
			{
				// The equality check means unchanged values raise no notification; the same holds
				// for the other setters.
				if (value != this.alignment)
				{
					this.alignment = value;

					this.NotifyPropChange( PropertyIds.Alignment );				
				}
			}
		}

		/// <summary>
		/// Determines whether the <see cref="Alignment"/> property should be persisted.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		protected bool ShouldSerializeAlignment( )
		{
			// Persisted only when it differs from LeftToRight, the default.
			return this.alignment != UltraListViewIconicViewSettingsBase.defaultAlignment;
		}

		/// <summary>
		/// Resets the <see cref="Alignment"/> property to its default value.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetAlignment( )
		{
			this.Alignment = UltraListViewIconicViewSettingsBase.defaultAlignment;
		}

		#endregion //Alignment

		#region ItemSize

		/// <summary>
		/// Returns or sets the width and height that will be allocated for each item.
		/// </summary>
		/// <seealso cref="UltraListViewIconicViewSettingsBase.MaxLines"/>
		/// <seealso cref="PropertyIds.ItemSize"/>
		[LocalizedDescription("UltraListViewIconicViewSettingsBase_P_ItemSize")]
		[LocalizedCategory("LC_Behavior")]
		public Size ItemSize
		{
			get
			{
				
				return this.itemSize;
			}
			set
			{
				if (value != this.itemSize)
				{
					this.itemSize = value;

					this.NotifyPropChange(PropertyIds.ItemSize);
				}
			}
		}

		/// <summary>
		/// Returns true if the ItemSize should be serialized.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		protected bool ShouldSerializeItemSize()
		{
			// An empty size (0 by 0) is the default and means no explicit item size was set.
			return false == this.itemSize.IsEmpty;
		}

		/// <summary>
		/// Resets ItemSize to its default value.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetItemSize()
		{ 
			this.ItemSize = Size.Empty;
		}

		#endregion //ItemSize

		#region MaxLines

		/// <summary>
		/// Returns or sets the maximum number of lines of text for each item.
		/// </summary>
		/// <seealso cref="UltraListViewIconicViewSettingsBase.ItemSize"/>
		[LocalizedDescription("UltraListViewIconicViewSettingsBase_P_MaxLines")]
		[LocalizedCategory("LC_Behavior")]
		public int MaxLines
		{
			get
			{
				
				return this.maxLines;
			}
			set
			{
				if (value != this.maxLines)
				{
					this.maxLines = value;

					this.NotifyPropChange(PropertyIds.MaxLines);
				}
			}
		}

		/// <summary>
		/// Returns true if the MaxLines should be serialized.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		protected bool ShouldSerializeMaxLines( )
		{
			// The default MaxLines value is -1; any other value, including 0, is persisted.
			return this.maxLines != UltraListViewIconicViewSettingsBase.defaultMaxLines;
		}

		/// <summary>
		/// Resets MaxLines to its default value.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetMaxLines( )
		{ 
			this.MaxLines = UltraListViewIconicViewSettingsBase.defaultMaxLines;
		}

		#endregion //MaxLines

		#region Spacing

		/// <summary>
		/// Returns or sets the spacing to use to separate the items from each other.
		/// </summary>
		/// <seealso cref="PropertyIds.Spacing"/>
		[LocalizedDescription("UltraListViewIconicViewSettingsBase_P_Spacing")]
		[LocalizedCategory("LC_Behavior")]
		public Size Spacing
		{
			get
			{
				
				return this.spacing;
			}
			set
			{
				if (value != this.spacing)
				{
					this.spacing = value;
					
					this.NotifyPropChange(PropertyIds.Spacing);
				}
			}
		}

		/// <summary>
		/// Returns true if the Spacing should be serialized.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		protected bool ShouldSerializeSpacing()
		{
			// An empty size (0 by 0) is the default spacing and is never persisted.
			return false == this.spacing.IsEmpty;
		}

		/// <summary>
		/// Resets Spacing to its default value.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetSpacing()
		{ 
			this.Spacing = Size.Empty;
		}

		#endregion //Spacing

		#region TextAreaAlignment

		/// <summary>
		/// Returns or sets a value that determines the horizontal alignment of the text area in its alloted area.
		/// </summary>
		[LocalizedDescription("UltraListViewIconicViewSettingsBase_P_TextAreaAlignment")]
		[LocalizedCategory("LC_Appearance")]
		public TextAreaAlignment TextAreaAlignment
		{
			get { return this.textAreaAlignment; }
			set
			{ 
				if (value != this.textAreaAlignment)
				{ 
					this.textAreaAlignment = value;

					this.NotifyPropChange(PropertyIds.TextAreaAlignment);
				}
			}
		}

		/// <summary>
		/// Returns if the <b>TextAreaAlignment</b> should be serialized. This is used at run-time as well.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		protected bool ShouldSerializeTextAreaAlignment()
		{
			// TextAreaAlignment.Default is the unset value. It is also the field's starting value,
			// since the field has no initializer.
			return this.textAreaAlignment != TextAreaAlignment.Default;
		}

		/// <summary>
		/// Resets the <b>TextAreaAlignment</b> to its default value.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetTextAreaAlignment()
		{ 
			this.TextAreaAlignment = TextAreaAlignment.Default;
		}

		#endregion //TextAreaAlignment

		#region Reset

		/// <summary>
		/// Resets the object to its uninitialized state.
		/// </summary>
		/// <param name="includeBaseClassProperties">if true the base class properties will be reset</param>
		protected internal virtual void Reset(bool includeBaseClassProperties)
		{ 
			this.ResetHelper(includeBaseClassProperties);
		}

		/// <summary>
		/// Resets the object to its uninitialized state. This 
		/// allows the object to be reused with another instance
		/// </summary>
		public override void Reset()
		{
			this.ResetHelper( true );
		}

		private void ResetHelper(bool includeBaseClassProperties)
		{
			// With includeBaseClassProperties false, only this class's properties are reset and
			// the base settings keep their values.
			if ( includeBaseClassProperties )
				base.Reset( );

			this.ResetAlignment( );
			this.ResetItemSize( );
			this.ResetMaxLines( );
			this.ResetSpacing( );
			this.ResetTextAreaAlignment();
		}

		#endregion //Reset

		#region ShouldSerialize

		/// <summary>
		/// Returns true if this object is in a non-default state and should be persisted.
		/// </summary>
		/// <returns>Returns true if this object is in a non-default state and should be persisted</returns>
		public override bool ShouldSerialize()
		{ 
			// Checks run in order and stop at the first true. The object is persisted if any base
			// or local property differs from its default.
			if ( base.ShouldSerialize( ) ||
				this.ShouldSerializeAlignment( ) ||
				this.ShouldSerializeItemSize( ) ||
				this.ShouldSerializeMaxLines( ) ||
				this.ShouldSerializeSpacing( ) ||
				this.ShouldSerializeTextAreaAlignment())
				return true;

			return false;
		}

		#endregion //ShouldSerialize

		#region OnSubObjectPropChanged

		/// <summary>
		/// Called when a sub object has been modified.
		/// </summary>
		/// <param name="propChange">Object containing state information about the change</param>
		protected override void OnSubObjectPropChanged( PropChangeInfo propChange )
		{
			// Unused marks a change whose PropId is not a PropertyIds value; such a change is not
			// re-raised from here but still reaches the base class.
			PropertyIds propId = PropertyIds.Unused;

			if ( propChange.PropId is PropertyIds )
				propId = (PropertyIds)propChange.PropId;

			if ( propId != PropertyIds.Unused )
				this.NotifyPropChange( propId, propChange );

			// Let the base class handle it
			base.OnSubObjectPropChanged( propChange );
		}

		#endregion //OnSubObjectPropChanged

		#region ISerializable methods

		/// <summary>
		/// Adds the non-default property values to the serialization information.
		/// </summary>
		[SecurityPermissionAttribute(System.Security.Permissions.SecurityAction.Demand, SerializationFormatter=true)]
		protected override void GetObjectData( System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context )
		{
			// The base values go first. Each property below is written only when it differs from
			// its default, which keeps the stream to changed values only.
			base.GetObjectData( info, context );

			if ( this.ShouldSerializeAlignment( ) )
				Utils.SerializeProperty( info,"Alignment", this.alignment );
			if ( this.ShouldSerializeItemSize( ) )
				Utils.SerializeProperty( info,"ItemSize", this.itemSize );
			if ( this.ShouldSerializeMaxLines( ) )
				Utils.SerializeProperty( info,"MaxLines", this.maxLines );
			if ( this.ShouldSerializeSpacing( ) )
				Utils.SerializeProperty( info, "Spacing", this.spacing );

			if (this.ShouldSerializeTextAreaAlignment())
				Utils.SerializeProperty( info, "TextAreaAlignment", this.textAreaAlignment );
		}
		#endregion //ISerializable methods

		#region Deserialization Constructor

		/// <summary>
		/// Deserialization constructor
		/// </summary>
		protected UltraListViewIconicViewSettingsBase( System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context ) : base(info, context)
		{
			// Reset is virtual, so this call runs the most derived override even from a base
			// constructor. C# field initializers run before any constructor body, so derived
			// fields already hold their defaults here.
			this.Reset( false );

			// Only entries with non-default values were written by GetObjectData, so any property
			// without an entry keeps the value set just above.
			System.Runtime.Serialization.SerializationInfoEnumerator enumerator = info.GetEnumerator( );
			while (enumerator.MoveNext()) 
			{
				System.Runtime.Serialization.SerializationEntry entry = enumerator.Current;
		
				// Unknown entry names fall through the switch and are ignored, so data holding
				// extra names still loads.
				switch ( entry.Name )
				{
					case "Alignment":
						// Fields are assigned directly rather than through the properties, so no
						// change notifications are raised while the object is being built.
						this.alignment = 
							(ItemAlignment)Utils.DeserializeProperty( entry, typeof(ItemAlignment), this.alignment );					
						break;
					case "ItemSize":
						this.itemSize = 
						    (System.Drawing.Size)    Utils.DeserializeProperty( entry, typeof(System.Drawing.Size), this.itemSize );					
						break;
					case "MaxLines":
						this.maxLines = 
						    (System.Int32)    Utils.DeserializeProperty( entry, typeof(System.Int32), this.maxLines );					
						break;
					case "Spacing":
						this.spacing = 
							(Size)Utils.DeserializeProperty( entry, typeof(Size), this.spacing );
						break;
					case "TextAreaAlignment":
						this.textAreaAlignment = 
							(TextAreaAlignment)Utils.DeserializeProperty( entry, typeof(TextAreaAlignment), this.textAreaAlignment );
						break;

				}
			}
		}

		#endregion //Deserialization Constructor

		#region IDeserializationCallback methods

		/// <summary>
		/// Called when deserialization of the object graph has completed.
		/// </summary>
		/// <param name="sender">The object that initiated the callback.</param>
		protected override void OnDeserialization(object sender)
		{
			// pass this on to the base class
			base.OnDeserialization(sender);
		}

		#endregion //IDeserializationCallback methods

		#region Dispose

		/// <summary>
		/// Called when an instance is being disposed. Stateful subobjects should clean themselves up in this method.
		/// </summary>
		protected override void OnDispose()
		{				
			// Pass this on to the base class
			base.OnDispose( );
		}

		#endregion Dispose
	}

	#endregion //UltraListViewIconicViewSettingsBase

	#region UltraListViewListSettingsBase

	/// <summary>
	/// A base class used for things common to both the list and details settings objects. You will only ever see objects of types that inherit from this type, such as <see cref="UltraListViewListSettings"/>.
	/// </summary>
	[ SerializableAttribute() ]
	[ System.Runtime.InteropServices.ComVisible( true ) ]
	public abstract class UltraListViewListSettingsBase : UltraListViewSettingsBase
	{
		#region Private Variables

		// constants
		#region Constants

		internal static readonly CheckBoxStyle defaultCheckBoxStyle;

		#endregion Constants
		private CheckBoxStyle checkBoxStyle = UltraListViewListSettingsBase.defaultCheckBoxStyle;

		#endregion Private Variables

		#region Constructors

		/// <summary>
		/// Initializes a new <see cref="UltraListViewListSettingsBase"/> instance that is not associated with a control.
		/// </summary>
		public UltraListViewListSettingsBase() : base()
		{			
		}

		/// <summary>
		/// Initializes a new <see cref="UltraListViewListSettingsBase"/> instance.
		/// </summary>
		/// <param name="control"></param>
		internal UltraListViewListSettingsBase( UltraListView control ) : base( control ) { }

		#endregion Constructors

		#region CheckBoxStyle

		/// <summary>
		/// Returns or sets the style of check box used by the items.
		/// </summary>
		/// <seealso cref="PropertyIds.CheckBoxStyle"/>
		[LocalizedDescription("UltraListViewListSettingsBase_P_CheckBoxStyle")]
		[LocalizedCategory("LC_Behavior")]
		public CheckBoxStyle CheckBoxStyle
		{
			get
			{
				
				return this.checkBoxStyle;
			}
			set
			{
				if (value != this.checkBoxStyle)
				{
					this.checkBoxStyle = value;		
					
					this.NotifyPropChange( PropertyIds.CheckBoxStyle );		
				}
			}
		}

		/// <summary>
		/// Returns true if the CheckBoxStyle should be serialized.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		protected bool ShouldSerializeCheckBoxStyle()
		{
			// The default style is the enum's zero value, because the static field has no
			// initializer.
			return this.checkBoxStyle != UltraListViewListSettingsBase.defaultCheckBoxStyle;
		}

		/// <summary>
		/// Resets CheckBoxStyle to its default value.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetCheckBoxStyle()
		{ 
			this.CheckBoxStyle = UltraListViewListSettingsBase.defaultCheckBoxStyle;
		}
		#endregion //CheckBoxStyle

		#region Reset

		/// <summary>
		/// Resets the object to its uninitialized state.
		/// </summary>
		/// <param name="includeBaseClassProperties">if true the base class properties will be reset</param>
		protected internal virtual void Reset(bool includeBaseClassProperties)
		{ 
			this.ResetHelper(includeBaseClassProperties);
		}

		/// <summary>
		/// Resets the object to its uninitialized state. This 
		/// allows the object to be reused with another instance
		/// </summary>
		public override void Reset()
		{
			this.ResetHelper( true );
		}

		private void ResetHelper(bool includeBaseClassProperties)
		{
			if ( includeBaseClassProperties )
				base.Reset( );

			this.ResetCheckBoxStyle( );
		}

		#endregion //Reset

		#region ShouldSerialize

		/// <summary>
		/// Returns true if this object is in a non-default state and should be persisted.
		/// </summary>
		/// <returns>Returns true if this object is in a non-default state and should be persisted</returns>
		public override bool ShouldSerialize()
		{ 

			if ( base.ShouldSerialize( ) ||
				this.ShouldSerializeCheckBoxStyle( ) )
				return true;

			return false;
		}

		#endregion //ShouldSerialize

		#region OnSubObjectPropChanged

		/// <summary>
		/// Called when a sub object has been modified.
		/// </summary>
		/// <param name="propChange">Object containing state information about the change</param>
		protected override void OnSubObjectPropChanged( PropChangeInfo propChange )
		{
			PropertyIds propId = PropertyIds.Unused;

			if ( propChange.PropId is PropertyIds )
				propId = (PropertyIds)propChange.PropId;

			if ( propId != PropertyIds.Unused )
				this.NotifyPropChange( propId, propChange );

			// Let the base class handle it
			base.OnSubObjectPropChanged( propChange );
		}

		#endregion //OnSubObjectPropChanged

		#region ISerializable methods

		/// <summary>
		/// Adds the non-default property values to the serialization information.
		/// </summary>
		[SecurityPermissionAttribute(System.Security.Permissions.SecurityAction.Demand, SerializationFormatter=true)]
		protected override void GetObjectData( System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context )
		{
			base.GetObjectData( info, context );

			if ( this.ShouldSerializeCheckBoxStyle( ) )
				Utils.SerializeProperty( info,"CheckBoxStyle", this.checkBoxStyle );
		}
		#endregion //ISerializable methods

		#region Deserialization Constructor

		/// <summary>
		/// Deserialization constructor
		/// </summary>
		protected UltraListViewListSettingsBase( System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context ) : base(info, context)
		{
			this.Reset( false );

			System.Runtime.Serialization.SerializationInfoEnumerator enumerator = info.GetEnumerator( );
			while (enumerator.MoveNext()) 
			{
				System.Runtime.Serialization.SerializationEntry entry = enumerator.Current;
		
				switch ( entry.Name )
				{
					case "CheckBoxStyle":
						this.checkBoxStyle = 
							(CheckBoxStyle)Utils.DeserializeProperty( entry, typeof(CheckBoxStyle), this.checkBoxStyle );					
						break;
				}
			}
		}

		#endregion //Deserialization Constructor

		#region IDeserializationCallback methods

		/// <summary>
		/// Called when deserialization of the object graph has completed.
		/// </summary>
		/// <param name="sender">The object that initiated the callback.</param>
		protected override void OnDeserialization(object sender)
		{
			// pass this on to the base class
			base.OnDeserialization(sender);
		}

		#endregion //IDeserializationCallback methods

		#region Dispose

		/// <summary>
		/// Called when an instance is being disposed. Stateful subobjects should clean themselves up in this method.
		/// </summary>
		protected override void OnDispose()
		{				
			// Pass this on to the base class
			base.OnDispose( );
		}

		#endregion Dispose
	}

	#endregion //UltraListViewListSettingsBase

	#region UltraListViewListSettings

	/// <summary>
	/// A class representing the settings for a list based view.
	/// </summary>
	/// <seealso cref="UltraListViewListSettingsBase"/>
	[ SerializableAttribute() ]
	[ System.Runtime.InteropServices.ComVisible( true ) ]
	public class UltraListViewListSettings : UltraListViewListSettingsBase, ISerializable, IDeserializationCallback
	{
		#region Private Variables

		// constants
		#region Constants
		internal static readonly bool defaultMultiColumn = true;
		internal static readonly int defaultColumnWidth = 0;

		#endregion Constants

		private bool multiColumn = UltraListViewListSettings.defaultMultiColumn;
		private int columnWidth = UltraListViewListSettings.defaultColumnWidth;

		#endregion Private Variables

		#region Constructors

		/// <summary>
		/// Initializes a new <see cref="UltraListViewListSettings"/> instance.
		/// </summary>
		public UltraListViewListSettings() : base()
		{			
		}

		/// <summary>
		/// Initializes a new <see cref="UltraListViewListSettings"/> instance.
		/// </summary>
		/// <param name="control"></param>
		internal UltraListViewListSettings( UltraListView control ) : base( control ) { }

		#endregion Constructors

		#region ColumnWidth

		/// <summary>
		/// Returns or sets the width of each column. 
		/// </summary>
		/// <remarks>
		/// <p class="body">The default is 0.</p>
		/// </remarks>
		/// <seealso cref="MultiColumn"/>
		/// <seealso cref="PropertyIds.ColumnWidth"/>
		[LocalizedDescription("UltraListViewListSettings_P_ColumnWidth")]
		[LocalizedCategory("LC_Behavior")]
		public int ColumnWidth
		{
			get
			{
				
				return this.columnWidth;
			}
			set
			{
				if (value != this.columnWidth)
				{
					this.columnWidth = value;

					this.NotifyPropChange( PropertyIds.ColumnWidth );		
				}
			}
		}

		/// <summary>
		/// Returns true if the ColumnWidth should be serialized.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		protected bool ShouldSerializeColumnWidth( )
		{
			// A ColumnWidth of 0 is the default and is not persisted; any other value, including a
			// negative one, is.
			return this.columnWidth != UltraListViewListSettings.defaultColumnWidth;
		}

		/// <summary>
		/// Resets ColumnWidth to its default value.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetColumnWidth( )
		{ 
			this.ColumnWidth = UltraListViewListSettings.defaultColumnWidth;
		}

		#endregion //ColumnWidth

		#region MultiColumn

		/// <summary>
		/// Returns or sets a bool indicating whether content can span multiple columns.
		/// </summary>
		/// <seealso cref="ColumnWidth"/>
		/// <seealso cref="PropertyIds.MultiColumn"/>
		[LocalizedDescription("UltraListViewListSettings_P_MultiColumn")]
		[LocalizedCategory("LC_Behavior")]
		public bool MultiColumn
		{
			get
			{
				
				return this.multiColumn;
			}
			set
			{
				if (value != this.multiColumn)
				{
					this.multiColumn = value;		
					
					this.NotifyPropChange( PropertyIds.MultiColumn );		
				}
			}
		}

		/// <summary>
		/// Returns true if the MultiColumn should be serialized.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		protected bool ShouldSerializeMultiColumn()
		{
			// MultiColumn defaults to true, so only false is persisted.
			return this.multiColumn != UltraListViewListSettings.defaultMultiColumn;
		}

		/// <summary>
		/// Resets MultiColumn to its default value.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetMultiColumn()
		{ 
			this.MultiColumn = UltraListViewListSettings.defaultMultiColumn;
		}
		#endregion //MultiColumn

		#region Reset

		/// <summary>
		/// Resets the object to its uninitialized state.
		/// </summary>
		/// <param name="includeBaseClassProperties">if true the base class properties will be reset</param>
		protected internal override void Reset(bool includeBaseClassProperties)
		{ 
			// base.Reset() is a non-virtual call to the base class's public Reset. That resets the
			// base settings too, so it must not route back to this override.
			if ( includeBaseClassProperties )
				base.Reset( );

			this.ResetColumnWidth( );
			this.ResetMultiColumn( );
		}

		/// <summary>
		/// Resets the object to its uninitialized state. This 
		/// allows the object to be reused with another instance
		/// </summary>
		public override void Reset()
		{
			// The public Reset delegates to the overload so subclasses extend a single path.
			this.Reset( true );
		}

		#endregion //Reset

		#region ShouldSerialize

		/// <summary>
		/// Returns true if this object is in a non-default state and should be persisted.
		/// </summary>
		/// <returns>Returns true if this object is in a non-default state and should be persisted</returns>
		public override bool ShouldSerialize()
		{ 

			if ( base.ShouldSerialize( ) ||
				this.ShouldSerializeColumnWidth( ) ||
				this.ShouldSerializeMultiColumn( ) )
				return true;

			return false;
		}

		#endregion //ShouldSerialize

		#region OnSubObjectPropChanged

		/// <summary>
		/// Called when a sub object has been modified.
		/// </summary>
		/// <param name="propChange">Object containing state information about the change</param>
		protected override void OnSubObjectPropChanged( PropChangeInfo propChange )
		{
			PropertyIds propId = PropertyIds.Unused;

			if ( propChange.PropId is PropertyIds )
				propId = (PropertyIds)propChange.PropId;

			if ( propId != PropertyIds.Unused )
				this.NotifyPropChange( propId, propChange );

			// Let the base class handle it
			base.OnSubObjectPropChanged( propChange );
		}

		#endregion //OnSubObjectPropChanged

		#region ISerializable methods

		/// <summary>
		/// Adds the non-default property values to the serialization information.
		/// </summary>
		[SecurityPermissionAttribute(System.Security.Permissions.SecurityAction.Demand, SerializationFormatter=true)]
		void ISerializable.GetObjectData( System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context )
		{
			base.GetObjectData( info, context );

			if ( this.ShouldSerializeColumnWidth( ) )
				Utils.SerializeProperty( info,"ColumnWidth", this.columnWidth );
			if ( this.ShouldSerializeMultiColumn( ) )
				Utils.SerializeProperty( info,"MultiColumn", this.multiColumn );
		}
		#endregion //ISerializable methods

		#region Deserialization Constructor

		/// <summary>
		/// Deserialization constructor
		/// </summary>
		protected UltraListViewListSettings( System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context ) : base(info, context)
		{
			// Base entries were already read by the base constructor, so only this class's names
			// are matched below.
			this.Reset( false );

			System.Runtime.Serialization.SerializationInfoEnumerator enumerator = info.GetEnumerator( );
			while (enumerator.MoveNext()) 
			{
				System.Runtime.Serialization.SerializationEntry entry = enumerator.Current;
		
				switch ( entry.Name )
				{
					case "ColumnWidth":
						this.columnWidth = 
						    (System.Int32)    Utils.DeserializeProperty( entry, typeof(System.Int32), this.columnWidth );					
						break;
					case "MultiColumn":
						this.multiColumn = 
						    (System.Boolean)    Utils.DeserializeProperty( entry, typeof(System.Boolean), this.multiColumn );					
						break;
				}
			}
		}

		#endregion //Deserialization Constructor

		#region IDeserializationCallback methods

		/// <summary>
		/// Called when deserialization of the object graph has completed.
		/// </summary>
		/// <param name="sender">The object that initiated the callback.</param>
		void IDeserializationCallback.OnDeserialization(object sender)
		{
			// pass this on to the base class
			base.OnDeserialization(sender);
		}

		#endregion //IDeserializationCallback methods

		#region Dispose

		/// <summary>
		/// Called when an instance is being disposed. Stateful subobjects should clean themselves up in this method.
		/// </summary>
		protected override void OnDispose()
		{				
			// Pass this on to the base class
			base.OnDispose( );
		}

		#endregion Dispose
	}

	#endregion //UltraListViewListSettings

	#region UltraListViewTilesSettings

	/// <summary>
	/// A class representing the settings for the tile view.
	/// </summary>
	/// <seealso cref="UltraListViewThumbnailsSettings"/>
	/// <seealso cref="UltraListViewIconicViewSettingsBase"/>
	/// <seealso cref="UltraListViewIconicViewSettingsBase.MaxLines"/>
	/// <seealso cref="UltraListViewIconicViewSettingsBase.ItemSize"/>
	/// <seealso cref="UltraListViewIconicViewSettingsBase.Alignment"/>
	/// <seealso cref="UltraListViewIconicViewSettingsBase.Spacing"/>
	[ SerializableAttribute() ]
	[ System.Runtime.InteropServices.ComVisible( true ) ]
	public class UltraListViewTilesSettings : UltraListViewIconicViewSettingsBase, ISerializable, IDeserializationCallback
	{
		#region Private Variables

		// constants
		#region Constants

		internal static readonly bool defaultSubItemsVisibleByDefault;

		#endregion Constants

		private AppearanceHolder subItemAppearanceHolder = null;
		private string nullText = string.Empty;
		private bool subItemsVisibleByDefault = defaultSubItemsVisibleByDefault;
		#endregion Private Variables

		#region Constructors

		/// <summary>
		/// Constructor.
		/// </summary>
		public UltraListViewTilesSettings() : base()
		{			
		}

		/// <summary>
		/// Initializes a new <see cref="UltraListViewTilesSettings"/> instance.
		/// </summary>
		/// <param name="control"></param>
		internal UltraListViewTilesSettings( UltraListView control ) : base( control ) { }

		#endregion Constructors

		#region NullText

		/// <summary>
		/// Returns or sets the text to use for any columns that don't have values.
		/// </summary>
		[Localizable(true)]
		[LocalizedDescription("UltraListViewTilesSettings_P_NullText")]
		[LocalizedCategory("LC_Behavior")]
		public string NullText
		{
			get
			{
				// A null assigned through the setter is turned into an empty string on the next
				// read, so callers never see null.
				if ( null == this.nullText )
					// Since this is mutable, don't just return a static readonly field.
					this.nullText = string.Empty;

				return this.nullText;
			}
			set
			{
				// Strings compare by value here, so setting equal text again raises no
				// notification.
				if (value != this.nullText)
				{
					this.nullText = value;
					this.NotifyPropChange(PropertyIds.NullText);
				}
			}
		}

		/// <summary>
		/// Returns true if the NullText has been set to something other than empty string. This is used for persistence.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		protected bool ShouldSerializeNullText( )
		{
			// Empty string is the default value.
			return this.nullText != null && this.nullText.Length > 0;
		}

		/// <summary>
		/// Resets the <b>NullText</b> to its default value (empty string).
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetNullText()
		{ 
			this.NullText = string.Empty;
		}
		#endregion //NullText

		#region SubItemAppearance

		/// <summary>
		/// Gets/sets the appearance for the subitems.
		/// </summary>
		[LocalizedDescription("UltraListViewTilesSettings_P_SubItemAppearance")]
		[LocalizedCategory("LC_Appearance")]
		public AppearanceBase SubItemAppearance
		{
			get
			{
				// The holder is created lazily, on first get or set. The change handler is
				// attached once, at creation, so appearance edits raise SubObjectPropChanged here.
				if ( null == this.subItemAppearanceHolder  )
				{
					this.subItemAppearanceHolder = new AppearanceHolder();
					this.subItemAppearanceHolder.SubObjectPropChanged += this.SubObjectPropChangeHandler;
				}

				// The holder is tied to the control's shared Appearances only when it has no
				// collection yet and a control exists. A settings object with no control keeps a
				// holder without a collection.
				if ( null == this.subItemAppearanceHolder.Collection  && null != this.Control ) 
				{
					this.subItemAppearanceHolder.Collection = this.Control.Appearances;
				}

				return this.subItemAppearanceHolder.Appearance;
			}
			set
			{
				if ( null == this.subItemAppearanceHolder  )
				{
					this.subItemAppearanceHolder = new AppearanceHolder();
					this.subItemAppearanceHolder.SubObjectPropChanged += this.SubObjectPropChangeHandler;
				}

				if ( this.subItemAppearanceHolder.Collection == null  && this.Control != null ) 
				{
					this.subItemAppearanceHolder.Collection = this.Control.Appearances;
				}
				
				// Notification is raised only when the reference changes. Assigning the same
				// appearance again raises nothing.
				if ( value != this.subItemAppearanceHolder.Appearance)
				{
					this.subItemAppearanceHolder.Appearance = value;

					this.NotifyPropChange( PropertyIds.SubItemAppearance );
				}
			}
		}

		/// <summary>
		/// Indicates if the subitem appearance has been created
		/// </summary>
		[ Browsable( false ), DesignerSerializationVisibility( DesignerSerializationVisibility.Hidden ) ]
		public bool HasSubItemAppearance
		{
			get
			{
				// Checking HasSubItemAppearance avoids creating the holder, which reading
				// SubItemAppearance would do.
				return null != this.subItemAppearanceHolder && this.subItemAppearanceHolder.HasAppearance;
			}
		}

		/// <summary>
		/// Returns true if the SubItemAppearance should be serialized.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		protected bool ShouldSerializeSubItemAppearance()
		{
			// Both conditions must hold: an appearance must exist and the holder must report
			// non-default state.
			return this.HasSubItemAppearance && this.subItemAppearanceHolder.ShouldSerialize();
		}

		/// <summary>
		/// Resets the subitem appearance.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetSubItemAppearance( )
		{
			// Resetting does nothing if no appearance was ever created, so no holder is allocated
			// just to be cleared.
			if ( this.HasSubItemAppearance )
			{
				this.subItemAppearanceHolder.Reset( );
			
				this.NotifyPropChange( PropertyIds.SubItemAppearance );
			}		
		}

		#endregion //SubItemAppearance

		#region SubItemsVisibleByDefault

		/// <summary>
		/// Returns or sets whether new subitems will be visible by default.
		/// </summary>
		[LocalizedDescription("UltraListViewTilesSettings_P_SubItemsVisibleByDefault")]
		[LocalizedCategory("LC_Behavior")]
		public bool SubItemsVisibleByDefault
		{
			get
			{
				
				return this.subItemsVisibleByDefault;
			}
			set
			{
				if (value != this.subItemsVisibleByDefault)
				{
					this.subItemsVisibleByDefault = value;

					this.NotifyPropChange( PropertyIds.SubItemsVisibleByDefault );
				}
			}
		}

		/// <summary>
		/// Determines whether the <see cref="SubItemsVisibleByDefault"/> property should be persisted.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		protected bool ShouldSerializeSubItemsVisibleByDefault( )
		{
			// The default is false, because the static field has no initializer, so only true is
			// persisted.
			return this.subItemsVisibleByDefault != UltraListViewTilesSettings.defaultSubItemsVisibleByDefault;
		}

		/// <summary>
		/// Resets the <see cref="SubItemsVisibleByDefault"/> property to its default value.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetSubItemsVisibleByDefault( )
		{
			this.SubItemsVisibleByDefault = UltraListViewTilesSettings.defaultSubItemsVisibleByDefault;
		}

		#endregion //SubItemsVisibleByDefault

		#region Reset

		/// <summary>
		/// Resets the object to its uninitialized state.
		/// </summary>
		/// <param name="includeBaseClassProperties">if true the base class properties will be reset</param>
		protected internal override void Reset(bool includeBaseClassProperties)
		{ 
			if ( includeBaseClassProperties )
				base.Reset( );

			this.ResetSubItemAppearance( );
			this.ResetSubItemsVisibleByDefault( );
		}

		/// <summary>
		/// Resets the object to its uninitialized state. This 
		/// allows the object to be reused with another instance
		/// </summary>
		public override void Reset()
		{
			this.Reset( true );
		}

		#endregion //Reset

		#region ShouldSerialize

		/// <summary>
		/// Returns true if this object is in a non-default state and should be persisted.
		/// </summary>
		/// <returns>Returns true if this object is in a non-default state and should be persisted</returns>
		public override bool ShouldSerialize()
		{ 

			if ( base.ShouldSerialize( ) ||
				this.ShouldSerializeNullText( ) ||
				this.ShouldSerializeSubItemAppearance( ) ||
				this.ShouldSerializeSubItemsVisibleByDefault( ) )
				return true;

			return false;
		}

		#endregion //ShouldSerialize

		#region OnSubObjectPropChanged

		/// <summary>
		/// Called when a sub object has been modified.
		/// </summary>
		/// <param name="propChange">Object containing state information about the change</param>
		protected override void OnSubObjectPropChanged( PropChangeInfo propChange )
		{
			PropertyIds propId = PropertyIds.Unused;

			// A change coming from the root sub-item appearance is reported as a SubItemAppearance
			// change, whatever PropId it carries. This check must come before the PropertyIds
			// test, or that change would be reported under its own id instead.
			if ( propChange.Source is AppearanceBase && this.HasSubItemAppearance && propChange.Source == this.subItemAppearanceHolder.RootAppearance )
				propId = PropertyIds.SubItemAppearance;
			else if ( propChange.PropId is PropertyIds )
				propId = (PropertyIds)propChange.PropId;

			if ( propId != PropertyIds.Unused )
				this.NotifyPropChange( propId, propChange );

			// Let the base class handle it
			base.OnSubObjectPropChanged( propChange );
		}

		#endregion //OnSubObjectPropChanged

		#region ISerializable methods

		/// <summary>
		/// Adds the non-default property values to the serialization information.
		/// </summary>
		[SecurityPermissionAttribute(System.Security.Permissions.SecurityAction.Demand, SerializationFormatter=true)]
		void ISerializable.GetObjectData( System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context )
		{
			base.GetObjectData( info, context );

			// The whole holder is written, not just the appearance, so its link to the shared
			// collection can be restored.
			if ( this.ShouldSerializeSubItemAppearance( ) )
				Utils.SerializeProperty( info,"SubItemAppearance", this.subItemAppearanceHolder );
			if ( this.ShouldSerializeSubItemsVisibleByDefault( ) )
				Utils.SerializeProperty( info,"SubItemsVisibleByDefault", this.subItemsVisibleByDefault );
			if ( this.ShouldSerializeNullText( ) )
				Utils.SerializeProperty( info,"NullText", this.nullText );
		}
		#endregion //ISerializable methods

		#region Deserialization Constructor

		/// <summary>
		/// Deserialization constructor
		/// </summary>
		protected UltraListViewTilesSettings( System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context ) : base(info, context)
		{
			this.Reset( false );

			System.Runtime.Serialization.SerializationInfoEnumerator enumerator = info.GetEnumerator( );
			while (enumerator.MoveNext()) 
			{
				System.Runtime.Serialization.SerializationEntry entry = enumerator.Current;
		
				switch ( entry.Name )
				{
					case "SubItemAppearance":
						// The deserialized holder replaces any existing one and is not yet
						// subscribed to; the subscription is added in OnDeserialization.
						this.subItemAppearanceHolder = 
							 (AppearanceHolder)Utils.DeserializeProperty( entry, typeof(AppearanceHolder), this.subItemAppearanceHolder );					
						break;
					case "NullText":
						this.nullText = 
							(string)Utils.DeserializeProperty( entry, typeof(string), this.nullText );
						break;
					case "SubItemsVisibleByDefault":
						this.subItemsVisibleByDefault = 
						    (System.Boolean)    Utils.DeserializeProperty( entry, typeof(System.Boolean), this.subItemsVisibleByDefault );					
						break;
				}
			}
		}

		#endregion //Deserialization Constructor

		#region IDeserializationCallback methods

		/// <summary>
		/// Called when deserialization of the object graph has completed.
		/// </summary>
		/// <param name="sender">The object that initiated the callback.</param>
		void IDeserializationCallback.OnDeserialization(object sender)
		{
			// Event handlers are not restored by deserialization, so a holder rebuilt from the
			// stream must be rehooked here. Without this, later edits to the sub-item appearance
			// would not raise notifications from this object.
			if (this.subItemAppearanceHolder != null)
				this.subItemAppearanceHolder.SubObjectPropChanged += this.SubObjectPropChangeHandler;

			// pass this on to the base class
			base.OnDeserialization(sender);
		}

		#endregion //IDeserializationCallback methods

		#region Dispose

		/// <summary>
		/// Called when an instance is being disposed. Stateful subobjects should clean themselves up in this method.
		/// </summary>
		protected override void OnDispose()
		{				
			// The handler is detached before the reference is dropped so the holder no longer
			// calls back into a disposed object.
			if ( null != this.subItemAppearanceHolder )
			{
				this.subItemAppearanceHolder.SubObjectPropChanged -= new BaseLayerPropChangeHandler(SubObjectPropChangeHandler);
				this.subItemAppearanceHolder = null;
			}

			// Pass this on to the base class
			base.OnDispose( );
		}

		#endregion Dispose
	}
	#endregion //UltraListViewTilesSettings

	#region UltraListViewThumbnailsSettings

	/// <summary>
	/// A class representing the settings for the thumbnail view.
	/// </summary>
	/// <seealso cref="UltraListViewTilesSettings"/>
	/// <seealso cref="UltraListViewIconicViewSettingsBase"/>
	[ SerializableAttribute() ]
	[ System.Runtime.InteropServices.ComVisible( true ) ]
	public class UltraListViewThumbnailsSettings : UltraListViewIconicViewSettingsBase, ISerializable, IDeserializationCallback
	{
		#region Constructors

		/// <summary>
		/// Initializes a new <see cref="UltraListViewThumbnailsSettings"/> instance.
		/// </summary>
		public UltraListViewThumbnailsSettings() : base()
		{			
		}

		/// <summary>
		/// Initializes a new <see cref="UltraListViewThumbnailsSettings"/> instance.
		/// </summary>
		/// <param name="control"></param>
		internal UltraListViewThumbnailsSettings( UltraListView control ) : base( control ) { }

		#endregion Constructors

		#region Reset

		/// <summary>
		/// Resets the object to its uninitialized state.
		/// </summary>
		/// <param name="includeBaseClassProperties">if true the base class properties will be reset</param>
		protected internal override void Reset(bool includeBaseClassProperties)
		{ 
			// This class has no settings of its own, so with false nothing is reset here.
			if ( includeBaseClassProperties )
				base.Reset( );
		}

		/// <summary>
		/// Resets the object to its uninitialized state. This 
		/// allows the object to be reused with another instance
		/// </summary>
		public override void Reset()
		{
			this.Reset( true );
		}

		#endregion //Reset

		#region ShouldSerialize

		/// <summary>
		/// Returns true if this object is in a non-default state and should be persisted.
		/// </summary>
		/// <returns>Returns true if this object is in a non-default state and should be persisted</returns>
		public override bool ShouldSerialize()
		{ 

			// With no properties of its own, this object is persisted exactly when its base is.
			if ( base.ShouldSerialize( ) )
				return true;

			return false;
		}

		#endregion //ShouldSerialize

		#region OnSubObjectPropChanged

		/// <summary>
		/// Called when a sub object has been modified.
		/// </summary>
		/// <param name="propChange">Object containing state information about the change</param>
		protected override void OnSubObjectPropChanged( PropChangeInfo propChange )
		{
			// Let the base class handle it
			base.OnSubObjectPropChanged( propChange );
		}

		#endregion //OnSubObjectPropChanged

		#region ISerializable methods

		/// <summary>
		/// Adds the non-default property values to the serialization information.
		/// </summary>
		[SecurityPermissionAttribute(System.Security.Permissions.SecurityAction.Demand, SerializationFormatter=true)]
		void ISerializable.GetObjectData( System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context )
		{
			base.GetObjectData( info, context );
		}

		#endregion //ISerializable methods

		#region Deserialization Constructor

		/// <summary>
		/// Deserialization constructor
		/// </summary>
		protected UltraListViewThumbnailsSettings( System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context ) : base(info, context)
		{
			// Nothing is read here because this class stores no values of its own.
			this.Reset( false );
		}

		#endregion //Deserialization Constructor

		#region IDeserializationCallback methods

		/// <summary>
		/// Called when deserialization of the object graph has completed.
		/// </summary>
		/// <param name="sender">The object that initiated the callback.</param>
		void IDeserializationCallback.OnDeserialization(object sender)
		{
			// pass this on to the base class
			base.OnDeserialization(sender);
		}

		#endregion //IDeserializationCallback methods

		#region Dispose

		/// <summary>
		/// Called when an instance is being disposed. Stateful subobjects should clean themselves up in this method.
		/// </summary>
		protected override void OnDispose()
		{				
			// Pass this on to the base class
			base.OnDispose( );
		}

		#endregion Dispose
	}

	#endregion //UltraListViewThumbnailsSettings
}
