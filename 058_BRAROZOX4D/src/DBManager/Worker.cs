/*
 * Runs a database-update worker on top of DCoreBase. After Connect, Initialize sets up a Tcl
 * interpreter, reads the masterdata root path and loads the client list. RunLoops then calls Loop
 * every five seconds, and each pass handles queued commands and the clients whose polling is due.
 * Update compiles one client's tables, either through Tcl scripts (Cat-DB-1) or through the
 * Glb/Database COM objects (Cat-DB-2), and reports progress through client parameters and queue
 * replies. Shared fields decide the path: _sRootPath picks the old or the new configuration
 * layout, _oCurrClient caches the selected client, _oQueueData holds the reply target, and _bBreak
 * stops every loop.
 */
#region Using Directives

using System;
using System.Collections.Generic;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Text;
using System.IO;
using System.Text.RegularExpressions;
using System.Diagnostics;
using System.Threading;

using BRAROZO.X4D.DBTools;
using static BRAROZO.X4D.DBTools.Xml;
using Document = BRAROZO.X4D.DBTools.Xml.Document;

using Zendelor.DCat.Interop;
using Zendelor.ComCat2.Interop;
using Zendelor.LibDGraph2.Interop;
using Zendelor.DCID.Interop;

#endregion

namespace BRAROZO.X4D.DBManager
{
    #region Worler class

    public partial class Worker : DCoreBase
    {
        #region CTOR/DTOR/members ***********************************************
        /// <summary>
        /// Copies the debug level, alive timeout and log mark from the command-line switches, and
        /// installs PreDisconnect as the hook the base class keeps in PreDisconnectFct. Any failure
        /// is logged and then rethrown, so no half-built Worker is returned.
        /// </summary>
        public Worker(string profile) : base(profile)
        {
            try
            {
                DebugLevel = Program.Switch.DebugLevel;
                AliveTimeout = Program.Switch.AliveTimeout;
                LogMark = Program.Switch.LogMark;
                PreDisconnectFct = new PreDisconnectDelegate(PreDisconnect);
            }
            catch (Exception ex)
            {
                LogError("Worker constructor", ex.Message);
                throw;
            }
        }
        /// <summary>
        /// _disposed makes CleanUp run at most once, however often Dispose is called. The base
        /// Dispose is still called every time.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            Utils.SafeTrace("Worker::Dispose", "internal");
            if (!_disposed)
            {
                _disposed = true;
                CleanUp();
            }
            base.Dispose(disposing);
        }
        /// <summary>
        /// Releases the Tcl interpreter COM object and sets the field to null, so a later Eval
        /// cannot reach a released object. The enter and leave lines are written only while
        /// connected, and every exception is swallowed so disposal never throws.
        /// </summary>
        private void CleanUp()
        {
            try
            {
                if (Connected)
                    LogDebug("CleanUp", "enter");
                if (_oTcl != null)
                {
                    Marshal.FinalReleaseComObject(_oTcl);
                    _oTcl = null;
                }
                if (Connected)
                    LogDebug("CleanUp", "leave");
            }
            catch { }
        }
        #endregion//CTOR/DTOR/memnbers

        #region Database engine configuration ***********************************
        /// <summary>
        /// Caches Utils.IsThisMachine per server name for NormalizePath, so each server is resolved
        /// once for the life of the worker. The dictionary is case-sensitive, so "SRV" and "srv"
        /// become separate entries.
        /// </summary>
        private Dictionary<string, bool> _oIsThisMachine = new Dictionary<string, bool>();
        #endregion//Database engine configuration

        #region implementation **************************************************

        /// <summary>
        /// Asks the Tcl interpreter for the Cat-DB-1 version and the Tcl version and writes one
        /// workflow line, for example "Cat-DB-1 compiler is X (tcl 8.6)". If cat_version fails, the
        /// Tcl version is still queried but not logged, because it is only appended to a non-empty
        /// text.
        /// </summary>
        private void LogVersionCat1()
        {
            try
            {
                string sVersion = Eval("cat_version");
                if (sVersion == null)
                {
                    LogError("LogVersionCat1", "getting cat_version failed");
                    sVersion = "";
                }
                else
                    sVersion = "Cat-DB-1 compiler is " + sVersion;
                string sTclVersion = Eval("set tcl_version");
                if (sTclVersion == null)
                    LogError("LogVersionCat1", "getting tcl_version failed");
                else if (sVersion != "")
                    sVersion += " (tcl " + sTclVersion + ")";
                if (sVersion != "")
                    LogWorkflow("LogVersionCat1", sVersion);
            }
            catch (Exception ex)
            {
                LogError("LogVersionCat1", ex);
            }
        }
        /// <summary>
        /// Reads the Cat-DB-2 version info as XML from a fresh Glb COM object. CatVersionStr is
        /// logged, and CatVersionBuild is parsed into _iCatVer, which stays unchanged if the text
        /// is not an integer.
        /// </summary>
        private void LogVersionCat2()
        {
            try
            {
                Glb oGlb = new GlbClass();
                if (oGlb == null)
                {
                    LogError("LogVersionCat2", "could not create Instace of DCAT2.Glb");
                    return;
                }
                string sInfo = (oGlb as IGlb).GetVersionInfo();
                Document oInfo = new Document();
                oInfo.LoadFromString(sInfo);
                // If the XML has no CatVersionStr child, reading oNode.Value throws. The catch
                // below logs it, and _iCatVer is then not read.
                Node oNode = oInfo.Root.GetChild("CatVersionStr");
                string sVersion = oNode.Value;
                if (!string.IsNullOrEmpty(sVersion))
                {
                    sVersion = "Cat-DB-2 compiler is " + sVersion;
                    LogWorkflow("LogVersionCat2", sVersion);
                }
                oNode = oInfo.Root.GetChild("CatVersionBuild");
                if (oNode != null)
                    int.TryParse(oNode.Value, out _iCatVer);
            }
            catch (Exception ex)
            {
                LogError("LogVersionCat2", ex);
            }
        }
        /// <summary>
        /// Strips trailing newlines so that a compiler line ending in "\n" is not logged with an
        /// extra empty line.
        /// </summary>
        private void LogFct(string sTxt)
        {
            sTxt = sTxt.TrimEnd('\n');
            LogDebug(null, sTxt);
        }
        /// <summary>
        /// The compiler's output callback (OutputFct): a null-terminated text handed on to LogFct.
        /// </summary>
        private unsafe void AuxLogFct(byte* sTxt)
        {
            if (sTxt != null)
                LogFct(Marshal.PtrToStringAnsi((IntPtr)sTxt));
        }
        /// <summary>
        /// Works out the log depth for a Cat-DB-2 compile from the DebugMask extended property, and
        /// registers or clears the compiler's output callback. Without a mask the depth is 7 and
        /// output goes to AuxLogFct. If the setup throws, the error is logged, _iCatVer is reset to
        /// 0 and the depth computed so far is still returned.
        /// </summary>
        private unsafe int InitLog()
        {
            int iLogDepth = 7;
            try
            {
                object oMask = GetExtendedProperty("DebugMask");
                bool bNoOutput = false;
                if (oMask != null)
                {
                    iLogDepth = (int)oMask;
                    // Only bits 0x400 and 0x800 of the mask are used. Mask 0x400 keeps output and
                    // gives depth 7. Mask 0x800 or 0xC00 gives depth 13. Mask 0x100 has neither
                    // bit, so the callback pointer is sent as zero and the depth is 7.
                    if ((iLogDepth & 0xC00) == 0)
                        bNoOutput = true;
                    if ((iLogDepth & 0x800) != 0)
                        iLogDepth = 13;
                    else
                        iLogDepth = 7;
                }
                Glb oGlb = new GlbClass();
                if (oGlb == null)
                    return iLogDepth;
                Config oConfig = (oGlb as IGlb).CreateConfig();
                // The delegate passed here is kept in _oOutputFct, so it stays alive while the
                // native side holds the pointer.
                IntPtr pOutputFct = bNoOutput ? IntPtr.Zero : Marshal.GetFunctionPointerForDelegate(_oOutputFct ?? (_oOutputFct = new OutputFct(AuxLogFct)));
                (oConfig as IConfig).CreateChildStr("OutputFctPtr", pOutputFct.ToString());
                (oGlb as IGlb).Eval("SetOutputFct", oConfig);
            }
            catch (Exception ex)
            {
                LogError("InitLog", ex);
                _iCatVer = 0;
            }
            return iLogDepth;
        }

        /// <summary>
        /// Runs the start-up steps in a fixed order: create the interpreter, log the Cat-DB-1
        /// version, load the dbm Tcl package, log the Cat-DB-2 version, open the private command
        /// queue, then resolve the share and read the clients. Any failing step returns false, and
        /// the caller leaves the worker unusable.
        /// </summary>
        internal bool Initialize()
        {
            try
            {
                LogDebug(LOG_ENTERLEAVE, "Initialize", "enter");
                LogWorkflow("Initialize", "DBManager version is " + AssemblyName.Version);

                _oTcl = new InterpClass();
                if (_oTcl == null)
                {
                    LogError("Initialize", "unable to initialize DCAT.Interp");
                    return false;
                }
                LogVersionCat1();

                // Eval returns null when the script fails. Every later Tcl command
                // (dbm_run_update, dbm_check_src and the path setters) depends on this package, so
                // the start-up stops here.
                if (Eval("cat_package dbm") == null)
                    return false;

                LogVersionCat2();

                // A result above zero is the queue id. Otherwise the worker still runs but only
                // polls. ExecQuery, ReceiveQueueData and SendInvaludValue skip their work when the
                // id is -1.
                _iListenQueueId = CreatePrivateQueue("Commands");
                if (_iListenQueueId > 0)
                    LogWorkflow("Initialize", "Listening on private queue " + _iListenQueueId.ToString());
                else
                    LogWorkflow("Initialize", "Private queues not supported");

                OnlyCatDB2 = Program.Switch.CatDB2;

                // Called with bVerbose true, so the share is read and normalized even if _sShare
                // already matches. Without a SloppyCvt switch this call can block until a valid
                // root path appears or a disconnect is requested.
                if (!SetShare("Initialize", true))
                    return false;

                if (!ReadClients())
                    return false;
                return true;
            }
            catch (System.Exception ex)
            {
                LogError("Initialize", ex);
                return false;
            }
            finally
            {
                LogDebug(LOG_ENTERLEAVE, "Initialize", "leave");
            }
        }
        /// <summary>
        /// Initialize runs only after the base connection succeeds, because every step in it uses
        /// the base-class session.
        /// </summary>
        public bool Connect()
        {
            if (base.Connect())
            {
                Assembly.GetExecutingAssembly();
                return Initialize();
            }
            else
                return false;
        }
        /// <summary>
        /// Runs before the base class disconnects. With the Echo switch set, it clears the
        /// ListenQueue global parameter that RunLoops published, so senders stop addressing this
        /// queue. Errors are logged or swallowed so that they never block the disconnect.
        /// </summary>
        private void PreDisconnect()
        {
            try
            {
                if (!Connected)
                    return;
                if (!Program.Switch.Echo)
                    return;

                try
                {
                    LogDebug("PreDisconnect", "enter");
                    if (Program.Switch.Echo)
                        SetGlobalParameter(GlbPar_ListenQueue, null);
                }
                catch (System.Exception ex)
                {
                    LogError("PreDisconnect", ex);
                }
                finally
                {
                    LogDebug("PreDisconnect", "leave");
                }
            }
            catch { }
        }
        /// <summary>
        /// With an empty name, every known client is updated. Otherwise only the named client is
        /// updated, and an unknown name returns false after GetClient has logged it.
        /// </summary>
        internal bool ExecBatch(string sClientName, bool bBuild)
        {
            try
            {
                LogDebug(LOG_ENTERLEAVE, "ExecBatch", "enter");
                if (string.IsNullOrEmpty(sClientName))
                {
                    bool bRes = true;
                    // &= does not short-circuit, so every client is updated even after one fails.
                    // The result is true only if all succeed, for example true, false, true gives
                    // false.
                    foreach (Client oClient in _oClients.Values)
                        bRes &= Update(oClient, bBuild);
                    return bRes;
                }
                else
                {
                    Client oClient = GetClient(sClientName, false);
                    if (oClient == null)
                        return false;
                    return Update(oClient, bBuild);
                }
            }
            catch (Exception ex)
            {
                LogError("ExecBatch", ex);
                return false;
            }
            finally
            {
                LogDebug(LOG_ENTERLEAVE, "ExecBatch", "leave");
            }
        }
        /// <summary>
        /// The main service loop. It clears the break flag, runs Loop until it returns false, and
        /// pauses five seconds between passes.
        /// </summary>
        internal void RunLoops()
        {
            try
            {
                LogDebug(LOG_ENTERLEAVE, "RunLoops", "enter");
                _bBreak = false;
                // With Echo set, the listen queue id is published as a global parameter for the
                // time the loop runs. The finally block clears it again, even when Loop throws.
                if (Program.Switch.Echo)
                    SetGlobalParameter(GlbPar_ListenQueue, _iListenQueueId.ToString());
                while (Loop(false))
                    Thread.Sleep(5000);
                _bBreak = false;
            }
            catch { }
            finally
            {
                if (Program.Switch.Echo)
                {
                    try { SetGlobalParameter(GlbPar_ListenQueue, null); }
                    catch { }
                }
                LogDebug(LOG_ENTERLEAVE, "RunLoops", "leave");
            }
        }
        /// <summary>
        /// One pass: refresh the client list, drain the command queue, re-read stale configurations
        /// of clients that are not polling, update the clients whose polling interval has passed,
        /// and write an alive line when the log has been quiet. A false result means stop: break,
        /// disconnect or a failed step. bRestart lets a caller clear an earlier Terminate.
        /// </summary>
        internal bool Loop(bool bRestart)
        {
            try
            {
                LogDebug(LOG_ENTERLEAVE, "Loop", "enter");
                if (bRestart)
                    _bBreak = false;

                if (_bBreak || DisconnectRequested())
                    return false;
                if (!ReadClients())
                    return false;

                if (!ExecQueries())
                    return false;

                foreach (Client oClient in _oClients.Values)
                {
                    if (oClient == null)
                        continue;

                    if (!oClient.Polling)
                    {
                        // A client that is not polling has its configuration re-read, gated by
                        // Utils.CheckDelay on LastConfigRead with 900. This can switch polling on,
                        // and the check just below then sees the new state within the same pass.
                        if (Utils.CheckDelay(ref oClient.LastConfigRead, 900))
                        {
                            if (!GetClientConfig(oClient, true))
                                LogWarning("Loop", "no valid configuration, client skipped");
                        }
                    }

                    if (!oClient.Polling)
                        continue;
                    // PollingInterval is in minutes. With an interval of 15 and a last update 10.5
                    // minutes ago the client is skipped, and at 15 minutes or later it is updated.
                    if (Utils.Since(oClient.LastUpdate).TotalMinutes < oClient.PollingInterval)
                        continue;

                    Update(oClient, false);
                    // Commands are drained again after each client update, because an update can
                    // take long. A Terminate or SetShare received meanwhile then stops the pass
                    // before the next client.
                    if (!ExecQueries())
                        return false;
                    if (DisconnectRequested())
                        return false;
                }

                // LastLog comes from the base class. With AliveTimeout 30 and no log line for 30
                // minutes, "still alive" is written, and that line also moves LastLog forward.
                if (AliveTimeout > 0)
                {
                    if (Utils.Since(LastLog).TotalMinutes >= AliveTimeout)
                    {
                        if (DisconnectRequested())
                            return false;
                        LogWorkflow("Loop", "still alive");
                    }
                }
                return true;
            }
            catch (Exception ex)
            {
                LogError("Loop", ex);
                return false;
            }
            finally
            {
                LogDebug(LOG_ENTERLEAVE, "Loop", "leave");
            }
        }
        /// <summary>
        /// Handles queued commands one by one until ExecQuery returns false, which also happens for
        /// an empty queue or a rejected message. The result is false only for a disconnect, an
        /// exception or _bBreak being set, for example by a Terminate command.
        /// </summary>
        private bool ExecQueries()
        {
            try
            {
                LogDebug(LOG_ENTERLEAVE, "ExecQueries", "enter");
                if (DisconnectRequested())
                    return false;
                while (ExecQuery())
                {
                    if (_bBreak || DisconnectRequested())
                        return false;
                }
                return _bBreak ? false : true;
            }
            catch (Exception ex)
            {
                LogError("ExecQueries", ex);
                return false;
            }
            finally
            {
                LogDebug(LOG_ENTERLEAVE, "ExecQueries", "leave");
            }
        }

