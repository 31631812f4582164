/*
 * Bridges a COM host to an SFEngine. The host creates the Extender and hands it the controller
 * through SetDCore, then drives connect, client and document events into it. SetDCore must run
 * first, because it builds the engine and stores the controller that trace and the handlers use.
 * OnDisconnect disposes the engine and clears it. Data events (document completion and
 * "EXTDR:SF2:" script events) and four verification callbacks are unpacked from the host's variant
 * arrays and forwarded to the engine. Each of the four data and verify handlers first answers
 * false while an existing engine reports no configured searches.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Diagnostics.CodeAnalysis;
using System.Runtime.InteropServices;
using System.Linq;
using System.Collections.Generic;

using Zendelor.Verify.Interop;
using Zendelor.DCore.Interop;
using Zendelor.DCat.Interop;
using Zendelor.DCID.Interop;
using Zendelor.DRID.Interop;
using Zendelor.Scripting.Interop;



namespace BRAROZO.X4D.DCore.Extensions.SearchField2
{
    [ProgId("DCore.Extensions.SearchField2")]
    [Guid("0F16C694-7B32-4410-A0A4-9D1C5C377CE4")]
    [ClassInterface(ClassInterfaceType.None)]
    [Description("BRAROZOJalnevo DCore SearchField2 Extender entry")]
    public class Extender : IExtender
    {
        #region set trace functionality
        /// <summary>
        /// Prefix placed in front of every debug-output line, and passed as the logging title to
        /// the controller.
        /// </summary>
        private const string csTitle = "Extensions.SF2";

        // simple trace function used during initialization, where we may no have _controller yet
        [DllImport("kernel32.dll")]
        static extern void OutputDebugString(string lpOutputString);

        /// <summary>
        /// Because of Conditional("DEBUG"), calls to this method, including the building of their
        /// arguments, are dropped from non-DEBUG builds; safeTrace below writes in every build.
        /// </summary>
        [Conditional("DEBUG")]
        internal static void safeTraceDebug(string source, string message)
        {
            OutputDebugString(csTitle + ":: " + source + ": " + message + Environment.NewLine);
        }
        internal static void safeTrace(string source, string message)
        {
            OutputDebugString(csTitle + ":: " + source + ": " + message + Environment.NewLine);
        }

        /// <summary>
        /// Debug-only twin of safeTraceException; it writes the full exception text, stack
        /// included, after a line break.
        /// </summary>
        [Conditional("DEBUG")]
        internal static void safeTraceExceptionDebug(string source, Exception e)
        {
            OutputDebugString(csTitle + ":: " + source + ": exception" + "\r\n" + e.ToString() + Environment.NewLine);
        }
        internal static void safeTraceException(string source, Exception e)
        {
            OutputDebugString(csTitle + ":: " + source + ": exception" + "\r\n" + e.ToString() + Environment.NewLine);
        }

        internal void trace_debug(string source, string message)
        {
            this.trace(ELogMsgCategory.LOG_CATEGORY_DEBUG, source, message);
        }

        /// <summary>
        /// Routes a message to the controller's log once SetDCore has stored it, and to debug
        /// output before that. Any exception thrown while logging is caught and written to debug
        /// output, so tracing never makes a host callback fail.
        /// </summary>
        internal void trace(ELogMsgCategory category, string source, string message)
        {
            try {
                if (this._ctr == null) {
                    safeTrace(source, message);
                    return;
                } else {
                    this._ctr.LogMessage(ELogMsgSource.LOGSRC_EXTENDER, category, csTitle, source, message, null);
                }
            } catch (Exception e) {
                safeTraceException("trace", e);
            }
        }

        #endregion



        /// <summary>
        /// Host controller; null until SetDCore runs, which is why trace checks it.
        /// </summary>
        private Zendelor.DCore.Interop._Controller _ctr;
        /// <summary>
        /// Engine that does the search work; created in SetDCore, then disposed and set back to
        /// null in OnDisconnect, after which the event handlers throw InvalidOperationException.
        /// </summary>
        private SFEngine _engine;

        public Extender()
        {
            // Written straight to debug output because no controller exists yet at construction.
            safeTrace("ctor", "assembly=" + this.GetType().Assembly.Location + " fullname=" + this.GetType().Assembly.FullName);
        }


        #region IExtender Members

        /// <summary>
        /// Only manual decomposition is reported as supported; every other feature answers false.
        /// </summary>
        public bool SupportsFeature(ExtenderFeature feature)
        {
            if (feature == ExtenderFeature.ExtenderFeature_ManualDecomposition) {
                return true;
            } else {
                return false;
            }
        }

        public string GetVersionString()
        {
            // Reads ProductVersion from the version resource of the assembly file on disk, not the
            // assembly version.
            return System.Diagnostics.FileVersionInfo.GetVersionInfo(this.GetType().Assembly.Location).ProductVersion;
        }

        public void DisposeModule()
        {
            trace_debug("DisposeModule", "");
        }

        public void SetDCore(Zendelor.DCore.Interop._Controller App)
        {
            // The engine is built before the controller is stored, so if SFEngine's constructor
            // throws, _ctr stays unset and trace keeps using debug output.
            this._engine = new SFEngine(App);
            this._ctr = App;
        }

        public void OnAttachFinished()
        {
            trace_debug("OnAttachFinished", "");
        }

        public void OnConnect()
        {
            trace_debug("OnConnect", string.Format("{0}", this._ctr.ComponentRole));
            _engine.OnConnect();
        }

        public void OnConnectFinished()
        {
            trace_debug("OnConnectFinished", "");
        }

        public void OnDisconnect()
        {
            trace_debug("OnDisconnect", "");
            // The guard makes a second OnDisconnect, or one before SetDCore, a no-op.
            if (_engine != null) {
                ((IDisposable)_engine).Dispose();
                _engine = null;
            }
        }

        public void InitializeNewCID()
        {
            try {
                trace_debug("InitializeNewCID", "");
                if (_engine == null) {
                    // A missing engine is raised inside the try, so that it is logged and handed
                    // to the host as a COMException just like engine failures.
                    throw new InvalidOperationException("Engine not initialized");
                }
                _engine.InitializeNewCID();
            } catch (Exception ex) {
                safeTraceException("InitializeNewCID", ex);
                // Rethrown as a COMException carrying the original message, with the original
                // exception as the inner exception.
                throw new COMException(ex.Message, ex);
            }
        }

        public void OnClientEntered()
        {
            try {
                trace_debug("OnClientEntered", string.Format("Client: {0} - {1}", _ctr.Config.ClientId, _ctr.Config.ClientName));
                if (_engine == null) {
                    throw new InvalidOperationException("Engine not initialized");
                }
                _engine.OnClientEntered();
            } catch (Exception ex) {
                safeTraceException("OnClientEntered", ex);
                throw new COMException(ex.Message, ex);
            }
        }

        public void OnClientLeaved()
        {
            try {
                trace_debug("OnClientLeaved", string.Format("Client: {0} - {1}", _ctr.Config.ClientId, _ctr.Config.ClientName));
                if (_engine == null) {
                    throw new InvalidOperationException("Engine not initialized");
                }
                _engine.OnClientLeaved();
            } catch (Exception ex) {
                safeTraceException("OnClientLeaved", ex);
                throw new COMException(ex.Message, ex);
            }
        }

        // Data Split Interface

        public bool DataEventHandlerExists(string eventName, EDataEventType eventType, object dataObject)
        {
            // Only an existing engine can veto here; with no engine this check is skipped, and the
            // name test below still answers true for OnComplete.
            if (_engine != null && !_engine.SearchesConfigured) {
                // not configured
                return false;
            }
            // OnComplete is the only data event this extender claims, whatever the event type or
            // data object.
            if (eventName == "OnComplete") {
                return true;
            } else {
                return false;
            }
        }

        public bool OnFireDataScript(int eventPhase, string eventName, EDataEventType eventType,
                                        object dataObject, ref object vResult, ref object vParams)
        {
            if (_engine != null && !_engine.SearchesConfigured) {
                // not configured
                return false;
            }
            // Phase 0 document completion: vParams holds the document at index 0 and its RID at
            // index 1, and the engine's result becomes the handler's return value.
            if (eventPhase == 0 && eventName == "OnComplete" && eventType == EDataEventType.EventTypeDocument) {
                if (_engine == null) {
                    throw new InvalidOperationException("Engine not initialized");
                }

                var p = vParams as Array;
                var doc = p.GetValue(0) as SuperDoc;
                var rid = p.GetValue(1) as RID;
                trace_debug("OnFireDataScript", string.Format("event {0}, doctype {1}", eventName, rid.Name));
                bool bres = _engine.ExecuteOnCompleteSearches(doc, rid);
                trace_debug("OnFireDataScript", string.Format("event {0}, returning {1}", eventName, bres));
                return bres;
            } else if (eventPhase == 0 && eventName.StartsWith("EXTDR:SF2:") && eventType == EDataEventType.EventTypeScript) {
                if (_engine == null) {
                    throw new InvalidOperationException("Engine not initialized");
                }

                var p = vParams as Array;
                var rid = p.GetValue(0) as RID;
                var dict = p.GetValue(1) as Zendelor.Scripting.Interop.Dictionary;
                // Keys and items come back as two arrays; the loop pairs entry i of one with entry
                // i of the other.
                var keys = (dict as IDictionary).Keys() as Array;
                var items = (dict as IDictionary).Items() as Array;
                // Keys are matched ignoring case, so two keys that differ only in case, such as
                // "Amount" and "AMOUNT", make Add throw ArgumentException.
                var ifields = new Dictionary<string, IField>(StringComparer.OrdinalIgnoreCase);
                for (int i = 0; i < keys.Length; ++i) {
                    var key = (string)keys.GetValue(i);
                    var item = (IField)items.GetValue(i);
                    ifields.Add(key, item);
                }
                trace_debug("OnFireDataScript", string.Format("event {0}, doctype {1}", eventName, rid.Name));
                // The constraint result goes back through vResult, and returning true tells the
                // host the event was handled.
                vResult = _engine.ExecuteGeneratingConstraint(eventName, rid, ifields);
                trace_debug("OnFireDataScript", string.Format("event {0}, returning vResult={1}", eventName, vResult));
                return true;
            }

            // Any other phase, name or type is left to other handlers.
            return false;
        }


        // Verify Interface

        public bool CompEventHandlerExists(string eventName)
        {
            if (_engine != null && !_engine.SearchesConfigured) {
                // not configured
                return false;
            }
            // Exact, case-sensitive lookup among the four callback names that OnFireCompScript
            // dispatches.
            return _verifyCompEvents.Contains(eventName);
        }


        /// <summary>
        /// Callback names that OnFireCompScript forwards to the engine's Verify object.
        /// CompEventHandlerExists answers from the same set, so a name added here also needs a
        /// branch there.
        /// </summary>
        private static HashSet<string> _verifyCompEvents = new HashSet<string>(new string[]{
            "OnGroupCreated",
            "OnFieldChange",
            "OnPrepareDBSearch",
            "OnSelectRow",
        });

        public bool OnFireCompScript(int eventPhase, string eventName, ref object vResult, ref object vParams)
        {
            if (_engine != null && !_engine.SearchesConfigured) {
                // not configured
                return false;
            }
            // Only the callback phase is handled; any other phase falls through every branch to
            // false.
            if (eventPhase == (int)EVerifyEventPhase.VERIFY_EVENT_PHASE_CALLBACK && _verifyCompEvents.Contains(eventName)) {
                trace_debug("OnFireCompScript", "event " + eventName);
            }
            if (eventPhase == (int)EVerifyEventPhase.VERIFY_EVENT_PHASE_CALLBACK &&
                eventName == "OnGroupCreated") {
                if (_engine == null) {
                    throw new InvalidOperationException("Engine not initialized");
                }
                // With no Verify object, control falls through the remaining branches, none of
                // which match this name, and the method returns false.
                if (_engine.Verify != null) {
                    return _engine.Verify.OnGroupCreated(ref vResult, ref vParams);
                }
            }
            if (eventPhase == (int)EVerifyEventPhase.VERIFY_EVENT_PHASE_CALLBACK &&
                eventName == "OnFieldChange") {
                if (_engine == null) {
                    throw new InvalidOperationException("Engine not initialized");
                }
                if (_engine.Verify != null) {
                    return _engine.Verify.OnFieldChange(ref vResult, ref vParams);
                }
            }
            if (eventPhase == (int)EVerifyEventPhase.VERIFY_EVENT_PHASE_CALLBACK &&
                eventName == "OnPrepareDBSearch") {
                if (_engine == null) {
                    throw new InvalidOperationException("Engine not initialized");
                }
                if (_engine.Verify != null) {
                    return _engine.Verify.OnPrepareDBSearch(ref vResult, ref vParams);
                }
            }
            if (eventPhase == (int)EVerifyEventPhase.VERIFY_EVENT_PHASE_CALLBACK &&
                eventName == "OnSelectRow") {
                if (_engine == null) {
                    throw new InvalidOperationException("Engine not initialized");
                }
                if (_engine.Verify != null) {
                    return _engine.Verify.OnSelectRow(ref vResult, ref vParams);
                }
            }

            return false;
        }



        #endregion

    }
}
