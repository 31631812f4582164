using System;

namespace Infragistics.Win.UltraWinToolbars
{
	/// <summary>
	/// Object that holds information about dead keys.
	/// </summary>
    internal class DeadKeyInfo
    {
        #region Constructor

        /// <summary>
        /// keyState is kept by reference, so later changes to the caller's array affect
        /// RestoreState.
        /// </summary>
        public DeadKeyInfo(int wParam, int scanCode, byte[] keyState)
        {
            this.wParam = wParam;
            this.scanCode = scanCode;
            this.keyState = keyState;
        }

        #endregion Constructor

        #region Methods

		#region RestoreState
		/// <summary>
		/// Feeds the saved key back through ToUnicode so the pending dead-key state is recreated;
		/// the translated characters written into the two-char buffer are thrown away.
		/// </summary>
		public void RestoreState()
        {
            byte[] key = new byte[2];
            NativeWindowMethods.ToUnicodeApi(this.wParam, this.scanCode, this.keyState, key, 2, 0);
        }
		#endregion RestoreState

        #endregion Methods

        #region Private Variables

        //keyState byte array containing the keystate
        private byte[] keyState;

        // int representing the scancode
        private int scanCode;

        //int representing the wparam
        private int wParam;

        #endregion Private Variables
    }

}
