// Stand-in for the runtime's script manager reaching the add-in manager (COM class Zendelor.AddIn.AddInManager, 054):
// a component event without a handler of its own goes to the component add-ins deployed for the controller's role
// (import add-ins by the import channels, the role's verify or export add-in), which the add-in manager loads for the
// controller's client from the add-in directory <root>/AddIns on first use; the import add-ins load again when the
// component sets Comp::ReloadImportVstaAddins.
using System;
using System.IO;
using System.Reflection;

namespace Zendelor.DCore.Interop
{
    public partial class ScriptManager
    {
        internal _Controller owner;
        private object addInManager;
        private bool addInsTried;
        private const int ImportAddIn = 2;        // EAddInType.Import
        /// <summary>EAddInType of a component add-in -> EComponentHandlerType its events go by (Import/script, Verify, Export).</summary>
        private static readonly System.Collections.Generic.Dictionary<int, int> HandlerOf = new System.Collections.Generic.Dictionary<int, int> { { ImportAddIn, 1 }, { 4, 3 }, { 5, 4 } };
        private readonly System.Collections.Generic.List<int> handlerTypes = new System.Collections.Generic.List<int>();   // of the add-ins loaded

        private object AddInManager
        {
            get
            {
                if (!addInsTried && owner != null && owner.Config != null && owner.Config.CID != null)
                {
                    addInsTried = true;
                    try
                    {
                        object m = Microsoft.VisualBasic.Interaction.CreateObject("Zendelor.AddIn.AddInManager");
                        object storage = m.GetType().GetProperty("StorageManager").GetValue(m, null);
                        storage.GetType().GetProperty("AddInDirectory").SetValue(storage, Path.Combine(owner.profile.Root, "AddIns"), null);
                        Call(m, "Connect", owner);
                        addInManager = m;
                        foreach (object deployed in (Array)Call(storage, "GetDeployInfoByRole", owner.ComponentRole))
                        {
                            int type = Convert.ToInt32(deployed.GetType().GetProperty("AddInType").GetValue(deployed, null));
                            if (!HandlerOf.ContainsKey(type) || handlerTypes.Contains(HandlerOf[type])) continue;
                            try { Call(m, "LoadAddInsForComponentRole", type, owner.ComponentRole, owner.Config.ClientId); handlerTypes.Add(HandlerOf[type]); }
                            catch (Exception) { }   // this add-in does not load: its events stay unhandled
                        }
                    }
                    catch (Exception) { }   // no add-in manager beside the program: no script events
                }
                return addInManager;
            }
        }

        private void ReloadImportAddIns()
        {
            if (addInManager == null) return;
            Call(addInManager, "UnloadAddInsForComponentRole", ImportAddIn, owner.ComponentRole, owner.Config.ClientId);
            Call(addInManager, "LoadAddInsForComponentRole", ImportAddIn, owner.ComponentRole, owner.Config.ClientId);
            if (!handlerTypes.Contains(HandlerOf[ImportAddIn])) handlerTypes.Add(HandlerOf[ImportAddIn]);
        }

        /// <summary>The component handler type of the loaded add-in that handles the event, else 0.</summary>
        private int AddInHandlerOf(string EventName)
        {
            object m = AddInManager;
            if (m == null) return 0;
            foreach (int handler in handlerTypes)
            {
                try { if ((bool)Call(m, "ExistsComponentEvent", handler, EventName, owner.Config.ClientId)) return handler; }
                catch (Exception) { }     // no add-in of that type loaded under that name
            }
            return 0;
        }

        private bool AddInEventExists(string EventName) { return AddInHandlerOf(EventName) != 0; }

        private bool FireAddInEvent(string EventName, ref object Result, ref object Parameters)
        {
            int handler = AddInHandlerOf(EventName);
            if (handler == 0) return false;
            object[] args = { handler, EventName, owner.Config.ClientId, Parameters as object[] ?? new[] { Parameters }, false, null };
            Result = Call(addInManager, "FireComponentEvent", args);
            Parameters = args[3];
            return true;
        }

        /// <summary>Calls the add-in manager's public (COM) method of that name; enum parameters take the numbers given.</summary>
        private static object Call(object target, string name, params object[] args)
        {
            foreach (MethodInfo m in target.GetType().GetMethods())
            {
                ParameterInfo[] ps = m.GetParameters();
                if (m.Name != name || ps.Length != args.Length) continue;
                if (name == "Connect" && ps[0].ParameterType != typeof(object)) continue;     // Connect(object), as the engine calls it
                for (int i = 0; i < ps.Length; i++)
                {
                    Type t = ps[i].ParameterType.IsByRef ? ps[i].ParameterType.GetElementType() : ps[i].ParameterType;
                    if (t.IsEnum && args[i] is int) args[i] = Enum.ToObject(t, args[i]);
                }
                try { return m.Invoke(target, args); }
                catch (TargetInvocationException e) { throw e.InnerException; }
            }
            throw new MissingMethodException("Zendelor.AddIn.AddInManager", name);
        }
    }
}
