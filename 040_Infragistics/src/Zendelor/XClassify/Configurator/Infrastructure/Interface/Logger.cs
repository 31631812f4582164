using System.Collections.Generic;
using Microsoft.Practices.EnterpriseLibrary.Logging;
using System.Diagnostics;

namespace Zendelor.XClassify.Configurator.Infrastructure.Interface
{
	/// <summary>
	/// This class provides a single class to talk to the logging application block and
	/// hide the EntLib calls entirely.
	/// </summary>
	public static class Logger
	{
    /// <summary>
    /// Checks whether logging is enabled or not.
    /// </summary>
    public static bool IsLoggingEnabled()
    {
      // Every member simply forwards, so callers never reference the Enterprise Library Logger
      // type directly.
      return Microsoft.Practices.EnterpriseLibrary.Logging.Logger.IsLoggingEnabled();
    }


    /// <summary>
    /// Writes the message object to the log.
    /// </summary>
    /// <param name="message"> Message object to write.</param>
    public static void Write(object message)
    {
      Microsoft.Practices.EnterpriseLibrary.Logging.Logger.Write(message);
    }


    /// <summary>
    /// Writes the message object to the specified category in the log.
    /// </summary>
    /// <param name="message"> Message object to write.</param>
    /// <param name="category"> Category for the writing operation.</param>
    public static void Write(object message, string category)
    {
      Microsoft.Practices.EnterpriseLibrary.Logging.Logger.Write(message, category);
    }


    /// <summary>
    /// Writes the message object to the specified category in the log after adding the extra properties as extended properties.
    /// </summary>
    /// <param name="message"> Message object to write.</param>
    /// <param name="category"> Category for the writing operation.</param>
    /// <param name="properties">Extended properties to add to the log entry</param>
    public static void Write(object message, string category, IDictionary<string, object> properties)
    {
      // The properties end up as extended properties on the log entry.
      Microsoft.Practices.EnterpriseLibrary.Logging.Logger.Write(message, category, properties);
    }

    
    /// <summary>
    /// Writes the message object to the specified category with the specified priority in the log.
    /// </summary>
    /// <param name="message"> Message object to write.</param>
    /// <param name="category"> Category for the writing operation.</param>
    /// <param name="priority"> Priority for the log entry.</param>
    public static void Write(object message, string category, int priority, int eventId, TraceEventType severity)
    {
      // The eventId and severity are passed through unchanged to the log entry.
      Microsoft.Practices.EnterpriseLibrary.Logging.Logger.Write(message, category, priority, eventId, severity);
    }

	}
}
