namespace Infragistics.Win.UltraWinTree
{
    /// <summary>
    /// Returned synchronously in response to the Error event of the EditorWithText object.
    /// </summary>
[ System.Runtime.InteropServices.ComVisible(true) ]
    public class CellValidationErrorEventArgs : CellEventArgs
    {
        #region Private Vars

        /// <summary>
        /// Defaults to false, so the entered value is kept unless a handler asks for a restore.
        /// </summary>
        private bool	restoreOriginalValue;
		/// <summary>
		/// Defaults to true, so the cell keeps focus in edit mode after an invalid value.
		/// </summary>
		private bool	stayInEditMode		= true;
		/// <summary>
		/// Defaults to true, so DataError follows unless a handler turns it off.
		/// </summary>
		private bool	raiseDataErrorEvent = true;

        #endregion // Private Vars
		
		#region Constructor
		/// <summary>
		/// Initializes a new CellValidationErrorEventArgs
		/// </summary>
		/// <param name="node">Node associated with the event.</param>
		/// <param name="column">Column which contains the cell the error occured for.</param>
		public CellValidationErrorEventArgs( UltraTreeNode node, UltraTreeNodeColumn column ) 
			: base ( node, column )
		{ }

		#endregion //Constructor

		#region Properties

		/// <summary>
		/// Gets or sets a value indicating whether the cell's original value is restored.
		/// </summary>
		public bool RestoreOriginalValue
		{
			get
			{
				return this.restoreOriginalValue;
			}
			set
			{
				this.restoreOriginalValue = value;
			}
		}

		/// <summary>
		/// Gets or sets a value indicating whether the cell stays in edit mode. Default is True.
		/// </summary>
		public bool StayInEditMode
		{
			get
			{
				return this.stayInEditMode;
			}
			set
			{
				this.stayInEditMode = value;
			}
		}

		/// <summary>
		/// Gets or sets a value indicating whether the DataError event is raised. Default is True.
		/// </summary>
		public bool RaiseDataErrorEvent
		{
			get
			{
				return this.raiseDataErrorEvent;
			}
			set
			{
				this.raiseDataErrorEvent = value;
			}
		}

		#endregion //Properties
    }
}
