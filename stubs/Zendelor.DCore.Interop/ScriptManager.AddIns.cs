// Stand-in for the runtime's script manager reaching the add-in manager (COM class Zendelor.AddIn.AddInManager, 054):
// a component event without a handler of its own goes to the import (script) add-ins of the controller's role and
// client, which the add-in manager loads from the add-in directory <root>/AddIns on first use and again when the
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
        private const int ScriptHandler = 1;      // EComponentHandlerType: the import (script) add-ins
        private const int ImportAddIn = 2;        // EAddInType.Import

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
                        Call(m, "LoadAddInsForComponentRole", ImportAddIn, owner.ComponentRole, owner.Config.ClientId);
                    }
                    catch (Exception) { }   // no add-in manager beside the program, or no import add-ins for the role: no script events
                }
                return addInManager;
            }
        }

        private void ReloadImportAddIns()
        {
            if (addInManager == null) return;
            Call(addInManager, "UnloadAddInsForComponentRole", ImportAddIn, owner.ComponentRole, owner.Config.ClientId);
            Call(addInManager, "LoadAddInsForComponentRole", ImportAddIn, owner.ComponentRole, owner.Config.ClientId);
        }

        private bool AddInEventExists(string EventName)
        {
            object m = AddInManager;
            if (m == null) return false;
            try { return (bool)Call(m, "ExistsComponentEvent", ScriptHandler, EventName, owner.Config.ClientId); }
            catch (Exception) { return false; }     // no add-in loaded under that name
        }

        private bool FireAddInEvent(string EventName, ref object Result, ref object Parameters)
        {
            if (!AddInEventExists(EventName)) return false;
            object[] args = { ScriptHandler, EventName, owner.Config.ClientId, Parameters as object[] ?? new[] { Parameters }, false, null };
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
