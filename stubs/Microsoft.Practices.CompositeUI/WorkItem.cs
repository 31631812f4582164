// Stand-in for the Composite UI Application Block's WorkItem container: items, services, smart parts,
// workspaces, commands, UI extension sites and event topics, with property injection on AddNew.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Reflection;
using Microsoft.Practices.CompositeUI.Collections;
using Microsoft.Practices.CompositeUI.Commands;
using Microsoft.Practices.CompositeUI.EventBroker;
using Microsoft.Practices.CompositeUI.SmartParts;
using Microsoft.Practices.CompositeUI.UIElements;
using Microsoft.Practices.ObjectBuilder;

namespace Microsoft.Practices.CompositeUI
{
    public enum WorkItemStatus { Active, Inactive, Terminated }

    [AttributeUsage(AttributeTargets.Property | AttributeTargets.Parameter)]
    public class ServiceDependencyAttribute : Attribute
    {
        public bool Required { get; set; } = true;
        public Type Type { get; set; }
    }

    public interface IBuilderAware { void OnBuiltUp(string id); void OnTearingDown(); }

    public class WorkItem : IBuilderAware
    {
        public WorkItem()
        {
            Items = new ManagedObjectCollection<object>(this);
            SmartParts = new ManagedObjectCollection<object>(this);
            Workspaces = new ManagedObjectCollection<IWorkspace>(this);
            WorkItems = new ManagedObjectCollection<WorkItem>(this);
            Commands = new CommandCollection(this);
            Services = new ServiceCollection(this);
            UIExtensionSites = new UIExtensionSiteCollection();
            EventTopics = new EventTopicCollection(this);
            Services.Add(typeof(WorkItem), this);
            Services.Add(typeof(IWorkspaceLocatorService), new Microsoft.Practices.CompositeUI.Services.WorkspaceLocatorService());
        }

        public string ID { get; private set; } = Guid.NewGuid().ToString();
        public WorkItem Parent { get; internal set; }
        public WorkItem RootWorkItem => Parent == null ? this : Parent.RootWorkItem;
        public WorkItemStatus Status { get; private set; } = WorkItemStatus.Inactive;
        public ManagedObjectCollection<object> Items { get; }
        public ManagedObjectCollection<object> SmartParts { get; }
        public ManagedObjectCollection<IWorkspace> Workspaces { get; }
        public ManagedObjectCollection<WorkItem> WorkItems { get; }
        public CommandCollection Commands { get; }
        public ServiceCollection Services { get; }
        public UIExtensionSiteCollection UIExtensionSites { get; }
        public EventTopicCollection EventTopics { get; }

        public virtual void OnBuiltUp(string id) { if (id != null) ID = id; }
        public virtual void OnTearingDown() { }
        public void Run() { Activate(); OnRunStarted(); }
        protected virtual void OnRunStarted() { }
        public void Activate() { Status = WorkItemStatus.Active; }
        /// <summary>
        /// This stub only terminates the child work items and sets the status. CAB's Terminate also
        /// tears down and disposes the objects the work item holds.
        /// </summary>
        public void Terminate()
        {
            foreach (var child in new List<WorkItem>(WorkItems)) child.Terminate();
            Status = WorkItemStatus.Terminated;
        }

        /// <summary>Creates an object of the given type and injects its dependencies, as the builder does.</summary>
        internal object BuildNew(Type type, string id)
        {
            object obj = Build.Create(this, type);
            if (obj is WorkItem wi && !ReferenceEquals(wi, this)) wi.SetParent(this);
            Build.Inject(this, obj);
            (obj as IBuilderAware)?.OnBuiltUp(id);
            return obj;
        }

        internal void SetParent(WorkItem parent)
        {
            Parent = parent;
            Services.Parent = parent.Services;
            Services.Add(typeof(WorkItem), this);
        }
    }

    /// <summary>The object builder's part: constructor choice, property injection and event wiring.</summary>
    internal static class Build
    {
        internal static object Create(WorkItem wi, Type type)
        {
            ConstructorInfo best = null;
            foreach (var c in type.GetConstructors())
                if (c.GetCustomAttribute<InjectionConstructorAttribute>() != null || (best == null && c.GetParameters().Length == 0))
                    best = c;
            if (best == null) best = type.GetConstructors()[0];
            var ps = best.GetParameters();
            var args = new object[ps.Length];
            for (int i = 0; i < ps.Length; i++)
                args[i] = Resolve(wi, ps[i].ParameterType, ps[i].GetCustomAttribute<ServiceDependencyAttribute>(), ps[i].GetCustomAttribute<CreateNewAttribute>() != null, ps[i].Name);
            return best.Invoke(args);
        }

        static object Resolve(WorkItem wi, Type t, ServiceDependencyAttribute sd, bool createNew, string name)
        {
            if (createNew) return wi.Items.AddNew(t);
            object s = wi.Services.Get(sd?.Type ?? t);
            if (s == null && (sd == null || sd.Required))
                throw new ServiceMissingException(sd?.Type ?? t, name);
            return s;
        }

