// Stands in for the product's missing core IPSxCore: the plug-in mechanism (factories found by name among the loaded
// assemblies, plug-ins with Begin/Run/End/Abort/Free over a context that holds their settings).
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows.Controls;

namespace IPSxCore
{
    public partial class PluginDescription
    {
        public PluginDescription(string category, string name, string text, int major, int minor)
        {
            Category = category; Name = name; Text = text; Major = major; Minor = minor;
        }
        public string Category { get; private set; }
        public string Name { get; private set; }
        public string Text { get; private set; }
        public int Major { get; private set; }
        public int Minor { get; private set; }
    }

    public partial class Settings { }

    public partial class IService { }

    public partial class PluginFactory
    {
        public PluginDescription Description { get; protected set; }
        public string Name { get { return Description == null ? null : Description.Name; } }
        public string Category { get { return Description == null ? null : Description.Category; } }
        public virtual Plugin CreateInstance(IService service) { throw new NotSupportedException(Name + " makes no plug-in"); }
        public virtual Settings CreateSettings() { return null; }
        public virtual Control CreateUserInterface(Settings settings, object parameter = null) { return null; }
    }

    public partial class Plugin
    {
        public virtual PluginFactory Factory { get { return null; } }
        public virtual IPluginContext Begin(Settings settings) { return new IPluginContext(settings); }
        public virtual void Run(IPluginContext context) { }
        public virtual void End(IPluginContext context) { }
        public virtual void Abort(IPluginContext context) { }
        public virtual void Free(IPluginContext context) { }
    }

    /// <summary>What a plug-in keeps between Begin and End: its settings (and the stream it works on).</summary>
    public partial class IPluginContext
    {
        public IPluginContext(Settings settings) { Settings = settings; }
        public Settings Settings { get; private set; }
    }

    public static partial class PluginManager
    {
        private static Dictionary<string, PluginFactory> _factories;
        private static int _assemblies;

        /// <summary>All factories of the loaded assemblies (classes derived from PluginFactory with a parameterless constructor), by name.</summary>
        public static IDictionary<string, PluginFactory> Factories
        {
            get
            {
                // found again once more assemblies are loaded (a plug-in the host references, loaded after a first look)
                var loaded = AppDomain.CurrentDomain.GetAssemblies();
                if (_factories != null && loaded.Length == _assemblies) return _factories;
                var found = new Dictionary<string, PluginFactory>(StringComparer.OrdinalIgnoreCase);
                foreach (var a in loaded)
                {
                    System.Type[] types;
                    try { types = a.GetTypes(); } catch (ReflectionTypeLoadException ex) { types = ex.Types.Where(t => t != null).ToArray(); }
                    foreach (var t in types)
                    {
                        // a type that cannot load here (it names a WPF type Mono lacks) is no factory this host can use
                        try
                        {
                            if (!typeof(PluginFactory).IsAssignableFrom(t) || t.IsAbstract || t.GetConstructor(System.Type.EmptyTypes) == null) continue;
                            var f = (PluginFactory)Activator.CreateInstance(t);
                            if (f.Name != null) found[f.Name] = f;
                        }
                        catch (TypeLoadException) { }
                    }
                }
                _assemblies = AppDomain.CurrentDomain.GetAssemblies().Length;   // with those the search itself loaded
                return _factories = found;
            }
        }

        /// <summary>Loads the plug-in assembly at path, so that its factories are found.</summary>
        public static void Load(string path) { Assembly.LoadFrom(path); _factories = null; }

        public static PluginFactory GetFactory(string name)
        {
            PluginFactory f;
            return name != null && Factories.TryGetValue(name, out f) ? f : null;
        }

        public static Settings CreateSettings(string name)
        {
            var f = GetFactory(name);
            return f == null ? null : f.CreateSettings();
        }
    }
}
