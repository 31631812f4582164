using System;
using Infragistics.Shared;
using System.Diagnostics.CodeAnalysis;
using Infragistics.Win.UltraWinGrid;

namespace Infragistics.Win.UltraWinTree
{
    /// <summary>
    /// Returned in response to the DataError event.
    /// </summary>
[ System.Runtime.InteropServices.ComVisible(true) ]
	public class DataErrorEventArgs : CellEventArgs
	{
        #region Private Vars

        /// <summary>
        /// When present, its message outranks the editor's message in ErrorTextResolved.
        /// </summary>
        private Exception exception;
		/// <summary>
		/// Null means no handler override; the public getter shows it as an empty string, but
		/// ErrorTextResolved treats only null as unset.
		/// </summary>
		private string errorText  = null; 
	    
        // The editor's error message when the exception or value was invalid.
	    private string editorErrorMessage;

		private object        invalidValue;

		/// <summary>
		/// Defaults to true, so a message box is shown unless a handler turns it off.
		/// </summary>
		private bool displayMessageBox      = true;

        // Whether the row and column prefix is included in the message.
		private bool includePrefixInMessage	= true;

        #endregion // Private Vars

        #region Constructors
		/// <summary>
		/// Initializes a new instance of <see cref="DataErrorEventArgs"/>
		/// </summary>
        /// <param name="node">node</param>
        /// <param name="column">Column</param>
        /// <param name="exception">exception thrown</param>
		/// <param name="invalidValue">The invalid value</param>
        /// <param name="editorErrorMessage">The error message provided by the editor</param>
		public DataErrorEventArgs( UltraTreeNode node, UltraTreeNodeColumn column, Exception exception, object invalidValue, string editorErrorMessage ) 
			: base ( node, column )
		{ 
			// Public constructors always include the prefix; only the internal one can drop it.
			this.Initialize(exception, invalidValue, editorErrorMessage, true);
		}

		/// <summary>
		/// Initializes a new instance of <see cref="DataErrorEventArgs"/>
		/// </summary>
        /// <param name="node">node</param>
        /// <param name="column">Column</param>
        /// <param name="exception">exception thrown</param>
		/// <param name="invalidValue">The invalid value</param>
		public DataErrorEventArgs( UltraTreeNode node, UltraTreeNodeColumn column, Exception exception, object invalidValue ) 
			: base ( node, column )
		{ 
			// An empty editor message falls through to the default text when there is no exception
			// message either.
			this.Initialize(exception, invalidValue, string.Empty, true);
		}

        internal DataErrorEventArgs(UltraTreeNode node, UltraTreeNodeColumn column, Exception exception, object invalidValue, string editorErrorMessage, bool includePrefixInMessage)
            : base(node, column)
        { 
			this.Initialize(exception, invalidValue, editorErrorMessage, includePrefixInMessage);
        }

        private void Initialize(Exception exception, object invalidValue, string editorErrorMessage, bool includePrefixInMessage)
		{            
			this.exception  = exception;
			this.invalidValue = invalidValue;

            this.editorErrorMessage = editorErrorMessage;

			this.includePrefixInMessage	= includePrefixInMessage;
       	}
		#endregion //Constructors

		#region Properties

			#region InvalidValue
		/// <summary>
		/// Returns the value that caused the CellDataError exception to be thrown
		/// </summary>
		public object InvalidValue
		{
			get
			{
				return this.invalidValue;
			}
		}
		#endregion //InvalidValue
		
		#region Exception
		/// <summary>
		/// Returns the exception associated with the DataError event
		/// </summary>
		public Exception Exception
		{
			get
			{
				return this.exception;
			}
		}
		#endregion //Exception

		#region ErrorText
		/// <summary>
		/// Returns or sets a string indicating the error text to display.
		/// </summary>
		/// <remarks>
		/// <p class="body">If an error message is not provided by the developer setting the value of this property, the control implements the following heuristics to derive an appropriate message, as applicable, in the order as listed:
		/// <ol>
		///		<li>The value of the exception's Message property is used.</li>
		///		<li>The value of the editor's <see cref="Infragistics.Win.EditorWithText.ErrorMessageResolved"/> property is used.</li>
		///		<li>The control will fall back to the default message that it shows, which looks like...<br />"The value you entered is not valid for the editor."</li>
		/// </ol></p>
		/// </remarks>
		public string ErrorText
		{
			get
			{
                // Null is hidden from callers as an empty string.
                return this.errorText == null ? string.Empty : this.errorText;
			}
			set
			{
				this.errorText = value;
			}
        }

        #endregion //ErrorText
		
            #region ErrorTextResolved

        internal string ErrorTextResolved
        {
            get
            {
                // Any text a handler sets, even an empty string, replaces the built message in
                // full, prefix included.
                if (null != this.errorText)
                    return this.errorText;

				// The order is prefix, then the exception message, else the editor message, else
				// the default text. For example, no exception and the editor message "Bad date"
				// give the prefix followed by "Bad date".
				System.Text.StringBuilder sb = new System.Text.StringBuilder( 256 );

				// Add the prefix information
                //
				if ( this.includePrefixInMessage )
					sb.Append( Shared.es.GetString( "InvalidEditorValue_Error_Message_Prefix" ) );

				// If we have an exception, use the exception's message. We don't care what the editor's error would be.
				//
				string exceptionMessage = this.exception != null && this.exception.Message != null ? this.exception.Message : string.Empty;

				// If there is no exception but there is an editor error, use the editor error
				//
				string editorMessage = this.editorErrorMessage != null ? this.editorErrorMessage : string.Empty;

				// A non-null but empty message counts as absent and falls through to the next
				// source.
				sb.Append( exceptionMessage.Length > 0 ? exceptionMessage : 
					       editorMessage.Length > 0 ? editorMessage : 
					       Shared.es.GetString( "InvalidEditorValue_Error_Message" ) );
                
				return sb.ToString( );
            }
        }

            #endregion //ErrorTextResolved

            #region DisplayMessageBox
		/// <summary>
		/// Returns or sets a boolean indicating whether the control will display a message box to notify 
		/// the end user that the value entered caused the DataError exception. Default is True.
		/// </summary>
		public bool DisplayMessageBox
		{
			get
			{
				return this.displayMessageBox;
			}
			set
			{
				this.displayMessageBox = value;
			}
		}
		#endregion //DisplayMessageBox

        #endregion // End Properties
	}
}
