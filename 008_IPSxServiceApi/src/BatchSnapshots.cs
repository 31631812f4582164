// The missing part of IPSxServiceApi: batch states as the repository's signal files tell them, and the pairing of a
// project's batch snapshots on the local service with those on the project server (written from their callers).
using System;
using System.Collections.Generic;
using System.Linq;
using IPSxCore;

namespace IPSxServiceApi
{
    /// <summary>State of a batch's content on one side (the .cs signal file). ServerComplete (the default): this side holds
    /// no content, the server has it; ServiceComplete: this side holds the content. Requested and Canceled are the station's.</summary>
    public enum ContentState
    {
        Empty = 0, Complete = 1, Requested = 2, Deleted = 3, Canceled = 4, Failed = 5,
        Default = Empty, ServerComplete = Empty, ServiceComplete = Complete,
        ServiceFailed = Failed, ServiceDeleted = Deleted, ServiceDelete = Deleted
    }

    public enum ActivityStatus { None, Ready, InProgress, Completed, Discarded, Error, Captured, Processed, Rejected, Canceled, Valid = Completed }

    /// <summary>One batch as its signal files describe it.</summary>
    [System.Runtime.Serialization.DataContract]
    public class BatchSnapshot
    {
        public BatchSnapshot(Guid id, int activity, ActivityStatus status, ContentState contentState, bool locked, int activityVersion, long time)
        {
            Id = id; Activity = activity; Status = status; ContentState = contentState; Locked = locked; ActivityVersion = activityVersion; Time = time;
        }
        [System.Runtime.Serialization.DataMember] public Guid Id { get; private set; }
        /// <summary>Index of the batch's current activity in the project's activities.</summary>
        [System.Runtime.Serialization.DataMember] public int Activity { get; private set; }
        [System.Runtime.Serialization.DataMember] public ActivityStatus Status { get; private set; }
        [System.Runtime.Serialization.DataMember] public ContentState ContentState { get; private set; }
        [System.Runtime.Serialization.DataMember] public bool Locked { get; private set; }
        [System.Runtime.Serialization.DataMember] public int ActivityVersion { get; private set; }
        /// <summary>UTC file time of the activity signal.</summary>
        [System.Runtime.Serialization.DataMember] public long Time { get; private set; }
    }

    /// <summary>The local (service) and the server snapshot of one batch; either may be missing.</summary>
    public class SyncBatchSnapshot
    {
        private readonly ManagedProject _project;
        public SyncBatchSnapshot(ManagedProject project, BatchSnapshot service, BatchSnapshot server)
        {
            _project = project; Service = service; Server = server;
        }
        public BatchSnapshot Service { get; private set; }
        public BatchSnapshot Server { get; private set; }
        public Guid Id { get { return (Service ?? Server).Id; } }
        /// <summary>The newer of the two sides, the one whose activity counts.</summary>
        private BatchSnapshot Latest
        {
            get
            {
                if (Service == null) return Server;
                if (Server == null) return Service;
                return Server.ActivityVersion > Service.ActivityVersion ? Server : Service;
            }
        }
        public Activity Activity { get { return _project.Activities[Latest.Activity]; } }
        public ActivityStatus Status { get { return Latest.Status; } }
        public int Count { get { return (Service != null ? 1 : 0) + (Server != null ? 1 : 0); } }

        private static bool Is(BatchSnapshot s, ContentState state) { return s != null && s.ContentState == state; }
        private bool Discarded { get { return Status == ActivityStatus.Discarded; } }

        public bool ServerComplete { get { return Is(Server, ContentState.Complete) && Service == null; } }
        public bool ServiceComplete { get { return Is(Service, ContentState.Complete) && Server == null; } }
        public bool ServiceNotComplete { get { return Service != null && Server == null && !Is(Service, ContentState.Complete) && !Is(Service, ContentState.Deleted); } }
        public bool ServerAnyServiceCanceled { get { return Server != null && Is(Service, ContentState.Canceled); } }
        public bool ServerDeletedServiceComplete { get { return Is(Server, ContentState.Deleted) && Is(Service, ContentState.Complete); } }
        public bool ServerDeletedServiceNotComplete { get { return Is(Server, ContentState.Deleted) && Service != null && !Is(Service, ContentState.Complete); } }
        public bool ServerCompleteServiceRequested { get { return Is(Server, ContentState.Complete) && Is(Service, ContentState.Requested); } }
        public bool ServerEmptyServiceCompleteDiscarded { get { return Is(Server, ContentState.Empty) && Is(Service, ContentState.Complete) && Discarded; } }
        public bool ServerCompleteServiceCompleteDiscarded { get { return Is(Server, ContentState.Complete) && Is(Service, ContentState.Complete) && Discarded; } }
        public bool ServerCompleteServiceComplete { get { return Is(Server, ContentState.Complete) && Is(Service, ContentState.Complete) && !Discarded; } }
        public bool ServerCompleteServiceDeleted { get { return Is(Server, ContentState.Complete) && Is(Service, ContentState.Deleted); } }
        public bool ServerCompleteServiceEmpty { get { return Is(Server, ContentState.Complete) && Is(Service, ContentState.Empty); } }
        public bool ServerCompletedServiceFailed { get { return Is(Server, ContentState.Complete) && Is(Service, ContentState.Failed); } }
        public bool ServerEmptyServiceComplete { get { return Is(Server, ContentState.Empty) && Is(Service, ContentState.Complete) && !Discarded; } }
        public bool ServerEmptyServiceDeleted { get { return Is(Server, ContentState.Empty) && Is(Service, ContentState.Deleted); } }
        public bool ServerEmptyServiceEmpty { get { return Is(Server, ContentState.Empty) && Is(Service, ContentState.Empty); } }
        public bool ServerEmptyServiceFailed { get { return Is(Server, ContentState.Empty) && Is(Service, ContentState.Failed); } }
        public bool ServerEmptyServiceRequested { get { return Is(Server, ContentState.Empty) && Is(Service, ContentState.Requested); } }
    }

    /// <summary>A project's batches paired by id, local snapshots first.</summary>
    public class SyncBatchSnapshotList : List<SyncBatchSnapshot>
    {
        public SyncBatchSnapshotList(ManagedProject project, IEnumerable<BatchSnapshot> service, IEnumerable<BatchSnapshot> server)
        {
            var serverById = (server ?? Enumerable.Empty<BatchSnapshot>()).ToDictionary(s => s.Id);
            foreach (var s in service ?? Enumerable.Empty<BatchSnapshot>())
            {
                BatchSnapshot other;
                serverById.TryGetValue(s.Id, out other);
                serverById.Remove(s.Id);
                Add(new SyncBatchSnapshot(project, s, other));
            }
            foreach (var s in serverById.Values) Add(new SyncBatchSnapshot(project, null, s));
        }

        /// <summary>The first pair that matches, taken out of the list so that one pass handles each batch once; null if none.</summary>
        public SyncBatchSnapshot GetOne(Func<SyncBatchSnapshot, bool> match)
        {
            var one = this.FirstOrDefault(match);
            if (one != null) Remove(one);
            return one;
        }
    }
}