        /// <summary>
        /// Sums the error counts in a compile summary, or returns -1 when the summary is the
        /// up-to-date message.
        /// </summary>
        private static int CountCompileErrors(string sCompRes)
        {
            int iRes = 0;
            // Matches the text built by UpToDateMsg, for example "client 'A' is up to date". The
            // -1 lets Update skip writing the InvalidRows parameter.
            if (Regex.IsMatch(sCompRes, "^client .* is up to date$"))
                return -1;
            // Every "(N errors)" group counts. "updated tables: A (2 errors) B (3 errors)" gives
            // 5, and a summary with no such group gives 0.
            string sPattern = @"\((?'N'\d+) errors\)";
            foreach (Match m in Regex.Matches(sCompRes, sPattern))
            {
                Group g = m.Groups["N"];
                if (g == null)
                    continue;
                string s = g.ToString();
                if (s == null)
                    continue;
                int i = 0;
                if (!int.TryParse(s, out i))
                    continue;
                iRes += i;
            }
            return iRes;
        }
        /// <summary>
        /// Runs one full update of a client. It announces the start, selects the client, re-reads
        /// its configuration and checks its paths, then compiles with Cat-DB-1 or Cat-DB-2. It
        /// records the error count and, if anything changed, the update time and counter. The
        /// finally block always reports done or failed and releases the client selection.
        /// </summary>
        private bool Update(Client oClient, bool bBuild)
        {
            int iClient = oClient.Id;
            bool bDone = false;
            try
            {
                LogDebug(1, "Update", "enter(Client=" + oClient.Name + (bBuild ? ",Rebuild)" : ")"));
                // State and LastCheck are written before the client is selected. A client whose
                // selection or configuration fails is therefore still stamped, and it then ends
                // with UpdateFailure.
                SendDoUpdate(oClient);
                LogDebug(2, "Update", "switching client");
                if (!SwitchClient(oClient))
                    return false;
                LogWorkflow("Update", "update " + ClientStr(oClient));
                // LastUpdate is set before the compile, so a failing client is not retried by Loop
                // until its polling interval has passed again.
                oClient.LastUpdate = DateTime.Now;
                LogDebug(2, "Update", "get client configuration");
                if (!GetClientConfig(oClient, false))
                {
                    LogWarning("Update", "could not get client config, client skipped");
                    return false;
                }
                LogDebug(2, "Update", "checking pathes");
                if (!ClientPathsOk("Update", oClient))
                {
                    LogWarning("Update", "pathes not ok, " + oClient + " skipped");
                    return false;
                }
                LogDebug(2, "Update", "checking layout");
                // The layout check runs the Tcl dbm_check_src and applies only to Cat-DB-1.
                // Cat-DB-2 reports missing files and columns itself, through GetCompileResult.
                if (!oClient.UseCatDB2 && !CheckLayout(oClient))
                {
                    LogWarning("Update", "layout not ok, " + oClient + " skipped");
                    return false;
                }

                LogWorkflow("Update", "source path is " + Utils.ToDos(SrcPath(oClient)));
                LogWorkflow("Update", "destination path is " + Utils.ToDos(DstPath(oClient)));
                LogWorkflow("Update", "temporary path is " + Utils.ToDos(TmpPath(oClient)));
                string sCompRes = null;
                if (oClient.UseCatDB2)
                {
                    LogWorkflow("Update", "updating " + oClient + " using Cat-DB-2");
                    sCompRes = RunUpdateCat2(oClient, bBuild, false);
                }
                else
                {
                    LogWorkflow("Update", "updating " + oClient + " using Cat-DB-1");
                    sCompRes = RunUpdateCat1(oClient, bBuild);
                }
                if (sCompRes == null)
                {
                    LogError("Update", "update failed, " + oClient + " skipped");
                    return false;
                }

                // -1 (up to date) leaves the stored InvalidRows value unchanged. 0 or more
                // overwrites it, so a clean compile resets it to "0".
                int iCompRes = CountCompileErrors(sCompRes);
                if (iCompRes >= 0)
                    SetClientParameter(iClient, ClPar_TabErrs, iCompRes.ToString());

                // Cat-DB-1 clients with XToken tables get an extra Cat-DB-2 pass limited to those
                // tables. If it fails, an error is logged, but the update still counts as done.
                if (!oClient.UseCatDB2 && oClient.HasXtokenTables)
                    if (RunUpdateCat2(oClient, bBuild, true) == null)
                        LogError("Update", "update for XTokens failed");

                // From here on the update counts as done, so the finally block sends UpdateDone
                // even if a later step throws.
                bDone = true;
                oClient.LastUpdate = DateTime.Now;
                LogWorkflow("Update", sCompRes);

                // When nothing was compiled, LastUpdate, the change notice and the DBUpdates
                // counter are left alone.
                if (sCompRes.StartsWith(UpToDateMsg(oClient)))
                    return true;
                SetClientParameter(iClient, ClPar_LastUpdate, NowToString());
                SetExtendedConnectorProperty("NotifyDatabaseChange", true);
                object o = GetClientParameter(iClient, "DBUpdates");
                int iUpdates = 0;
                if (o is int) iUpdates = (int)o;
                else if (o is string) iUpdates = Utils.ParseInt(o as string, 0);
                // The counter may be stored as int or string. A stored int.MaxValue wraps to a
                // negative value on increment and is then not written back.
                if (++iUpdates > 0)
                    SetClientParameter(iClient, "DBUpdates", iUpdates.ToString());
                // In the old layout (no root path) the client's paths and polling are written back
                // to the local DGraph config after each real update.
                if (_sRootPath == null)
                    WriteOldConfig(oClient);
                return true;
            }
            catch (Exception ex)
            {
                LogError("Update", ex);
                return false;
            }
            finally
            {
                // Exactly one of UpdateDone or UpdateFailure is sent for every call, including
                // early returns and exceptions. ReleaseClient then switches back to client 0.
                if (bDone)
                    SendUpdateDone(oClient);
                else SendUpdateFailed(oClient);

                ReleaseClient();
                LogDebug(1, "Update", "leave");
            }
        }
        /// <summary>
        /// Reads the CompileResult XML that the Cat-DB-2 compile left in the config and turns it
        /// into one summary line. A compile error wins first, then missing files or columns, then
        /// the list of compiled tables. bErr is true for the first two kinds. A missing
        /// CompileResult node gives null.
        /// </summary>
        private string GetCompileResult(Client oClient, Config oConfig, out bool bErr)
        {
            try
            {
                string sRes = "";
                bErr = false;

                LogDebug(LOG_ENTERLEAVE, "GetCompileResult", "enter");

                string sXml = (oConfig as IConfig).GetXMlString();
                if (DebugLevel > 3)
                    Utils.Debug(sXml);
                Document oRes = new Document();
                oRes.LoadFromString(sXml);
                Node oNode = oRes.Root;
                Node oCompileResult = oNode.GetChild("CompileResult");
                if (oCompileResult == null)
                    return null;

                Node oApp = null;

                // Only the first line of the compile error text is kept.
                oApp = oCompileResult.GetChild("CompileError");
                if (oApp != null)
                {
                    sRes = "CompileError: " + oApp.Value;
                    int iNewLine = sRes.IndexOf("\n");
                    if (iNewLine > 0)
                        sRes = sRes.Substring(0, iNewLine);
                    bErr = true;
                    return sRes;
                }

                // Missing files and missing columns are joined into one error text. For example,
                // missing files T1 and T2 and missing columns c1 and c2 in T3 give: missing source
                // file for table "T1" "T2"; missing columns in table "T3": c1 c2.
                bool bMis = false;
                foreach (Node oMissing in oCompileResult.GetChildren("MissingFile"))
                {
                    oApp = oMissing.GetChild("Tab");
                    if (oApp == null)
                        continue;
                    string sTab = oApp.Value;
                    if (sRes.Length == 0)
                        sRes = "missing source file for table";
                    sRes += " \"" + sTab + "\"";
                    bMis = true;
                }

                {
                    bool bCols = false;
                    foreach (Node oMissing in oCompileResult.GetChildren("MissingCols"))
                    {
                        oApp = oMissing.GetChild("Tab");
                        if (oApp == null)
                            continue;
                        string sTab = oApp.Value;
                        if (!bCols)
                        {
                            if (bMis)
                                sRes += "; ";
                            sRes += "missing columns in";
                            bCols = true;
                        }
                        else sRes += ";";
                        sRes += " table \"" + sTab + "\":";
                        foreach (Node oCol in oMissing.GetChildren("Col"))
                            sRes += " " + oCol.Value;
                    }

                    if (bMis || bCols)
                    {
                        bErr = true;
                        return sRes;
                    }
                    // Records each table's encoding, ignoring "utf". Only the first non-utf entry
                    // per table is kept, because later entries for a table already present are
                    // skipped.
                    Dictionary<string, string> oCntCod = new Dictionary<string, string>();
                    foreach (Node oCoding in oCompileResult.GetChildren("Coding"))
                    {
                        oApp = oCoding.GetChild("Tab");
                        if (oApp == null)
                            continue;
                        string _sTab = oApp.Value;
                        if (oCntCod.ContainsKey(_sTab))
                            continue;
                        oApp = oCoding.GetChild("Enc");
                        if (oApp == null)
                            continue;
                        if (oApp.Value == "utf")
                            continue;
                        oCntCod.Add(_sTab, oApp.Value);
                    }
                    int iCnt = 0;
                    {
                        string _sCod = "";
                        // Builds the success line. Table A with ErrCnt 2 and table B with encoding
                        // latin1 give "updated tables: A (2 errors) B; non utf-8 codings:
                        // B(latin1)". The "(N errors)" form is what CountCompileErrors sums.
                        foreach (Node oCompiled in oCompileResult.GetChildren("Compiled"))
                        {
                            oApp = oCompiled.GetChild("Tab");
                            if (oApp == null)
                                continue;
                            string sTab = oApp.Value;
                            if (iCnt == 0)
                                sRes = "updated tables:";
                            sRes += " " + sTab;
                            if (oCntCod.ContainsKey(sTab))
                            {
                                string sCod = oCntCod[sTab];
                                _sCod += " " + sTab + "(" + sCod + ")";
                                LogWarning("GetCompileResult", "Non utf-8 encoding used for table " + sTab + ": " + sCod);
                            }
                            ++iCnt;
                            oApp = oCompiled.GetChild("ErrCnt");
                            int iErr = 0;
                            if (oApp != null)
                                iErr = Utils.ParseInt(oApp.Value, 0);
                            if (iErr > 0)
                                sRes += string.Format(" ({0} errors)", iErr);
                            oApp = oCompiled.GetChild("ErrFile");
                            if (oApp != null)
                            {
                                string sErr = "There where errors compiling table " + sTab + ", cf. file " + oApp.Value;
                                LogWarning("GetCompileResult", sErr);
                            }
                        }
                        if (_sCod.Length > 0)
                            sRes += "; non utf-8 codings:" + _sCod;
                    }
                    // A result with no Compiled entries is reported as the up-to-date message,
                    // which makes Update skip its change bookkeeping.
                    if (iCnt == 0)
                        return UpToDateMsg(oClient);
                    return sRes;
                }
            }
            catch (System.Exception ex)
            {
                // An exception is returned as its full text with bErr set, so RunUpdateCat2 logs
                // it and returns null.
                bErr = true; ;
                return ex.ToString();
            }
            finally
            {
                LogDebug(LOG_ENTERLEAVE, "GetCompileResult", "leave");
            }
        }

