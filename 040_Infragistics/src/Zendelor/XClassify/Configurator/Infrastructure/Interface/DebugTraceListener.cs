/*
 * Enterprise Library custom trace listener, configured through CustomTraceListenerData, that
 * forwards each logged entry to System.Diagnostics.Trace, so the output reaches the listeners
 * registered with Trace.
 */
using System.Diagnostics;
using Microsoft.Practices.EnterpriseLibrary.Logging;
using Microsoft.Practices.EnterpriseLibrary.Logging.TraceListeners;
using Microsoft.Practices.EnterpriseLibrary.Logging.Formatters;
using Microsoft.Practices.EnterpriseLibrary.Logging.Configuration;
using Microsoft.Practices.EnterpriseLibrary.Common.Configuration;


namespace Zendelor.XClassify.Configurator.Infrastructure.Interface
{
	/// <summary>
	/// Relays a logging message to the trace listeners.
	/// </summary>
	[ConfigurationElementType(typeof(CustomTraceListenerData))]
	public class DebugTraceListener: CustomTraceListener
	{
		public override void TraceData(TraceEventCache eventCache, string source, TraceEventType eventType, int id, object data)
		{
			// A LogEntry is formatted by the configured formatter when one is set; any other data,
			// or a LogEntry without a formatter, is written through its ToString.
			if (data is LogEntry && Formatter != null)
				WriteLine(Formatter.Format(data as LogEntry));
      else
			  WriteLine(data.ToString());
		
		}

		public override void Write(string message)
		{
				Trace.WriteLine(message);
		}

		public override void WriteLine(string message)
		{
				Trace.WriteLine(message);
		}

	}
}
