using System;
using System.Windows.Forms;
using Infragistics.Shared;

namespace Infragistics.Win.UltraWinListView
{
	/// <summary>
	/// Structure to hold mappings from key presses to editor-defined actions.
	/// </summary>
	[ System.Runtime.InteropServices.ComVisible(true) ]
	public class UltraListViewKeyActionMapping : Infragistics.Win.KeyActionMappingBase
	{
		#region Constructor

		/// <summary>
		/// Structure to hold mappings from key presses to editor-defined actions. Used to determine what action to perform when the UltraListView.PerformDefaultAction is called in response to a key press.
		/// </summary>
		/// <param name="keyCode">A key that should be paired with an action.</param>
		/// <param name="actionCode">Action that should take place when PerformDefaultAction receives the specified key.</param>
		/// <param name="stateDisallowed"> If a state is set, the key only performs the action if none of the disallowed states are true. If the state is None, the action is performed regardless of the state.</param>
		/// <param name="stateRequired">The action is only taken if all the required states are true. If the state is none, the action is performed regardless of the state.</param>
		/// <param name="specialKeysDisallowed">One or more keys (Ex: Shift or Alt) that cannot be pressed while taking the action.</param>
		/// <param name="specialKeysRequired">One or more keys (Ex: Shift or Alt) that must be held while taking the action.</param>
		public UltraListViewKeyActionMapping( 
			Keys keyCode, 
			UltraListViewAction actionCode, 
			UltraListViewStates stateDisallowed, 
			UltraListViewStates stateRequired,
			SpecialKeys specialKeysDisallowed, 
			SpecialKeys specialKeysRequired ) : base( keyCode, 
			actionCode, 
			(long)stateDisallowed, 
			(long)stateRequired, 
			specialKeysDisallowed, 
			specialKeysRequired )
		{

		}
		#endregion //Constructor	

		#region Properties

		/// <summary>
		/// Action that should take place when PerformDefaultAction receives the specified key.
		/// </summary>
		public UltraListViewAction ActionCode 
		{ 
			get 
			{ 
				// The base stores the action without its type, so this cast assumes it was set as
				// an UltraListViewAction.
				return (UltraListViewAction)base.ActionCode;
			} 
			set
			{ 
				// Undefined enum values are rejected, which also rejects combinations of values
				// unless the enum defines them.
				if ( !Enum.IsDefined( typeof( UltraListViewAction ), value ) )
					throw new ArgumentException( Shared.SR.GetString("LE_ArgumentException_13") );

				base.ActionCode = value; 
			} 
		}

		/// <summary>
		/// If a state is set, the key only performs the action if none of the disallowed states are true. If the state is None, the action is performed regardless of the state.
		/// </summary>
		public UltraListViewStates StateDisallowed 
		{ 
			get{ return (UltraListViewStates)base.StateDisallowed; } 
			// The setter converts to int, but the constructor passes the states as long.
			set { base.StateDisallowed = (int)value; } 
		}

		/// <summary>
		/// The action is only taken if all the required states are true. If the state is none, the action is performed regardless of the state.
		/// </summary>
		public UltraListViewStates StateRequired 
		{ 
			get{ return (UltraListViewStates)base.StateRequired; } 
			// The same int conversion as StateDisallowed applies when this value is set.
			set { base.StateRequired = (int)value; } 
		}

		#endregion //Properties
	}
}
