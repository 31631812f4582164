namespace BRAROZO.X4D.WomComm
{
    /// <summary>Defines the interface towards the application.</summary>
    public interface ServerInterface
    {
        /// <summary>This application MUST return an unique EndpointInterface instance on every call to this function.</summary>
        /// <returns>An unique EndpointInterface instance</returns>
        EndpointInterface ConnectionAccepted();

        /// <summary>Tells the application that the given EndpointInterface is now fully established and usable.</summary>
        /// <param name="ei">The EndpointInterface instance handed out earlier with a call to ConnectionAccepted.</param>
        void ConnectionEstablished(EndpointInterface ei);
    }
}