        /// <summary>
        /// Builds a Cat-DB-2 compile configuration for a client, from paths, table and column lists
        /// and column formatters, then compiles it. It stores the new source version and returns
        /// the summary from GetCompileResult. Null means failure. An empty string means an
        /// XToken-only pass found no XToken columns. The COM objects are released in the finally
        /// block.
        /// </summary>
        private string RunUpdateCat2(Client oClient, bool bBuild, bool bXtokensOnly)
        {
            Glb oGlb = null;
            Config oConfig = null;
            DataBase oDataBase = null;
            try
            {
                LogDebug(LOG_ENTERLEAVE, "RunUpdateCat2", "enter");

                oGlb = new GlbClass();
                if (oGlb == null)
                {
                    LogError("RunUpdateCat2", "could not create Instace of DCAT2.Glb");
                    return null;
                }
                oConfig = oGlb.CreateConfig();
                if (oConfig == null)
                {
                    LogError("RunUpdateCat2", "could not create Instace of DCAT2.Config");
                    return null;
                }
                LogDebug(2, "RunUpdateCat2", "initialize configuration");
                (oConfig as IConfig).CreateChildBool("NoThrowSrc", true);
                (oConfig as IConfig).CreateChild("CleanVersions");
                (oConfig as IConfig).CreateChildBool("Update", bBuild ? false : true);
                // InitLog runs on every compile, so DebugMask changes take effect on the next
                // update without a restart.
                int iLogDepth = InitLog();
                (oConfig as IConfig).CreateChildInt("LogDepth", iLogDepth);
                long lVersion = 0;
                // The last source version is stored under .DB2.SrcVer. An int value is read as
                // unsigned, so a stored -1 becomes 4294967295 rather than being dropped by the
                // check below.
                object oVersion = GetClientParameter(oClient.Id, ".DB2.SrcVer");
                if (oVersion is long)
                    lVersion = (long)oVersion;
                else if (oVersion is int)
                    lVersion = (uint)(int)oVersion;
                else if (oVersion is string)
                    lVersion = Utils.ParseLong(oVersion as string, 0);
                if (lVersion > 0)
                    (oConfig as IConfig).CreateChildStr("LastVersion", lVersion.ToString());
                // The compiled database goes into x4d_db below the destination path, and Version
                // reads the new version back from that same path.
                string sDbPath = DstPath(oClient) + "/x4d_db/";
                (oConfig as IConfig).CreateChildStr("DbPath", sDbPath);
                (oConfig as IConfig).CreateChildStr("SrcPath", SrcPath(oClient) + "/");

                bool bTab = false;
                // Every table gets a Tab entry. With bXtokensOnly, only tables flagged ForXToken
                // are added. bTab becomes true only when some added table has at least one column.
                foreach (Table oTab in oClient.Tables)
                {
                    if (bXtokensOnly && !oTab.ForXToken)
                        continue;

                    Config oCreatedTab = (oConfig as IConfig).CreateChild("Tab");

                    (oCreatedTab as IConfig).CreateChildStr("Name", oTab.Name);

                    bool bFormat = false;
                    foreach (Column oCol in oTab.Columns)
                    {
                        (oCreatedTab as IConfig).CreateChildStr("Col", oCol.Name);
                        bTab = true;
                        if (oCol.Formats.Count > 0)
                            bFormat = true;
                    }

                    // A Formatter child is created only for tables where at least one column has
                    // formats. Each stored format XML is loaded into its own Fmt entry together
                    // with the column name.
                    if (bFormat)
                    {
                        Config oFormatter = (oCreatedTab as IConfig).CreateChild("Formatter");
                        foreach (Column oCol in oTab.Columns)
                        {
                            if (oCol.Formats.Count == 0)
                                continue;
                            foreach (string sXml in oCol.Formats)
                            {
                                Config oCreatedConfig = (oFormatter as IConfig).CreateChild("Fmt");
                                (oCreatedConfig as IConfig).CreateChildStr("Col", oCol.Name);
                                (oCreatedConfig as IConfig).LoadFromXMLString(sXml);
                            }
                        }
                    }

                }
                // An XToken-only pass without XToken columns returns "" instead of compiling an
                // empty set. Update treats this as success.
                if (bXtokensOnly && !bTab)
                {
                    LogDebug(2, "RunUpdateCat2", "no XToken column found");
                    return "";
                }

                oDataBase = oGlb.CreateDatabase();
                if (oDataBase == null)
                {
                    LogError("RunUpdateCat2", "could not create Instace of DCAT2.Database");
                    return null;
                }
                LogDebug(2, "RunUpdateCat2", "run update");
                oDataBase.Compile(oConfig);
                LogDebug(2, "RunUpdateCat2", "update done");

                // The version is saved even if GetCompileResult then reports an error.
                lVersion = oDataBase.Version(sDbPath);
                SetClientParameter(oClient.Id, ".DB2.SrcVer", lVersion.ToString());

                bool bErr = false;
                string sCompRes = GetCompileResult(oClient, oConfig, out bErr);
                if (sCompRes == null)
                {
                    LogError("RunUpdateCat2", "could not get compile result");
                    return null;
                }
                if (bErr)
                {
                    LogError("RunUpdateCat2", sCompRes);
                    return null;
                }
                return sCompRes;
            }
            catch (Exception ex)
            {
                LogError("RunUpdateCat2", ex);
                return null;
            }
            finally
            {
                // Database, Config and Glb are released in that order, each only if it was created
                // and is a COM object.
                if (oDataBase != null && Marshal.IsComObject(oDataBase))
                    Marshal.FinalReleaseComObject(oDataBase);
                if (oConfig != null && Marshal.IsComObject(oConfig))
                    Marshal.FinalReleaseComObject(oConfig);
                if (oGlb != null && Marshal.IsComObject(oGlb))
                    Marshal.FinalReleaseComObject(oGlb);
                LogDebug(LOG_ENTERLEAVE, "RunUpdateCat2", "leave");
            }
        }
        /// <summary>
        /// Runs the Tcl update for the client that InitTclPathes and dbm_create_src_db prepared in
        /// CheckLayout. " 1" asks for a rebuild. A failure logs the Tcl summary and returns null.
        /// </summary>
        private string RunUpdateCat1(Client oClient, bool bBuild)
        {
            try
            {
                LogDebug(LOG_ENTERLEAVE, "RunUpdateCat1", "enter");
                string sCmd = "dbm_run_update db";
                if (bBuild)
                    sCmd += " 1";
                string sCompRes;
                bool bOk = Eval(sCmd, out sCompRes, false);
                // The Tcl db object is deleted whether or not the update succeeded, so the next
                // run starts clean.
                Eval("db delete");
                // Any successful result that does not start with "updated tables:" counts as up to
                // date. Otherwise the text is replaced with the interpreter's
                // dbm_globals(summary), if that can be read.
                if (!bOk)
                {
                    string sApp = Eval("set dbm_globals(summary)");
                    if (sApp != null)
                        LogDebug(0, "RunUpdateCat1", sApp);
                    LogError("RunUpdateCat1", sCompRes);
                    return null;
                }
                else if (!sCompRes.StartsWith("updated tables:"))
                    sCompRes = UpToDateMsg(oClient);
                else
                {
                    string sApp = Eval("set dbm_globals(summary)");
                    if (sApp != null)
                        sCompRes = "updated tables: " + sApp;
                }
                return sCompRes;
            }
            catch (Exception ex)
            {
                LogError("RunUpdateCat1", ex);
                return null;
            }
            finally
            {
                LogDebug(LOG_ENTERLEAVE, "RunUpdateCat1", "leave");
            }
        }

