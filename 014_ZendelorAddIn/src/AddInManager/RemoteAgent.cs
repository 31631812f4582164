using System;
using BRAROZO.X4D.AnalyzeEvents;
using Zendelor.AddIn;
using System.Diagnostics;

namespace Zendelor.AddIn.AddInManager
{
    /// <summary>
    /// Wraps calls of the global .Net script DataScript.dll from STA COM components.
    /// This calls only uses builtin types of the .NET framework like bool, string, arrays, ...
    /// 
    /// This way the called DataScript code doesn't need to be STA compliant and can
    /// create new threads.
    /// </summary>
    public class RemoteAgent : MarshalByRefObject
    {
        /// <summary>
        /// Each argument is a plain int, string or array, so the call can cross the remoting
        /// boundary and no enum or interop pointer type has to be marshalled from the STA caller.
        /// </summary>
        public int CallConstraint(int HandlerType, string DocumentName, string ConstraintName, long Result, string[] FieldNames, bool[] FieldType, long[][] FieldInPtr)
        {
            try
            {
                // The MobNET system marshals enums as ints. Cast the parameter back to the correct enum-type.
                EDataHandlerType eHandlerType = (EDataHandlerType)HandlerType;

                // The Result handle comes in as an Int64 and is turned into an IntPtr here. The
                // dispatcher's return value is cast back to int, so the caller only ever gets a
                // plain number.
                int nConstraintOut = (int)DataScriptDispatcher.FireConstraintIntPtr(eHandlerType, DocumentName, ConstraintName, new IntPtr(Result), FieldNames, FieldType, FieldInPtr);

                return nConstraintOut;
            }
            catch (Exception ex)
            {
                // rethrow quiet exception
                throw new Exception(CreateExceptionText(ex));
            }
        }

        /// <summary>
        /// Flattens an exception chain into one string: the outer message, one "InnerException:"
        /// line per nested message, and then the stack trace of the first inner exception only. For
        /// example, outer "A" with inner "B" with inner "B" gives "A", then "InnerException: B",
        /// then the stack trace of B.
        /// </summary>
        private static String CreateExceptionText(Exception ex)
        {
            // create ours own stack trace
            String stacktrace = ex.Message;
            String prevex = "";
            // iterate through the InnerException tree
            Exception e = ex.InnerException;
            String stackstr = "";
            // The walk stops early when an inner message equals the one just added, so a chain
            // that repeats the same message back to back is listed once.
            while (e != null)
            {
                if (prevex == e.Message)
                {
                    // exit we had this one already
                    e = null;
                }
                else
                {
                    stacktrace += Environment.NewLine + "InnerException: " + e.Message;
                    // Only the first inner exception's stack trace is kept. A top-level exception
                    // with no inner one still ends with the bare "" line.
                    if (String.IsNullOrEmpty(stackstr))
                        stackstr = "StackTrace: " + e.StackTrace;
                    prevex = e.Message;
                    // dive one level deeper
                    e = e.InnerException;
                }
            }
            stacktrace += Environment.NewLine + stackstr;
            return stacktrace;
        }

        /// <summary>
        /// HandlerType arrives as an int and must be a defined EDataHandlerType value for the cast
        /// to mean anything. Any int casts without error.
        /// </summary>
        public object CallDataEvent(int HandlerType, string EventName, string Identifier, object[] Parameters, string[] ParameterTypes)
        {
            try
            {
                // The MobNET system marshals enums as ints. Cast the parameter back to the correct enum-type.
                EDataHandlerType eHandlerType = (EDataHandlerType)HandlerType;

                return DataScriptDispatcher.FireDataScriptEventIntPtr(eHandlerType, EventName, Identifier, Parameters, ParameterTypes);

            }
            catch (Exception ex)
            {
                // rethrow quiet exception
                throw new Exception(CreateExceptionText(ex));
            }
        }

        /// <summary>
        /// Writes the full exception and every inner level to the Trace listeners, framed by
        /// separator lines. Nothing in this class calls it.
        /// </summary>
        private static void TraceException(Exception ex)
        {
            Trace.WriteLine("|=====================================");
            Trace.WriteLine(ex.ToString());
            // iterate through the InnerException tree
            Exception e = ex.InnerException;
            while (e != null)
            {
                Trace.WriteLine("-----------------------------------------\nInnerException: "
                    + e.GetType().Name + " " + e.Message + " \n{");
                Trace.WriteLine(e.StackTrace);
                Trace.WriteLine("\n}");
                // dive one level deeper
                e = e.InnerException;
            }
            Trace.WriteLine("|=====================================");
        }

        /// <summary>
        /// Passes straight through to the dispatcher, with no exception wrapping.
        /// </summary>
        public bool isBaseAppSet()
        {
            return DataScriptDispatcher.isBaseAppSet();
        }

        /// <summary>
        /// Fire a component event (e.g. if user changed a SuperDoc)
        /// </summary>
        /// <param name="EventName">The Name of the Event</param>
        /// <param name="Parameters">The list of parameters</param>
        /// <param name="ParameterTypes">For each parameter the parameter type</param>
        /// <returns>The execution result for variant types</returns>
        public object CallComponentEvent(string EventName, object[] Parameters, string[] ParameterTypes)
        {
            try
            {
                // Failures come back as a new plain Exception that carries only the text from
                // CreateExceptionText, so the caller sees a readable message instead of the
                // original exception type.
                return DataScriptDispatcher.FireComponentEventIntPtr(EventName, Parameters, ParameterTypes);
            }
            catch (Exception ex)
            {
                // rethrow quiet exception
                throw new Exception(CreateExceptionText(ex));
            }
        }

        /// <summary>
        /// Not wrapped, so any exception from the dispatcher reaches the caller unchanged.
        /// </summary>
        public string[] GetDataEvents()
        {
            return DataScriptDispatcher.GetDataScriptEvents();
        }
    }
}
