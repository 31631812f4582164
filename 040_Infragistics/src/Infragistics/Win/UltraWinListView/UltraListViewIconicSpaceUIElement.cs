using Infragistics.Shared;
using Infragistics.Win;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinListView
{
	/// <summary>
	/// The UI Element that draws the whitespace when iconic view styles are used
	/// </summary>
	[ System.Runtime.InteropServices.ComVisible( true ) ]
	public class UltraListViewIconicSpaceUIElement : UltraListViewItemConstituentUIElementBase
	{
		/// <summary>
		/// Initializes a new <see cref="UltraListViewIconicSpaceUIElement"/>
		/// </summary>
		/// <param name="parent">The parent element</param>
		public UltraListViewIconicSpaceUIElement( UltraListViewItemUIElement parent ) : base(parent)
		{
		}

		#region DrawBackColor

		/// <summary>
		/// Allows the element to draw its back color
		/// </summary>
		/// <param name="drawParams">Parameters controlling the drawing operation</param>
		protected override void DrawBackColor(ref Infragistics.Win.UIElementDrawParams drawParams)
		{
			// the whitespace is never painted
		}

		#endregion //DrawBackColor

	}
}