        /// <summary>
        /// Builds "client 'A' is up to date" through Client.ToString. CountCompileErrors and Update
        /// both compare against this exact form.
        /// </summary>
        private string UpToDateMsg(Client oClient)
        {
            return "" + oClient + " is up to date";
        }
        /// <summary>
        /// Starts a client with an empty table array rather than null, so loops over Tables work
        /// before its configuration has been read.
        /// </summary>
        private static Client CreateClient(int iClient)
        {
            Client oClient = new Client();
            oClient.Tables = new Table[0];
            oClient.Id = iClient;
            return oClient;
        }
        /// <summary>
        /// Brings _oClients in line with the host's client list. In single-client mode, one client
        /// "FS:Default" with Id 0 is created once. Otherwise the list is re-read at most as often
        /// as Utils.CheckDelay allows with 10. Vanished clients are dropped, names are refreshed,
        /// new clients get their local configuration read, and the local config is pruned.
        /// </summary>
        internal bool ReadClients()
        {
            try
            {
                LogDebug(1, "ReadClients", "enter");

                if (_oClients == null)
                {
                    _oClients = new Dictionary<int, Client>();

                    if (SingleClient)
                    {
                        Client oSingleClient = CreateClient(0);
                        oSingleClient.Name = "FS:Default";
                        _oClients.Add(oSingleClient.Id, oSingleClient);
                        ReadConfig(oSingleClient);
                        return true;
                    }
                }
                else
                if (!Utils.CheckDelay(ref _oLastClientsRead, 10))
                    return true;

                if (SingleClient)
                    return true;

                Dictionary<int, Client> oClients = new Dictionary<int, Client>();
                {
                    // Array of arrays: [0]->int Id, [1]->string Name
                    object oRes = GetClientList();
                    // An empty or missing list clears every known client, and the pruning step is
                    // skipped.
                    if ((oRes == null) || !oRes.GetType().IsArray)
                    {
                        _oClients.Clear();
                        LogWarning("ReadClients", "no clients found");
                    }
                    else
                    {
                        foreach (object oClient in (oRes as object[]))
                        {
                            if ((oClient == null) || !oClient.GetType().IsArray)
                                continue;
                            object[] aoClient = oClient as object[];
                            if (aoClient.Length < 2)
                                continue;
                            // Each entry must be an array whose first item is a boxed int. Any
                            // other type throws, and the whole read returns false.
                            Client oNewClient = CreateClient((int)aoClient[0]);
                            oNewClient.Name = aoClient[1] as string;

                            // Entries with a negative Id or an empty name are ignored. A duplicate
                            // Id makes Dictionary.Add throw, so the read fails.
                            if ((oNewClient.Id >= 0) && !string.IsNullOrEmpty(oNewClient.Name))
                            {
                                oClients.Add(oNewClient.Id, oNewClient);
                                LogDebug(3, "ReadClients", oNewClient + " found");
                            }
                        }

                        // Ids to drop are collected first, because removing entries while
                        // iterating _oClients.Keys would invalidate the enumeration.
                        List<int> oRemove = new List<int>();
                        foreach (int iId in _oClients.Keys)
                        {
                            if (!oClients.ContainsKey(iId))
                            {
                                oRemove.Add(iId);
                            }
                        }
                        foreach (int iId in oRemove)
                        {
                            LogWorkflow("ReadClients", _oClients[iId] + " not longer in use");
                            _oClients.Remove(iId);
                        }
                        // Existing clients keep their loaded configuration and only take the new
                        // name. Only new clients are read from the local config.
                        foreach (Client oNewClient in oClients.Values)
                        {
                            if (_oClients.ContainsKey(oNewClient.Id))
                                _oClients[oNewClient.Id].Name = oNewClient.Name;
                            else
                            {
                                _oClients.Add(oNewClient.Id, oNewClient);
                                LogWorkflow("ReadClients", ClientStr(oNewClient) + " found");

                                ReadConfig(oNewClient);
                            }
                        }

                        LogDebug(2, "ReadClients", "cleanup local configuration");
                        // Pruning runs after the dictionary is final, so CleanupLocalConfig keeps
                        // exactly the ids now in _oClients.
                        if (!CleanupLocalConfig())
                            return false;
                    }
                }
                return true;
            }
            catch (Exception ex)
            {
                LogError("ReadClients", ex);
                return false;
            }
            finally
            {
                LogDebug(1, "ReadClients", "leave");
            }
        }
        /// <summary>
        /// Removes local DGraph entries for clients that no longer exist. With a root path set (new
        /// layout), the whole DGraph local data is cleared instead. No config, or no change,
        /// returns true without writing.
        /// </summary>
        private bool CleanupLocalConfig()
        {
            try
            {
                LogDebug(LOG_ENTERLEAVE, "CleanupLocalConfig", "enter");

                Document oConfig = GetLocalConfig("CleanupLocalConfig");
                if (oConfig == null)
                    return true;

                if (_sRootPath != null)
                {
                    SetLocalConfigData("DGraph", null);
                    return true;
                }

                Node oRoot = oConfig.Root;
                Node oClients = oRoot.CreateChild("CLIENTS");

                bool bModified = false;
                // GetChildren returns an array, so removing nodes inside this loop is safe. An ID
                // that does not parse becomes 0, and it is kept only if a client with Id 0 exists.
                foreach (Node oClient in oClients.GetChildren("CLIENT"))
                {
                    string sId = oClient.GetAttribute("ID");
                    int iId = Utils.ParseInt(sId, 0);
                    if (_oClients.ContainsKey(iId))
                        continue;
                    oClients.RemoveChild(oClient);
                    bModified = true;
                }
                if (!bModified)
                    return true;

                // The document is written back only when at least one node was removed.
                byte[] oData = oConfig.Root.Document.SaveToBuffer();
                if (DebugLevel > 0)
                    Utils.Debug(Utils.UtfToStr(oData));
                SetLocalConfigData("DGraph", oData);

                return true;
            }
            catch
            {
                return false;
            }
            finally
            {
                LogDebug(LOG_ENTERLEAVE, "CleanupLocalConfig", "leave");
            }
        }
        /// <summary>
        /// Rebuilds a client's table layout and settings. It selects the client, clears its old
        /// configuration, reads the CATDB2 custom node (Cat-DB-2 flag, XToken tables, column
        /// formats) and the masterdata tables, then re-reads the share and the client's paths and
        /// polling. bReleaseClient makes the finally block switch back to client 0. Update passes
        /// false because it releases the client itself.
        /// </summary>
        internal bool GetClientConfig(Client oClient, bool bReleaseClient)
        {
            Node[] aaoSmallDataTab;
            Node[] aaoColumnFormats;
            try
            {
                LogDebug(LOG_ENTERLEAVE, "GetClientConfig", "enter");
                // LastConfigRead is set before anything can fail, so the 900 gate in Loop also
                // paces retries after a failed read.
                oClient.LastConfigRead = DateTime.Now;

                LogWorkflow("GetClientConfig", "reading config of " + ClientStr(oClient));
                if (!SwitchClient(oClient))
                    return false;
                oClient.ClearConfig();

                LogDebug(3, "GetClientConfig", "check for CatDB2");
                aaoSmallDataTab = null;
                aaoColumnFormats = null;

                // With the CatDB2 switch, every client uses Cat-DB-2, and USE_CATDB2 and TABLES
                // are not read. XToken flags then stay false.
                if (OnlyCatDB2)
                    oClient.UseCatDB2 = true;
                Document oCustom = GetCustomNodeXml("CATDB2");
                Node oCustomNode = oCustom.Root;
                Node oCategory = oCustomNode.GetChild("COLUMN_FORMATS");
                if (oCategory != null)
                    aaoColumnFormats = oCategory.GetChildren("TABLE");
                if (!OnlyCatDB2)
                {
                    oCategory = oCustomNode.GetChild("USE_CATDB2");
                    if ((oCategory != null) && Utils.StrToBool(oCategory.Value))
                    {
                        oClient.UseCatDB2 = true;
                        LogDebug(3, "GetClientConfig", "check for XToken tables");
                        oCategory = oCustomNode.GetChild("TABLES");
                        if (oCategory != null)
                            aaoSmallDataTab = oCategory.GetChildren("TABLE");
                    }
                }

                LogDebug(3, "GetClientConfig", "read layout");
                // Null ends the read with false. Tables and columns without names are skipped, and
                // an empty display name falls back to the name.
                IMasterDataTables oTabs = GetMasterDataTables();
                if (oTabs == null)
                    return false;

                List<Table> oNewTables = new List<Table>();
                foreach (IMasterDataTable oTab in oTabs)
                {
                    if (oTab == null)
                        continue;
                    Table oTable = new Table();
                    oTable.Name = oTab.Name;
                    if ((oTable.Name == null) || (oTable.Name == ""))
                        continue;
                    oTable.DisplayName = oTab.DisplayName;
                    if ((oTable.DisplayName == null) || (oTable.DisplayName == ""))
                        oTable.DisplayName = oTable.Name;

                    List<Column> oNewColumns = new List<Column>();
                    if (oTab.MasterDataColumns != null)
                        foreach (IMasterDataColumn oCol in oTab.MasterDataColumns)
                        {
                            if (oCol == null)
                                continue;
                            Column oColumn = new Column();
                            oColumn.Name = oCol.Name;
                            oColumn.Formats = new List<string>();
                            if ((oColumn.Name == null) || (oColumn.Name == ""))
                                continue;
                            oColumn.DisplayName = oColumn.DisplayName;
                            if ((oColumn.DisplayName == null) || (oColumn.DisplayName == ""))
                                oColumn.DisplayName = oColumn.Name;
                            oNewColumns.Add(oColumn);
                        }

                    // Table names are matched case-insensitively against the TABLE node text. If
                    // several nodes match, the last one sets ForXToken, but any true one keeps
                    // HasXtokenTables true.
                    if (aaoSmallDataTab != null)
                    {
                        LogDebug(4, "GetClientConfig", "check table for XTokens");
                        foreach (Node oTabNode in aaoSmallDataTab)
                        {
                            string _sTab = oTabNode.Value;
                            if (!Utils.StrEqI(_sTab, oTable.Name))
                                continue;
                            string sDbToken = oTabNode.GetAttribute("DBXTOKEN");
                            oTable.ForXToken = Utils.StrToBool(sDbToken);
                            oClient.HasXtokenTables |= oTable.ForXToken;
                        }
                    }

                    // Format configs are attached to every column whose name matches,
                    // case-insensitively, a COLUMN under a TABLE whose NAME matches this table.
                    if (aaoColumnFormats != null)
                    {
                        LogDebug(4, "GetClientConfig", "check column formats");
                        foreach (Node oTabNode in aaoColumnFormats)
                        {
                            string _sTab = oTabNode.GetAttribute("NAME");
                            if (!Utils.StrEqI(_sTab, oTable.Name))
                                continue;

                            foreach (Node oColNode in oTabNode.GetChildren("COLUMN"))
                            {
                                string _sCol = oColNode.GetAttribute("NAME");
                                foreach (Column oColumn in oNewColumns)
                                {
                                    if (!Utils.StrEqI(_sCol, oColumn.Name))
                                        continue;
                                    foreach (Node oFmt in oColNode.GetChildren("FORMAT_CONFIG"))
                                    {
                                        // The text comes from each FORMAT_CONFIG node. Text that
                                        // does not start with "<" is taken as Base64-encoded
                                        // UTF-8.
                                        string _sXml = oFmt.Value;
                                        if (!string.IsNullOrEmpty(_sXml))
                                        {
                                            if (!_sXml.StartsWith("<"))
                                            {
                                                byte[] aoBytes = Convert.FromBase64String(_sXml);
                                                _sXml = new string(Encoding.UTF8.GetChars(aoBytes));
                                            }
                                            oColumn.Formats.Add(_sXml);
                                        }
                                    }
                                }
                            }
                        }
                    }

                    oTable.Columns = oNewColumns.ToArray();
                    oNewTables.Add(oTable);
                }
                oClient.Tables = oNewTables.ToArray();
                if (oNewTables.Count == 0)
                {
                    LogDebug(0, "GetClientConfig", "no tables found");
                }
                // Builds one debug line, for example "New DB Mode. Tables: A B". Per-table column
                // lists follow only when DebugLevel is above 0.
                string sColSum = oClient.UseCatDB2 ? "New" : "Old";
                sColSum += " DB Mode.";
                if (oClient.Tables.Length == 0)
                {
                    sColSum += " <no tables>";
                    LogDebug(0, "GetClientConfig", sColSum);
                }
                else
                {
                    sColSum += " Tables:";
                    foreach (Table oTab in oClient.Tables)
                        sColSum += " " + oTab.Name;
                    LogDebug(0, "GetClientConfig", sColSum);
                    if (DebugLevel > 0)
                    {
                        foreach (Table oTab in oClient.Tables)
                        {
                            sColSum = "  Table " + oTab.Name + ":";
                            foreach (Column oCol in oTab.Columns)
                                sColSum += " " + oCol.Name;
                            LogDebug(0, "GetClientConfig", sColSum);
                        }
                    }
                }

                LogDebug(3, "GetClientConfig", "read path configuration");
                // bVerbose false re-resolves the root path only when the share parameter has
                // changed since the last read.
                if (!SetShare("GetClientConfig", false))
                    return false;

                LogDebug(3, "GetClientConfig", "read local config");
                // Reads paths and polling for the layout now chosen by _sRootPath. A failure here
                // fails the whole configuration read.
                if (!ReadConfig(oClient))
                    return false;

                if (DebugLevel > 0)
                {
                    sColSum = "Polling interval: ";
                    sColSum += Utils.IntToTime(oClient.PollingInterval);
                    if (!oClient.Polling)
                        sColSum += " (disabled)";
                    LogDebug("GetClientConfig", sColSum);
                }
                return true;
            }
            catch (System.Exception ex)
            {
                LogError("GetClientConfig", ex);
                return false;
            }
            finally
            {
                if (bReleaseClient)
                    ReleaseClient();
                LogDebug(LOG_ENTERLEAVE, "GetClientConfig", "leave");
            }
        }
        /// <summary>
        /// _sRootPath null means the old layout, with per-client XML in the local DGraph data.
        /// Otherwise the new layout applies, with .DBMgr- client parameters. These two helpers
        /// switch on it.
        /// </summary>
        private void WriteConfig(Client oClient)
        {
            if (_sRootPath == null)
                WriteOldConfig(oClient);
            else
                WriteNewConfig(oClient);
        }
        private bool ReadConfig(Client oClient)
        {
            if (_sRootPath == null)
                return ReadOldConfig(oClient);
            else
                return ReadNewConfig(oClient);
        }
        /// <summary>
        /// In the new layout, a client that still has a DBPath parameter is migrated once. Its old
        /// XML settings are read and written out as parameters. Otherwise paths and polling come
        /// from the parameters. In sloppy or single-client mode, a failed old read stops the
        /// migration and returns false.
        /// </summary>
        private bool ReadNewConfig(Client oClient)
        {
            try
            {
                LogDebug(LOG_ENTERLEAVE, "ReadNewConfig", "enter");
                string sDBPath = GetDBPath(oClient);
                string sApp;
                if (!string.IsNullOrEmpty(sDBPath))
                {
                    bool bErrs = false;
                    // A failed old read in strict mode still goes on to WriteNewConfig, which
                    // writes whatever paths remain, and the migration is logged as failed.
                    if (!ReadOldConfig(oClient))
                    {
                        if (Program.Switch.SloppyCvt || SingleClient)
                        {
                            LogWorkflow("ReadNewConfig", "using old configuration for " + oClient);
                            return false;
                        }
                        bErrs = true;
                    }
                    bErrs |= !WriteNewConfig(oClient);
                    if (bErrs)
                        LogError("ReadNewConfig", "migration of " + oClient + " failed; setting standard values");
                    else
                        LogWorkflow("ReadNewConfig", oClient + " migrated");
                }
                else
                {
                    // Values that are not strings come back as null through the as-casts.
                    oClient.SrcPath = GetClientParameter(oClient.Id, ClPar_Source) as string;
                    oClient.DstPath = GetClientParameter(oClient.Id, ClPar_Path) as string;
                    oClient.TmpPath = GetClientParameter(oClient.Id, ClPar_Temp) as string;

                    // A missing interval means 15 minutes. A value that is not a number makes
                    // int.Parse throw, and the method returns false.
                    sApp = GetClientParameter(oClient.Id, ClPar_Polling) as string;
                    if (string.IsNullOrEmpty(sApp))
                        SetPolling(oClient, 15);
                    else
                        SetPolling(oClient, int.Parse(sApp));

                    // Empty strings become null, so SrcPath, DstPath and TmpPath fall back to
                    // paths below the root.
                    if (oClient.DstPath == "")
                        oClient.DstPath = null;
                    if (oClient.TmpPath == "")
                        oClient.TmpPath = null;
                    if (oClient.SrcPath == "")
                        oClient.SrcPath = null;

                    // The source path is normalized in sloppy mode and the temporary path in
                    // strict mode. Only a destination path that fails to normalize rejects the
                    // configuration.
                    oClient.SrcPath = NormalizePath(oClient.SrcPath, "ReadNewConfig", true);
                    oClient.TmpPath = NormalizePath(oClient.TmpPath, "ReadNewConfig", false);
                    if (oClient.DstPath != null)
                    {
                        sApp = NormalizePath(oClient.DstPath, "ReadNewConfig", false);
                        if (sApp == null)
                            return false;
                        oClient.DstPath = sApp;
                    }
                }

                return true;
            }
            catch (Exception ex)
            {
                LogError("ReadNewConfig", ex);
                return false;
            }
            finally
            {
                LogDebug(LOG_ENTERLEAVE, "ReadNewConfig", "leave");
            }
        }
        /// <summary>
        /// Reads a client's paths and polling from its CLIENT node in the local DGraph data. Empty
        /// paths are filled from DBPath (src, the base itself, tmp) and written back into the node.
        /// Polling defaults to off with 00:15, and the whole node is saved again.
        /// </summary>
        private bool ReadOldConfig(Client oClient)
        {
            try
            {
                LogDebug(LOG_ENTERLEAVE, "ReadOldConfig", "enter");
                // In strict mode, paths are cleared first, so an early return leaves none. Sloppy
                // or single-client mode keeps the previous values.
                if (!Program.Switch.SloppyCvt && !SingleClient)
                {
                    oClient.SrcPath = null;
                    oClient.DstPath = null;
                    oClient.TmpPath = null;
                }
                // GetDBPath cuts a trailing .dmp file name. NormalizeSystemDBPath requires a UNC
                // path unless in single-client mode.
                string sDBPath = GetDBPath(oClient);
                sDBPath = NormalizeSystemDBPath(sDBPath, "ReadOldConfig");
                if (string.IsNullOrEmpty(sDBPath))
                {
                    LogError("ReadOldConfig", "DBPath is empty");
                    if (!Program.Switch.SloppyCvt && !SingleClient)
                        return false;
                    sDBPath = null;
                }
                else
                {
                    LogDebug(1, "ReadOldConfig", "DBPath is " + sDBPath);
                }

                Node oNode;
                string sVal;

                Node oData = GetClientNode(oClient);
                if (oData == null)
                {
                    LogError("ReadOldConfig", "could not get client node");
                    return false;
                }
                if (DebugLevel >= 1)
                    Utils.Debug(oData.Document.SaveToString());


                // The code reads Value from what CreateChild returns, so it relies on that call
                // reaching an existing child. A default written here is saved at the end of the
                // method.
                oNode = oData.CreateChild("SOURCEPATH").CreateChild("PATH");
                sVal = oNode.Value;
                if (string.IsNullOrEmpty(sVal))
                {
                    if (sDBPath != null)
                    {
                        sVal = sDBPath + "/src";
                        oNode.Value = sVal;
                    }
                    else sVal = null;
                }
                oClient.SrcPath = NormalizePath(sVal, "ReadOldConfig", true);
                if (oClient.SrcPath != null)
                    LogDebug(1, "ReadOldConfig", "source path is " + oClient.SrcPath);
                else
                    LogDebug(1, "ReadOldConfig", "source path is empty");

                oNode = oData.CreateChild("DESTPATH").CreateChild("PATH");
                sVal = oNode.Value;
                if (string.IsNullOrEmpty(oNode.Value))
                {
                    if (sDBPath != null)
                    {
                        sVal = sDBPath;
                        oNode.Value = sVal;
                    }
                    else sVal = null;
                }
                oClient.DstPath = NormalizePath(sVal, "ReadOldConfig", false);
                if (oClient.DstPath != null)
                    LogDebug(1, "ReadOldConfig", "destination path is " + oClient.DstPath);
                else
                    LogDebug(1, "ReadOldConfig", "destination path is empty");

                oNode = oData.CreateChild("TMPPATH").CreateChild("PATH");
                sVal = oNode.Value;
                if (string.IsNullOrEmpty(oNode.Value))
                {
                    if (sDBPath != null)
                    {
                        sVal = sDBPath + "/tmp";
                        oNode.Value = sVal;
                    }
                    else sVal = null;
                }
                oClient.TmpPath = NormalizePath(sVal, "ReadOldConfig", false);
                if (oClient.TmpPath != null)
                    LogDebug(1, "ReadOldConfig", "temporary path is " + oClient.TmpPath);
                else
                    LogDebug(1, "ReadOldConfig", "temporary path is empty");

                // POLLINGINTERVAL "00:15" gives 15 minutes. A POLLING value that is not true
                // forces 0, and SetPolling(0) turns polling off but keeps the old interval.
                int iPollingInterval = 0;
                Node oSettings = oData.CreateChild("SETTINGS");
                oNode = oSettings.CreateChild("POLLINGINTERVAL");
                if (!string.IsNullOrEmpty(oNode.Value))
                {
                    iPollingInterval = Utils.TimeToInt(oNode.Value);
                }
                else
                {
                    oNode.Value = "00:15";
                    iPollingInterval = 15;
                }
                oNode = oSettings.CreateChild("POLLING");
                if (!string.IsNullOrEmpty(oNode.Value))
                {
                    if (!Utils.StrToBool(oNode.Value))
                        iPollingInterval = 0;
                }
                else
                {
                    oNode.Value = "FALSE";
                    iPollingInterval = 0;
                }
                SetPolling(oClient, iPollingInterval);

                // SHOWSTATUS is set to FALSE under the document root's SETTINGS, not under the
                // client node.
                oNode = oData.Document.Root.CreateChild("SETTINGS");
                oNode = oNode.CreateChild("SHOWSTATUS");
                oNode.Value = "FALSE";

                byte[] oBData = oData.Document.SaveToBuffer();
                if (DebugLevel > 0)
                    Utils.Debug(Utils.UtfToStr(oBData));
                SetLocalConfigData("DGraph", oBData);
                // With an empty DBPath in sloppy mode, the defaults are still saved, but false is
                // returned.
                return sDBPath != null;
            }
            catch (Exception ex)
            {
                LogError("ReadOldConfig", ex);
                return false;
            }
            finally
            {
                LogDebug(LOG_ENTERLEAVE, "ReadOldConfig", "leave");
            }
        }
        /// <summary>
        /// Writes a client's current paths and polling into its CLIENT node. If a share is set and
        /// DBPath is empty, DBPath is first set to share/name. This does nothing in the new layout.
        /// Errors are rethrown.
        /// </summary>
        private void WriteOldConfig(Client oClient)
        {
            try
            {
                LogDebug(LOG_ENTERLEAVE, "WriteOldConfig", "enter");
                if (_sRootPath != null)
                    return;
                // Example: share "//srv/md" and client "A" store DBPath as the DOS form of
                // "//srv/md/A".
                if (!string.IsNullOrEmpty(_sShare) && string.IsNullOrEmpty(GetDBPath(oClient)))
                {
                    string sPath = Path.Combine(_sShare, oClient.Name);
                    sPath = Utils.ToPath(sPath);
                    SetClientParameter(oClient.Id, "DBPath", Utils.ToDos(sPath));
                }
                Node oData = GetClientNode(oClient);
                if (oData == null)
                    return ;
                Node oNode;
                oNode = oData.CreateChild("SOURCEPATH").CreateChild("PATH");
                oNode.Value = SrcPath(oClient);
                oNode = oData.CreateChild("DESTPATH").CreateChild("PATH");
                oNode.Value = DstPath(oClient);
                oNode = oData.CreateChild("TMPPATH").CreateChild("PATH");
                oNode.Value = TmpPath(oClient);

                Node oSettings = oData.CreateChild("SETTINGS");
                oNode = oSettings.CreateChild("POLLINGINTERVAL");
                oNode.Value = Utils.IntToTime(oClient.PollingInterval);
                oNode = oSettings.CreateChild("POLLING");
                oNode.Value = oClient.Polling ? "TRUE" : "FALSE";

                oNode = oData.Document.Root.CreateChild("SETTINGS");
                oNode = oNode.CreateChild("SHOWSTATUS");
                oNode.Value = "FALSE";

                byte[] oBData = oData.Document.SaveToBuffer();
                if (DebugLevel > 0)
                    Utils.Debug(Utils.UtfToStr(oBData));
                SetLocalConfigData("DGraph", oBData);
            }
            catch (Exception ex)
            {
                LogError("WriteOldConfig", ex);
                throw;
            }
            finally
            {
                LogDebug(LOG_ENTERLEAVE, "WriteOldConfig", "leave");
            }
        }

