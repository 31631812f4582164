using System;

using BRAROZO.X4D.Import.Common;

namespace BRAROZO.X4D.Import.Control
{
    /// <summary>
   /// Event arguments for import progress events, which are used for providing
   /// information about import progress to the client controllers.
   /// </summary>
    public class ImportProgressEventArgs : System.EventArgs
    {
        /// <summary>
        /// A finished event always reports 100 percent. An unfinished one always reports Success,
        /// which is only meaningful once finished is true.
        /// </summary>
        private bool _finished;
        private int _percDone;
        private Controller.BatchImportSuccessState _succState;
        private string _batchid;

        /// <summary>
        /// Successstate, either Controller.BatchImportSuccessState.Success or Controller.BatchImportSuccessState.Failure, only valid when IsFinished is true
        /// </summary>
        public Controller.BatchImportSuccessState SuccessState { get { return _succState; } }

        /// <summary>
        /// Whether importing is complete or not
        /// </summary>
        public bool IsFinished { get { return _finished; } }

        /// <summary>
        /// Completion percentage for the import, valid when isFinished is false, otherwise 100.
        /// </summary>
        public int PercentDone { get { return _percDone; } }

        /// <summary>
        /// Id of the batch, batch id can be used for correlating signals for a batch
        /// </summary>
        public string BatchId { get { return _batchid; } }

        /// <summary>
        /// Constructs finished event constructor
        /// </summary>
        /// <param name="successState">Success or failure</param>
        /// <param name="batchId">Identifier for batch</param>
        public ImportProgressEventArgs(string batchId, Controller.BatchImportSuccessState successState)
        {
            _batchid = batchId;
            // The finished form fixes the percentage at 100 regardless of actual progress, for
            // example a failure at 40 percent is still sent as 100.
            _finished = true;
            _percDone = 100;
            _succState = successState;
        }

        /// <summary>
        /// Constructors an unfinished progress event constructor
        /// </summary>
        /// <param name="percentDone">Percent done for the batch import</param>
        /// <param name="batchId">Identifier for batch</param>
        public ImportProgressEventArgs(string batchId, int percentDone)
        {
            _batchid = batchId;
            _finished = false;
            _percDone = percentDone;
            // Placeholder value only, because SuccessState is not meaningful until IsFinished is
            // true.
            _succState = Controller.BatchImportSuccessState.Success;
        }
    }

    /// <summary>
    /// Event arguments for log message events, which are informational messages not tied to progress.
    /// </summary>
    public class ImportLogMessageEventArgs : System.EventArgs
    {
        private string message;

        /// <summary>
        /// Log message
        /// </summary>
        public string Message { get { return message; } }
        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="message">Log message</param>
        public ImportLogMessageEventArgs(string message)
        {
            this.message = message;
        }
    }

    /// <summary>
    /// Event arguments for import control events, with specific semantics depending on the type of event,
    /// based on a message-string encoding semantics.
    /// </summary>
    public class ImportReverseControlEventArgs : System.EventArgs
    {
        /// <summary>
        /// Both strings are copied into XML attributes as they are. A null value creates the
        /// attribute with no value.
        /// </summary>
        private string _ControlMsg, _DisplayMsg;

        /// <summary>
        /// Reverse control message, that the IC should be aware of.
        /// </summary>
        public string ControlMsg { get { return _ControlMsg; }}

        /// <summary>
        /// Display message, that a UI should display.
        /// </summary>
        public string DisplayMsg { get { return _DisplayMsg; } }

        /// <summary>
        /// Constructs the event arguments.
        /// </summary>
        /// <param name="ControlMsg">Control message, not to be displayed, interpreted internally</param>
        /// <param name="DisplayMsg">Display message, can be displayed</param>
        public ImportReverseControlEventArgs(string ControlMsg, string DisplayMsg)
        {
            _ControlMsg = ControlMsg;
            _DisplayMsg = DisplayMsg;
        }
    }

    /// <summary>
    /// Simple record of error information
    /// </summary>
    public class ImportErrorEventArgs : System.EventArgs
    {
        private string _type;
        private string _message;
        private string _stacktrace;

        /// <summary>
        /// Error type
        /// </summary>
        public string ErrorType { get { return _type; } }

        /// <summary>
        /// Human-readable error message corresponding to error type
        /// </summary>
        public string ErrorMessage { get { return _message; } }

        /// <summary>
        /// Stacktrace, if applicable
        /// </summary>
        public string ErrorStackTrace { get { return _stacktrace; } }

        /// <summary>
        /// Constructs the error event
        /// </summary>
        /// <param name="type">Error type</param>
        /// <param name="message">Error message</param>
        /// <param name="stacktrace">Stacktrace, if applicable</param>
        public ImportErrorEventArgs(string type, string message, string stacktrace)
        {
            _type = type;
            _message = message;
            _stacktrace = stacktrace;
        }
    }
}
