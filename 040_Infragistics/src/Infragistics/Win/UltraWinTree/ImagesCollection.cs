using System;
using System.Collections;
using System.Diagnostics.CodeAnalysis;
using Infragistics.Win;
using Infragistics.Shared;
using Infragistics.Win.UltraWinTree;
using System.Drawing.Design;
using System.ComponentModel;
using System.Drawing;
using Infragistics.Shared.Serialization;
using System.Runtime.Serialization;

namespace Infragistics.Win.UltraWinTree
{
	/// <summary>
	/// A collection of images.
	/// </summary>
	[Serializable()]
	[ Editor( "Infragistics.Win.UltraWinTree.ImagesCollectionEditor, Infragistics4.Win.v14.2.Design, Version=14.2.20142.2034, Culture=neutral, PublicKeyToken=7dd5c3163f2cd0cb", typeof(UITypeEditor) ) ]
	[ListBindable( false )]
[ System.Runtime.InteropServices.ComVisible(true) ]
	public class ImagesCollection : Infragistics.Shared.DisposableObjectCollectionBase, IList, ISerializable
	{
		#region Infrastructure

		/// <summary>
		/// Five unless the constructor or a larger deserialized Count replaces it.
		/// </summary>
		private int initialCapacity = 5;

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="initialCapacity">The initial capacity of the collection.</param>
		internal ImagesCollection( int initialCapacity )
		{
			this.initialCapacity = initialCapacity;
		}

        /// <summary>
        /// Serialzation constructor.
        /// </summary>
        /// <param name="info">Serializtion data.</param>
        /// <param name="context">Serialzation information.</param>
		protected ImagesCollection( SerializationInfo info, StreamingContext context )
		{
			// Walks the entries in stored order, which decides the order images are added.
			SerializationInfoEnumerator enumerator = info.GetEnumerator( );

			while ( enumerator.MoveNext( ) )
			{
				// Entries typed as an Image subclass are read back as images whatever their name.
				if ( enumerator.Current.ObjectType.IsSubclassOf(typeof(System.Drawing.Image)) )
				{
					Image image = (Image) Utils.DeserializeProperty( enumerator.Current, typeof(Image), null );
					if ( null != image )
						this.AddImageHelper( image );
				}
				else
				{
					switch( enumerator.Current.Name )
					{
						case "Count":
							// Always set the initial capacity to the deserialized list capacity,
							// otherwise constituent elements of this collection will not be
							// serialized correctly.
							//
							{
								// Math.Max only grows the capacity. For example, initial 5 and
								// stored Count 12 give 12, and stored 3 keeps 5.
								this.initialCapacity = Math.Max( 
									this.initialCapacity, 
									(int)Utils.DeserializeProperty( enumerator.Current, typeof( int ), 
									this.initialCapacity ) );
							}
							break;
						case TagSerializationName:
							this.DeserializeTag( enumerator.Current );
							break;
						default:
							// Entries whose name starts with a digit hold the items by index.
							//
							if ( null != enumerator.Current.Name && enumerator.Current.Name.Length > 0 
								&& Char.IsNumber( enumerator.Current.Name, 0 ) )
							{
								// Non-image items stored under numeric names, such as strings or
								// numbers, come back as plain objects.
								object image = Infragistics.Shared.Serialization.Utils.DeserializeObjectProperty( enumerator.Current );

								// AddImageHelper only rejects null, so these non-image objects are
								// accepted.
								this.AddImageHelper( image );
							}
							break;
					}
				}
			}
		}
		#endregion Infrastructure

		#region ISerializable implementation

		/// <summary>
		/// Implementation of the ISerializable.GetObjectData method.
		/// </summary>
		/// <param name="info"></param>
		/// <param name="context"></param>
		[System.Security.Permissions.SecurityPermissionAttribute(System.Security.Permissions.SecurityAction.LinkDemand, Flags=System.Security.Permissions.SecurityPermissionFlag.SerializationFormatter)]
		void ISerializable.GetObjectData( SerializationInfo info, StreamingContext context )
		{
			// Count is written first so that deserialization can size the capacity.
			Utils.SerializeProperty( info, "Count", this.Count );

			for ( int i = 0; i < Count; i++ )
			{
				object temp = this[ i ];

				// Images and other objects go through different serializer calls that match the
				// two branches of the deserializing constructor.
				if ( temp is System.Drawing.Image )
					Utils.SerializeProperty( info, i.ToString( ), this[ i ] );

					// Objects that are not images (strings, numbers and any other objects)
					// are serialized as object properties.
					//
				else
				{
					Utils.SerializeObjectProperty( info, i.ToString( ), temp );
				}
			}

			// The tag is written after the items.
			this.SerializeTag( info );
		}
		#endregion //ISerializable implementation

