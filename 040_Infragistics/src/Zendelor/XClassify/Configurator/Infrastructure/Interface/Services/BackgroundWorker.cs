using System;
using System.Collections.Generic;
using System.Threading;

namespace Zendelor.XClassify.Configurator.Infrastructure.Interface.Services
{
    /// <summary>
    /// Fixed pool of lowest-priority STA background threads that run queued callbacks in FIFO
    /// order. The semaphore count is at least the number of queued items: a cancel leaves the
    /// counts of the items it removed, and a worker woken to an empty queue waits again.
    /// </summary>
    public sealed class BackgroundWorker : IDisposable
    {
        private Semaphore _workWaiting;
        private Queue<WaitQueueItem> _queue;
        private List<Thread> _threads;

        public BackgroundWorker(int numThreads)
        {
            if (numThreads <= 0)
                throw new ArgumentOutOfRangeException("numThreads");

            _threads = new List<Thread>(numThreads);
            _queue = new Queue<WaitQueueItem>();
            // Starts at 0 so workers block until the first item arrives. Each queued item adds one
            // count.
            _workWaiting = new Semaphore(0, int.MaxValue);

            for (int i = 0; i < numThreads; i++)
            {
                Thread thread = new Thread(Run);
                thread.IsBackground = true;
                thread.Priority = ThreadPriority.Lowest;
                // The apartment state can only be set before the thread starts.
                thread.SetApartmentState(ApartmentState.STA);
                _threads.Add(thread);
                thread.Start();
            }
        }

        public void Dispose()
        {
            if (_threads != null)
            {
                // Interrupting ends each worker once it blocks, and queued items no thread has
                // taken are not run. Clearing the list makes later QueueUserWorkItem calls throw
                // ObjectDisposedException.
                _threads.ForEach(t => t.Interrupt());
                _threads = null;
            }
        }

        public void QueueUserWorkItem(WaitCallback callback, object state)
        {
            if (_threads == null)
                throw new ObjectDisposedException(GetType().Name);
            if (callback == null)
                throw new ArgumentNullException("callback");

            WaitQueueItem item = new WaitQueueItem();
            item.Callback = callback;
            item.State = state;
            // The callback later runs under the caller's captured execution context, not the
            // worker's own.
            item.Context = ExecutionContext.Capture();

            lock (_queue)
                _queue.Enqueue(item);

            _workWaiting.Release();
        }

        /// <summary>
        /// Removes every queued item whose State the callback matches against refState. Returns the
        /// State of the last one removed, or null if none matched. Items a worker has already taken
        /// are not affected.
        /// </summary>
        public object CancelUserWorkItem(object refState, DelegateForEach callback)
        {
            object state = null;
            lock (_queue)
            {
                Queue<WaitQueueItem> saveQueue = new Queue<WaitQueueItem>();

                while (_queue.Count > 0)
                {
                    // Only the queue is rebuilt here, under its lock; the semaphore is left alone,
                    // as a worker past its WaitOne may hold the count of any item. Kept items keep
                    // their order.
                    WaitQueueItem item = _queue.Dequeue();
                    if (callback(refState, item.State))
                        state = item.State;
                    else
                        saveQueue.Enqueue(item);
                }

                while (saveQueue.Count > 0)
                {
                    _queue.Enqueue(saveQueue.Dequeue());
                }
            }
            return state;
        }

        private void Run()
        {
            try
            {
                while (true)
                {
                    _workWaiting.WaitOne();

                    WaitQueueItem item;
                    // A passed WaitOne may stand for an item a cancel removed: on an empty queue
                    // wait again.
                    lock (_queue)
                    {
                        if (_queue.Count == 0)
                            continue;
                        item = _queue.Dequeue();
                    }

                    ExecutionContext.Run(
                        item.Context,
                        delegate { item.Callback(item.State); },
                        null);
                }
            }
            catch (ThreadInterruptedException) { }
        }

        private class WaitQueueItem
        {
            public WaitCallback Callback;
            public object State;
            public ExecutionContext Context;
        }

	}
}
