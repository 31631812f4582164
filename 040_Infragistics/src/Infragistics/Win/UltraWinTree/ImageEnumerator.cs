using System.Collections;
using Infragistics.Shared;

namespace Infragistics.Win.UltraWinTree
{
	/// <summary>
	/// An object which can enumerate the objects of an ImagesCollection
	/// </summary>
[ System.Runtime.InteropServices.ComVisible(true) ]
	public class ImageEnumerator : DisposableObjectEnumeratorBase
	{
		#region Constructor
		/// <summary>
		/// Constructor for the ImageEnumerator
		/// </summary>
		/// <param name="images">ImagesCollection who's contents are to be enumerated.</param>
		internal ImageEnumerator( ImagesCollection images)
            : base(images)
		{
		}
		#endregion //Constructor	

		#region Properties
			#region Current
		/// <summary>
		/// Gets the current element in the collection. 
		/// </summary>
		public object Current
		{
			get
			{
				// Reads the base enumerator's Current and so follows its rules before MoveNext and
				// after the end.
				return (((IEnumerator)this).Current);
			}
		}
			#endregion // Current
		#endregion //Properties
	}
}
