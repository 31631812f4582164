using Infragistics.Win;

namespace Infragistics.Win.UltraWinTree
{
	/// <summary>
	/// Returned in response to the CellValueChanged event.
	/// </summary>
[ System.Runtime.InteropServices.ComVisible(true) ]
	public class CellValueChangedEventArgs : CellEventArgs
	{
		#region Constructor

		/// <summary>
		/// Initializes a new <see cref="CellValueChangedEventArgs"/>
		/// </summary>
		/// <param name="column">column associated with the event</param>
		/// <param name="node">node associated with the event</param>
		/// <param name="editor">The embeddableEditor control</param>
		public CellValueChangedEventArgs ( UltraTreeNode node, UltraTreeNodeColumn column, EmbeddableEditorBase editor ) : base ( node, column )
		{
			// Not null-checked, but IsValid and CurrentValue dereference it.
			this.editor = editor;
		}
		#endregion //Constructor

		#region Private Members

		private EmbeddableEditorBase editor;

		#endregion Private Members

		#region Properties
		#region Editor
		/// <summary>
		/// Returns the embeddable editor associated with the cell. 
		/// </summary>
		public EmbeddableEditorBase Editor
		{
			get
			{
				return this.editor;
			}
		}
		#endregion // Editor

		#region IsValid
		/// <summary>
		/// Returns a boolean indicating whether the current value returned from the editor is valid. (See: <see cref="Infragistics.Win.EmbeddableEditorBase.IsValid"/>).
		/// </summary>
		public bool IsValid
		{
			get
			{
				// Asked each time it is read, so it reflects the editor's state at that moment.
				return this.editor.IsValid;
			}
		}
		#endregion // IsValid

		#region CurrentValue
		/// <summary>
		/// Returns the current value of the cell as recognized by its editor. Primary means of returning the value 
		/// when creating data bound child rows.
		/// </summary>
		public object CurrentValue 
		{
			get
			{
				return this.editor.Value;
			}
		}
		#endregion // CurrentValue

		#region OriginalValue
		/// <summary>
		/// Returns the original value of the cell before the typing began in the cell.
		/// </summary>
		public object OriginalValue
		{
			get
			{
				// Read from the node rather than the editor, so it gives the stored value before
				// the edit; it throws if Node is null.
				return this.Node.GetCellValueHelper( this.Column, false );
			}
		}

		#endregion //OriginalValue

		#endregion //Properties
	}
}
