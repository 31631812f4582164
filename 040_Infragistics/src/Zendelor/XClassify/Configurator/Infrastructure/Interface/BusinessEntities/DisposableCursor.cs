using System;
using System.Windows.Forms;

using Zendelor.XClassify.Configurator.Infrastructure.Interface.Services;

namespace Zendelor.XClassify.Configurator.Infrastructure.Interface.BusinessEntities
{
	/// <summary>
	/// Provides a cursor that is shown when it is constructed and that is removed when it is destructed.
	/// </summary>
	/// <remarks>
	/// Usage:
	/// using(new DisposableCursor(_messageBoxService, Cursors.WaitCursor)) 
	/// {
	///		DoSomethingTimeConsuming();
	/// }
	/// </remarks>
	public class DisposableCursor : IDisposable
	{
		private Cursor _cursor;
		private IMessageBoxService _messageBoxService;
		private bool _cursorSet;

		private bool _disposed = false;
		public DisposableCursor(IMessageBoxService messageBoxService, Cursor cursor) 
		{

			_cursor = cursor;
			_messageBoxService = messageBoxService;

      // The cursor is only set when it differs from the current one, so a nested or repeated wait
      // cursor does not change anything twice.
      if (_messageBoxService.CurrentCursor != cursor)
      {
        _messageBoxService.SetCursor(_cursor);
        // Only a cursor actually changed here is put back on dispose, which leaves an outer cursor
        // of the same kind in place.
        _cursorSet = true;
      }
    }

		#region IDisposable Members

		public void Dispose() 
		{
			Dispose(true);	
			GC.SuppressFinalize(this);
		}

		/// <summary>
		/// On dispose the cursor goes back to the default cursor, not to the one shown before;
		/// after the first call the service reference is dropped, so further calls do nothing.
		/// </summary>
		private void Dispose(bool disposing) 
		{
			if (!_disposed) 
			{
				if (_messageBoxService != null) 
        {
          if (_cursorSet) _messageBoxService.SetCursor(Cursors.Default);
					_messageBoxService = null;
				}
			}

			_disposed = true;
		}

		#endregion

	}
}