        /// <summary>
        /// Writes the old-layout config of every client. It calls WriteOldConfig(client), which
        /// does nothing while _sRootPath is set.
        /// </summary>
        private void WriteOldConfig()
        {
            try
            {
                LogDebug(LOG_ENTERLEAVE, "WriteOldConfig", "enter");
                foreach (Client oClient in Clients)
                    WriteOldConfig(oClient);
            }
            catch (Exception ex)
            {
                LogError("WriteOldConfig", ex);
                throw;
            }
            finally
            {
                LogDebug(LOG_ENTERLEAVE, "WriteOldConfig", "leave");
            }
        }
        /// <summary>
        /// Replaces a leading sStart0 with sStart1, comparing case-insensitively. "//srv/md/A/src"
        /// with "//srv/md" and "D:/md" gives "D:/md/A/src". A path that does not start with
        /// sStart0, or any null argument, is returned unchanged apart from ToPath.
        /// </summary>
        private string ReplaceBeginning(string sPath, string sStart0, string sStart1)
        {
            if ((sPath == null) || (sStart0 == null) || (sStart1 == null))
                return sPath;
            sPath = Utils.ToPath(sPath);
            if (!sPath.ToLower().StartsWith(Utils.ToPath(sStart0.ToLower())))
                return sPath;
            return Utils.ToPath(sStart1 + sPath.Substring(sStart0.Length));
        }
        /// <summary>
        /// Turns one stored path into its new-layout value. Null means "use the default below the
        /// root". A UNC path is returned as it is. A root-local path is converted back to the share
        /// form. A path that cannot be matched sets bRes to false. sExt picks the src or tmp
        /// subfolder of both reference paths.
        /// </summary>
        private string MigratePath(string sPath, string sDbPath, string sStdPath, string sExt, ref bool bRes)
        {
            try
            {
                if (string.IsNullOrEmpty(sPath))
                    return null;

                string sPrefix = "dst path '";
                if (sExt != null)
                {
                    sPrefix = sExt + " path '";
                    if (sDbPath != null)
                        sDbPath = sDbPath + "/" + sExt;
                    if (sStdPath != null)
                        sStdPath = sStdPath + "/" + sExt;
                }

                // A path that equals the default location after mapping share to root is dropped,
                // so the default rule supplies it later.
                string sTop = ReplaceBeginning(sPath, _sShare, _sRootPath);
                if (Utils.StrEqI(sTop, sStdPath))
                    return null;
                if (Utils.IsUNC(sPath))
                    return sPath;

                // A local path below the root becomes its UNC form under the share, for example
                // "D:/md/A/tmp" becomes "//srv/md/A/tmp".
                string sUNC = ReplaceBeginning(sPath, _sRootPath, _sShare);
                string sApp;
                if (Utils.IsUNC(sUNC))
                {
                    LogWorkflow("MigratePath", sPrefix + Utils.ToDos(sPath) + "' migrated to '" + Utils.ToDos(sUNC) + "'");
                    return sUNC;
                }
                // As a last resort, a path that normalizes to the same place as the UNC DBPath is
                // replaced by the DBPath.
                if (Utils.IsUNC(sDbPath))
                {
                    sApp = NormalizePath(sDbPath, "MigratePath", true);
                    sTop = NormalizePath(sPath, "MigratePath", true);
                    if (Utils.StrEqI(sTop, sApp))
                    {
                        LogWorkflow("MigratePath", sPrefix + Utils.ToDos(sPath) + "' migrated to '" + Utils.ToDos(sDbPath) + "'");
                        return sDbPath;
                    }
                }
                LogWorkflow("MigratePath", "path '" + Utils.ToDos(sPath) + "' could not be migrated");
                bRes = false;
                return null;
            }
            catch (Exception ex)
            {
                LogError("MigratePath", ex);
                throw;
            }
        }
        /// <summary>
        /// Migrates all three paths of a client. The destination takes DBPath when DBPath is UNC
        /// and differs from the current destination, or is cleared when DBPath is the default
        /// location. The source and temporary paths go through MigratePath. The result is false if
        /// any path could not be migrated.
        /// </summary>
        private bool MigratePathes(Client oClient)
        {
            try
            {
                bool bRes = true;

                string sStdPath = BasePath(oClient);
                string sDbPath = GetDBPath(oClient);
                string sTop = NormalizeSystemDBPath(sDbPath, "MigratePathes");

                // Example: DBPath "//srv/md/A" with root "D:/md" normalizes to "D:/md/A". If that
                // equals BasePath, the destination is cleared. Otherwise the root prefix is turned
                // back into the share form when possible.
                if (!Utils.StrEqI(sTop, oClient.DstPath) && Utils.IsUNC(sDbPath))
                {
                    if (Utils.StrEqI(sTop, sStdPath))
                        oClient.DstPath = null;
                    else
                    {

                        sTop = ReplaceBeginning(sTop, _sRootPath, _sShare);
                        if (Utils.IsUNC(sTop))
                            sDbPath = sTop;

                        LogWorkflow("MigratePath", "dst path '" + Utils.ToDos(oClient.DstPath) + "' migrated to '" +
                                    Utils.ToDos(sDbPath) + "'");
                        oClient.DstPath = sDbPath;
                    }
                }
                else
                    oClient.DstPath = MigratePath(oClient.DstPath, sDbPath, sStdPath, null, ref bRes);
                oClient.SrcPath = MigratePath(oClient.SrcPath, sDbPath, sStdPath, "src", ref bRes);
                oClient.TmpPath = MigratePath(oClient.TmpPath, sDbPath, sStdPath, "tmp", ref bRes);
                return bRes;
            }
            catch (Exception ex)
            {
                LogError("MigratePathes", ex);
                throw;
            }
            finally
            {
                LogDebug(LOG_ENTERLEAVE, "MigratePathes", "leave");
            }
        }
        /// <summary>
        /// Migrates the paths and stores them, with the polling interval, as .DBMgr- client
        /// parameters, then normalizes the paths held in memory. Errors are rethrown. The result
        /// only says whether all paths migrated.
        /// </summary>
        private bool WriteNewConfig(Client oClient)
        {
            try
            {
                LogDebug(LOG_ENTERLEAVE, "WriteNewConfig", "enter");
                bool bRes = true; ;
                bRes &= MigratePathes(oClient);
                
                // ReadNewConfig migrates only while GetDBPath gives a non-empty value, and this is
                // where DBPath is overwritten.
                SetClientParameter(oClient.Id, "DBPath", "");
                SetClientParameter(oClient.Id, "DBPath", null);
                
                {
                    // The stored parameter is the DOS form of the path before normalization. The
                    // in-memory value is normalized afterwards.
                    string sVal = oClient.DstPath;
                    SetClientParameter(oClient.Id, ClPar_Path, Utils.ToDos(sVal));
                    oClient.DstPath = NormalizePath(oClient.DstPath, "WriteNewConfig", true);
                }
                {
                    string sVal = oClient.SrcPath;
                    SetClientParameter(oClient.Id, ClPar_Source, Utils.ToDos(sVal));
                    oClient.SrcPath = NormalizePath(oClient.SrcPath, "WriteNewConfig", true);
                }
                {
                    string sVal = oClient.TmpPath;
                    SetClientParameter(oClient.Id, ClPar_Temp, Utils.ToDos(sVal));
                    oClient.TmpPath = NormalizePath(oClient.TmpPath, "WriteNewConfig", true);
                }

                // Disabled polling is stored as "0", which ReadNewConfig turns back into polling
                // off through SetPolling.
                string sPolling = oClient.Polling ? oClient.PollingInterval.ToString() : "0";
                SetClientParameter(oClient.Id, ClPar_Polling, sPolling);

                return bRes;
            }
            catch (Exception ex)
            {
                LogError("WriteNewConfig", ex);
                throw;
            }
            finally
            {
                LogDebug(LOG_ENTERLEAVE, "WriteNewConfig", "leave");
            }
        }

        /// <summary>
        /// Writes the new-layout parameters of every client. Exceptions are logged and rethrown.
        /// </summary>
        private void WriteNewConfig()
        {
            try
            {
                LogDebug(LOG_ENTERLEAVE, "WriteNewConfig", "enter");
                foreach (Client oClient in Clients)
                {
                    WriteNewConfig(oClient);
                }
                if (string.IsNullOrEmpty(_sShare))
                    return;
            }
            catch (Exception ex)
            {
                LogError("WriteNewConfig", ex);
                throw;
            }
            finally
            {
                LogDebug(LOG_ENTERLEAVE, "WriteNewConfig", "leave");
            }
         }
        /// <summary>
        /// Moves a client back from parameters to the old layout. The parameters are cleared, and
        /// the effective paths are copied into the fields while _sRootPath is still set, so
        /// defaults below the root become explicit. A destination below the root is turned into a
        /// UNC DBPath.
        /// </summary>
        private void CleanNewConfig(Client oClient)
        {
            try
            {
                LogDebug(LOG_ENTERLEAVE, "CleanNewConfig", "enter");
                SetClientParameter(oClient.Id, ClPar_Source, null);
                SetClientParameter(oClient.Id, ClPar_Path, null);
                SetClientParameter(oClient.Id, ClPar_Temp, null);
                SetClientParameter(oClient.Id, ClPar_Polling, null);
                // These calls must run before _sRootPath is cleared. Afterwards SrcPath, DstPath
                // and TmpPath would return null for paths that were only implied by the root.
                oClient.DstPath = DstPath(oClient);
                oClient.SrcPath = SrcPath(oClient);
                oClient.TmpPath = TmpPath(oClient);

                string sPath = ReplaceBeginning(oClient.DstPath, _sRootPath, _sShare);
                if (Utils.IsUNC(sPath))
                    SetClientParameter(oClient.Id, "DBPath", Utils.ToDos(sPath));
            }
            catch (Exception ex)
            {
                LogError("CleanNewConfig", ex);
                throw;
            }
            finally
            {
                LogDebug(LOG_ENTERLEAVE, "CleanNewConfig", "leave");
            }
        }
        /// <summary>
        /// Runs CleanNewConfig for every client, then removes the root path and the Share global
        /// parameter. WriteOldConfig can then write the old layout, because it does nothing while
        /// _sRootPath is set.
        /// </summary>
        private void CleanNewConfig()
        {
            try
            {
                LogDebug(LOG_ENTERLEAVE, "CleanNewConfig", "enter");
                foreach (Client oClient in Clients)
                    CleanNewConfig(oClient);
                _sRootPath = null;
                SetGlobalParameter(GlbPar_Share, null);
                LogWorkflow("CleanNewConfig", "masterdata root path removed");
            }
            catch (Exception ex)
            {
                LogError("CleanNewConfig", ex);
                throw;
            }
            finally
            {
                LogDebug(LOG_ENTERLEAVE, "CleanNewConfig", "leave");
            }
        }
        /// <summary>
        /// Clears a client's paths and rewrites its configuration from DBPath alone. bWriteDBPath
        /// true with a share sets DBPath to share/name. Otherwise DBPath is cleared. Writing and
        /// then reading again fills in the defaults that the current layout derives.
        /// </summary>
        private void ResetClient(Client oClient, bool bWriteDBPath)
        {
            oClient.SrcPath = null;
            oClient.DstPath = null;
            oClient.TmpPath = null;
            if (!string.IsNullOrEmpty(_sShare) && (bWriteDBPath != false))
                SetClientParameter(oClient.Id, "DBPath", Utils.ToDos(_sShare + "/" + oClient.Name));
            else
                SetClientParameter(oClient.Id, "DBPath", null);
            WriteConfig(oClient);
            ReadConfig(oClient);
        }
        /// <summary>
        /// Returns the CLIENT node for this client from the local config, or creates one. The node
        /// belongs to a document loaded fresh on every call, so a change reaches storage only when
        /// the caller saves oData.Document.
        /// </summary>
        private Node GetClientNode(Client oClient)
        {
            try
            {
                LogDebug(LOG_ENTERLEAVE, "GetClientNode", "enter");

                Document oConfig = GetLocalConfig("GetClientNode");
                if (oConfig == null)
                {
                    LogDebug(1, "GetClientNode", "creating empty client config");
                    oConfig = new Document();
                }

                Node oClients = oConfig.Root.CreateChild("CLIENTS");

                string sClient = oClient.Id.ToString();
                // The first match is returned. Duplicate CLIENT nodes with the same ID are left as
                // they are.
                foreach (Node oData in oClients.SelectNodes("CLIENT[@ID=\"" + sClient + "\"]"))
                    return oData;
                oClients = oClients.CreateNewChild("CLIENT");
                oClients.SetAttribute("ID", sClient);
                return oClients;
            }
            catch (Exception ex)
            {
                LogError("GetClientNode", ex);
                throw;
            }
            finally
            {
                LogDebug(LOG_ENTERLEAVE, "GetClientNode", "leave");
            }
        }

