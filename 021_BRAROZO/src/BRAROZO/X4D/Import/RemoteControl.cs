/*
 * Connects the import scheduler to an attached remote controller. Three events, for progress, log
 * messages and disconnect requests, keep their handler chains in private fields and update them
 * without locks. Requests from the controller to import a batch or to list batches go to
 * Program.mScheduler, each behind a flag that turns a nested call into an immediate return. The
 * send and disconnect methods raise the events and pump the Windows Forms message queue with
 * Application.DoEvents while handlers run.
 */
using System;
using System.Collections.Generic;

namespace BRAROZO.X4D.Import
{
    using BRAROZO.X4D.Import.Common;
    using BRAROZO.X4D.Import.Control;   // Remot Control Interface and Data
    using System.Windows.Forms;      // for Application.DoEvents

    /// <summary>
    /// Control Layer for Import Status Communication
    /// </summary>
    class RemoteControl : ImportInstanceController, ITalk
    {
        /// <summary>
        /// Handler chain behind Progress. It is null while nobody subscribes, which is what
        /// NoProgress reports.
        /// </summary>
        private EventHandler<ImportProgressEventArgs> _progress;
        public override event EventHandler<ImportProgressEventArgs> Progress
        {
            add
            {
                // Compare-and-swap loop: it builds a new chain from the value read and stores it
                // only if the field still holds that value. Otherwise it retries with the value
                // another thread stored in between, so concurrent subscriptions are not lost.
                EventHandler<ImportProgressEventArgs> _current = _progress;
                EventHandler<ImportProgressEventArgs> _previous;
                do
                {
                    _previous = _current;
                    EventHandler<ImportProgressEventArgs> _new = (EventHandler<ImportProgressEventArgs>)Delegate.Combine(_previous, value);
                    _current = System.Threading.Interlocked.CompareExchange(ref _progress, _new, _previous);
                }
                while ((object)_current != (object)_previous);
            }
            remove
            {
                EventHandler<ImportProgressEventArgs> _current = _progress;
                EventHandler<ImportProgressEventArgs> _previous;
                do
                {
                    _previous = _current;
                    // Removal uses the same retry loop, and removing a handler that is not
                    // subscribed leaves the chain unchanged.
                    EventHandler<ImportProgressEventArgs> _new = (EventHandler<ImportProgressEventArgs>)Delegate.Remove(_previous, value);
                    _current = System.Threading.Interlocked.CompareExchange(ref _progress, _new, _previous);
                }
                while ((object)_current != (object)_previous);
            }
        }

        private EventHandler<ImportLogMessageEventArgs> _LogMessage;
        public override event EventHandler<ImportLogMessageEventArgs> LogMessage
        {
            add
            {
                EventHandler<ImportLogMessageEventArgs> _current = _LogMessage;
                EventHandler<ImportLogMessageEventArgs> _previous;
                do
                {
                    _previous = _current;
                    EventHandler<ImportLogMessageEventArgs> _new = (EventHandler<ImportLogMessageEventArgs>)Delegate.Combine(_previous, value);
                    // Same pattern as Progress, applied to the log message chain.
                    _current = System.Threading.Interlocked.CompareExchange(ref _LogMessage, _new, _previous);
                }
                while ((object)_current != (object)_previous);
            }
            remove
            {
                EventHandler<ImportLogMessageEventArgs> _current = _LogMessage;
                EventHandler<ImportLogMessageEventArgs> _previous;
                do
                {
                    _previous = _current;
                    EventHandler<ImportLogMessageEventArgs> _new = (EventHandler<ImportLogMessageEventArgs>)Delegate.Remove(_previous, value);
                    _current = System.Threading.Interlocked.CompareExchange(ref _LogMessage, _new, _previous);
                }
                while ((object)_current != (object)_previous);
            }
        }

