/*
 * Base for proxies that hand service work to one background thread. The constructor starts that
 * thread. It waits on a shutdown event and on the command queue's signal, and runs the queue each
 * time commands come in. Subclasses add commands through Queue. Dispose sets the shutdown event
 * and waits for the thread to end.
 */
using System;
using System.Collections.Generic;
using System.Threading;

using Zendelor.XClassify.Configurator.Infrastructure.Interface.Commands;

namespace Zendelor.XClassify.Configurator.Infrastructure.Interface
{
	public abstract class ServiceProxy<TService> where TService : ISupportsTimeout
	{
		// -------------------------------------------

		private TService _service;
		private CommandQueue _queue = new CommandQueue();
		private Thread _thread;
		private ManualResetEvent _shutdownEvent = new ManualResetEvent(false);

		// -------------------------------------------

		protected TService Service
		{ 
			get { return _service; }
		}

		protected CommandQueue Queue
		{
			get { return _queue; }
		}

		// -------------------------------------------

		protected ServiceProxy(TService service)
		{
			_service = service;
			_thread = new Thread(ThreadHandler);
			_thread.IsBackground = true;
			_thread.Start();
		}

		~ServiceProxy()
		{
			Dispose(false);
		}

		public void Dispose()
		{
			Dispose(true);
			GC.SuppressFinalize(this);
		}

		// -------------------------------------------

		protected virtual void Dispose(bool disposing)
		{
			if (!disposing)
				return;

			_shutdownEvent.Set();
			// Join does not return while a Run is still in progress. Run drains the whole queue,
			// commands added during the drain included, before the loop checks for shutdown again.
			_thread.Join();
		}

		// -------------------------------------------

		private void ThreadHandler()
		{
			WaitHandle[] waitHandles = new WaitHandle[] { _shutdownEvent, _queue.NewCommandWaitHandle };

			// WaitAny returns the lowest index that is signalled. So once shutdown at index 0 is
			// set, the loop ends even if new commands are signalled too.
			while (WaitHandle.WaitAny(waitHandles) != 0)
			{
				_queue.Run();
			}
		}

		// -------------------------------------------
	}
}
