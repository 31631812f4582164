/*
 * Sends add-in manager log output to a controller object supplied through Connect, falling back to
 * Trace. Every method shares one static controller reference, which Connect sets and Disconnect
 * clears. While it is null, LogMessage drops messages and both LogError overloads write to Trace.
 * An exception thrown by the controller is caught and traced with the message, not passed to the
 * caller.
 */
using System;
using System.Diagnostics;

namespace Zendelor.AddIn.AddInManager
{
    internal static class Logging
    {
        #region Enum ELogLevel
        /// <summary>
        /// Cast by number into ELogMsgCategory, so Debug reaches the controller as category value
        /// 1024.
        /// </summary>
        public enum ELogLevel
        {
            Debug = 1024,
            Debug2 = 2048,
            Debug3 = 4096
        }
        #endregion

        #region Members
        private static Zendelor.DCore.Interop.ControllerClass m_Controller;
        #endregion

        #region Construction
        static Logging()
        {
            m_Controller = null;
        }
        #endregion

        #region Public Methods
        public static void Connect(Zendelor.DCore.Interop.ControllerClass Controller)
        {
            // A later Connect replaces the earlier controller for all callers.
            m_Controller = Controller;
        }

        public static void Disconnect()
        {
            m_Controller = null;
        }

        internal static void LogMessage(ELogLevel LogLevel, string message)
        {
            // Unlike LogError, nothing reaches Trace when no controller is connected.
            if (m_Controller == null)
                return;
            try
            {
                // Always sends the fixed source name with an empty function name.
                m_Controller.LogMessage(Zendelor.DCore.Interop.ELogMsgSource.elmsDVSTAAddInManager,
                                             (Zendelor.DCore.Interop.ELogMsgCategory)LogLevel,
                                             "DVSTAAddInManager",
                                             "",
                                             message);
            }
            catch (Exception e)
            {
                System.Diagnostics.Trace.WriteLine(@"VSTA:LogMessage::Could not log message: """ + message + @"""" + System.Environment.NewLine + "Reason: " + e.Message);
            }
        }

        internal static void LogError(string fName, string message)
        {
            if (m_Controller == null)
            {
                Trace.WriteLine(message);
                return;
            }
            try
            {
                m_Controller.LogMessage(Zendelor.DCore.Interop.ELogMsgSource.elmsDVSTAAddInManager,
                                             Zendelor.DCore.Interop.ELogMsgCategory.ecoError,
                                             "DVSTAAddInManager",
                                             fName,
                                             message);
            }
            catch (Exception ex)
            {
                Trace.WriteLine(@"VSTA:LogMessage::Could not log message: """ + message + @""""
                                    + System.Environment.NewLine + "Reason: " + ex.Message);
            }
        }


        internal static void LogError(string fName, Exception ex)
        {
            if (m_Controller == null)
            {
                // Without a controller only the message is traced, without the stack trace.
                Trace.WriteLine(ex.Message);
                return;
            }
            // Only the first inner exception's message and stack trace follow the outer message;
            // the outer stack trace and deeper inner exceptions are left out.
            if (ex.InnerException != null)
            {
                string message = ex.Message + System.Environment.NewLine;
                Exception iex = ex.InnerException;
                message += "InnerException: " + System.Environment.NewLine
                           + iex.Message + System.Environment.NewLine
                           + "Stacktrace: " + System.Environment.NewLine
                           + iex.StackTrace + System.Environment.NewLine;

                LogError(fName, message);
                return;
            }
            LogError(fName, ex.Message + System.Environment.NewLine
                     + "Stacktrace: " + System.Environment.NewLine
                     + ex.StackTrace);
        }
        #endregion
    }
}
