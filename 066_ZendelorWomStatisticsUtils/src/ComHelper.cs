/*
 * Exposes statistics operations to COM clients through IComHelper, and each call forwards to a new
 * Helper object that is disposed as soon as the call returns, so no state is kept between calls.
 * Around each forward, the entry point writes a trace line naming the operation. Any exception
 * from Helper is caught and turned by buildComException into a COMException whose message starts
 * with the operation name, so COM callers get a failure HRESULT with readable text. Tracing goes
 * two ways: Trace.WriteLine, which only shows up through configured listeners, and
 * OutputDebugString, which reaches an attached debugger directly.
 */
using System;
using System.Diagnostics;
using System.Runtime.InteropServices;
using Zendelor.DCID.Interop;
using Zendelor.DCore.Interop;
using Zendelor.WOM.Interop;
using Zendelor.WOMC.Interop;
using Document = Zendelor.WOMC.Interop.Document;

namespace Zendelor.WomStatistics.Utils
{
    /// <summary>
    /// The fixed Guid and ProgId let COM clients create the class by CLSID or by name.
    /// ClassInterfaceType.None generates no automatic class interface, so COM callers can reach the
    /// class only through IComHelper.
    /// </summary>
    [Guid("3ef8c60d-f73a-4353-85cf-27a90496d30b")]
    [ClassInterface(ClassInterfaceType.None)]
    [ProgId("Zendelor.WomStatistics.ComHelper")]
    public class ComHelper : IComHelper
    {
        private const string csTitle = "WomStatistics.ComHelper";

        /// <summary>
        /// Win32 call that sends text straight to an attached debugger or debug viewer, without
        /// going through any .NET trace listener configuration.
        /// </summary>
        [DllImport("kernel32.dll", EntryPoint = "OutputDebugString")]
        private static extern void OutputDebugString(string lpOutputString);

        /// <summary>
        /// The constructor logs through safeTrace rather than Trace, so its output does not depend
        /// on listeners. The assembly path and full name show which copy of the assembly COM
        /// actually loaded.
        /// </summary>
        public ComHelper()
        {
            safeTrace("ctor", string.Empty);
            safeTrace("ctor", "assembly=" + this.GetType().Assembly.Location + " fullname=" + this.GetType().Assembly.FullName);
        }

        /// <summary>
        /// Unlike the other members, this one has no try/catch, so an exception from Helper reaches
        /// the COM caller unwrapped and without the method-name prefix.
        /// </summary>
        bool IComHelper.SupportsFeature(SupportedFeature feature)
        {
            using (Helper helper = new Helper())
                return helper.SupportsFeature(feature);
        }

        /*---------------------------------------------------------------------------*/

        bool IComHelper.StatisticsEnabled(int womConnectionId)
        {
            // The pattern used in every following member: trace, create a Helper for this call
            // only, forward, and let the using block dispose it even when the call throws.
            try
            {
                trace("StatisticsEnabled", "womConnectionId={0}", womConnectionId);

                using (Helper helper = new Helper())
                {
                    return helper.StatisticsEnabled(womConnectionId);
                }
            }
            catch (Exception ex)
            {
                // Throws the new exception returned by buildComException, so the caller sees a
                // COMException rather than the original exception type.
                throw this.buildComException("StatisticsEnabled", ex);
            }
        }

        /*---------------------------------------------------------------------------*/

        void IComHelper.RegisterBatchContext(int womConnectionId, Document dcbatch, string client, string cfg)
        {
            try
            {
                trace("RegisterBatchContext", "womConnectionId={0}", womConnectionId);

                using (Helper helper = new Helper())
                {
                    helper.RegisterBatchContext(womConnectionId, dcbatch, client, cfg);
                }
            }
            catch (Exception ex)
            {
                throw this.buildComException("RegisterBatchContext", ex);
            }
        }

