/*
 * Holds the controller, runner and batch name in static fields and sends all log text through one
 * method. Every level helper ends in SendLogMessage, which always writes to the trace and adds a
 * controller log entry only while a controller is set and attached. BatchList wraps a list of
 * BatchListItem records; each record pairs an id and a display name with an ESTATE value.
 */
using System;
using System.Collections.Generic;
using Zendelor.DCore.Interop;
using Zendelor.Import.Interop;

namespace BRAROZO.X4D.Import.Common
{
    /// <summary>
    /// State shared by the import worker, its runners and the script objects.
    /// </summary>
    public static class Globals
    {
        /// <summary>
        /// Import.OnWorkersController overwrites this field with the worker's controller when a
        /// call arrives from another application domain, so logging and batch calls use whatever is
        /// stored here when they run.
        /// </summary>
        public static Controller mController;
        public static IRunner CurrentRunner;
        public static string CurrentBatchName;
    }

    /// <summary>
    /// Writes the worker's messages to the DCore log of the attached controller (and to the trace).
    /// The error helpers return what their callers hand back: an import result or null.
    /// </summary>
    public static class Logging
    {
        public static void SendLogMessage(string Message, ELogMsgCategory Category, string Function)
        {
            System.Diagnostics.Trace.WriteLine(Category + ": " + Message);
            // Any exception from the controller log is swallowed, so logging never fails its
            // caller. The trace line above is written first and stays either way.
            try
            {
                if (Globals.mController != null && Globals.mController.IsAttached)
                    Globals.mController.LogMessage(ELogMsgSource.Import, Category, "Import", Function, Message);
            }
            catch (Exception) { }
        }

        public static void LogDebug(string Message) { SendLogMessage(Message, ELogMsgCategory.DEBUG, "Debug"); }
        public static void LogAlways(string Message) { SendLogMessage(Message, ELogMsgCategory.Normal, "Info"); }
        public static void LogWarning(string Message) { SendLogMessage(Message, ELogMsgCategory.Warning, "Warning"); }
        public static void LogError(string Message) { SendLogMessage(Message, ELogMsgCategory.Error, "Error"); }
        /// <summary>
        /// Puts the stack trace on the line after the message, inside a single error entry.
        /// </summary>
        public static void LogError(Exception e) { LogError(e.Message + Environment.NewLine + e.StackTrace); }

        /// <summary>
        /// Each of these four logs the message as an error and returns the value its caller hands
        /// back. ImportError returns IMPORTSCRIPT_ERROR, ImportFailed returns IMPORTSCRIPT_FAILED,
        /// NullError returns null, and ErrorReturningObject returns the Result it was given.
        /// </summary>
        public static EIMPORTSCRIPTRESULT ImportError(string Message) { LogError(Message); return EIMPORTSCRIPTRESULT.IMPORTSCRIPT_ERROR; }
        public static EIMPORTSCRIPTRESULT ImportFailed(string Message) { LogError(Message); return EIMPORTSCRIPTRESULT.IMPORTSCRIPT_FAILED; }
        public static object NullError(string Message) { LogError(Message); return null; }
        public static object ErrorReturningObject(string Message, object Result) { LogError(Message); return Result; }

        public static void LogEnvironmentInformation()
        {
            LogAlways("Machine " + Environment.MachineName + ", OS " + Environment.OSVersion + ", CLR " + Environment.Version + ", 64 bit " + Environment.Is64BitProcess
                + ", directory " + Environment.CurrentDirectory);
        }
    }

    /// <summary>
    /// The batches of the import channels with their states (as the script-side list of the AddIn, over ESTATE).
    /// </summary>
    public class BatchList
    {
        private List<BatchListItem> m_List = new List<BatchListItem>();

        public BatchListItem this[int Index] { get { return m_List[Index]; } }
        public int Count { get { return m_List.Count; } }

        /// <summary>
        /// Returns the appended item so the caller can go on changing its state. Ids are not
        /// checked, so the same id can be added twice.
        /// </summary>
        public BatchListItem AddNewItem(string Id, string DisplayName, ESTATE State)
        {
            BatchListItem item = new BatchListItem(Id, DisplayName, State);
            m_List.Add(item);
            return item;
        }

        public void RemoveAt(int Index) { m_List.RemoveAt(Index); }
        public void Clear() { m_List.Clear(); }
        public List<BatchListItem>.Enumerator GetEnumerator() { return m_List.GetEnumerator(); }
    }

    public class BatchListItem
    {
        public BatchListItem(string Id, string DisplayName, ESTATE State)
        {
            this.Id = Id;
            this.DisplayName = DisplayName;
            this.State = State;
        }

        /// <summary>
        /// Gives empty strings and eImpNoState.
        /// </summary>
        public BatchListItem() : this(string.Empty, string.Empty, ESTATE.eImpNoState) { }

        public string Id { get; set; }
        public string DisplayName { get; set; }
        public ESTATE State { get; set; }

        /// <summary>
        /// Joins the three fields with the delimiter and writes the state as its integer. For
        /// example, id B1, name Scan, a state of value 2 and delimiter ";" give "B1;Scan;2".
        /// </summary>
        public string ToString(string delimiter) { return Id + delimiter + DisplayName + delimiter + Convert.ToInt32(State); }
    }
}
