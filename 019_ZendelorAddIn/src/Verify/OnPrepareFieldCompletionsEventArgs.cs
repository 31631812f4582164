/*
 * Holds two text-item collections for a field-completion notification: read-only text completions
 * and a writable collection of field alternatives.
 */
namespace Zendelor.AddIn.Verify {
	[System.Runtime.InteropServices.ComVisible(false)]
	[System.CLSCompliant(true)]
	public class OnPrepareFieldCompletionsEventArgs {
		
		/// <summary>
		/// Initializes a new instance of the <see cref="OnPrepareFieldCompletionsEventArgs"/>
		/// class.
		/// </summary>
		public OnPrepareFieldCompletionsEventArgs() {
		}
		
		private TextItemReadOnlyCollection _TextCompletions;
		
		/// <summary>
		/// Null until set. The property returns the stored reference itself, so changes made to the
		/// collection show through every reference to it.
		/// </summary>
		private TextItemCollection _FieldAlternatives;
		
		public TextItemReadOnlyCollection TextCompletions {
			get {
				return this._TextCompletions;
			}
			set {
				this._TextCompletions = value;
			}
		}
		
		public TextItemCollection FieldAlternatives {
			get {
				return this._FieldAlternatives;
			}
			set {
				this._FieldAlternatives = value;
			}
		}
	}
}