        internal static void Inject(WorkItem wi, object obj)
        {
            const BindingFlags all = BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic;
            foreach (var p in obj.GetType().GetProperties(BindingFlags.Instance | BindingFlags.Public))
            {
                var sd = p.GetCustomAttribute<ServiceDependencyAttribute>();
                bool cn = p.GetCustomAttribute<CreateNewAttribute>() != null;
                if ((sd != null || cn) && p.CanWrite)
                {
                    object v = Resolve(wi, p.PropertyType, sd, cn, p.Name);
                    if (v != null) p.SetValue(obj, v);
                }
            }
            foreach (var ev in obj.GetType().GetEvents(all))
                foreach (EventPublicationAttribute pub in ev.GetCustomAttributes(typeof(EventPublicationAttribute), true))
                    wi.EventTopics.Get(pub.Topic).AddPublication(obj, ev, wi, pub.Scope);
            foreach (var m in obj.GetType().GetMethods(all))
                foreach (EventSubscriptionAttribute sub in m.GetCustomAttributes(typeof(EventSubscriptionAttribute), true))
                    wi.EventTopics.Get(sub.Topic).AddSubscription(obj, m, wi, sub.Thread);
            foreach (var m in obj.GetType().GetMethods(all))
                foreach (CommandHandlerAttribute ch in m.GetCustomAttributes(typeof(CommandHandlerAttribute), true))
                    wi.Commands[ch.CommandName].ExecuteAction += (EventHandler)Delegate.CreateDelegate(typeof(EventHandler), obj, m);
        }
    }

    public class ServiceMissingException : Exception
    {
        public ServiceMissingException(Type t, string name) : base("The service " + t + " for " + name + " is not registered.") { }
    }

    public interface IWorkspaceLocatorService
    {
        IWorkspace FindContainingWorkspace(WorkItem workItem, object smartPart);
    }
}

namespace Microsoft.Practices.CompositeUI.Services
{
    /// <summary>Finds the workspace of a work item (or of its parents) that shows a smart part.</summary>
    public class WorkspaceLocatorService : IWorkspaceLocatorService
    {
        public IWorkspace FindContainingWorkspace(WorkItem workItem, object smartPart)
        {
            for (var w = workItem; w != null; w = w.Parent)
                foreach (var ws in w.Workspaces)
                    if (ws.SmartParts.Contains(smartPart)) return ws;
            return null;
        }
    }
}

namespace Microsoft.Practices.ObjectBuilder
{
    [AttributeUsage(AttributeTargets.Property | AttributeTargets.Parameter)]
    public class CreateNewAttribute : Attribute { }

    [AttributeUsage(AttributeTargets.Constructor)]
    public class InjectionConstructorAttribute : Attribute { }
}

namespace Microsoft.Practices.CompositeUI.Collections
{
    public class ManagedObjectCollection<TItem> : IEnumerable<TItem>
    {
        private readonly WorkItem _owner;
        private readonly List<KeyValuePair<string, TItem>> _items = new List<KeyValuePair<string, TItem>>();
        internal ManagedObjectCollection(WorkItem owner) { _owner = owner; }
        protected WorkItem Owner => _owner;

        public int Count => _items.Count;
        public TItem this[string id] => Get(id);
        public TItem Get(string id) { foreach (var kv in _items) if (kv.Key == id) return kv.Value; return default(TItem); }
        public TType AddNew<TType>() where TType : TItem => (TType)AddNew(typeof(TType), null);
        public TType AddNew<TType>(string id) where TType : TItem => (TType)AddNew(typeof(TType), id);
        public TItem AddNew(Type type) => AddNew(type, null);
        public TItem AddNew(Type type, string id)
        {
            var obj = (TItem)_owner.BuildNew(type, id);
            _items.Add(new KeyValuePair<string, TItem>(id ?? Guid.NewGuid().ToString(), obj));
            return obj;
        }
        public TItem Add(TItem item) => Add(item, null);
        public TItem Add(TItem item, string id)
        {
            if (item is WorkItem wi && !ReferenceEquals(wi, _owner)) wi.SetParent(_owner);
            Build.Inject(_owner, item);
            _items.Add(new KeyValuePair<string, TItem>(id ?? Guid.NewGuid().ToString(), item));
            return item;
        }
        public bool ContainsObject(TItem item) => _items.Exists(kv => Equals(kv.Value, item));
        public bool Contains(string id) => _items.Exists(kv => kv.Key == id);
        public void Remove(TItem item)
        {
            int n = _items.FindIndex(kv => Equals(kv.Value, item));
            if (n >= 0) _items.RemoveAt(n);
        }
        public IEnumerator<TItem> GetEnumerator() { foreach (var kv in _items) yield return kv.Value; }
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class ServiceCollection
    {
        private readonly WorkItem _owner;
        private readonly Dictionary<Type, object> _services = new Dictionary<Type, object>();
        internal ServiceCollection Parent;
        internal ServiceCollection(WorkItem owner) { _owner = owner; }

        /// <summary>
        /// A second service of the same type replaces the first here, and SetParent relies on that
        /// when it registers the work item again. CAB's ServiceCollection.Add throws an
        /// ArgumentException when that service type is already registered.
        /// </summary>
        public void Add(Type serviceType, object service) => _services[serviceType] = service;
        public void Add<TService>(TService service) => Add(typeof(TService), service);
        public object Get(Type serviceType)
        {
            if (_services.TryGetValue(serviceType, out var s)) return s;
            return Parent?.Get(serviceType);
        }
        public TService Get<TService>() => (TService)Get(typeof(TService));
    }
}
