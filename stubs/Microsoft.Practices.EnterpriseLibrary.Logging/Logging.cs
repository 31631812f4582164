// Stand-in for the Enterprise Library's logging block (Logger, LogEntry, formatters, custom trace listeners)
// and its exception-handling block (ExceptionPolicy): log entries go to System.Diagnostics.Trace.
using System;
using System.Collections.Generic;
using System.Diagnostics;

namespace Microsoft.Practices.EnterpriseLibrary.Logging
{
    public class LogEntry
    {
        public object Message { get; set; }
        public ICollection<string> Categories { get; set; } = new List<string>();
        public int Priority { get; set; } = -1;
        public int EventId { get; set; }
        public TraceEventType Severity { get; set; } = TraceEventType.Information;
        public DateTime TimeStamp { get; set; } = DateTime.Now;
        public IDictionary<string, object> ExtendedProperties { get; set; } = new Dictionary<string, object>();
        public override string ToString() => TimeStamp.ToString("s") + " " + Severity + " [" + string.Join(",", Categories) + "] " + Message;
    }

    public static class Logger
    {
        public static bool IsLoggingEnabled() => Trace.Listeners.Count > 0;
        public static void Write(object message) => Write(message, "General");
        public static void Write(object message, string category) => Write(new LogEntry { Message = message, Categories = { category } });
        public static void Write(object message, string category, IDictionary<string, object> properties)
            => Write(new LogEntry { Message = message, Categories = { category }, ExtendedProperties = properties });
        public static void Write(object message, string category, int priority, int eventId, TraceEventType severity)
            => Write(new LogEntry { Message = message, Categories = { category }, Priority = priority, EventId = eventId, Severity = severity });
        /// <summary>
        /// Entries go straight to Trace.WriteLine as one line, whereas Enterprise Library routes
        /// them through its configured category filters, listeners and formatters.
        /// </summary>
        public static void Write(LogEntry entry) => Trace.WriteLine(entry.ToString());
    }
}

namespace Microsoft.Practices.EnterpriseLibrary.Logging.Formatters
{
    public interface ILogFormatter { string Format(LogEntry log); }
}

namespace Microsoft.Practices.EnterpriseLibrary.Logging.TraceListeners
{
    public abstract class CustomTraceListener : TraceListener
    {
        public Formatters.ILogFormatter Formatter { get; set; }
    }
}

namespace Microsoft.Practices.EnterpriseLibrary.Logging.Configuration
{
    public class CustomTraceListenerData { }
}

namespace Microsoft.Practices.EnterpriseLibrary.Common.Configuration
{
    [AttributeUsage(AttributeTargets.Class)]
    public class ConfigurationElementTypeAttribute : Attribute
    {
        public ConfigurationElementTypeAttribute(Type configurationType) { ConfigurationType = configurationType; }
        public Type ConfigurationType { get; }
    }
}

namespace Microsoft.Practices.EnterpriseLibrary.ExceptionHandling
{
    public static class ExceptionPolicy
    {
        /// <summary>No policy handlers are configured here: the exception is logged and the caller told to rethrow.</summary>
        public static bool HandleException(Exception exceptionToHandle, string policyName)
        {
            if (exceptionToHandle == null) throw new ArgumentNullException(nameof(exceptionToHandle));
            // Any policy name is accepted here: the exception is only logged and true is returned,
            // whereas Enterprise Library runs the named configured policy and fails on a name it
            // has no policy for.
            Logging.Logger.Write(policyName + ": " + exceptionToHandle, "Exceptions", 0, 0, TraceEventType.Error);
            return true;
        }
    }
}