        /// <summary>
        /// Sets polling from a minute count, where 0 or less means off. It returns early when
        /// nothing changes. Otherwise it saves the setting in the current layout and logs it.
        /// Example: a new client (interval -1) with 0 gets interval 0 and polling off, and this is
        /// written.
        /// </summary>
        internal void SetPolling(Client oClient, int iMinutes)
        {
            string sMsg;
            if (iMinutes <= 0)
            {
                // Switching off keeps the previous positive interval, so a later "on" with the
                // same value would still save it, because Polling was false.
                if ((oClient.PollingInterval >= 0) && !oClient.Polling)
                    return;
                oClient.Polling = false;
                if (oClient.PollingInterval < 0)
                    oClient.PollingInterval = 0;
                sMsg = "polling is disabled";
            }
            else
            {
                if (oClient.Polling && (oClient.PollingInterval == iMinutes))
                    return;
                oClient.Polling = true;
                oClient.PollingInterval = iMinutes;
                sMsg = "polling interval is " + Utils.IntToTime(iMinutes);
            }
            // The old layout saves the whole client node. The new layout stores only the minutes,
            // and a value of 0 or less is stored as given.
            if (_sRootPath == null)
                WriteOldConfig(oClient);
            else
                SetClientParameter(oClient.Id, ClPar_Polling, iMinutes.ToString());
            LogWorkflow("SetPolling", oClient + ": " + sMsg);
        }

        /// <summary>
        /// Passes the three effective paths to the Tcl package in Tcl form and escaped. The first
        /// failing setter stops with false.
        /// </summary>
        private bool InitTclPathes(Client oClient)
        {
            string sPath = Utils.PathToTcl(SrcPath(oClient));
            if (Eval("dbm_set_sourcepath " + TclEscape(sPath)) == null)
                return false;
            sPath = Utils.PathToTcl(DstPath(oClient));
            if (Eval("dbm_set_destpath " + TclEscape(sPath)) == null)
                return false;
            sPath = Utils.PathToTcl(TmpPath(oClient));
            if (Eval("dbm_set_tmppath " + TclEscape(sPath)) == null)
                return false;
            return true;
        }
        /// <summary>
        /// Escapes a word for a Tcl command line. Backslash, quote, $, brackets, braces, semicolon
        /// and space get a backslash, and control characters become \n, \r or \t. "a b" gives "a\
        /// b". An empty or null word gives "{}".
        /// </summary>
        private static string TclEscape(string sWord)
        {
            if (string.IsNullOrEmpty(sWord))
                return "{}";
            StringBuilder oRes = new StringBuilder();
            foreach (char c in sWord)
            {
                if (c == '\n')
                    oRes.Append("\\n");
                else if (c == '\r')
                    oRes.Append("\\r");
                else if (c == '\t')
                    oRes.Append("\\t");
                else
                {
                    if ("\\\"$[]{}; ".IndexOf(c) >= 0)
                        oRes.Append('\\');
                    oRes.Append(c);
                }
            }
            return oRes.ToString();
        }
        /// <summary>
        /// Prepares the Tcl source database for a Cat-DB-1 client and asks dbm_check_src to check
        /// the table layout. A Tcl failure gives false. Exceptions are rethrown to Update.
        /// </summary>
        private bool CheckLayout(Client oClient)
        {
            try
            {
                LogDebug(LOG_ENTERLEAVE, "CheckLayout", "enter");

                if (!InitTclPathes(oClient))
                    return false;

                if (Eval("dbm_create_src_db") == null)
                    return false;
                // Tables A (x, y) and B (z) give: dbm_check_src [list [list A x y] [list B z]].
                string sCmd = "dbm_check_src [list";
                foreach (Table oTab in oClient.Tables)
                {
                    sCmd += " [list " + TclEscape(oTab.Name);
                    foreach (Column oCol in oTab.Columns)
                        sCmd += " " + TclEscape(oCol.Name);
                    sCmd += "]";
                }
                sCmd += "]";
                if (Eval(sCmd) == null)
                    return false;
                return true;
            }
            catch (Exception ex)
            {
                LogError("CheckLayout", ex);
                throw;
            }
            finally
            {
                LogDebug(LOG_ENTERLEAVE, "CheckLayout", "leave");
            }
        }
        /// <summary>
        /// Finds a client by name, case-insensitively, reading the list first if needed. bTryOnly
        /// suppresses the error log for an unknown name.
        /// </summary>
        internal Client GetClient(string sClient, bool bTryOnly)
        {
            if (string.IsNullOrEmpty(sClient))
                return null;
            if (_oClients == null)
                ReadClients();
            foreach (Client oClient in _oClients.Values)
            {
                if (Utils.StrEqI(oClient.Name, sClient))
                    return oClient;
            }
            if(bTryOnly)
                return null;
            LogError("GetClient", "invalid client name \"" + sClient + "\"");
            return null;
        }
        /// <summary>
        /// Reads DBPath and cuts a trailing file name ending in ".dmp", so ".../md/A/db.dmp"
        /// becomes ".../md/A". A path whose only "/" is at position 0 is kept whole.
        /// </summary>
        internal string GetDBPath(Client oClient)
        {
            string sDBPath = GetClientParameter(oClient.Id, "DBPath") as string;
            if (sDBPath == null)
                return null;
            sDBPath = Utils.ToPath(sDBPath);
            if (sDBPath.EndsWith(".dmp", StringComparison.OrdinalIgnoreCase))
            {
                int i = sDBPath.LastIndexOf("/");
                if (i > 0)
                    sDBPath = sDBPath.Substring(0, i);
            }
            return sDBPath;
        }
        /// <summary>
        /// Known ids are answered from _oClients. Otherwise the host is switched to that id and
        /// asked for its name. Null means unknown or failed.
        /// </summary>
        internal string GetClientName(int iClient)
        {
            try
            {
                LogDebug(LOG_ENTERLEAVE, "GetClientName", "enter");

                if ((_oClients != null) && _oClients.ContainsKey(iClient))
                    return _oClients[iClient].Name;

                SwitchClient(iClient);
                return GetClientNameById(iClient);
            }
            catch (Exception ex)
            {
                LogError("GetClientName", ex);
                return null;
            }
            finally
            {
                LogDebug(LOG_ENTERLEAVE, "GetClientName", "leave");
            }
        }
        /// <summary>
        /// Log form such as "client 'A' Id=3".
        /// </summary>
        private static string ClientStr(Client oClient)
        {
            return "" + oClient + " Id=" + oClient.Id;
        }

