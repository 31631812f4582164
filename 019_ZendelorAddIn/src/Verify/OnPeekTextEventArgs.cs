/*
 * Holds the data passed with a peek-text notification: a rectangle, a read-only collection of text
 * items and key-shift flags, each as a plain settable property.
 */
namespace Zendelor.AddIn.Verify {
	[System.Runtime.InteropServices.ComVisible(false)]
	[System.CLSCompliant(true)]
	public class OnPeekTextEventArgs {
		
		/// <summary>
		/// Initializes a new instance of the <see cref="OnPeekTextEventArgs"/> class.
		/// </summary>
		public OnPeekTextEventArgs() {
		}
		
		private Rect _Rectangle;
		
		/// <summary>
		/// Stays null until assigned; nothing in this class fills or copies the collection.
		/// </summary>
		private TextItemReadOnlyCollection _PeekText;
		
		private EKeyShift _Flags;
		
		public Rect Rectangle {
			get {
				return this._Rectangle;
			}
			set {
				this._Rectangle = value;
			}
		}
		
		public TextItemReadOnlyCollection PeekText {
			get {
				return this._PeekText;
			}
			set {
				this._PeekText = value;
			}
		}
		
		public EKeyShift Flags {
			get {
				return this._Flags;
			}
			set {
				this._Flags = value;
			}
		}
	}
}