        private EventHandler<ImportReverseControlEventArgs> _DisconnectRequest;
        public override event EventHandler<ImportReverseControlEventArgs> Disconnect
        {
            add
            {
                EventHandler<ImportReverseControlEventArgs> _current = _DisconnectRequest;
                EventHandler<ImportReverseControlEventArgs> _previous;
                do
                {
                    _previous = _current;
                    EventHandler<ImportReverseControlEventArgs> _new = (EventHandler<ImportReverseControlEventArgs>)Delegate.Combine(_previous, value);
                    // Same pattern again, for the disconnect request chain.
                    _current = System.Threading.Interlocked.CompareExchange(ref _DisconnectRequest, _new, _previous);
                }
                while ((object)_current != (object)_previous);
            }
            remove
            {
                EventHandler<ImportReverseControlEventArgs> _current = _DisconnectRequest;
                EventHandler<ImportReverseControlEventArgs> _previous;
                do
                {
                    _previous = _current;
                    EventHandler<ImportReverseControlEventArgs> _new = (EventHandler<ImportReverseControlEventArgs>)Delegate.Remove(_previous, value);
                    _current = System.Threading.Interlocked.CompareExchange(ref _DisconnectRequest, _new, _previous);
                }
                while ((object)_current != (object)_previous);
            }
        }

        private bool GuiImporting = false;
        public override void ImportBatch(string batchId)
        {
            // Without a scheduler, the request is ignored.
            if (Program.mScheduler == null) return;
            // Set only while OnImportBatch runs; cleared even when it throws.
            if (GuiImporting) return;
            // A nested call, for example one that arrives while messages are pumped during the
            // import, returns without importing.
            GuiImporting = true;
            try
            {
                Program.mScheduler.OnImportBatch(batchId);
            }
            finally
            {
                GuiImporting = false;
            }
        }

        /// <summary>
        /// Starts as an empty list, so callers get a list even before the first successful fetch.
        /// </summary>
        private BatchList LastBatchList = new BatchList();
        private bool GuiBatchList = false;
        public override BatchList GetListOfBatches()
        {
            if (Program.mScheduler == null) return LastBatchList;
            // A nested call returns the list from the previous fetch instead of querying the
            // scheduler again.
            if (GuiBatchList) return LastBatchList;
            GuiBatchList = true;
            try
            {
                BatchList batchesList = Program.mScheduler.OnGetBatchList();
                // Cached only after a successful fetch; if OnGetBatchList throws, the previous
                // list stays.
                LastBatchList = batchesList;
                return batchesList;
            }
            finally
            {
                GuiBatchList = false;
            }
        }

        /// <summary>
        /// Nothing is done on attach or detach; whether progress is sent depends only on the event
        /// subscriptions.
        /// </summary>
        protected override void Attached()
        {
        }
        protected override void Detached()
        {
        }

        public void SendState(string BatchId, ESTATE State)
        {
            ImportProgressEventArgs p;
            // Finished maps to Succeeded, and Moved and FailedMoved map to Failed. Imported and
            // Read report the numeric values 50 and 0, and any other state is Unknown.
            switch (State)
            {
                case ESTATE.Finished:
                    p = new ImportProgressEventArgs(BatchId, Controller.BatchImportSuccessState.Succeeded);
                    break;
                case ESTATE.Moved:
                case ESTATE.FailedMoved:
                    p = new ImportProgressEventArgs(BatchId, Controller.BatchImportSuccessState.Failed);
                    break;
                case ESTATE.Imported:
                    p = new ImportProgressEventArgs(BatchId, 50);
                    break;
                case ESTATE.Read:
                    p = new ImportProgressEventArgs(BatchId, 0);
                    break;
                default:
                    p = new ImportProgressEventArgs(BatchId, Controller.BatchImportSuccessState.Unknown);
                    break;
            }
            _progress(this, p);
        }
        /// <summary>
        /// Is there a remote control attached to us?
        /// </summary>
        public bool NoProgress { get { return (_progress == null); } }

        public void SendLogMessage(string Msg)
        {
            // Without subscribers nothing is sent and no messages are pumped.
            if (_LogMessage == null) return;
            ImportLogMessageEventArgs mArgs = new ImportLogMessageEventArgs(Msg);
            _LogMessage(this, mArgs);
            // Processes the Windows messages queued so far, so the window keeps responding between
            // log lines during long imports.
            Application.DoEvents();
        }

        public void DisconnectFromRemoteControl(string DisplayMsg)
        {
            // Only raised when a controller is subscribed.
            if (_DisconnectRequest == null) return;
            ImportReverseControlEventArgs mArgs = new ImportReverseControlEventArgs("Disconnect", DisplayMsg);
            _DisconnectRequest(this, mArgs);
            // Wait for the client to close connection so process is stoped on client side (because of script debuging).
            for (int i = 0; i < 10; i++)
            {
                System.Threading.Thread.Sleep(100);
                Application.DoEvents();
            }
        }
    }

}