        /// <summary>
        /// Id-based variant: it passes a batch id and name instead of a Document and calls the
        /// Helper.RegisterBatchContext overload that takes these values.
        /// </summary>
        void IComHelper.RegisterBatchContext2(int womConnectionId, int batchId, string client, string cfg, string batchName)
        {
            try
            {
                trace("RegisterBatchContext2", "womConnectionId={0}", womConnectionId);

                using (Helper helper = new Helper())
                {
                    helper.RegisterBatchContext(womConnectionId, batchId, client, cfg, batchName);
                }
            }
            catch (Exception ex)
            {
                throw this.buildComException("RegisterBatchContext2", ex);
            }
        }

        /*---------------------------------------------------------------------------*/

        void IComHelper.RegisterDocContext(int womConnectionId, Document doc, int batchId, int unitId)
        {
            try
            {
                trace("RegisterDocContext", "womConnectionId={0}", womConnectionId);

                using (Helper helper = new Helper())
                {
                    helper.RegisterDocContext(womConnectionId, doc, batchId, unitId);
                }
            }
            catch (Exception ex)
            {
                throw this.buildComException("RegisterDocContext", ex);
            }
        }

        /// <summary>
        /// Takes a document id and birthDate as values instead of a Document object, then forwards
        /// to the matching Helper overload.
        /// </summary>
        void IComHelper.RegisterDocContext2(int womConnectionId, int docId, double birthDate, int batchId, int unitId)
        {
            try
            {
                trace("RegisterDocContext2", "womConnectionId={0}", womConnectionId);

                using (Helper helper = new Helper())
                {
                    helper.RegisterDocContext(womConnectionId, docId, birthDate, batchId, unitId);
                }
            }
            catch (Exception ex)
            {
                throw this.buildComException("RegisterDocContext2", ex);
            }
        }

        /*---------------------------------------------------------------------------*/

        void IComHelper.RegisterUnitContext(int womConnectionId, Document unit, int batchId)
        {
            try
            {
                trace("RegisterUnitContext", "womConnectionId={0}", womConnectionId);

                using (Helper helper = new Helper())
                {
                    helper.RegisterUnitContext(womConnectionId, unit, batchId);
                }
            }
            catch (Exception ex)
            {
                throw this.buildComException("RegisterUnitContext", ex);
            }
        }

        void IComHelper.RegisterUnitContext2(int womConnectionId, int unitId, double birthDate, int batchId)
        {
            try
            {
                trace("RegisterUnitContext2", "womConnectionId={0}", womConnectionId);

                using (Helper helper = new Helper())
                {
                    helper.RegisterUnitContext(womConnectionId, unitId, birthDate, batchId);
                }
            }
            catch (Exception ex)
            {
                throw this.buildComException("RegisterUnitContext2", ex);
            }
        }


        /*---------------------------------------------------------------------------*/

        void IComHelper.RegisterDocTreeAsTrashed(int womConnectionId, int batchId, string client, string cfg, bool trashed)
        {
            try
            {
                trace("RegisterDocTreeAsTrashed", "womConnectionId={0}", womConnectionId);

                using (Helper helper = new Helper())
                {
                    helper.RegisterDocTreeAsTrashed(womConnectionId, batchId, client, cfg, trashed);
                }
            }
            catch (Exception ex)
            {
                throw this.buildComException("RegisterDocTreeAsTrashed", ex);
            }
        }

        /*---------------------------------------------------------------------------*/

        void IComHelper.RegisterSuperDocStateChange(int womConnectionId, Document womDoc, int batchId)
        {
            try
            {
                trace("RegisterSuperDocStateChange", "womConnectionId={0}", womConnectionId);

                using (Helper helper = new Helper())
                {
                    helper.RegisterSuperDocStateChange(womConnectionId, womDoc, batchId);
                }
            }
            catch (Exception ex)
            {
                throw this.buildComException("RegisterSuperDocStateChange", ex);
            }
        }

