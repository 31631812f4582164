// Stand-in for the Composite UI Application Block's commands (named commands with invokers and handlers),
// UI extension sites and argument guards.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Reflection;

namespace Microsoft.Practices.CompositeUI.Commands
{
    public enum CommandStatus { Enabled, Disabled, Unavailable }

    [AttributeUsage(AttributeTargets.Method, AllowMultiple = true)]
    public class CommandHandlerAttribute : Attribute
    {
        public CommandHandlerAttribute(string commandName) { CommandName = commandName; }
        public string CommandName { get; }
    }

    /// <summary>The work item's commands by name; a name asked for the first time gets a new command.</summary>
    public class CommandCollection : Microsoft.Practices.CompositeUI.Collections.ManagedObjectCollection<Command>
    {
        internal CommandCollection(WorkItem owner) : base(owner) { }
        public new Command this[string name]
        {
            get
            {
                for (var w = Owner; w != null; w = w.Parent)
                    if (w.Commands.Contains(name)) return w.Commands.Get(name);
                return AddNew<Command>(name);
            }
        }
    }

    public class Command
    {
        private CommandStatus _status = CommandStatus.Enabled;
        private readonly List<KeyValuePair<object, EventInfo>> _invokers = new List<KeyValuePair<object, EventInfo>>();
        public event EventHandler ExecuteAction;

        public CommandStatus Status
        {
            get => _status;
            set { if (_status == value) return; _status = value; ApplyStatus(); }
        }

        /// <summary>The invoker's event executes the command; the invoker's Enabled/Visible follow the status.</summary>
        public void AddInvoker(object invoker, string eventName)
        {
            var ev = invoker.GetType().GetEvent(eventName);
            // This stub hooks any public event of the invoker by reflection, and an unknown event
            // name fails with a null reference; CAB instead asks its ICommandAdapterMapService for
            // a command adapter that matches the invoker's type.
            ev.AddEventHandler(invoker, Delegate.CreateDelegate(ev.EventHandlerType, this, typeof(Command).GetMethod(nameof(OnInvoked), BindingFlags.Instance | BindingFlags.NonPublic)));
            _invokers.Add(new KeyValuePair<object, EventInfo>(invoker, ev));
            ApplyStatus();
        }

        private void OnInvoked(object sender, EventArgs e) => Execute();

        public void Execute() { if (_status == CommandStatus.Enabled) ExecuteAction?.Invoke(this, EventArgs.Empty); }

        private void ApplyStatus()
        {
            foreach (var kv in _invokers)
            {
                var t = kv.Key.GetType();
                t.GetProperty("Enabled")?.SetValue(kv.Key, _status == CommandStatus.Enabled);
                t.GetProperty("Visible")?.SetValue(kv.Key, _status != CommandStatus.Unavailable);
            }
        }
    }
}

namespace Microsoft.Practices.CompositeUI.UIElements
{
    public interface IUIElementAdapter
    {
        object Add(object uiElement);
        void Remove(object uiElement);
    }

}

namespace Microsoft.Practices.CompositeUI
{
    using Microsoft.Practices.CompositeUI.UIElements;

    /// <summary>A named place in the shell's UI (a menu, a tool strip) where modules add their elements.</summary>
    public class UIExtensionSite : IEnumerable<object>
    {
        private readonly IUIElementAdapter _adapter;
        private readonly List<object> _items = new List<object>();
        internal UIExtensionSite(IUIElementAdapter adapter) { _adapter = adapter; }
        public TElement Add<TElement>(TElement uiElement) { _adapter.Add(uiElement); _items.Add(uiElement); return uiElement; }
        public void Remove(object uiElement) { _adapter.Remove(uiElement); _items.Remove(uiElement); }
        public IEnumerator<object> GetEnumerator() => _items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public interface IUIElementAdapterFactory
    {
        bool Supports(object uiElement);
        IUIElementAdapter GetAdapter(object uiElement);
    }

    public class UIExtensionSiteCollection : IEnumerable<string>
    {
        private readonly Dictionary<string, UIExtensionSite> _sites = new Dictionary<string, UIExtensionSite>();

        /// <summary>Adapter factories that turn a registered UI element into an adapter (the WinForms part adds its own).</summary>
        public static readonly List<IUIElementAdapterFactory> AdapterFactories = new List<IUIElementAdapterFactory>();

        public UIExtensionSite this[string siteName] => _sites[siteName];
        public bool Contains(string siteName) => _sites.ContainsKey(siteName);
        public void RegisterSite(string siteName, IUIElementAdapter adapter) => _sites.Add(siteName, new UIExtensionSite(adapter));
        public void RegisterSite(string siteName, object uiElement)
        {
            if (AdapterFactories.Count == 0)
            {
                // the WinForms part's tool-strip adapters, as the WinForms shell registers them
                var t = Type.GetType("Microsoft.Practices.CompositeUI.WinForms.ToolStripUIAdapterFactory, Microsoft.Practices.CompositeUI.WinForms");
                if (t != null) AdapterFactories.Add((IUIElementAdapterFactory)Activator.CreateInstance(t));
            }
            foreach (var f in AdapterFactories)
                if (f.Supports(uiElement)) { RegisterSite(siteName, f.GetAdapter(uiElement)); return; }
            throw new ArgumentException("No adapter for " + uiElement.GetType(), nameof(uiElement));
        }
        public IEnumerator<string> GetEnumerator() => _sites.Keys.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }
}

namespace Microsoft.Practices.CompositeUI.Utility
{
    public class DataEventArgs<TData> : EventArgs
    {
        public DataEventArgs(TData data) { Data = data; }
        public TData Data { get; }
        public override string ToString() => Data?.ToString();
    }

    public static class Guard
    {
        public static void ArgumentNotNull(object argumentValue, string argumentName)
        {
            if (argumentValue == null) throw new ArgumentNullException(argumentName);
        }
        public static void ArgumentNotNullOrEmptyString(string argumentValue, string argumentName)
        {
            if (argumentValue == null) throw new ArgumentNullException(argumentName);
            if (argumentValue.Length == 0) throw new ArgumentException("The provided string argument must not be empty.", argumentName);
        }
        public static void EnumValueIsDefined(Type enumType, object value, string argumentName)
        {
            if (!Enum.IsDefined(enumType, value)) throw new ArgumentException("Invalid " + enumType.Name + " value.", argumentName);
        }
        public static void TypeIsAssignableFromType(Type assignee, Type providedType, string argumentName)
        {
            if (!providedType.IsAssignableFrom(assignee)) throw new ArgumentException(assignee + " is not assignable to " + providedType, argumentName);
        }
    }
}
