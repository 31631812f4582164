/*
 * Raises ManageProjectErrorChanged only when the message differs from the last one recorded. The
 * message is recorded after handlers return, so if a handler throws, it stays unrecorded.
 */
using System;

using IPSxCore;

namespace IPSxServiceApi
{
    public class ManagedProjectErrorDispatcher : IManagedProjectErrorDispatcher
    {
        private string _previousMessage;

        public event EventHandler<MangedProjectErrorArgs> ManageProjectErrorChanged;

        public void SetMessage(string message)
        {
            if (_previousMessage == message)
                return;

            ManageProjectErrorChanged?.Invoke(this, new MangedProjectErrorArgs(message));
            _previousMessage = message;
        }
    }
}
