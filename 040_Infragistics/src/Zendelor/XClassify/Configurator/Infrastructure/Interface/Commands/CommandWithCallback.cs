/*
 * A command whose DoExecute calls the service through DoCallService and passes the outcome to the
 * callback. On a normal return the callback gets true and the value. On an exception, once the
 * exception has gone to the "Default Policy" handler, the callback gets false and the type's
 * default value. All of this runs inside Command.Execute, under the command's timeout.
 */
using System;

namespace Zendelor.XClassify.Configurator.Infrastructure.Interface.Commands
{
	public abstract class CommandWithCallback<TService, TReturnType> : Command<TService> where TService : ISupportsTimeout
	{
		// -------------------------------------------

		public delegate void CallbackType(bool success, TReturnType returnValue);

		private CallbackType _callback;

		protected CommandWithCallback(TService service, int timeout, CallbackType callback)
			: base(service, timeout)
		{
			_callback = callback;
		}

		// -------------------------------------------

		protected sealed override void DoExecute()
		{
			bool noException = false;
			TReturnType returnValue = default(TReturnType);

			try
			{
				returnValue = DoCallService();
				noException = true;
			}
            catch (Exception exc)
            {
                ExceptionPolicy.HandleException(exc, "Default Policy");
                returnValue = default(TReturnType);
                noException = false;
            }

			_callback(noException, returnValue);
		}

		protected abstract TReturnType DoCallService();

	}
}