        /// <summary>
        /// Same as RegisterSuperDocStateChange, except the caller supplies the EStatisticsDocState
        /// explicitly.
        /// </summary>
        void IComHelper.RegisterSuperDocStateChange2(int womConnectionId, Document womDoc, int batchId, EStatisticsDocState statDocState)
        {
            try
            {
                trace("RegisterSuperDocStateChange2", "womConnectionId={0}", womConnectionId);

                using (Helper helper = new Helper())
                {
                    helper.RegisterSuperDocStateChange(womConnectionId, womDoc, batchId, statDocState);
                }
            }
            catch (Exception ex)
            {
                throw this.buildComException("RegisterSuperDocStateChange2", ex);
            }
        }

        /*---------------------------------------------------------------------------*/

        void IComHelper.RegisterWorkflowAction(int womConnectionId, string queueName, Document dcbatch, int jobId,
                                               JobType jobType, int jobCommand, int jobResult, int jobPriority, string jobComment)
        {
            try
            {
                trace("RegisterWorkflowAction", "womConnectionId={0}", womConnectionId);

                using (Helper helper = new Helper())
                {
                    helper.RegisterWorkflowAction(womConnectionId, queueName, dcbatch, jobId, jobType,
                                                  jobCommand, jobResult, jobPriority, jobComment);
                }
            }
            catch (Exception ex)
            {
                throw this.buildComException("RegisterWorkflowAction", ex);
            }
        }


        /*---------------------------------------------------------------------------*/
        /* CID management                                                            */

        bool IComHelper.IsStatisticsSuppressedByCID(object oCID)
        {
            try
            {
                trace("IsStatisticsSuppressedByCID", "");
                // The 'as' cast turns any object that is not a CID, including null, into null
                // without throwing, and Helper receives that null.
                using (var helper = new Helper())
                    return helper.IsStatisticsSuppressedByCID(oCID as CID);
            }
            catch (Exception ex)
            {
                throw this.buildComException("IsStatisticsSuppressedByCID", ex);
            }
        }

        void IComHelper.RegisterConfiguration(int womConnectionId, object oCID)
        {
            try
            {
                trace("RegisterConfiguration", "");
                // The same 'as CID' rule applies here: a non-CID argument reaches Helper as null.
                using (var helper = new Helper())
                    helper.RegisterConfiguration(womConnectionId, oCID as CID);
            }
            catch (Exception ex)
            {
                throw this.buildComException("RegisterConfiguration", ex);
            }
        }

        /*---------------------------------------------------------------------------*/
        /* Module management                                                         */

        string IComHelper.RegisterModule(int flags, string moduleName, string moduleVersion)
        {
            try
            {
                trace("RegisterModule", moduleName);

                using (var helper = new Helper())
                {
                    // flags selects how moduleVersion is read: 0 means a Base64 string, 1 means
                    // the version is ignored and null is passed. Any other value is rejected.
                    if (flags == 0)
                    {
                        // Base64 text is decoded to bytes before the call. A null or malformed
                        // string throws inside the try, so it comes back to the caller as a
                        // COMException prefixed "RegisterModule: ".
                        return helper.RegisterModule(flags, moduleName, Convert.FromBase64String(moduleVersion));
                    }
                    if (flags == 1)
                    {
                        return helper.RegisterModule(flags, moduleName, null);
                    }
                    // Thrown inside the try, so flags=2 reaches the caller as a COMException whose
                    // message starts with "RegisterModule: System.InvalidOperationException:
                    // unknown flags=2".
                    throw new InvalidOperationException("unknown flags=" + flags.ToString());
                }
            }
            catch (Exception ex)
            {
                throw this.buildComException("RegisterModule", ex);
            }
        }

        /// <summary>
        /// Unlike RegisterModule, this writes no trace line and passes moduleVersion through as a
        /// string without decoding it, whatever flags holds.
        /// </summary>
        object IComHelper.CreateInstance(int flags, string moduleName, string moduleVersion)
        {
            try
            {
                using (var helper = new Helper())
                {
                    return helper.CreateInstance(flags, moduleName, moduleVersion);
                }
            }
            catch (Exception ex)
            {
                throw this.buildComException("RegisterModule", ex);
            }
        }

