/*
 * Writes a per-document debug log for the context engine. Logging turns on only when Connect has
 * supplied a Controller and the ContextDebugPath environment variable names a folder. Reset works
 * out the file name from client, batch and document, and Log appends timestamped lines to it. All
 * state is static and shared by every caller, and the write methods do nothing while NoLog is set.
 */
using Zendelor.DCore.Interop;
using System;
using System.IO;

namespace DContextEngine
{
    //***************************************************************
    // Logger
    //***************************************************************    
    public static class Logger
    {
        /// <summary>
        /// Path kept from the last successful Reset; a later failed Reset leaves it set but turns
        /// logging off.
        /// </summary>
        static private string LogFile = null;
        static private bool NoLog = true;
        static private Controller Core;

        static public void Connect(Controller AppObject)
        {
            Core = AppObject;
        }

        /// <summary>
        /// NoLog is set first, so any early return or exception leaves logging off.
        /// </summary>
        static public void Reset(SuperDoc DocSuper)
        {
            NoLog = true;
            try
            {
                if (Core == null) return; //AppObject was not initialized, no log file wanted

                //Get file
                string BatchId = null;
                string Client = null;

                // Without a current job the component role serves as both batch id and client;
                // otherwise the batch comes from the document's user property.
                if (Core.CurrentJob == null)
                {
                    BatchId = Core.ComponentRole;
                    Client = BatchId;
                }
                else
                {
                    var CurrentSuperDoc = Core.CurrentJob.SuperDoc;
                    BatchId = (string)CurrentSuperDoc.get_UserProperty("BatchId");
                    Client = Core.Config.ClientName;
                }
                string DocumentId = "";
                
                if (DocSuper != null) DocumentId = Path.GetFileNameWithoutExtension(DocSuper.Id);
                if (Client == null || Client.Length == 0) Client = Core.Config.CID.Control.Client;

                //Link file with server-path and client-id
                string BasePath = System.Environment.GetEnvironmentVariable("ContextDebugPath");
                if (BasePath == null || BasePath.Length == 0) return; //No path given, no log wanted

                //Make sure path exists
                if (!Directory.Exists(BasePath)) Directory.CreateDirectory(BasePath);
                // Characters are replaced to make the names usable in a file name.
                Client = Client.Replace(':', '_');
                BatchId = BatchId.Replace(':', '_').Replace('#', '_').Replace('\\', '_').Replace('-', '_').Replace(' ', '_');

                LogFile = Path.Combine(BasePath, Client) + "." + BatchId + "." + DocumentId + ".Log";
                // Example: client "C", batch "B" and no document give "C.B..Log", which collapses
                // to "C.B.Log".
                LogFile = LogFile.Replace("..", ".");
                NoLog = false;
            }
            catch
            {
                NoLog = true;
            }
        }

        /// <summary>
        /// This overload needs no Controller. When the environment variable is missing it returns
        /// without touching the current state, unlike the document overload.
        /// </summary>
        static internal void Reset(string FileName)
        {
            //Link file with server-path and client-id
            string BasePath = System.Environment.GetEnvironmentVariable("ContextDebugPath");
            if (BasePath == null || BasePath.Length == 0) return; //No path given, no log wanted

            LogFile = Path.Combine(BasePath, FileName);
            NoLog = false;
        }

        /// <summary>
        /// Resets on every search field, so each field's entries go to the file of the given
        /// document.
        /// </summary>
        static public void StartSearchField(CSearchField SF, SuperDoc DocSuper)
        {
            Reset(DocSuper);
            if (NoLog) return;
            string msg = "SearchField " + SF.TargetField + " with KeyRegExp " + SF.KeyMatchParams.RegExp + " Table " + SF.KeyMatchParams.Table + " Column " + SF.KeyMatchParams.Column + "\r\n";
            Log(msg);

            if (!SF.bKeySearchOnly)
                Log("Search value with KeyRegExp " + SF.ValueMatchParams.RegExp + " Table " + SF.ValueMatchParams.Table + " Column " + SF.ValueMatchParams.Column + "\r\n");
        }

        static public void FoundKey(string KeyValue)
        {
            if (NoLog) return;
            Log("Key found: " + KeyValue + "\r\n");
        }
        static public void FoundAdditionalKey(string KeyValue)
        {
            if (NoLog) return;
            Log("Additional Key found: " + KeyValue + "\r\n");
        }

        static public void Log(string Message)
        {
            if (NoLog) return;
            // DateTime.Now is formatted with the sortable "u" pattern as it is, without conversion
            // to UTC. AppendAllText opens the file, creating it if needed, on each call.
            string timestamp = DateTime.Now.ToString("u") + ":\t";
            File.AppendAllText(LogFile, timestamp + Message+"\r\n");
        }

    }
    //***************************************************************
    // Logger
    //***************************************************************
}
