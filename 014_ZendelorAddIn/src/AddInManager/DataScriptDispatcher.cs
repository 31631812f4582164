/*
 * Routes host events and document constraint calls to handler objects that are found by reflection
 * in an add-in assembly. InitializeAddIn must run first: it creates an instance of every class
 * tagged with the handler attribute, calls its Connect method and stores it in a static table
 * keyed by handler type name plus identifier, and most entry points throw until that is done.
 * UpdateHost then reports each document handler's constraint methods and their fields to the host
 * application and seals it. The Fire methods look up a handler in that table, or use a cached base
 * application object for component events, and invoke the named method. The IntPtr variants first
 * turn raw interface pointers plus type-name strings into wrapper objects, and for some events
 * they repack the arguments into event-args objects.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;
using BRAROZO.X4D.AnalyzeEvents;

using Zendelor.AddIn.DCore;

namespace Zendelor.AddIn.AddInManager
{
    /// <summary>
    /// All dispatch state lives in static fields, so one handler table and one base application
    /// object serve every caller in the process, and the two flags make InitializeAddIn and
    /// UpdateHost one-shot for the process lifetime.
    /// </summary>
    public static class DataScriptDispatcher
    {
        /// <summary>
        /// Separator passed to Import.BatchListItem.ToString when a component event returns a batch
        /// list or batch list item and it is turned into strings for the host; changing it changes
        /// the text the host receives.
        /// </summary>
        private const string mBatchListDelimiter = "#@!@#";

        /// <summary>
        /// Handler instances keyed by HandlerType.ToString() + Identifier, concatenated with no
        /// separator; for example HT_DOCUMENT with identifier Invoice gives the key
        /// HT_DOCUMENTInvoice. Only InitializeAddIn fills it, and every lookup below reads it.
        /// </summary>
        private static Dictionary<string, object> m_Handlers = new Dictionary<string, object>();
        /// <summary>
        /// Set only at the very end of InitializeAddIn, so an exception during the scan leaves it
        /// false while handlers registered before the failure stay in m_Handlers.
        /// </summary>
        private static bool m_Initialized = false;
        /// <summary>
        /// Set by UpdateHost after DataApp.Seal returns; it blocks a second host update.
        /// </summary>
        private static bool m_HostUpdated = false;
        /// <summary>
        /// Start mode recorded by InitializeAddIn; UpdateHost refuses to run when it is
        /// ASM_SPECIALDEBUGGING_REMOTE.
        /// </summary>
        private static Zendelor.AddIn.EAddInStartMode m_StartMode = Zendelor.AddIn.EAddInStartMode.ASM_NORMAL;
        /// <summary>
        /// Taken from DataApp in InitializeAddIn and used by FireConstraintIntPtr to create the
        /// field dictionary handed to constraint handlers, so that path needs initialization first.
        /// </summary>
        private static Zendelor.AddIn.ObjectFactory m_ObjectFactory = null;
        /// <summary>
        /// Base application object for component events, cached from the first non-null BaseApp
        /// passed to the five-argument FireComponentEventIntPtr and never replaced afterwards.
        /// </summary>
        private static object m_BaseApp = null;

        /// <summary>
        /// Lets the host check whether the three-argument FireComponentEventIntPtr can be used yet,
        /// since that overload dispatches to m_BaseApp.
        /// </summary>
        public static bool isBaseAppSet() {
            if (m_BaseApp == null) {
                return false;
            }

            return true;
        }

        /// <summary>
        /// Each handler class needs a public parameterless constructor and a public Connect method
        /// that accepts (DataApp.App, DataApp). Only a completed earlier call blocks this one; see
        /// m_Initialized.
        /// </summary>
        public static void InitializeAddIn(Assembly assembly, Zendelor.AddIn.DataScriptApplication DataApp, Zendelor.AddIn.EAddInStartMode StartMode)
        {
            if (m_Initialized)
                throw new Exception("Error: Method can't be called a second time!");

            m_StartMode = StartMode;
            // Stored before the scan so the factory is available once handlers are connected and
            // constraints fire.
            m_ObjectFactory = DataApp.ObjectFactory;

            Zendelor.AddIn.X4DHandlerAttribute xdha;
            object AddInHandler;
            MethodInfo Connect;
            object[] Parameters;
            // Every type is scanned, and a class carrying several handler attributes is registered
            // once per attribute, under different keys and with a separate instance each.
            foreach (System.Type t in assembly.GetTypes())
            {
                foreach (System.Attribute attr in t.GetCustomAttributes(true))
                {
                    // The type comparison is exact, so a class derived from the handler attribute
                    // would not register the class it is placed on.
                    if (attr.GetType() == typeof(Zendelor.AddIn.X4DHandlerAttribute))
                    {
                        xdha = (Zendelor.AddIn.X4DHandlerAttribute)attr;

                        // Two classes with the same handler type and identifier produce the same
                        // key; the second aborts initialization with this exception before it is
                        // instantiated.
                        if (m_Handlers.ContainsKey(xdha.HandlerType.ToString() + xdha.Identifier))
                            throw new Exception("Error: DataScript addin contains two event handler class definitions for the same element: "
                                + xdha.HandlerType.ToString() + ", " + xdha.Identifier);

                        // Activator.CreateInstance needs a public parameterless constructor;
                        // without one it throws and initialization stops.
                        AddInHandler = Activator.CreateInstance(t);

                        // GetMethod by name finds only public methods, and it throws
                        // AmbiguousMatchException if Connect is overloaded.
                        Connect = t.GetMethod("Connect");

                        if (Connect == null)
                            throw new Exception(t.Name + " has no method Connect");

                        Parameters = new object[2];
                        Parameters[0] = DataApp.App;
                        Parameters[1] = DataApp;

                        // Connect runs before the handler is added, so a handler whose Connect
                        // throws is never registered; Invoke wraps that exception in
                        // TargetInvocationException.
                        Connect.Invoke(AddInHandler, Parameters);
                        m_Handlers.Add(xdha.HandlerType.ToString() + xdha.Identifier, AddInHandler);
                    }
                }
            }

            m_Initialized = true;
        }

        /// <summary>
        /// Registers the constraint methods, their used fields and their no-execution entries for
        /// each document and document template handler with DataApp, then seals it. It must follow
        /// InitializeAddIn, may run only once, and does not run in remote special debugging mode.
        /// </summary>
        public static void UpdateHost(Assembly assembly, Zendelor.AddIn.DataScriptApplication DataApp)
        {
            if (m_HostUpdated)
                throw new Exception("Error: Method can't be called a second time!");

            if (m_StartMode == Zendelor.AddIn.EAddInStartMode.ASM_SPECIALDEBUGGING_REMOTE)
                throw new Exception("Error: Method can't be called during special debugging!");

            if (!m_Initialized)
                throw new Exception("Data script addin is not initialized");

            Zendelor.AddIn.EDataHandlerType HandlerType;
            string Identifier;
            ConstraintInfo ci;

            Zendelor.AddIn.X4DHandlerAttribute xdha;
            Zendelor.AddIn.X4DConstraintHandlerAttribute xdcha;
            Zendelor.AddIn.X4DUseFieldAttribute xduf;
            Zendelor.AddIn.X4DConstraintNoExecution xdcne;

            // The assembly is scanned again rather than m_Handlers, but the same handler attribute
            // test applies as in InitializeAddIn.
            foreach (System.Type t in assembly.GetTypes())
            {
                foreach (System.Attribute classAttr in t.GetCustomAttributes(true))
                {
                    if (classAttr.GetType() == typeof(Zendelor.AddIn.X4DHandlerAttribute))
                    {
                        xdha = (Zendelor.AddIn.X4DHandlerAttribute)classAttr;
                        // Only document and document template handlers can declare constraints;
                        // all other handler kinds are skipped.
                        if (xdha.HandlerType != Zendelor.AddIn.EDataHandlerType.HT_DOCUMENT && xdha.HandlerType != Zendelor.AddIn.EDataHandlerType.HT_DOCUMENTTEMPLATE)
                            continue;

                        Identifier = xdha.Identifier;
                        HandlerType = xdha.HandlerType;

                        // GetMethods returns public methods including inherited ones, so a
                        // constraint method declared in a base class is registered too.
                        foreach (MethodInfo m in t.GetMethods())
                        {
                            foreach (System.Attribute methodAttr in m.GetCustomAttributes(true))
                            {
                                if (methodAttr.GetType() == typeof(Zendelor.AddIn.X4DConstraintHandlerAttribute))
                                {
                                    xdcha = (Zendelor.AddIn.X4DConstraintHandlerAttribute)methodAttr;
                                    // ci is the entry that the field registrations below attach
                                    // to; the method name is passed along with the attribute's
                                    // name, type and priority.
                                    ci = DataApp.AddConstraintEntry(HandlerType, Identifier, xdcha.Name, m.Name, xdcha.Type, xdcha.Priority);
                                    
                                    // Use-field attributes are read from the same method's
                                    // attributes, so each one adds a field with its validity and
                                    // read-only flags to the constraint declared on that method.
                                    foreach (System.Attribute paramAttr in m.GetCustomAttributes(true))
                                    {
                                        if (paramAttr.GetType() == typeof(Zendelor.AddIn.X4DUseFieldAttribute))
                                        {
                                            xduf = (Zendelor.AddIn.X4DUseFieldAttribute)paramAttr;
                                            DataApp.AddFieldToConstraint(ci, xduf.FieldName, xduf.MustBeValid, xduf.ReadOnlyAccess);
                                        }
                                    }
                                }
                            }
                        }

                        // Class-level no-execution attributes are recorded under this handler's
                        // type and identifier; because this loop sits inside the handler-attribute
                        // branch, a class with several handler attributes records them once per
                        // handler attribute.
                        foreach (System.Attribute methodAttr in t.GetCustomAttributes(true))
                        {
                            if (methodAttr.GetType() == typeof(Zendelor.AddIn.X4DConstraintNoExecution))
                            {
                                xdcne = (Zendelor.AddIn.X4DConstraintNoExecution)methodAttr;
                                DataApp.AddConstraintNoExecutionEntry(HandlerType, Identifier, xdcne.ConstraintName);
                            }
                        }
                    }
                }
            }

            // Sealing happens only after every type has been scanned, so an exception during the
            // scan leaves DataApp unsealed and m_HostUpdated false.
            DataApp.Seal();

            m_HostUpdated = true;
        }

        /// <summary>
        /// Lists each event of the loaded handlers as handler key plus method name; for example
        /// HT_DOCUMENTInvoice plus OnLoad gives HT_DOCUMENTInvoiceOnLoad. It does not check
        /// m_Initialized and returns an empty array before InitializeAddIn.
        /// </summary>
        public static string[] GetDataScriptEvents()
        {
            List<string> evtNames = new List<string>();

            foreach (string key in m_Handlers.Keys)
            {
                object hndl = m_Handlers[key];

                foreach (MethodInfo m in hndl.GetType().GetMethods())
                {
                    // Comparing full type names drops methods inherited from object or a base
                    // class, but public static methods and property accessors declared by the
                    // class itself are listed too.
                    if (m.DeclaringType.FullName == m_Handlers[key].GetType().FullName)
                    {
                        // only methods declared by the event handler class itself
                        evtNames.Add(key + m.Name);
                    }
                }
            }

            return evtNames.ToArray();
        }

        /// <summary>
        /// Returns true only when a handler is registered for HandlerType + Identifier and has a
        /// public method named EventName that the handler class itself declares, which matches what
        /// GetDataScriptEvents lists. It reads neither assembly nor DataApp.
        /// </summary>
        public static bool ExistsDataScriptEvent(Assembly assembly, Zendelor.AddIn.DataScriptApplication DataApp, Zendelor.AddIn.EDataHandlerType HandlerType, string EventName, string Identifier)
        {
            if (!m_Initialized)
                throw new Exception("Data script addin is not initialized");

            if (m_Handlers.ContainsKey(HandlerType.ToString() + Identifier))
            {
                object hndl = m_Handlers[HandlerType.ToString() + Identifier];

                // GetMethod throws AmbiguousMatchException if the handler has overloads of
                // EventName.
                MethodInfo m = hndl.GetType().GetMethod(EventName);
                if (m == null)
                    return false;

                // A method inherited from object or a base class does not count as an event.
                if (m.DeclaringType.FullName != hndl.GetType().FullName)
                    return false;

                return true;
            }

            return false;
        }

        /// <summary>
        /// Invokes the named method on the registered handler with Parameters unchanged, so they
        /// must already be the managed types the method expects. Unlike ExistsDataScriptEvent,
        /// inherited public methods are also found here.
        /// </summary>
        public static object FireDataScriptEventRemote(Assembly assembly, Zendelor.AddIn.DataScriptApplication DataApp, Zendelor.AddIn.DCore.Controller App, Zendelor.AddIn.EDataHandlerType HandlerType, string EventName, string Identifier, object[] Parameters)
        {
            if (!m_Initialized)
                throw new Exception("Data script addin is not initialized");

            if (m_Handlers.ContainsKey(HandlerType.ToString() + Identifier))
            {
                object hndl = m_Handlers[HandlerType.ToString() + Identifier];

                MethodInfo m = hndl.GetType().GetMethod(EventName);
                if (m == null)
                    throw new Exception(hndl.GetType().Name + " has no method " + EventName);

                // Exceptions thrown by the handler reach the caller wrapped in
                // TargetInvocationException; a wrong argument count or type makes Invoke itself
                // throw.
                return m.Invoke(hndl, Parameters);
            }
            else throw new Exception("No handler class for event (" + HandlerType.ToString() + ", " + EventName + ", " + Identifier + ") found");
        }

        /// <summary>
        /// Converts the host's pointer-based parameters, invokes the handler method, and for the
        /// add-in manager's OnPreparePageRecognition writes the arguments, which the handler may
        /// have changed, back to the host's graph.
        /// </summary>
        public static object FireDataScriptEventIntPtr(Zendelor.AddIn.EDataHandlerType HandlerType, string EventName, string Identifier, object[] Parameters, string[] ParameterTypes)
        {
            if (!m_Initialized)
                throw new Exception("Data script addin is not initialized");

            if (m_Handlers.ContainsKey(HandlerType.ToString() + Identifier))
            {
                object hndl = m_Handlers[HandlerType.ToString() + Identifier];

                MethodInfo m = hndl.GetType().GetMethod(EventName);
                if (m == null)
                    throw new Exception(hndl.GetType().Name + " has no method " + EventName);

                // objs can differ in shape from Parameters: for OnPreparePageRecognition it has
                // two elements, and the second is a PageRecognitionArgs deserialized from the
                // graph's Args node.
                object[] objs = ConvertParameterListIntPtr(EventName, Parameters, ParameterTypes);
                object ret = m.Invoke(hndl, objs);
                // Page recognition makes a round trip: the handler edits the PageRecognitionArgs
                // object, and its serialized bytes replace the Args blob so the host sees the
                // changes after the call.
                if (HandlerType == Zendelor.AddIn.EDataHandlerType.HT_ADDINMANAGER
                    && EventName == "OnPreparePageRecognition")
                {
                    var args = objs[1] as PageRecognitionArgs;
                    if (args != null)
                    {

                        byte[] bytes = args.Serialize();

                        // The graph is obtained again from the raw pointer in the original
                        // Parameters[1], not from the converted wrapper in objs[1].
                        IntPtr ptrType0 = (IntPtr)(int)Parameters[1];
                        Zendelor.LibDGraph2.Interop.DGraph igraph = (Zendelor.LibDGraph2.Interop.DGraph)Marshal.GetObjectForIUnknown(ptrType0);
                        LibDGraph2.DGraph graph = new LibDGraph2.DGraph(igraph);
                        if (graph == null) throw new InvalidOperationException("The internal second parameter of OnPreparePageRecognition has an invalid type. A DGraph was expected.");
                        // Uses the same Args node that ConvertParameterListIntPtr read the bytes
                        // from.
                        LibDGraph2.DNode node = graph.GetDescendant("Args");
                        node.SetValueBlob(bytes);
                    }
                }

                return ret;
            }

            throw new Exception("No handler class for event (" + HandlerType.ToString() + ", " + EventName + ", " + Identifier + ") found");
        }

        /// <summary>
        /// Uses the same lookup and conversion as the shorter overload but returns the handler's
        /// result without the page recognition write-back; assembly, DataApp and App are not read.
        /// </summary>
        public static object FireDataScriptEventIntPtr(Assembly assembly, Zendelor.AddIn.DataScriptApplication DataApp, Zendelor.AddIn.DCore.Controller App, Zendelor.AddIn.EDataHandlerType HandlerType, string EventName, string Identifier, object[] Parameters, string[] ParameterTypes)
        {
            if (!m_Initialized)
                throw new Exception("Data script addin is not initialized");

            if (m_Handlers.ContainsKey(HandlerType.ToString() + Identifier))
            {
                object hndl = m_Handlers[HandlerType.ToString() + Identifier];

                MethodInfo m = hndl.GetType().GetMethod(EventName);
                if (m == null)
                    throw new Exception(hndl.GetType().Name + " has no method " + EventName);

                return m.Invoke(hndl, ConvertParameterListIntPtr(EventName, Parameters, ParameterTypes));
            }

            throw new Exception("No handler class for event (" + HandlerType.ToString() + ", " + EventName + ", " + Identifier + ") found");
        }

        /// <summary>
        /// Dispatches to the cached m_BaseApp; until the five-argument overload has cached one,
        /// BaseApp is null and GetType throws, so callers can test isBaseAppSet first.
        /// </summary>
        public static object FireComponentEventIntPtr(string EventName, object[] Parameters, string[] ParameterTypes)
        {
            return FireComponentEventIntPtr(null, m_BaseApp, EventName, Parameters, ParameterTypes);
        }

        /// <summary>
        /// Invokes EventName on BaseApp with converted parameters, then turns typed results into
        /// forms the host can take: plain integers for result enums and strings for batch lists. It
        /// does not need InitializeAddIn and does not read assembly.
        /// </summary>
        public static object FireComponentEventIntPtr(Assembly assembly, object BaseApp, string EventName, object[] Parameters, string[] ParameterTypes)
        {
            // Only the first non-null BaseApp is cached; later calls still invoke the object
            // passed in, even if it differs from the cached one.
            if (m_BaseApp == null) {
                m_BaseApp = BaseApp;
            }

            MethodInfo m = BaseApp.GetType().GetMethod(EventName);
            if (m == null)
                throw new Exception(BaseApp.GetType().Name + " has no method " + EventName);

            object[] params1 = ConvertParameterListIntPtr(EventName, Parameters, ParameterTypes);
            object ret = m.Invoke(BaseApp, params1);

            // The OnPeekText and OnPrepareFieldCompletions results are unboxed to int without a
            // null check, so those handlers must return a value.
            if (EventName == "OnPeekText")
                return (int)ret;
            // The OnImageRotated result passes through unchanged, whatever its type.
            if (EventName == "OnImageRotated")
                return ret;
            else if (EventName == "OnPrepareFieldCompletions")
            {
                // params1[1] is the args object built by ConvertParameterListIntPtr; the handler
                // may have edited FieldAlternatives, and SaveToCOMObject pushes those edits back
                // to the native collection before the result is returned.
                Verify.OnPrepareFieldCompletionsEventArgs args = (Verify.OnPrepareFieldCompletionsEventArgs)params1[1];
                args.FieldAlternatives.SaveToCOMObject();
                
                return (int)ret;
            }
            else if (ret != null)
            {
                // The type checks are exact: each listed enum is returned as its integer value,
                // while any other enum or type falls through to the unchanged return at the end.
                if (ret.GetType() == typeof(Verify.EReturnValue))
                {
                    return (int)ret;
                }
                else if (ret.GetType() == typeof(Export.EExportScriptResult))
                {
                    return (int)ret;
                }
                else if (ret.GetType() == typeof(Verify.EPrepareFieldCompletionReturnValue))
                {
                    return (int)ret;
                }
                else if (ret.GetType() == typeof(Verify.EPeekTextReturnValue))
                {
                    return (int)ret;
                }
                else if (ret.GetType() == typeof(Import.EImportScriptResult))
                {
                    return (int)ret;
                }
                else if (ret.GetType() == typeof(Import.BatchList))
                {
                    // Each item is rendered by ToString(mBatchListDelimiter) into one array slot
                    // in enumeration order, so a list of three items reaches the host as a
                    // three-element string array.
                    Import.BatchList bl = (Import.BatchList)ret;
                    string[] serialized = new string[bl.Count];
                    int i = 0;
                    foreach (Import.BatchListItem item in bl)
                    {
                         serialized[i] = item.ToString(mBatchListDelimiter);
                        i++;
                    }

                    return serialized;
                }
                else if (ret.GetType() == typeof(Import.BatchListItem))
                {
                    // A single returned item is rendered the same way, as one string.
                    Import.BatchListItem bl = (Import.BatchListItem)ret;
                    return bl.ToString(mBatchListDelimiter);
                }
            }

            return ret;
        }

        /// <summary>
        /// Builds the managed argument list for a host call. Params and ParamTypes are parallel: an
        /// empty type name keeps the value as it is, and a non-empty one marks the value as an
        /// interface pointer to wrap in the named managed type. Some events then repack the
        /// converted values into a two-element array made of the first value and an event-args
        /// object.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(MethodImplOptions.NoOptimization)]
        private static object[] ConvertParameterListIntPtr(string EventName, object[] Params, string[] ParamTypes)
        {
            int cnt;
            // The output has the same length as Params, and ParamTypes must be at least that long
            // or indexing throws.
            object[] params2 = new object[Params.Length];

            cnt = 0;
            foreach (object o in Params)
            {
                // A null value stays null, whatever its type name says.
                if (o == null)
                    params2[cnt] = null;
                else if (!string.IsNullOrEmpty(ParamTypes[cnt]))
                {
                    // The host passes pointers as boxed Int64 values (they do not fit in 32 bits in a
                    // 64-bit process).
                    long pointerValue = Convert.ToInt64(o);
                    // Convert.ToInt64 accepts any boxed integer type, so the host's pointer can
                    // arrive as 32-bit or 64-bit values.
                    IntPtr ptr = (IntPtr)pointerValue;

                    // A zero pointer becomes a null argument and is neither wrapped nor released.
                    if (ptr == System.IntPtr.Zero)
                        params2[cnt] = null;
                    else
                    {
						// Type names are matched case-sensitively against a fixed list, apart from
						// the qualified text-items name. Each match wraps the runtime callable
						// wrapper from Marshal.GetObjectForIUnknown in the add-in's managed class.
						if (ParamTypes[cnt] == "IRID")
						{
							Zendelor.DRID.Interop.RID rid = (Zendelor.DRID.Interop.RID)Marshal.GetObjectForIUnknown(ptr);
							params2[cnt] = new DRID.RID(rid);
						}
						else if (ParamTypes[cnt] == "IRegion")
						{
							Zendelor.DRID.Interop.IRegion r = (Zendelor.DRID.Interop.IRegion)Marshal.GetObjectForIUnknown(ptr);
							params2[cnt] = new DRID.Region(r);
						}
						else if (ParamTypes[cnt] == "IField")
						{
							Zendelor.DRID.Interop.IField f = (Zendelor.DRID.Interop.IField)Marshal.GetObjectForIUnknown(ptr);
							params2[cnt] = new DRID.Field(f);
						}
						else if (ParamTypes[cnt] == "SuperDoc")
						{
							Zendelor.DCore.Interop.SuperDoc istd = (Zendelor.DCore.Interop.SuperDoc)Marshal.GetObjectForIUnknown(ptr);
							params2[cnt] = new DCore.SuperDoc(istd);
						}
                        else if (ParamTypes[cnt] == "IControl")
                        {
                            // The short IControl name and the long qualified name produce the same
                            // Verify.Control wrapper; IRect likewise accepts two names.
                            Zendelor.Verify.Interop.IControl ivc = (Zendelor.Verify.Interop.IControl)Marshal.GetObjectForIUnknown(ptr);
                            params2[cnt] = new Verify.Control(ivc);
                        }
						else if (ParamTypes[cnt] == "BRAROZO.X4D.WebVerify.Core.InterfaceImpl.IControl")
						{
							Zendelor.Verify.Interop.IControl ivc = (Zendelor.Verify.Interop.IControl)Marshal.GetObjectForIUnknown(ptr);
							params2[cnt] = new Verify.Control(ivc);
						}
						else if (ParamTypes[cnt] == "IRect" || ParamTypes[cnt] == "BRAROZO.X4D.WebVerify.Core.InterfaceImpl.RectImpl")
                        {
                            Zendelor.Verify.Interop.IRect ivr = (Zendelor.Verify.Interop.IRect)Marshal.GetObjectForIUnknown(ptr);
                            params2[cnt] = new Verify.Rect(ivr);
                        }
                        else if (ParamTypes[cnt] == "IDGraph")
                        {
                            Zendelor.LibDGraph2.Interop.DGraph idgr = (Zendelor.LibDGraph2.Interop.DGraph)Marshal.GetObjectForIUnknown(ptr);
                            params2[cnt] = new LibDGraph2.DGraph(idgr);
                        }
                        else if (ParamTypes[cnt] == "IDNode")
                        {
                            Zendelor.LibDGraph2.Interop.DNode idgr = (Zendelor.LibDGraph2.Interop.DNode)Marshal.GetObjectForIUnknown(ptr);
                            params2[cnt] = new LibDGraph2.DNode(idgr);
                        }
						else if (ParamTypes[cnt] == "ITextItems" || string.Compare(ParamTypes[cnt], "BRAROZO.X4D.WebVerify.Core.InterfaceImpl.TextItemsImpl", true) == 0)
						{
							// Text items become a read-only collection for OnPeekText and for
							// index 1 of OnPrepareFieldCompletions, and a writable
							// TextItemCollection otherwise, for example index 2 of
							// OnPrepareFieldCompletions. The qualified implementation name here is
							// compared case-insensitively, unlike every other name.
							if (EventName == "OnPeekText") {
								Zendelor.Verify.Interop.ITextItems ti = (Zendelor.Verify.Interop.ITextItems)Marshal.GetObjectForIUnknown(ptr);
								params2[cnt] = new Verify.TextItemReadOnlyCollection(ti);
							}
							else if (EventName == "OnPrepareFieldCompletions" && cnt == 1) {
								Zendelor.Verify.Interop.ITextItems ti = (Zendelor.Verify.Interop.ITextItems)Marshal.GetObjectForIUnknown(ptr);
								params2[cnt] = new Verify.TextItemReadOnlyCollection(ti);
							}
							else {
								Zendelor.Verify.Interop.ITextItems ti = (Zendelor.Verify.Interop.ITextItems)Marshal.GetObjectForIUnknown(ptr);
								params2[cnt] = new Verify.TextItemCollection(ti);
							}
						}
                        else if (ParamTypes[cnt] == "Page")
                        {
                            Zendelor.DCore.Interop.Page ipage = (Zendelor.DCore.Interop.Page)Marshal.GetObjectForIUnknown(ptr);
                            params2[cnt] = new Zendelor.AddIn.DCore.Page(ipage);
                        }
                        else if (ParamTypes[cnt] == "Sheet")
                        {
                            Zendelor.DCore.Interop.Sheet isheet = (Zendelor.DCore.Interop.Sheet)Marshal.GetObjectForIUnknown(ptr);
                            params2[cnt] = new Zendelor.AddIn.DCore.Sheet(isheet);
                        }
                        else throw new Exception("Unknown type: " + ParamTypes[cnt]);

                        // This runs after wrapping: the runtime callable wrapper holds its own
                        // reference, so this drops one reference on the incoming pointer.
                        Marshal.Release(ptr);
                    }
                }
                else
                    params2[cnt] = o;

                // cnt tracks the position in Params, which keeps ParamTypes[cnt] and params2[cnt]
                // aligned with o.
                cnt++;
            }

            // OnPeekText expects at least four values: index 0 passes through, the rectangle,
            // read-only text items and key-shift flags become one OnPeekTextEventArgs, and
            // anything after index 3 is dropped.
            if (EventName == "OnPeekText")
            {
                object[] s = new object[2];
                s[0] = params2[0];
                Verify.OnPeekTextEventArgs pe = new Verify.OnPeekTextEventArgs();
                pe.Rectangle = (Verify.Rect)params2[1];
                pe.PeekText = (Verify.TextItemReadOnlyCollection)params2[2];
                // Unboxing needs the value to be the enum or its underlying integer type; a null
                // here throws NullReferenceException.
                pe.Flags = (Verify.EKeyShift)params2[3];
                s[1] = pe;
                return s;
            }
            else if(EventName == "OnImageRotated"){
                object[] s = new object[2];
                s[0] = params2[0];
                Verify.OnImageRotatedEventArgs re = new Verify.OnImageRotatedEventArgs();
                re.AbsoluteAngle =  Convert.ToDouble(params2[1]);
                re.ReleativeAngle =  Convert.ToDouble(params2[2]);
                re.ImageType = (DCore.EImageTag)params2[3];
                re.ImageSaved = Convert.ToBoolean(params2[4]);
                s[1] = re;
                return s;
            }
            else if (EventName == "OnPrepareFieldCompletions")
            {
                // OnPrepareFieldCompletions expects three values. Index 1 was wrapped read-only
                // and index 2 writable above, which matches these casts, and
                // FireComponentEventIntPtr saves FieldAlternatives back after the handler returns.
                object[] s = new object[2];
                s[0] = params2[0];
                Verify.OnPrepareFieldCompletionsEventArgs pe = new Verify.OnPrepareFieldCompletionsEventArgs();
                pe.TextCompletions = (Verify.TextItemReadOnlyCollection)params2[1];
                pe.FieldAlternatives = (Verify.TextItemCollection)params2[2];
                
                s[1] = pe;
                return s;
            }
            else if (EventName == "OnPreparePageRecognition")
            {
                // The second value must have been passed with the type name IDGraph. Its Args node
                // holds the serialized PageRecognitionArgs, values after index 1 are dropped, and
                // the shorter FireDataScriptEventIntPtr writes the args back for the add-in
                // manager after the handler runs.
                LibDGraph2.DGraph dgraph = params2[1] as LibDGraph2.DGraph;
                if (dgraph == null) throw new InvalidOperationException("The internal second parameter of OnPreparePageRecognition has an invalid type. A DGraph was expected.");
                LibDGraph2.DNode node = dgraph.GetDescendant("Args");
                byte[] bytes = node.GetValueBlob();
                PageRecognitionArgs args = new PageRecognitionArgs();
                args.Deserialize(bytes);
                object[] s = new object[2];
                s[0] = params2[0];
                s[1] = args;
                return s;
            }
            else return params2;

        }

        /// <summary>
        /// The handler-table counterpart of FireDataScriptEventRemote: Parameters go to the method
        /// unchanged, and ParameterTypes, assembly, BaseApp and App are not read.
        /// </summary>
        public static object FireComponentEventRemote(Assembly assembly, Zendelor.AddIn.BaseApplication BaseApp, Zendelor.AddIn.DCore.Controller App, Zendelor.AddIn.EDataHandlerType HandlerType, string EventName, string Identifier, object[] Parameters, string[] ParameterTypes)
        {
            if (!m_Initialized)
                throw new Exception("Data script addin is not initialized");

            if (m_Handlers.ContainsKey(HandlerType.ToString() + Identifier))
            {
                object hndl = m_Handlers[HandlerType.ToString() + Identifier];

                MethodInfo m = hndl.GetType().GetMethod(EventName);
                if (m == null)
                    throw new Exception(hndl.GetType().Name + " has no method " + EventName);

                return m.Invoke(hndl, Parameters);
            }

            throw new Exception("No handler class for event (" + HandlerType.ToString() + ", " + EventName + ", " + Identifier + ") found");
        }

        /// <summary>
        /// Returns whether the document or template handler has a public method whose constraint
        /// attribute Name equals ConstraintName, compared case-sensitively. A missing handler gives
        /// false, but a handler type other than document or template throws.
        /// </summary>
        public static bool ExistsConstraint(Assembly assembly, Zendelor.AddIn.DataScriptApplication DataApp, Zendelor.AddIn.EDataHandlerType HandlerType, string DocumentName, string ConstraintName)
        {
            if (!m_Initialized)
                throw new Exception("Data script addin is not initialized");

            if (HandlerType != Zendelor.AddIn.EDataHandlerType.HT_DOCUMENT && HandlerType != Zendelor.AddIn.EDataHandlerType.HT_DOCUMENTTEMPLATE)
                throw new Exception("The method call ExistsConstraint() is only allowed for documents oder document templates");

            object hndl;
            Zendelor.AddIn.X4DConstraintHandlerAttribute xdcha;

            if (m_Handlers.ContainsKey(HandlerType.ToString() + DocumentName))
            {
                hndl = m_Handlers[HandlerType.ToString() + DocumentName];

                // Inherited public methods are scanned too, which is the same set UpdateHost
                // registered.
                foreach (MethodInfo m in hndl.GetType().GetMethods())
                {
                    foreach (System.Attribute methodAttr in m.GetCustomAttributes(true))
                    {
                        if (methodAttr.GetType() == typeof(Zendelor.AddIn.X4DConstraintHandlerAttribute))
                        {
                            xdcha = (Zendelor.AddIn.X4DConstraintHandlerAttribute)methodAttr;
                            if (xdcha.Name == ConstraintName)
                                return true;
                        }
                    }
                }
            }

            return false;
        }

        /// <summary>
        /// Runs the first public method of the handler whose constraint attribute is named
        /// ConstraintName, passes it (Result, Fields), and checks that the returned value fits the
        /// constraint's kind.
        /// </summary>
        public static Zendelor.AddIn.AddInManager.EConstraintReturnValue FireConstraintRemote(Assembly assembly, Zendelor.AddIn.DataScriptApplication DataApp, Zendelor.AddIn.DCore.Controller App, Zendelor.AddIn.EDataHandlerType HandlerType, string DocumentName, string ConstraintName, Zendelor.AddIn.DRID.RID Result, Zendelor.AddIn.FieldDictionary Fields)
        {
            if (!m_Initialized)
                throw new Exception("Data script addin is not initialized");

            if (HandlerType != Zendelor.AddIn.EDataHandlerType.HT_DOCUMENT && HandlerType != Zendelor.AddIn.EDataHandlerType.HT_DOCUMENTTEMPLATE)
                throw new Exception("The method call FireConstraintRemote() is only allowed for documents or document templates");

            object hndl;
            Zendelor.AddIn.X4DConstraintHandlerAttribute xdcha;
            object[] Parameters;
            object ret;


            if (m_Handlers.ContainsKey(HandlerType.ToString() + DocumentName))
            {
                hndl = m_Handlers[HandlerType.ToString() + DocumentName];

                foreach (MethodInfo m in hndl.GetType().GetMethods())
                {
                    foreach (System.Attribute methodAttr in m.GetCustomAttributes(true))
                    {
                        if (methodAttr.GetType() == typeof(Zendelor.AddIn.X4DConstraintHandlerAttribute))
                        {
                            xdcha = (Zendelor.AddIn.X4DConstraintHandlerAttribute)methodAttr;
                            if (xdcha.Name == ConstraintName)
                            {
                                Parameters = new object[2];
                                Parameters[0] = Result;
                                Parameters[1] = Fields;

                                ret = m.Invoke(hndl, Parameters);

                                // A null result is rejected for every constraint kind.
                                if (ret == null)
                                    throw new Exception("Constraint handler must return an EConstraintReturnValue");

                                // Validating constraints must return exactly
                                // EValidatingConstraintReturnValue and generating ones exactly
                                // EGeneratingConstraintReturnValue; constraints of any other kind
                                // get no type check.
                                if (xdcha.Type == Zendelor.AddIn.EConstraintType.CT_VALIDATING && ret.GetType() != typeof(Zendelor.AddIn.EValidatingConstraintReturnValue))
                                    throw new Exception("Validating constraint handler must return an EValidatingConstraintReturnValue");

                                if (xdcha.Type == Zendelor.AddIn.EConstraintType.CT_GENERATING && ret.GetType() != typeof(Zendelor.AddIn.EGeneratingConstraintReturnValue))
                                    throw new Exception("Generating constraint handler must return an EGeneratingConstraintReturnValue");

                                return (Zendelor.AddIn.AddInManager.EConstraintReturnValue)ret;
                            }
                        }
                    }
                }

                // A handler that exists but has no method for the constraint gets a different
                // message from a missing handler, so the two cases can be told apart.
                throw new Exception("No handler method for constraint (" + DocumentName + ", " + ConstraintName + ") found");
            }

            throw new Exception("No handler class for constraint (" + DocumentName + ", " + ConstraintName + ") found");
        }

        /// <summary>
        /// Pointer-based entry for the host that forwards to the full overload with null assembly,
        /// DataApp and App, none of which that overload reads.
        /// </summary>
        public static Zendelor.AddIn.AddInManager.EConstraintReturnValue FireConstraintIntPtr
            (
            Zendelor.AddIn.EDataHandlerType HandlerType, string DocumentName,
            string ConstraintName, IntPtr Result,
            string[] FieldNames,
            bool[] FieldType,
            long[][] FieldInPtr
            )
        {
            return FireConstraintIntPtr(null, null, null, HandlerType, DocumentName, ConstraintName, Result, FieldNames, FieldType, FieldInPtr);
        }


        public static Zendelor.AddIn.AddInManager.EConstraintReturnValue FireConstraintIntPtr(Assembly assembly, Zendelor.AddIn.DataScriptApplication DataApp, Zendelor.AddIn.DCore.Controller App, Zendelor.AddIn.EDataHandlerType HandlerType, string DocumentName, string ConstraintName, IntPtr Result, Zendelor.AddIn.FieldDictionaryIntPtr Fields)
        {
            // This overload always throws; only the overloads that take field names and pointer
            // arrays run constraints.
            throw new Exception("obsolete");
        }

        /// <summary>
        /// Works like FireConstraintRemote but builds the RID and the field dictionary from raw
        /// pointers. FieldNames, FieldType and FieldInPtr are parallel arrays indexed by field, and
        /// FieldNames.Length sets how many entries are read, so the other two must be at least that
        /// long.
        /// </summary>
        public static Zendelor.AddIn.AddInManager.EConstraintReturnValue FireConstraintIntPtr(Assembly assembly, Zendelor.AddIn.DataScriptApplication DataApp, Zendelor.AddIn.DCore.Controller App, Zendelor.AddIn.EDataHandlerType HandlerType, string DocumentName, string ConstraintName, IntPtr Result, string[] FieldNames, bool[] FieldType, long[][] FieldInPtr)
        {
            if (!m_Initialized)
                throw new Exception("Data script addin is not initialized");

            if (HandlerType != Zendelor.AddIn.EDataHandlerType.HT_DOCUMENT && HandlerType != Zendelor.AddIn.EDataHandlerType.HT_DOCUMENTTEMPLATE)
                throw new Exception("The method call FireConstraintIntPtr() is only allowed for documents or document templates");

            object hndl;
            MethodInfo[] mis;
            object[] attrs;

            Zendelor.DRID.Interop.IField ifield;
            Zendelor.AddIn.DRID.Field[] marr;

            long[] arr;

            Zendelor.AddIn.X4DConstraintHandlerAttribute xdcha;
            object[] Parameters;
            object ret;

            if (m_Handlers.ContainsKey(HandlerType.ToString() + DocumentName))
            {
                hndl = m_Handlers[HandlerType.ToString() + DocumentName];

                mis = hndl.GetType().GetMethods();

                foreach (MethodInfo m in mis)
                {
                    attrs = m.GetCustomAttributes(true);
                    foreach (System.Attribute methodAttr in attrs)
                    {
                        if (methodAttr.GetType() == typeof(Zendelor.AddIn.X4DConstraintHandlerAttribute))
                        {
                            xdcha = (Zendelor.AddIn.X4DConstraintHandlerAttribute)methodAttr;
                            if (xdcha.Name == ConstraintName)
                            {
                                Parameters = new object[2];

                                // Copy over pointer to IRID interface as an .NET object
                                Zendelor.DRID.Interop.RID irid = (Zendelor.DRID.Interop.RID)Marshal.GetObjectForIUnknown(Result);
                                // Marshal.GetObjectForIUnknown throws ArgumentNullException for a
                                // zero Result; the wrapping happens only once a matching method is
                                // found.
                                Parameters[0] = new Zendelor.AddIn.DRID.RID(irid);

                                // create .NET field dictionary
                                Zendelor.AddIn.FieldDictionary efd = m_ObjectFactory.CreateNewFieldDictionary();
                                string fname;
                                // Example: FieldNames {Total, Items}, FieldType {true, false} and
                                // FieldInPtr {{p1}, {p2, 0, p3}} map Total to one Field wrapping
                                // p1, and Items to a three-element Field array whose middle entry
                                // is null.
                                for (int i = 0; i < FieldNames.Length; i++)
                                {
                                    fname = FieldNames[i];

                                    // copy over field pointer / pointer list as a .NET object
                                    if (FieldType[i])
                                    {
                                        // For a single field only element [0] of FieldInPtr[i] is
                                        // read, and a zero pointer stores null under the name
                                        // instead of skipping it.
                                        IntPtr ptrType0 = (IntPtr)FieldInPtr[i][0];
                                        if (ptrType0 == System.IntPtr.Zero)
                                            efd.Add(fname, null);
                                        else
                                        {
                                            ifield = (Zendelor.DRID.Interop.IField)Marshal.GetObjectForIUnknown(ptrType0);
                                            efd.Add(fname, new Zendelor.AddIn.DRID.Field(ifield));
                                        }
                                    }
                                    else
                                    {
                                        // For a list field every element is wrapped, so an empty
                                        // inner array gives an empty Field array, not null.
                                        arr = FieldInPtr[i];
                                        marr = new Zendelor.AddIn.DRID.Field[arr.Length];

                                        for (int j = 0; j < arr.Length; j++)
                                        {
                                            IntPtr ptrType0 = (IntPtr)arr[j];
                                            if (ptrType0 == System.IntPtr.Zero)
                                                marr[j] = null;
                                            else
                                            {
                                                ifield = (Zendelor.DRID.Interop.IField)Marshal.GetObjectForIUnknown(ptrType0);
                                                marr[j] = new Zendelor.AddIn.DRID.Field(ifield);
                                            }
                                        }

                                        efd.Add(fname, marr);
                                    }
                                }

                                Parameters[1] = efd;

                                // The handler receives the RID wrapper and the factory-built
                                // dictionary, and the same result checks as in
                                // FireConstraintRemote follow.
                                ret = m.Invoke(hndl, Parameters);

                                if (ret == null)
                                    throw new Exception("Constraint handler must return an EConstraintReturnValue");

                                if (xdcha.Type == Zendelor.AddIn.EConstraintType.CT_VALIDATING && ret.GetType() != typeof(Zendelor.AddIn.EValidatingConstraintReturnValue))
                                    throw new Exception("Validating constraint handler must return an EValidatingConstraintReturnValue");

                                if (xdcha.Type == Zendelor.AddIn.EConstraintType.CT_GENERATING && ret.GetType() != typeof(Zendelor.AddIn.EGeneratingConstraintReturnValue))
                                    throw new Exception("Generating constraint handler must return an EGeneratingConstraintReturnValue");

                                return (Zendelor.AddIn.AddInManager.EConstraintReturnValue)ret;
                            }
                        }
                    }
                }

                // This is reached only when the handler exists but none of its public methods
                // carries a constraint attribute with this name.
                throw new Exception("No handler method for constraint (" + DocumentName + ", " + ConstraintName + ") found");
            }

            throw new Exception("No handler class for constraint (" + DocumentName + ", " + ConstraintName + ") found");
        }

    }
}
