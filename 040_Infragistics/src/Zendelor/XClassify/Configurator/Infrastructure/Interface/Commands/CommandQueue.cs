/*
 * A thread-safe first-in, first-out queue of commands. Any thread may Add a command: it is
 * enqueued under a lock, and then an auto-reset event is signalled. A consumer waits on
 * NewCommandWaitHandle and then calls Run. Run dequeues one command at a time until the queue is
 * empty. Any exception a command throws goes to the "Default Policy" exception handler, and each
 * command that implements IDisposable is disposed after its turn.
 */
using System;
using System.Collections.Generic;
using System.Threading;

using Microsoft.Practices.CompositeUI;

using Zendelor.XClassify.Configurator.Infrastructure.Interface;


namespace Zendelor.XClassify.Configurator.Infrastructure.Interface.Commands
{
	public class CommandQueue
	{
		// -------------------------------------------

		private Queue<ICommand> _commandQueue;
		private AutoResetEvent _newCommandsEvent = new AutoResetEvent(false);
		private object _lockObject = new object();

		public CommandQueue()
		{
			_commandQueue = new Queue<ICommand>();
		}

		// -------------------------------------------

		public WaitHandle NewCommandWaitHandle
		{
			get { return _newCommandsEvent; }
		}

		// -------------------------------------------

		public void Add(ICommand command)
		{
			lock (_lockObject)
			{
				_commandQueue.Enqueue(command);
			}

			// The event is set outside the lock. Being auto-reset, it releases one waiter, and Run
			// drains every queued command, so several Adds made before the wake are all covered by
			// one Run.
			_newCommandsEvent.Set();
		}

		// -------------------------------------------

		public void Run()
		{
			ICommand command;

			while (TryGetNextCommand(out command))
			{
				try
				{
					command.Execute();
				}
				catch (Exception exc)
				{
					ExceptionPolicy.HandleException(exc, "Default Policy");
				}
				if (command is IDisposable)
					((IDisposable)command).Dispose();
			}
		}

		// -------------------------------------------

		private bool TryGetNextCommand(out ICommand command)
		{
			command = null;
			lock (_lockObject)
			{
				if (_commandQueue.Count > 0)
				{
					command = _commandQueue.Dequeue();
				}
			}

			// A null command means the queue was empty, and this is what ends the loop in Run.
			return command != null;
		}

		// -------------------------------------------
	}
}
