using System;
using BRAROZO.X4D.Import.Common;

namespace BRAROZO.X4D.Import.Control
{
    /// <summary>
    /// Controller that can be instantiated to control an underlying ImportInstance class. 
    /// </summary>
    public interface InstanceController
    {
        /// <summary>
        /// These three events are what the controller broadcasts to all connected clients.
        /// </summary>
        event EventHandler<ImportProgressEventArgs> Progress;
        event EventHandler<ImportLogMessageEventArgs> LogMessage;
        event EventHandler<ImportReverseControlEventArgs> Disconnect;

        void ImportBatch(string batchId);
        BatchList GetListOfBatches();

        /// <summary>
        /// The remote version is -1 until the first request has been received.
        /// </summary>
        int LocalProtocolVersion { get; }
        int RemoteProtocolVersion { get; }
    }
}
