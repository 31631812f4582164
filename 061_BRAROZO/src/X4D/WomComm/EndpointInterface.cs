namespace BRAROZO.X4D.WomComm
{
    using System;


    /// <summary>
    /// Base class for both the ClientInterface and the ServerSession.
    /// </summary>
    public abstract class EndpointInterface
    {
        /// <summary>Used to trigger a ConnectionOpened event.</summary>
        internal void _Fire_ConnectionOpened()
        {
            // Checking for subscribers first avoids invoking a null delegate when nobody listens;
            // the event reports this endpoint as sender.
            if (ConnectionOpened != null)
                ConnectionOpened(this, new EventArgs());
        }

        /// <summary>Triggered when the connection has been properly set up and is ready to be used.</summary>
        public event EventHandler<EventArgs> ConnectionOpened;

        /// <summary>Computes a binary response for a binary request sent by the other endpoint.</summary>
        /// <param name="request">The binary data sent by the other endpoint.</param>
        /// <returns>The binary data that will be sent to the other endpoint as response. It's perfectly OK to return null here.</returns>
        public abstract byte[] ComputeResponse(byte[] request);


        /// <summary>This is carried out when the response to an outgoing request has arrived.</summary>
        /// <param name="requestId">The requestId returned to use when this request was sent.</param>
        /// <param name="response">The binary data returned by the other endpoint.</param>
        public abstract void GotResponse(ulong requestId, byte[] response);

        /// <summary>Disconnect the endpoint. Note that some implementations may communicate this properly to the other endpoint and some may not. Better don't rely on it!</summary>
        /// <param name="message">The reason for this disconnection. Just to check in the log file.</param>
        public void Disconnect(string message = "")
        {
            // Disconnect and Send both go through Socket, so they must not be called before the
            // owning socket has assigned itself to this endpoint.
            Socket.Disconnect(this, message);
        }

        /// <summary>Send a request</summary>
        /// <param name="payload">The request payload</param>
        /// <returns>the request ID that can be found again in GotResponse.</returns>
        public ulong Send(byte[] payload)
        {
            return (Socket.Send(payload, this));
        }

        /// <summary>
        /// Set by the socket that owns the endpoint; together with TargetQueue it ties this
        /// endpoint to the remote queue its requests are sent to.
        /// </summary>
        internal Socket Socket { get; set; }
        internal Queue TargetQueue { get; set; }
    }

}
