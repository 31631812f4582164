// Stand-in for the Composite UI Application Block's event broker: topics named by URI, publications
// (events marked [EventPublication]) and subscriptions (methods marked [EventSubscription]) wired by the builder.
using System;
using System.Collections.Generic;
using System.Reflection;
using System.Threading;

namespace Microsoft.Practices.CompositeUI.EventBroker
{
    public enum PublicationScope { Global, WorkItem, Descendants }
    public enum ThreadOption { Publisher, Background, UserInterface }

    [AttributeUsage(AttributeTargets.Event, AllowMultiple = true)]
    public class EventPublicationAttribute : Attribute
    {
        public EventPublicationAttribute(string topic) : this(topic, PublicationScope.Global) { }
        public EventPublicationAttribute(string topic, PublicationScope scope) { Topic = topic; Scope = scope; }
        public string Topic { get; }
        public PublicationScope Scope { get; }
    }

    [AttributeUsage(AttributeTargets.Method, AllowMultiple = true)]
    public class EventSubscriptionAttribute : Attribute
    {
        public EventSubscriptionAttribute(string topic) : this(topic, ThreadOption.Publisher) { }
        public EventSubscriptionAttribute(string topic, ThreadOption thread) { Topic = topic; Thread = thread; }
        public string Topic { get; }
        public ThreadOption Thread { get; }
    }

    public class EventTopicCollection
    {
        private readonly WorkItem _owner;
        private readonly Dictionary<string, EventTopic> _topics = new Dictionary<string, EventTopic>();
        internal EventTopicCollection(WorkItem owner) { _owner = owner; }

        /// <summary>Topics live in the root work item, so publishers and subscribers of every work item meet.</summary>
        public EventTopic Get(string topic)
        {
            var root = _owner.RootWorkItem;
            if (root != _owner) return root.EventTopics.Get(topic);
            if (!_topics.TryGetValue(topic, out var t)) _topics[topic] = t = new EventTopic(topic, _owner);
            return t;
        }
        public EventTopic this[string topic] => Get(topic);
    }

    public class EventTopic
    {
        private class Sub { public object Target; public MethodInfo Method; public WorkItem Owner; public ThreadOption Thread; public SynchronizationContext Context; }
        private class Pub { public object Publisher; public WorkItem Owner; public PublicationScope Scope; public void Fire(object sender, EventArgs e) => Topic.Fire(sender, e, Owner, Scope); public EventTopic Topic; }
        private readonly List<Sub> _subs = new List<Sub>();
        private readonly WorkItem _root;
        internal EventTopic(string name, WorkItem root) { Name = name; _root = root; }

        public string Name { get; }

        internal void AddPublication(object publisher, EventInfo ev, WorkItem owner, PublicationScope scope)
        {
            var pub = new Pub { Publisher = publisher, Owner = owner, Scope = scope, Topic = this };
            ev.AddEventHandler(publisher, Delegate.CreateDelegate(ev.EventHandlerType, pub, typeof(Pub).GetMethod("Fire")));
        }

        internal void AddSubscription(object target, MethodInfo method, WorkItem owner, ThreadOption thread)
            => _subs.Add(new Sub { Target = target, Method = method, Owner = owner, Thread = thread, Context = SynchronizationContext.Current });

        public void Fire(object sender, EventArgs e, WorkItem workItem, PublicationScope scope)
        {
            foreach (var s in _subs.ToArray())
            {
                if (s.Owner != null && s.Owner.Status == WorkItemStatus.Terminated) continue;
                if (scope == PublicationScope.WorkItem && s.Owner != workItem) continue;
                if (scope == PublicationScope.Descendants && !IsWithin(s.Owner, workItem)) continue;
                var args = new object[] { sender, e };
                // This stub runs Background subscribers on the publisher's thread, as it does
                // Publisher ones, where CAB hands them to a background thread. An exception in a
                // subscriber leaves Invoke wrapped in a TargetInvocationException and stops the
                // loop, where CAB calls the remaining subscribers and then throws an
                // EventTopicException.
                if (s.Thread == ThreadOption.UserInterface && s.Context != null && SynchronizationContext.Current != s.Context)
                    s.Context.Send(_ => s.Method.Invoke(s.Target, args), null);
                else
                    s.Method.Invoke(s.Target, args);
            }
        }

        private static bool IsWithin(WorkItem w, WorkItem ancestor)
        {
            for (; w != null; w = w.Parent) if (w == ancestor) return true;
            return false;
        }
    }
}
