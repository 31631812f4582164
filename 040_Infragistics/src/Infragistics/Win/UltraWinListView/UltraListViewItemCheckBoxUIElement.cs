using System;
using System.Diagnostics;
using Infragistics.Shared;
using Infragistics.Win;

namespace Infragistics.Win.UltraWinListView
{
	#region UltraListViewItemCheckBoxUIElement Class

	/// <summary>
	/// UIElement for checkbox within a UltraListViewItem. 
	/// </summary>
	/// <seealso cref="CheckBoxUIElement"/>
	[ System.Runtime.InteropServices.ComVisible(true) ]
	public class UltraListViewItemCheckBoxUIElement : CheckBoxUIElement
	{
		#region Private Vars

		/// <summary>
		/// Guards against reentry, because setting the item's check state can cause this element's
		/// check state to change again.
		/// </summary>
		private bool isInOnCheckStateChanged = false;

		#endregion Private Vars

		#region Constructor

		/// <summary>
		/// Constructor.
		/// </summary>
		/// <param name="parent">Parent UIElement.</param>
		/// <param name="checkState">Check state to show.</param>
		public UltraListViewItemCheckBoxUIElement( UltraListViewItemUIElement parent, System.Windows.Forms.CheckState checkState ) 
			: base( parent )
		{
			this.Initialize( checkState );
		}

		/// <summary>
		/// Initializes the element with the check state to show.
		/// </summary>
		/// <param name="checkState">Check state to show.</param>
		public void Initialize( System.Windows.Forms.CheckState checkState )
		{
			// The element always starts enabled, whatever state it shows.
			base.InitializeState( true, checkState );
		}

		#endregion Constructor


		/// <summary>
		/// Style None always yields Unchecked. Otherwise Unchecked goes to Checked; Checked goes to
		/// Indeterminate only with tri-state and back to Unchecked without it; Indeterminate goes
		/// to Unchecked.
		/// </summary>
		internal static System.Windows.Forms.CheckState GetNextCheckState( System.Windows.Forms.CheckState currentValue, CheckBoxStyle checkBoxStyle )
		{
			if ( CheckBoxStyle.None == checkBoxStyle )
				return System.Windows.Forms.CheckState.Unchecked;

			if ( System.Windows.Forms.CheckState.Unchecked == currentValue )
				return System.Windows.Forms.CheckState.Checked;

			bool isTriState = CheckBoxStyle.TriState == checkBoxStyle;

			if ( System.Windows.Forms.CheckState.Checked == currentValue )
			{
				if ( false == isTriState )
					return System.Windows.Forms.CheckState.Unchecked;

				return System.Windows.Forms.CheckState.Indeterminate;
			}

			Debug.Assert( System.Windows.Forms.CheckState.Indeterminate == currentValue );
			return System.Windows.Forms.CheckState.Unchecked;
		}

		#region Item

		/// <summary>
		/// Returns the UltraListViewItem that contains the UI Element.
		/// </summary>
		public UltraListViewItem Item
		{
			get
			{
				// Assumes the element sits under an item element; without that ancestor this
				// throws a null reference.
				UltraListViewItemUIElement element = this.GetAncestor( typeof( UltraListViewItemUIElement ) ) as UltraListViewItemUIElement;
				return element.Item;
			}
		}

		#endregion Item

		#region ListView

		/// <summary>
		/// Returns the UltraListView control that the UI Element is attached to.
		/// </summary>
		public UltraListView ListView
		{
			get
			{
				return this.Item.Control;
			}
		}

		#endregion ListView

		#region ThreeState

		/// <summary>
		/// Returns true when the view's checkbox style is tri-state. Setting this property has no effect.
		/// </summary>
		public override bool ThreeState
		{
			get
			{
				// Views whose settings are not list-based never report three states.
				UltraListViewListSettingsBase settings = this.ListView.ViewSettings as UltraListViewListSettingsBase;
				if ( null == settings )
					return false;

				return CheckBoxStyle.TriState == settings.CheckBoxStyle;
			}
			set
			{
			}
		}

		#endregion ThreeState

		#region OnCheckStateChange

		/// <summary>
		/// Clicks call this virtual method to make the UIElement update its CheckState and execute any code that results from the changed state.
		/// </summary>
		protected override void OnCheckStateChange()
		{
			if ( this.isInOnCheckStateChanged )
				return;

			try
			{
				// The flag is cleared in the finally block so an exception from the item cannot
				// leave the element ignoring later clicks.
				this.isInOnCheckStateChanged = true;

				this.Item.CheckState = this.CheckState;

				// The list may have modified the checkstate.
				//
				this.CheckState = this.Item.CheckState;
			}
			finally
			{
				this.isInOnCheckStateChanged = false;
			}
		}

		#endregion OnCheckStateChange

		#region DrawBackColor

		/// <summary>
		/// Draws the background area.
		/// </summary>
		/// <param name="drawParams">Object that contains drawing parameters and methods for this element.</param>
		protected override void DrawBackColor(ref UIElementDrawParams drawParams)
		{
			// The image area can have a transparent backcolor in which case we should see the 
			// constituent border area.
			//
		}

		#endregion DrawBackColor

		#region DrawImageBackground

		/// <summary>
		/// Not used in list view types.
		/// </summary>
		/// <param name="drawParams">Object that contains drawing parameters and methods for this element.</param>
		protected override void DrawImageBackground(ref UIElementDrawParams drawParams)
		{
			// in list view types we don't draw the image background
		}

		#endregion DrawImageBackground
	}

	#endregion UltraListViewItemCheckBoxUIElement Class
}