        #region private helper functions ****************************************
        /// <summary>
        /// A client is updated only if its source path exists as a directory and its destination
        /// and temporary paths are not empty. Only the source path is checked on disk.
        /// </summary>
        internal bool ClientPathsOk(string csFunction, Client oClient)
        {
            string sPath = SrcPath(oClient);
            if (string.IsNullOrEmpty(sPath))
            {
                LogWarning(csFunction, "empty source path");
                return false;
            }
            if (!Directory.Exists(sPath))
            {
                LogWarning(csFunction, "source path not found or access denied: \"" + Utils.ToDos(sPath) + "\"");
                return false;
            }
            sPath = DstPath(oClient);
            if (string.IsNullOrEmpty(sPath))
            {
                LogWarning(csFunction, "empty destination path");
                return false;
            }
            sPath = TmpPath(oClient);
            if (string.IsNullOrEmpty(sPath))
            {
                LogWarning(csFunction, "empty temporary path");
                return false;
            }
            return true;
        }
        /// <summary>
        /// With a null root, this gives "/name". SrcPath, DstPath and TmpPath avoid that case by
        /// checking _sRootPath first.
        /// </summary>
        internal string BasePath(Client oClient)
        {
            return (_sRootPath + "/" + oClient.Name);
        }
        /// <summary>
        /// Each effective path is the explicit value if set, else a default below the root:
        /// base/src, base and base/tmp. Without a root and without a value the result is null.
        /// </summary>
        internal string SrcPath(Client oClient)
        {
            if (!string.IsNullOrEmpty(oClient.SrcPath))
                return oClient.SrcPath;
            if (_sRootPath == null)
                return null;
            return BasePath(oClient) + "/src";
        }
        internal string DstPath(Client oClient)
        {
            if (!string.IsNullOrEmpty(oClient.DstPath))
                return oClient.DstPath;
            if (_sRootPath == null)
                return null;
            return BasePath(oClient);
        }
        internal string TmpPath(Client oClient)
        {
            if (!string.IsNullOrEmpty(oClient.TmpPath))
                return oClient.TmpPath;
            if (_sRootPath == null)
                return null;
            return BasePath(oClient) + "/tmp";
        }
        /// <summary>
        /// Text for showing a path. The old layout returns the stored field. In the new layout an
        /// unset parameter shows "$(Share)/A/src *", and a set one has its share prefix replaced by
        /// "$(Share)".
        /// </summary>
        private string AltPath(string sPath, string sPath2, string sExt)
        {
            if (_sRootPath == null)
                return sPath2;
            if (string.IsNullOrEmpty(sPath))
                return "$(Share)/" + sExt + " *";
            return ReplaceBeginning(sPath, _sShare, "$(Share)");
        }
        internal string AltDstPath(Client oClient)
        {
            string sVal = GetClientParameter(oClient.Id, ClPar_Path) as string;
            return AltPath(sVal, oClient.DstPath, oClient.Name);
        }
        internal string AltSrcPath(Client oClient)
        {
            string sVal = GetClientParameter(oClient.Id, ClPar_Source) as string;
            return AltPath(sVal, oClient.SrcPath, oClient.Name + "/src");
        }
        internal string AltTmpPath(Client oClient)
        {
            string sVal = GetClientParameter(oClient.Id, ClPar_Temp) as string;
            return AltPath(sVal, oClient.TmpPath, oClient.Name + "/tmp");
        }
        #endregion //helper functions
        /// <summary>
        /// Takes one message from the command queue and runs it. A message needs ClientId and
        /// Command, and Data is optional. A client id not in _oClients is looked up by name for
        /// this call only. False means no message, a rejected message or an error, which ends the
        /// draining in ExecQueries.
        /// </summary>
        private bool ExecQuery()
        {
            try
            {
                LogDebug(LOG_ENTERLEAVE, "ExecQuery", "enter");

                if (_bBreak || (_iListenQueueId == -1))
                    return false;
                Document oQuery = ReceiveQueueData();
                if (_bBreak || (oQuery == null))
                    return false;

                Node oData = oQuery.Root;
                string sCmd;
                Node oNode;
                string sClient = null;
                // A missing or empty ClientId gets an UnknownClient reply. An id that does not
                // parse becomes 0.
                oNode = oData.GetChild("ClientId");
                if (oNode == null)
                {
                    SendUnknownClient(null);
                    return false;
                }
                sClient = oNode.Value;
                if (string.IsNullOrEmpty(sClient))
                {
                    SendUnknownClient(null);
                    return false;
                }
                int iClient = Utils.ParseInt(sClient, 0);

                Client oClient = null;
                if (_oClients.ContainsKey(iClient))
                    oClient = _oClients[iClient];
                else
                {
                    oClient = CreateClient(iClient);
                    oClient.Name = GetClientName(iClient);
                    if (oClient.Name == null)
                    {
                        SendUnknownClient(null);
                        LogWorkflow("ExecQuery", "got unknown client with Id=" + iClient);
                        return false;
                    }
                }

                oNode = oData.GetChild("Command");
                if (oNode == null)
                {
                    SendUnknownCommand(null);
                    return false;
                }
                sCmd = oNode.Value;
                if (string.IsNullOrEmpty(sCmd))
                {
                    SendUnknownCommand(sCmd);
                    return false;
                }

                string sData = null;
                oNode = oData.GetChild("Data");
                if (oNode != null)
                    sData = oNode.Value;
                if (string.IsNullOrEmpty(sData))
                    sData = null;

                string sMsg = "Command \"" + sCmd + "\" received:";
                if (!string.IsNullOrEmpty(sClient))
                    sMsg += " client=" + sClient;
                if (sData != null)
                    sMsg += " value=" + sData;
                LogWorkflow("ExecQuery", sMsg);

                // Every accepted command is echoed to the sender as a State message before it
                // runs.
                SendQueueNode("State", sMsg);

                switch (sCmd)
                {
                    case "Update":
                    case "UpdateUnknown":
                        if (oClient == null)
                            SendUnknownClient(sClient);
                        else
                            Update(oClient, false);
                        break;
                    case "Rebuild":
                        if (oClient == null)
                            SendUnknownClient(sClient);
                        else
                            Update(oClient, true);
                        break;
                    // SetPolling with Data re-reads the configuration first. Data that is not a
                    // number is answered with InvalidData. Without Data, the command is ignored.
                    case "SetPolling":
                        if (oClient == null)
                            SendUnknownClient(sClient);
                        else if
                            (sData != null)
                            if (GetClientConfig(oClient, true))
                            {
                                int iPollingInterval;
                                if (!int.TryParse(sData, out iPollingInterval))
                                {
                                    SendInvaludValue("InvalidData", sData);
                                    break;
                                }
                                SetPolling(oClient, iPollingInterval);
                                if (_sRootPath == null)
                                    WriteOldConfig(oClient);
                            }
                        break;
                    // Reads Data again. A missing Data node throws here, and ExecQuery then
                    // returns false. Text that is not a number keeps the current level.
                    case "SetDebugLevel":
                        oData = oQuery.Root;
                        oNode = oData.GetChild("Data");
                        DebugLevel = Utils.ParseInt(oNode.Value, DebugLevel);
                        break;
                    // Stops ExecQueries, Loop and RunLoops at their next check.
                    case "Terminate":
                        _bBreak = true;
                        break;
                    // Without Data, the share is removed: the new layout is converted back to the
                    // old one, and the root and share are cleared. With Data, a new share is set.
                    // "#" builds the default share from the host name and the DefaultShare switch.
                    // Either way the loop is then stopped.
                    case "SetShare":
                        if (sData == null)
                        {
                            if (string.IsNullOrEmpty(_sShare))
                                _sShare = null;
                            else if (_sShare.EndsWith("/"))
                                _sShare = _sShare.Substring(0, _sShare.Length - 1);
                            // CleanNewConfig needs both fields and clears _sRootPath at its end,
                            // which WriteOldConfig requires before it writes anything.
                            CleanNewConfig();
                            WriteOldConfig();
                            _sShare = null;
                            _sRootPath = null;
                            LogWorkflow("ExecQuery", "removing masterdata root path");
                            SetGlobalParameter(GlbPar_Share, null);
                        }
                        else
                        {
                            if (sData == "#")
                                _sShare = "//" + Utils.GetShortHostName() + Program.Switch.DefaultShare;
                            else
                            {
                                _sShare = Utils.ToPath(sData);
                                if (_sShare.EndsWith("/"))
                                    _sShare = _sShare.Substring(0, _sShare.Length - 1);
                            }
                            LogWorkflow("ExecQuery", "setting masterdata root path to " + _sShare);
                            _sRootPath = NormalizePath(_sShare, "ExecQuery", false);
                            SetGlobalParameter(GlbPar_Share, Utils.ToDos(_sShare));
                        }
                        _bBreak = true;
                        break;
                    // ResetAll clears the root path and sets the share to Data for the duration of
                    // the loop. Each client then gets DBPath Data/name and an old-layout
                    // configuration.
                    case "Reset":
                        ResetClient(oClient, false);
                        break;
                    case "ResetAll":
                        _sRootPath = null;

                        _sShare = sData;
                        foreach (Client oCl in Clients)
                            ResetClient(oCl, true);
                        _sShare = null;
                        SetGlobalParameter(GlbPar_Share, null);
                        break;
                    // The parameter is written first, then the config is re-read, the new value is
                    // placed in the field, written to the old-layout node, and read again. The
                    // same steps are repeated for DstPath and TmpPath.
                    case "SrcPath":
                        SetClientParameter(oClient.Id, ClPar_Source, Utils.ToDos(sData));
                        ReadConfig(oClient);
                        oClient.SrcPath = sData;
                        WriteOldConfig(oClient);
                        ReadConfig(oClient);
                        break;
                    case "DstPath":
                        SetClientParameter(oClient.Id, ClPar_Path, Utils.ToDos(sData));
                        ReadConfig(oClient);
                        oClient.DstPath = sData;
                        WriteOldConfig(oClient);
                        ReadConfig(oClient);
                        break;
                    case "TmpPath":
                        SetClientParameter(oClient.Id, ClPar_Temp, Utils.ToDos(sData));
                        ReadConfig(oClient);
                        oClient.TmpPath = sData;
                        WriteOldConfig(oClient);
                        ReadConfig(oClient);
                        break;
                    case "DBPath":
                        // Works only for old configuration
                        SetClientParameter(oClient.Id, "DBPath", Utils.ToDos(sData));
                        break;
                    default:
                        SendUnknownCommand(sCmd);
                        break;
                }
                return true;
            }
            catch (Exception ex)
            {
                LogError("ExecQuery", ex);
                return false;
            }
            finally
            {
                LogDebug(LOG_ENTERLEAVE, "ExecQuery", "leave");
            }
        }
        /// <summary>
        /// Sends a one-node XML message to the sender of the current command, and writes it to the
        /// debug output first.
        /// </summary>
        private void SendQueueNode(string sNode, string sVal)
        {
            Document oQuery = new Document();
            oQuery.Root.CreateNewStringChild(sNode, sVal);
            Utils.Debug(oQuery.SaveToString());
            SendQueueData(oQuery);
        }
        /// <summary>
        /// Marks the client UpdateStarted, stamps LastCheck in "yyyy-MM-dd HH:mm:ss" form and tells
        /// the sender. Errors are rethrown.
        /// </summary>
        private void SendDoUpdate(Client oClient)
        {
            try
            {
                LogDebug(LOG_ENTERLEAVE, "SendDoUpdate", "enter");

                SetClientParameter(oClient.Id, ClPar_State, "UpdateStarted");
                SetClientParameter(oClient.Id, ClPar_LastCheck, NowToString());
                SendQueueNode("State", "UpdateStarted");
            }
            catch (Exception ex)
            {
                LogError("SendDoUpdate", ex);
                throw;
            }
            finally
            {
                LogDebug(LOG_ENTERLEAVE, "SendDoUpdate", "leave");
            }
        }
        /// <summary>
        /// Marks the client UpdateDone and tells the sender. Errors are rethrown.
        /// </summary>
        private void SendUpdateDone(Client oClient)
        {
            try
            {
                LogDebug(LOG_ENTERLEAVE, "SendUpdateDone", "enter");

                SetClientParameter(oClient.Id, ClPar_State, "UpdateDone");
                SendQueueNode("State", "UpdateDone");
            }
            catch (Exception ex)
            {
                LogError("SendUpdateDone", ex);
                throw;
            }
            finally
            {
                LogDebug(LOG_ENTERLEAVE, "SendUpdateDone", "leave");
            }
        }
        /// <summary>
        /// Marks the client UpdateFailure and sends it as an Error node rather than a State node.
        /// Errors are rethrown.
        /// </summary>
        private void SendUpdateFailed(Client oClient)
        {
            try
            {
                LogDebug(LOG_ENTERLEAVE, "SendUpdateFailed", "enter");

                SetClientParameter(oClient.Id, ClPar_State, "UpdateFailure");
                SendQueueNode("Error", "UpdateFailure");
            }
            catch (Exception ex)
            {
                LogError("SendUpdateFailed", ex);
                throw;
            }
            finally
            {
                LogDebug(LOG_ENTERLEAVE, "SendUpdateFailed", "leave");
            }
        }
        /// <summary>
        /// Replies with an Error node naming the problem and a Data node holding the value, "" for
        /// null, unless queues are unavailable.
        /// </summary>
        private void SendInvaludValue(string sWhat, string sValue)
        {
            try
            {
                LogDebug(LOG_ENTERLEAVE, "SendInvaludValue", "enter");

                if (_iListenQueueId == -1)
                    return;
                Document oDoc = new Document();

                oDoc.Root.CreateNewStringChild("Error", sWhat);
                if (sValue == null)
                    sValue = "";

                oDoc.Root.CreateNewStringChild("Data", sValue);
                LogWorkflow("SendInvaludValue", "got invalid value '" + sValue + "' for " + sWhat);
                SendQueueData(oDoc);
            }
            catch (Exception ex)
            {
                LogError("SendInvaludValue", ex);
                throw;
            }
            finally
            {
                LogDebug(LOG_ENTERLEAVE, "SendInvaludValue", "leave");
            }
        }
        private void SendUnknownClient(string sClient)
        {
            SendInvaludValue("UnknownClient", sClient);
        }
        private void SendUnknownCommand(string sCommand)
        {
            SendInvaludValue("UnknownCommand", sCommand);
        }
        /// <summary>
        /// Receives one message from the listen queue, passing 5 as the wait argument. The reply
        /// target, message id and correlation id are stored in _oQueueData. A disconnect request
        /// sets _bBreak. Null means no message, a buffer that is not a byte array, or an error.
        /// </summary>
        private Document ReceiveQueueData()
        {
            try
            {
                LogDebug(LOG_ENTERLEAVE, "ReceiveQueueData", "enter");

                // The old reply target is cleared first, so replies never go to the sender of an
                // earlier message.
                _oQueueData.Clear();

                if (_iListenQueueId == -1)
                    return null;

                if (DisconnectRequested())
                {
                    _bBreak = true;
                    return null;
                }

                DateTime oWhen = new DateTime();

                object oBuffer = new object();
                bool bOk = ReceiveQueueMessage
                           (_iListenQueueId, 5,
                            ref _oQueueData.ResponseQueueId, ref _oQueueData.MessageId,
                            ref _oQueueData.CorrelationId, ref oWhen, ref oBuffer);
                if (!bOk)
                    return null;
                // Valid is set as soon as a message arrived, even if its body is then rejected, so
                // rejection replies still reach that sender.
                _oQueueData.Valid = true;

                if ((oBuffer == null) || !(oBuffer is byte[]))
                    return null;

                Document oQuery = new Document();
                oQuery.LoadFromBuffer(oBuffer as byte[]);
                return oQuery;
            }
            catch
            {
                return null;
            }
            finally
            {
                LogDebug(LOG_ENTERLEAVE, "ReceiveQueueData", "leave");
            }
        }
        /// <summary>
        /// Sends an XML reply to the response queue of the last received message, using its
        /// correlation id. Null is returned when there is no valid target, a disconnect is pending
        /// or queues are unavailable.
        /// </summary>
        private string SendQueueData(Document oXml)
        {
            try
            {
                LogDebug(LOG_ENTERLEAVE, "SendQueueData", "enter");

                if (!_oQueueData.Valid)
                    return null;
                if (DisconnectRequested())
                    return null;
                if ((_iListenQueueId == -1) || (_oQueueData.ResponseQueueId == -1))
                    return null;

                byte[] oData = oXml.SaveToBuffer();
                string sMessageId = SendQueueMessage
                                    (_oQueueData.ResponseQueueId, _iListenQueueId,
                                     _oQueueData.CorrelationId, 0, oData);

                return sMessageId;
            }
            catch
            {
                // A failed send clears the reply target, so later replies for the same command are
                // dropped.
                _oQueueData.Clear();
                return null;
            }
            finally
            {
                LogDebug(LOG_ENTERLEAVE, "SendQueueData", "leave");
            }
        }

        /// <summary>
        /// A check that throws counts as a disconnect request, so every loop ends instead of
        /// spinning.
        /// </summary>
        internal bool DisconnectRequested()
        {
            try
            {
                return CheckForDisconnectRequest();
            }
            catch
            {
                return true;
            }
        }
        /// <summary>
        /// Loads the local config data as an XML document. Null means no data, or data that is not
        /// a byte array, and only the second case is logged.
        /// </summary>
        protected Document GetLocalConfig(string csFunction)
        {

            object oConfigData = GetLocalConfigData();
            if (oConfigData == null)
                return null;

            if (!(oConfigData is byte[]))
            {
                string sMsg = "byte array expected as result of GetLocalConfigData but got " +
                                 (oConfigData == null ? "NULL" : oConfigData.GetType().ToString());
                LogError(csFunction, sMsg);
                return null;
            }

            Document oConfig = new Document();
            oConfig.LoadFromBuffer(oConfigData as byte[]);
            return oConfig;
        }

        /// <summary>
        /// Skips the host switch when this client is already selected. _oCurrClient is cleared
        /// before switching, so a failed switch never leaves a stale selection.
        /// </summary>
        internal bool SwitchClient(Client oClient)
        {
            try
            {
                LogDebug(LOG_ENTERLEAVE, "SwitchClient", "enter");
                if ((_oCurrClient != null) && ( _oCurrClient.Id == oClient.Id))
                    return true;
                _oCurrClient = null;

                if (!SwitchClient(oClient.Id))
                    return false;
                _oCurrClient = oClient;
                return true;
            }
            catch
            {
                return false;
            }
            finally
            {
                LogDebug(LOG_ENTERLEAVE, "SwitchClient", "leave");
            }
        }
        /// <summary>
        /// Clears the cached selection and switches the host to client 0. Errors are ignored.
        /// </summary>
        internal void ReleaseClient()
        {
            try
            {
                LogDebug(LOG_ENTERLEAVE, "ReleaseClient", "enter");
                _oCurrClient = null;
                SwitchClient(0);
            }
            catch
            {
            }
            finally
            {
                LogDebug(LOG_ENTERLEAVE, "ReleaseClient", "leave");
            } 
        }