        /*---------------------------------------------------------------------------*/

        #region Funktionen für Tracing

        [Conditional("DEBUG")]
        private void debugTrace(string source, string message)
        {
            safeTrace(source, message);
        }

        /// <summary>
        /// The trace overloads use Trace.WriteLine, so their output appears only where a trace
        /// listener is configured. Each line is prefixed with the full class path.
        /// </summary>
        internal void trace(string csSource)
        {
            Trace.WriteLine(
                "Zendelor.WomStatistics.ComHelper::" + csSource);
        }

        internal void trace(string csSource, string message)
        {
            Trace.WriteLine(
                "Zendelor.WomStatistics.ComHelper::" + csSource + ": " + message);
        }


        /// <summary>
        /// string.Format throws if format contains unmatched braces. Inside the public members that
        /// throw is caught and wrapped like any Helper failure.
        /// </summary>
        private void trace(string source, string format, params object[] args)
        {
            string s = string.Format(format, args);

            Trace.WriteLine(
                "Zendelor.WomStatistics.ComHelper::" + source + ": " + s);
        }

        /// <summary>
        /// Writes the exception to both sinks: OutputDebugString through safeTraceException, then
        /// Trace.
        /// </summary>
        internal void traceException(string csSource, Exception exc)
        {
            safeTraceException(csSource, exc);

            Trace.WriteLine(
                "Zendelor.WomStatistics.ComHelper::" + csSource + ": exception caught " +
                exc.ToString());
        }

        internal void traceException(string csSource, Exception exc, string message)
        {
            safeTraceException(csSource + ": " + message + ":", exc);

            Trace.WriteLine(
                "Zendelor.WomStatistics.ComHelper::" + csSource + ": " + message +
                ": exception caught " + exc.ToString());
        }

        #endregion

        /// <summary>
        /// Builds the exception for the caller to throw and does not throw it itself. It first
        /// traces the failing method and the message.
        /// </summary>
        private Exception buildComException(string methodName, Exception ex)
        {
            trace("buildComException", "exception occurs in {0}", methodName);
            trace("buildComException", "exception message {0}", ex.Message);

            // An existing COMException is re-created with a prefixed message, and the original is
            // not attached as InnerException.
            if (ex is COMException)
            {
                string message = ex.ToString();
                trace(methodName, "ERROR - exception occurs: {0}", message);
                return new COMException(methodName + ": " + message);
            }
            else
            {
                string message = ex.ToString();

                // Walks to the innermost exception and adds each inner Message on its own line
                // after the outer ToString(). Example: a wrapper around an IOException "disk full"
                // gives the wrapper's full text, then a newline, then "disk full".
                while (ex.InnerException != null)
                {
                    ex = ex.InnerException;
                    message += Environment.NewLine;
                    message += ex.Message;
                }

                trace(methodName, "ERROR - exception occurs: {0}", message);

                // ex now refers to the innermost exception, so that exception, not the outermost
                // one, becomes the InnerException of the result.
                return new COMException(methodName + ": " + message, ex);
            }
        }

        /// <summary>
        /// Static and independent of trace listeners, so it can be used from the constructor and
        /// from places where Trace output may not be set up.
        /// </summary>
        private static void safeTrace(string source, string message)
        {
            OutputDebugString("WomStatistics.ComHelper:: " + source + ": " + message + Environment.NewLine);
        }

        private static void safeTraceException(string source, Exception e)
        {
            // The exception text starts on a new line after "exception", using ToString() so the
            // stack trace is included.
            OutputDebugString("WomStatistics.ComHelper:: " + source + ": exception\r\n" + e.ToString() + Environment.NewLine);
        }
    }
    /* ComHelper { class } */
}
