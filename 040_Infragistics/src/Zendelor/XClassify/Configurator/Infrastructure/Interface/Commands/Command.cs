/*
 * Base for a command run against a service under its own timeout. Execute puts the command's
 * Timeout on the service, calls the subclass's DoExecute, then puts back the service's earlier
 * timeout.
 */
namespace Zendelor.XClassify.Configurator.Infrastructure.Interface.Commands
{
	public abstract class Command<TService> : ICommand where TService : ISupportsTimeout
	{
		// -------------------------------------------

		private TService _service;
		private int _timeout;

		// -------------------------------------------

		protected Command(TService service, int timeout)
		{
			_service = service;
			_timeout = timeout;
		}

		// -------------------------------------------

		protected TService Service
		{
			get { return _service; }
		}

		// -------------------------------------------

		public int Timeout
		{
			get { return _timeout; }
			set { _timeout = value; }
		}

		// -------------------------------------------

		public void Execute()
		{
			int oldTimeout = Service.Timeout;
			Service.Timeout = _timeout;

			try
			{
				DoExecute();
			}
			finally
			{
				// This is done in finally, so a DoExecute that throws still leaves the shared
				// service with its earlier timeout.
				_service.Timeout = oldTimeout;
			}
		}

		protected abstract void DoExecute();

		// -------------------------------------------
	}
}