		#region IList implementation


		/// <summary>
		/// This property allows the use of the index operator to retrieve a value directly from the collection given its index. This operation can also be performed by passing the index value to the Item method.
		/// </summary>
		object IList.this[int index]
		{
			get
			{
				return this.GetItem( index );
			}
			// Replacing an item is a remove then an insert, which raises two change notifications.
			set
			{
				// Call our insert so we can verify the type.
				//
				this.RemoveAt( index );
				// A null value throws at this point, after the old item has already been removed.
				this.InsertImageHelper( index, value );
			}
		}


		/// <summary>
		/// Returns a boolean flag indicating if the collection can have its size changed.
		/// </summary>
		/// <returns>Always returns false.</returns>
		public bool IsFixedSize
		{
			get
			{
				return false;
			}
		}


		/// <summary>
		/// Adds a new image to the collection
		/// </summary>
		/// <param name="value">Image to add to collection.</param>
		/// <returns>Position where the image was added.</returns>
		[ SuppressMessage("Microsoft.Naming", "CA1720:IdentifiersShouldNotContainTypeNames", MessageId = "object") ]
		public int Add( object value )
		{
			// Any non-null object is accepted, not only images.
			int position = this.AddImageHelper( value );

			return position;
		}


		
		/// <summary>
		/// Removes an image from the collection.
		/// </summary>
		/// <param name="value">Image to remove from the collection</param>
		void IList.Remove(object value)
		{
			this.Remove(value);
		}


		/// <summary>
		/// Removes an image from the collection by index.
		/// </summary>
		/// <param name="index">Index of the image to remove.</param>
		public void RemoveAt(int index)
		{
			// Removes the item at index, even if an equal item appears earlier.
			List.RemoveAt( index );
			NotifyPropChange( PropertyIds.LeftImages, null );
		}

		#endregion //IList implementation

		#region Private/Internal methods

		/// <summary>
		/// Throws for anything that is not an Image.
		/// </summary>
		private Image GetImageFromObject( object value )
		{
			Image image = value as Image;

			if ( null == image )
				throw new ArgumentException(Shared.es.GetString("LE_ArgumentException_0"));

			return image;
		}
		#endregion //Private/Internal methods

		#region Public methods

			#region Insert

		/// <summary>
		/// Inserts an image at the specified index location.
		/// </summary>
		/// <param name="index">Index at which image is to be inserted.</param>
		/// <param name="value">Image to insert in collection.</param>
		void System.Collections.IList.Insert(int index, object value)
		{
			this.InsertImageHelper( index, value );
		}
			#endregion //Insert 

			#region Item
		/// <summary>
		/// Image at the indicated position.
		/// </summary>
		public object this[int index]
		{
			get
			{
				return base.GetItem( index );
			}
			// A null value throws only after the old item has been removed, so the collection ends
			// up one shorter.
			set
			{
				// Call our insert so we can verify the type.
				//
				this.RemoveAt( index );
				// Does the same remove then insert as the IList indexer.
				this.InsertImageHelper( index, value );
			}
		}
			#endregion //Item

		/// <summary>
		/// Returns a zero-length string. 
		/// </summary>
		/// <returns></returns>
		public override string ToString()
		{
			// The empty string keeps the collection text out of displays such as property grids.
			return "";
		}
		#endregion //Public methods

		#region base class overrides
		/// <summary>
		/// Returns the initial capacity of the list.
		/// </summary>
		[ Browsable( false ), DesignerSerializationVisibility( DesignerSerializationVisibility.Hidden ) ]
		protected override int InitialCapacity
		{
			get { return this.initialCapacity; }
		}
		#endregion //base class overrides

		#region InternalXXX methods