        #region file handling ***************************************************
        /// <summary>
        /// Formats a time as zero-padded year-month-day hour:minute:second on a 24-hour clock, for
        /// example "0007-03-09 04:05:06".
        /// </summary>
        private static string TimeToString(DateTime o)
        {
            return string.Format("{0,4:0000}-{1,2:00}-{2,2:00} {3,2:00}:{4,2:00}:{5,2:00}",
                          o.Year, o.Month, o.Day, o.Hour, o.Minute, o.Second);
        }
        private static string NowToString()
        {
            return TimeToString(DateTime.Now);
        }
        /// <summary>
        /// Turns a UNC path into a local path with forward slashes and no trailing "/" when its
        /// server is this machine. A path on another server comes back unchanged. bSloppy tolerates
        /// some lookup errors. Null means the path was rejected or an exception occurred. Empty
        /// input is returned as it is.
        /// </summary>
        private string NormalizePath(string sPath, string csSrcFunction, bool bSloppy)
        {
            try
            {
                LogDebug(LOG_ENTERLEAVE, "NormalizePath", "enter");
                if (string.IsNullOrEmpty(sPath))
                    return sPath;

                string sRes, sServer;
                Utils.Error oError = Utils.LocalPathFromUNC(out sRes, out sServer, sPath);
                sRes = Utils.ToPath(sRes);
                if (oError != Utils.Error.Success)
                {
                    string sHint = Utils.FormatMessage(oError);
                    sHint += " \"" + Utils.ToDos(sPath) + "\"";
                    // ServerNotFound in sloppy mode is only logged, and the method goes on.
                    // NetNameNotFound and InvalidUNC return the converted text in single-client
                    // mode and are rejected otherwise, even if sloppy. Any other error is rejected
                    // unless sloppy.
                    switch (oError)
                    {
                        case Utils.Error.ServerNotFound:
                            if (bSloppy)
                                LogError(csSrcFunction, sHint);
                            break;
                        case Utils.Error.NetNameNotFound:
                        case Utils.Error.InvalidUNC:
                            if (SingleClient)
                                return sRes;
                            bSloppy = false;
                            break;
                    }
                    if (!bSloppy)
                    {
                        LogError(csSrcFunction, sHint);
                        return null;
                    }
                }

                // A path with a server name counts as local only if that server is this machine.
                // Only the strict mode logs a foreign server.
                if (!string.IsNullOrEmpty(sServer))
                {
                    bool bSameComputer = false;
                    if (!_oIsThisMachine.ContainsKey(sServer))
                    {
                        bSameComputer = Utils.IsThisMachine(sServer);
                        _oIsThisMachine.Add(sServer, bSameComputer);
                    }
                    else
                        bSameComputer = _oIsThisMachine[sServer];

                    if (!bSameComputer)
                    {
                        if (bSloppy)
                            return sPath;
                        string sLog = "UNC-Path \"" + sPath + "\" is not local; ";
                        sLog += "Server \"" + sServer + "\" is not this machine (";
                        sLog += Utils.GetFullHostName();
                        sLog += ")";
                        LogWarning("NormalizePath", sLog);
                        return sPath;
                    }
                }
                // Trailing slashes are removed, so "D:/md/" gives "D:/md" and paths can be joined
                // with "/".
                while (sRes.EndsWith("/"))
                    sRes = sRes.Substring(0, sRes.Length - 1);
                return sRes;
            }
            catch
            {
                return null;
            }
            finally
            {
                LogDebug(LOG_ENTERLEAVE, "NormalizePath", "leave");
            }
        }
        /// <summary>
        /// Reads the Share global parameter. A value that is not a string, or an error, gives null.
        /// </summary>
        public string GetShare()
        {
            try
            {
                LogDebug(LOG_ENTERLEAVE, "GetShare", "enter");

                object oVal = GetGlobalParameter(GlbPar_Share);
                return oVal as string;
            }
            catch (Exception ex)
            {
                LogError("GetShare", ex);
                return null;
            }
            finally
            {
                LogDebug(LOG_ENTERLEAVE, "GetShare", "leave");
            }
        }
        /// <summary>
        /// Updates _sShare and _sRootPath from the Share global parameter. An empty share is
        /// treated as none. In strict mode, an unusable root path makes this call retry every five
        /// seconds, logging "waiting" about once a minute (every 12th try), until a root path
        /// resolves or a disconnect is requested.
        /// </summary>
        private bool SetShare(string csFunction, bool bVerbose)
        {
            if (SingleClient)
                return true;
            string sShare = GetShare();
            if (sShare == "")
                sShare = null;
            // Without bVerbose, an unchanged share keeps the current root path, so the regular
            // re-reads from GetClientConfig cost no path lookup.
            if (!bVerbose && (sShare == _sShare))
                return true;
            _sShare = sShare;

            _sRootPath = NormalizePath(_sShare, csFunction, false);
            if (_sRootPath == null)
            {
                if (Program.Switch.SloppyCvt)
                {
                    LogWarning(csFunction, "no valid masterdata root path found");
                    return true;
                }
                LogError(csFunction, "no valid masterdata root path found");
                int i = 1;
                while (_sRootPath == null)
                {
                    Thread.Sleep(5000);
                    _sShare = GetShare();
                    if (string.IsNullOrEmpty(_sShare))
                    {
                        if ((i % 12) == 0)
                            LogWorkflow(csFunction, "waiting for valid masterdata root path");
                    }
                    else _sRootPath = NormalizePath(_sShare, csFunction, false);
                    if ((_sRootPath == null) && DisconnectRequested())
                        return false;
                    ++i;
                }
            }
            LogWorkflow(csFunction, "using masterdata root path " + Utils.ToDos(_sRootPath));
            return true;
        }

        /// <summary>
        /// Normalizes a DBPath that must be UNC unless in single-client mode. A path that is not
        /// UNC is logged. With SloppyCvt it is rejected, otherwise it is still normalized.
        /// </summary>
        private string NormalizeSystemDBPath(string sPath, string csSrcFunction)
        {
            try
            {
                LogDebug(LOG_ENTERLEAVE, "NormalizeSystemDBPath", "enter");
                if (string.IsNullOrEmpty(sPath))
                    return null;

                if (!Utils.IsUNC(sPath) && !SingleClient)
                {
                    LogError(csSrcFunction, "Invalid UNC-Path as DBPath: " + sPath);
                    if (Program.Switch.SloppyCvt)
                        return null;
                }
                return NormalizePath(sPath, csSrcFunction, false);
            }
            catch
            {
                return null;
            }
            finally
            {
                LogDebug(LOG_ENTERLEAVE, "NormalizeSystemDBPath", "leave");
            }
        }
        /// <summary>
        /// Returns the custom node as an XML document. A missing node gives an empty document, so
        /// callers can read its Root without a null check. The COM node is released in every case.
        /// </summary>
        private Document GetCustomNodeXml(string sName)
        {
            DGraph oNodeDGRaph = null;
            try
            {
                LogDebug(LOG_ENTERLEAVE, "GetCustomNodeXml", "enter");
                Document oNodeXml = new Document();
                oNodeDGRaph = GetCustomNode(sName);
                if (oNodeDGRaph != null)
                    oNodeXml.LoadFromBuffer((oNodeDGRaph as IDGraph).SaveToXMLBuffer());
                return oNodeXml;
            }
            catch (Exception ex)
            {
                LogError("GetCustomNodeXml", ex);
                throw;
            }
            finally
            {
                if (oNodeDGRaph != null && Marshal.IsComObject(oNodeDGRaph))
                    Marshal.FinalReleaseComObject(oNodeDGRaph);
                LogDebug(LOG_ENTERLEAVE, "GetCustomNodeXml", "leave");
            }
        }
        #endregion //file handling

        #region Interpreter functions ********************************************
        /// <summary>
        /// These overloads run scripts on the worker's own interpreter through the base-class Eval.
        /// For the string-returning form, callers treat null as failure.
        /// </summary>
        private bool Eval(string sScript, out string sResult, bool bLog)
        {
            return Eval(_oTcl, sScript, out sResult, bLog);
        }
        private bool Eval(string sScript, out string sResult)
        {
            return Eval(_oTcl, sScript, out sResult);
        }
        private string Eval(string sScript)
        {
            return Eval(_oTcl, sScript);
        }
        #endregion // Interpreter functions

        /// <summary>
        /// Requests a stop. Loop, ExecQueries and ExecQuery check the flag and return false.
        /// </summary>
        internal void Break()
        {
            _bBreak = true;
        }
        #endregion // implementation

        #region internall data members ******************************************
        /// <summary>
        /// Created in Initialize and released in CleanUp. The Tcl-based steps (version log, package
        /// load, layout check, Cat-DB-1 update) all run on it.
        /// </summary>
        Interp _oTcl;
        private bool _disposed;
        /// <summary>
        /// Keyed by client id. It stays null until ReadClients first runs, and Clients and
        /// GetClient trigger that read.
        /// </summary>
        private Dictionary<int, Client> _oClients;
        /// <summary>
        /// Reply target of the message currently handled. It is a struct field, so
        /// ReceiveQueueMessage fills it in place through ref.
        /// </summary>
        private QueueData _oQueueData;
        /// <summary>
        /// Id of the private command queue from Initialize. -1 disables receiving and sending.
        /// </summary>
        private int _iListenQueueId;
        private DateTime _oLastClientsRead;
        /// <summary>
        /// The share as given, with forward slashes and without a trailing "/". _sRootPath is its
        /// local, normalized form, and null there selects the old configuration layout.
        /// </summary>
        private string _sShare;
        internal int AliveTimeout;
        private string _sRootPath;
        /// <summary>
        /// The client the host is switched to, used by SwitchClient to skip repeated switches.
        /// </summary>
        private Client _oCurrClient;
        /// <summary>
        /// Stop flag set by Terminate, SetShare, Break or a detected disconnect. RunLoops clears
        /// it, and Loop clears it when restarted.
        /// </summary>
        private bool _bBreak;
        /// <summary>
        /// Build number of the Cat-DB-2 compiler, or 0 after InitLog failed.
        /// </summary>
        private int _iCatVer;
        /// <summary>
        /// Keeps the callback delegate referenced for as long as the worker lives.
        /// </summary>
        private OutputFct _oOutputFct;
        private const string csTraceName = "Worker";
        // Debug level of the enter/leave lines, the same as Eval and Apply use in DCoreBase.
        private const int LOG_ENTERLEAVE = 6;
        /// <summary>
        /// Prefix of all parameter names below, for example ClPar_TabErrs is ".DBMgr-InvalidRows".
        /// </summary>
        private const string _sPrefix = ".DBMgr-";
        internal const string GlbPar_ListenQueue = _sPrefix + "ListenQueue";
        internal const string GlbPar_Share = _sPrefix + "Share";
        internal const string ClPar_State = _sPrefix + "State";
        internal const string ClPar_TabErrs = _sPrefix + "InvalidRows";
        internal const string ClPar_LastUpdate = _sPrefix + "LastUpdate";
        internal const string ClPar_LastCheck = _sPrefix + "LastCheck";
        internal const string ClPar_Polling = _sPrefix + "PollingInterval";
        internal const string ClPar_Source = _sPrefix + "Source";
        internal const string ClPar_Path = _sPrefix + "Path";
        internal const string ClPar_Temp = _sPrefix + "Temp";

        #endregion
        #region supporting types ************************************************
        /// <summary>
        /// Signature of the compiler output callback, receiving a pointer to a null-terminated
        /// text.
        /// </summary>
        public unsafe delegate void OutputFct(byte* sTxt);
        private enum Error
        {
            None,
            Unexpected,
            InvalidClientName,
            InvalidClientId
        };
        /// <summary>
        /// In-memory state of one client: identity, table layout, Cat-DB mode, effective paths and
        /// polling. It is rebuilt by GetClientConfig and read by Update and Loop.
        /// </summary>
        internal class Client
        {
            internal DateTime LastConfigRead;
            internal string Name { get; set; }
            internal int Id { get; set; }
            internal Table[] Tables { get; set; }

            internal bool UseCatDB2 { get; set; }
            internal bool HasXtokenTables { get; set; }

            /// <summary>
            /// Polling counts as on only when the flag is set and the interval is positive. A new
            /// client (interval -1) or an interval of 0 is never polled, whatever the flag says.
            /// </summary>
            internal bool Polling
            {
                get
                {
                    return _bPolling && (PollingInterval > 0) ? true : false;
                }
                set
                {
                    _bPolling = value;
                }
            }

            /// <summary>
            /// -1 marks an interval that has not been read yet. SetPolling uses it to tell a new
            /// client from one that was switched off.
            /// </summary>
            internal int PollingInterval = -1;
            private bool _bPolling = true;
            internal DateTime LastUpdate { get; set; }
            internal string SrcPath { get; set; }
            internal string DstPath { get; set; }
            internal string TmpPath { get; set; }

            /// <summary>
            /// Clears layout, mode and paths, but keeps identity, polling and timestamps. Tables
            /// becomes null here, so GetClientConfig must complete to make it usable again.
            /// </summary>
            internal void ClearConfig()
            {
                Tables = null;
                UseCatDB2 = false;
                HasXtokenTables = false;
                SrcPath = null;
                DstPath = null;
                TmpPath = null;
            }
            /// <summary>
            /// Log form "client 'A'", or "&lt;NULL&gt;" while the name is unset.
            /// </summary>
            public override string ToString()
            {
                if (Name != null)
                    return "client '" + Name + "'";
                return "<NULL>";
            }
        };
        /// <summary>
        /// One masterdata table. ForXToken marks it for the extra Cat-DB-2 pass of Cat-DB-1
        /// clients.
        /// </summary>
        internal struct Table
        {
            internal string Name { get; set; }
            internal string DisplayName { get; set; }
            internal bool ForXToken { get; set; }
            internal Column[] Columns { get; set; }
        };
        internal struct Column
        {
            internal string Name { get; set; }
            internal string DisplayName { get; set; }
            internal List<string> Formats { get; set; }
        };
        /// <summary>
        /// Reply target of a received message. Clear sets the response queue to 0 rather than -1,
        /// so SendQueueData relies on Valid to block replies after a clear.
        /// </summary>
        internal struct QueueData
        {
            internal bool Valid;
            internal int ResponseQueueId;
            internal string CorrelationId;
            internal string MessageId;

            internal void Clear()
            {
                Valid = false;
                ResponseQueueId = 0;
                CorrelationId = null;
                MessageId = null;
            }
        };

        internal int QueueId { get { return _iListenQueueId; } }
        internal bool OnlyCatDB2 { get; set; }
        /// <summary>
        /// Reading this property loads the client list on first use, so WriteOldConfig,
        /// WriteNewConfig and CleanNewConfig can run before any loop has started.
        /// </summary>
        internal Dictionary<int, Client>.ValueCollection Clients
        {
            get
            {
                if (_oClients == null)
                    ReadClients();
                return _oClients.Values;
            }
        }
        #endregion //supporting types

    }
    #endregion //Worlder class
}