		internal int AddImageHelper( object image )
		{
			int position = this.InternalAdd( image );

			// Every add reports a LeftImages change, whichever image list this collection serves.
			this.NotifyPropChange( PropertyIds.LeftImages );

			return position;
		}

		/// <summary>
		/// Internal method which adds an item to the collection
		/// </summary>
		/// <param name="image">Image to add to the collection.</param>
		/// <returns>Position where the item was added.</returns>
		protected int InternalAdd( object image )
		{
			// Null is refused for every add path.
			if ( image == null )
				throw new ArgumentNullException(Shared.es.GetString("LE_ArgumentNullException_1"));

			return List.Add( image );
		}

		/// <summary>
		/// Internal method which adds an item to the collection
		/// </summary>
		/// <param name="index">Index of the image</param>
		/// <param name="image">Image to add to the collection.</param>
		protected void InternalInsert( int index, object image )
		{
			// Null is refused for every insert path.
			if ( image == null )
				throw new ArgumentNullException(Shared.es.GetString("LE_ArgumentNullException_2"));

			List.Insert( index, image );
		}

		/// <summary>
		/// Internal method which removes all items from the collection
		/// </summary>
		protected void InternalClear()
		{
			List.Clear();
		}

		/// <summary>
		/// Internal method which removes an item from the collection
		/// </summary>
		/// <param name="image">Image to add to remove.</param>
		protected void InternalRemove( object image )
		{
			// Removing a value that is not present leaves the list unchanged.
			List.Remove( image );
		}

		private void InsertImageHelper( int index, object image )
		{
			InternalInsert( index, image );

			this.NotifyPropChange( PropertyIds.LeftImages );
		}
		#endregion //InternalXXX methods

		#region Public methods

			#region Clear

		/// <summary>
		/// Removes all images from the collection.
		/// </summary>
		public void Clear()
		{
			this.InternalClear();
			
			NotifyPropChange( PropertyIds.LeftImages );
		}

			#endregion //Clear

			#region Remove

		/// <summary>
		/// Removes the specified image from the collection.
		/// </summary>
		/// <param name="value">Image to remove from the collection.</param>
		public void Remove( object value )
		{
			InternalRemove( value );
			// Raises the notification even when nothing was removed.
			NotifyPropChange( PropertyIds.LeftImages, null );
		}

			#endregion //Remove				

		#endregion // Public methods
			

			#region Contains
		bool IList.Contains(object value)
		{
			return this.Contains(value);
		}

			#endregion //Contains
			
			#region GetEnumerator

		/// <summary>
		/// Returns an enumerator that can iterate through the 
		/// Images.
		/// </summary>
		/// <returns></returns>
		public ImageEnumerator GetEnumerator()
		{
			return new ImageEnumerator( this );
		}

			#endregion //GetEnumerator

		#region Prop change notifications

		/// <summary>
		/// Indicates whether this collection is read only (always returns false).
		/// </summary>		
		public override bool IsReadOnly
		{
			get { return false; }
		}
		
		/// <summary>
		/// Called when a sub object has notified its parent of changes made to it. This allows you to hookup to sub objects like FormatInfo.
		/// </summary>
		/// <param name="propChangeInfo">Original source of the notications.</param>
		protected override void OnSubObjectPropChanged( Infragistics.Shared.PropChangeInfo propChangeInfo )
		{
			// Propagate the notifications of the sub object up.
			//
			NotifyPropChange( PropertyIds.LeftImages, propChangeInfo );
		}

		#endregion //Prop change notifications

		#region CloneFrom
		/// <summary>
		/// imagesClone must not be null, since its Count is read without a check.
		/// </summary>
		internal void CloneFrom( ImagesCollection imagesClone )
		{
			// clear out existing contents
			if ( this.Count > 0 )
				this.Clear();

			// get out if there is nothing to clone
			if ( imagesClone.Count == 0 )
				return;

			// Uses InternalAdd, so no change notification is raised for each item added.
			for ( int j = 0; j < imagesClone.Count; j++ )
			{
				Image image = imagesClone[j] as Image;

				// Images are deep-cloned so the two collections do not share instances; other
				// objects are shared by reference.
				this.InternalAdd( image == null ? imagesClone[j] : (image).Clone() );
			}
		}
		#endregion //CloneFrom

	}
}
