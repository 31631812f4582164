/*
 * Holds one managed project: its identity, settings, activities, batches, versions and batch
 * statistics. It moves them between its own XML format, data-contract serialization, a remote
 * project service and WPF bindings. Property setters raise change notifications, and the numeric
 * and Versions setters skip them when the value is unchanged. Service refreshes and version access
 * lock the instance with Monitor and ProjectManager.Timeout, and return null if the lock times
 * out. A footprint string is recorded at construction and after Write, and HasChanges compares it
 * with the current one. FullCounter keeps overall batch counts, while DailyCounter keeps counts
 * that are restored only on the day they were saved.
 */
using IPSxCore;
using IPSxCore.Extensions;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Runtime.Serialization;
using System.Text;
using System.Threading;
using System.Windows;
using System.Windows.Media;
using System.Xml;
using System.Xml.Serialization;

namespace IPSxServiceApi
{
    /// <summary>
    /// Because IsReference is true, the data-contract serializer writes this object once and refers
    /// back to it. This preserves shared references and parent links, so they do not end in endless
    /// recursion. Only members marked DataMember travel, so the statistics, counters and Batches
    /// are not part of the contract.
    /// </summary>
    [DataContract(IsReference = true)]
    [KnownType(typeof(ManagedProjectCollection))]
    // ReSharper disable once InconsistentNaming
    public class ManagedProject : HierarchicalData
    {
        private Guid _id;
        private string _name;
        private string _sampleImage;
        private bool _invoice;
        private string _description;
        private string _errorMessage;
        /// <summary>
        /// Created lazily by the FullCounter getter, so readers such as BatchOnError never see
        /// null.
        /// </summary>
        private BatchCounter _fullCounter;
        private BatchCounter _dailyCounter;
        private bool _isDeleted;
        private bool _shareProject;
        private bool _autoCheckout;
        private int _processesPerDay;
        private int _ipm;
        private int _avgIpm;
        private int _ipd;
        private int _batchCount;
        /// <summary>
        /// Read under a Monitor lock on this instance in the Versions getter and in CreateVersions,
        /// but assigned without one in the Versions setter.
        /// </summary>
        private VersionCollection _versions;

        /// <summary>
        /// Setting the display name renames the project and raises notifications for both Name and
        /// DisplayName, so bindings on either one refresh.
        /// </summary>
        public override string DisplayName
        {
            get { return Name; }
            set
            {
                Name = value;
                OnPropertyChanged(() => Name);
                OnPropertyChanged(() => DisplayName);
            }
        }

        /// <summary>
        /// Looks up a WPF resource from the running application. A missing resource, or one that is
        /// not an ImageSource, gives null through the as cast.
        /// </summary>
        public override ImageSource Icon
        {
            get
            {
                return Application.Current.TryFindResource("ProjectSmallImage") as ImageSource;
            }
        }

        [DataMember]
        public string IconPath
        {
            // Resolves the stored icon name to a path. It tries the custom icon folder first and
            // then the large icon folder. If neither finds the name, it repeats both lookups with
            // DefaultIcon. For example, if _icon is "star" and no file is found for it, the result
            // is the path found for "cube_green", or null if that is also missing.
            get
            {
                string res;

                if (!string.IsNullOrEmpty(_icon))
                {
                    res = SystemVariables.FindProjectCustomIcon(_icon);

                    if (string.IsNullOrEmpty(res))
                    {
                        res = SystemVariables.FindProjectLargeIcon(_icon);
                    }
                }
                else
                {
                    res = SystemVariables.FindProjectCustomIcon(DefaultIcon);

                    if (string.IsNullOrEmpty(res))
                    {
                        res = SystemVariables.FindProjectLargeIcon(DefaultIcon);
                    }
                }

                if (string.IsNullOrEmpty(res))
                {
                    res = SystemVariables.FindProjectCustomIcon(DefaultIcon);

                    if (string.IsNullOrEmpty(res))
                    {
                        res = SystemVariables.FindProjectLargeIcon(DefaultIcon);
                    }
                }

                return res;
            }
            // The setter stores a bare icon name, while the getter returns a resolved path. A
            // value read back is therefore not the value that was assigned.
            set
            {
                _icon = value;
                OnPropertyChanged(() => IconPath);
            }
        }

        [DataMember]
        public Guid CreationUserId { get; set; }
        [DataMember]
        public DateTime CreationDateTime { get; set; }
        [DataMember]
        public Guid ModificationUserId { get; set; }
        [DataMember]
        public DateTime ModificationDateTime { get; set; }

        /// <summary>
        /// Assigning a counter does not replace the instance. Values are copied into the existing
        /// counter, so code that holds the old reference sees the new counts. The assigned counter
        /// must not be null, because it is indexed directly.
        /// </summary>
        public BatchCounter FullCounter
        {
            get { return _fullCounter ?? (_fullCounter = new BatchCounter()); }
            // A null backing field is created first, so the assigned values are always applied.
            set
            {
                // Without this step, an assignment made before the first get would index a null
                // field.
                if (_fullCounter == null)
                {
                    _fullCounter = new BatchCounter();
                }

                // Every differing status is copied per assignment: OnError, OnHold and Processed.
                if (_fullCounter[BatchStatus.OnError] != value[BatchStatus.OnError])
                {
                    _fullCounter[BatchStatus.OnError] = value[BatchStatus.OnError];
                    OnPropertyChanged(() => BatchOnError);
                }

                if (_fullCounter[BatchStatus.OnHold] != value[BatchStatus.OnHold])
                {
                    _fullCounter[BatchStatus.OnHold] = value[BatchStatus.OnHold];
                    OnPropertyChanged(() => BatchOnHold);
                }

                if (_fullCounter[BatchStatus.Processed] != value[BatchStatus.Processed])
                {
                    _fullCounter[BatchStatus.Processed] = value[BatchStatus.Processed];
                    OnPropertyChanged(() => BatchProcessed);
                }
            }
        }
        /// <summary>
        /// Unlike FullCounter, this setter replaces the instance outright and raises no
        /// notification. Assigning null is undone by the next get, which creates an empty counter.
        /// </summary>
        public BatchCounter DailyCounter
        {
            get { return _dailyCounter ?? (_dailyCounter = new BatchCounter()); }
            set { _dailyCounter = value; }
        }

        #region Properties

        public override Guid Id
        {
            get { return _id; }
            set { _id = value; }
        }

        /// <summary>
        /// Carries the Guid through data-contract serialization as a 16-byte array under the member
        /// name "Id". Deserialization rebuilds the Guid from those bytes through the Id setter.
        /// </summary>
        [DataMember(Name = "Id")]
        private byte[] IdBytes
        {
            get { return Id.ToByteArray(); }
            set { Id = new Guid(value); }
        }

        /// <summary>
        /// Gets or Sets the name.
        /// It is the display name in IPSxManager
        /// </summary>
        [DataMember]
        public string Name
        {
            get { return _name; }
            set
            {
                _name = value;
                OnPropertyChanged(() => Name);
                OnPropertyChanged(() => DisplayName);
            }
        }

        /// <summary>
        /// Gets or Sets the Sample Image.
        /// It is the reference image for the project
        /// </summary>
        [DataMember]
        public string SampleImage
        {
            get { return _sampleImage; }
            set
            {
                _sampleImage = value;
                OnPropertyChanged(() => SampleImage);
            }
        }

        /// <summary>
        /// Gets or Sets the invoice status.
        /// It sets if the given project should be invoiced on client
        /// </summary>
        [DataMember]
        public bool Invoice
        {
            get { return _invoice; }
            set
            {
                _invoice = value;
                OnPropertyChanged(() => Invoice);
            }
        }

        /// <summary>
        /// Gets or Sets the project description.
        /// </summary>
        [DataMember]
        public string Description
        {
            get { return _description; }
            set
            {
                _description = value;
                OnPropertyChanged(() => Description);
            }
        }

        /// <summary>
        /// Gets or Sets the project error message.
        /// </summary>
        [DataMember]
        public string ErrorMessage
        {
            get { return _errorMessage; }
            set
            {
                _errorMessage = value;
                OnPropertyChanged(() => ErrorMessage);
            }
        }

        /// <summary>
        /// Gets indicator of automatic checkout capability.
        /// </summary>
        [DataMember]
        public bool AutoCheckout
        {
            get { return _autoCheckout; }
            set
            {
                _autoCheckout = value;
                OnPropertyChanged(() => AutoCheckout);
            }
        }

        /// <summary>
        /// Gets indicator of for project sharability.
        /// </summary>
        [DataMember]
        public bool ShareProject
        {
            get { return _shareProject; }
            set
            {
                _shareProject = value;
                OnPropertyChanged(() => ShareProject);
            }
        }

        /// <summary>
        /// Gets indicator of Batch sharability on the current project.
        /// </summary>
        [DataMember]
        public bool ShareBatches
        {
            get { return _shareBatches; }
            set
            {
                _shareBatches = value;
                OnPropertyChanged(() => ShareBatches);
            }
        }

        /// <summary>
        /// Gets the Jalnevo application id
        /// </summary>
        [DataMember]
        public int JalnevoApplicationID { get; set; }

        #endregion

        #region Statistics

        /// <summary>
        /// Gets Or Sets The number of processes per day.
        /// </summary>
        public int ProcessesPerDay
        {
            // Like the other statistics setters below, this one returns early on an equal value,
            // so rewriting the same number raises no PropertyChanged event.
            get { return _processesPerDay; }
            set
            {
                if (_processesPerDay == value)
                {
                    return;
                }

                _processesPerDay = value;
                OnPropertyChanged(() => ProcessesPerDay);
            }
        }

        /// <summary>
        /// Gets Or Sets The number of images per minute.
        /// </summary>
        public int Ipm
        {
            get { return _ipm; }
            set
            {
                if (_ipm == value)
                {
                    return;
                }

                _ipm = value;
                OnPropertyChanged(() => Ipm);
            }
        }

        /// <summary>
        /// Gets or Sets the average of images per minute.
        /// </summary>
        public int AvgIpm
        {
            get { return _avgIpm; }
            set
            {
                if (_avgIpm == value)
                {
                    return;
                }

                _avgIpm = value;
                OnPropertyChanged(() => AvgIpm);
            }
        }

        /// <summary>
        /// Gets or Sets the number of images per day.
        /// </summary>
        public int Ipd
        {
            get { return _ipd; }
            set
            {
                if (_ipd == value)
                {
                    return;
                }

                _ipd = value;
                OnPropertyChanged(() => Ipd);
            }
        }

        /// <summary>
        /// Gets or Sets the number of batch.
        /// </summary>
        public int BatchCount
        {
            get { return _batchCount; }
            set
            {
                if (_batchCount == value)
                {
                    return;
                }

                _batchCount = value;
                OnPropertyChanged(() => BatchCount);
            }
        }

        /// <summary>
        /// Gets Batch count on hold.
        /// </summary>
        public int BatchOnHold => FullCounter[BatchStatus.OnHold];

        /// <summary>
        /// Gets Batch count on error.
        /// </summary>
        public int BatchOnError => FullCounter[BatchStatus.OnError];

        /// <summary>
        /// Gets Batch count Processed.
        /// </summary>
        public int BatchProcessed => FullCounter[BatchStatus.Processed];

        #endregion

        #region Versions

        /// <summary>
        /// Does nothing when no version collection exists yet. Passing null detaches the collection
        /// from its parent.
        /// </summary>
        public void SetVersionsParent(ManagedProject parent)
        {
            if (_versions != null)
            {
                _versions.Parent = parent;
            }
        }

        /// <summary>
        /// Runs only if the lock on this instance is obtained within ProjectManager.Timeout. On
        /// timeout it returns silently and creates nothing.
        /// </summary>
        public void CreateVersions()
        {
            if (Monitor.TryEnter(this, ProjectManager.Timeout))
            {
                try
                {
                    if (_versions == null)
                    {
                        var unused = new VersionCollection(this);
                    }
                }
                finally
                {
                    Monitor.Exit(this);
                }
            }
        }

        /// <summary>
        /// Gets or Sets the Versions collection.
        /// </summary>
        [DataMember]
        public VersionCollection Versions
        {
            // A lock timeout returns null, the same as when no collection exists. LastVersion,
            // FirstVersion and Touch therefore treat a busy project as having no versions.
            get
            {
                VersionCollection versions;
                if (Monitor.TryEnter(this, ProjectManager.Timeout))
                {
                    try
                    {
                        versions = _versions;
                    }
                    finally
                    {
                        Monitor.Exit(this);
                    }
                }
                else
                {
                    return null;
                }
                
                return versions;
            }
            // Raises Children as well as Versions, because the version collection is exposed as
            // part of the hierarchy.
            set
            {
                if (_versions == value)
                {
                    return;
                }

                _versions = value;
                OnPropertyChanged(() => Versions);
                OnPropertyChanged(() => Children);
            }
        }

        [DataMember]
        public User Owner { get; set; }

        /// <summary>
        /// Gets the Last Version of the current project
        /// </summary>
        public Version LastVersion => Versions != null && Versions.Any() ? Versions.Max() : null;
        /// <summary>
        /// Gets the First Version of the current project
        /// </summary>
        public Version FirstVersion => Versions != null && Versions.Any() ? Versions.Min() : null;

        #endregion

        #region Activities

        /// <summary>
        /// Gets the Activities collection.
        /// </summary>
        [DataMember]
        public ActivityCollection Activities { get; set; }

        /// <summary>
        /// Each of these three properties returns the first activity with the matching role, or
        /// null if there is none. Activities must already be assigned.
        /// </summary>
        public Activity Capture => Activities.FirstOrDefault(activity => activity.IsCapture);
        public Activity Validation => Activities.FirstOrDefault(activity => activity.IsValidation);
        public Activity Exportation => Activities.FirstOrDefault(activity => activity.IsExportation);

        #endregion

        #region Batches

        /// <summary>
        /// Unlike SetActivitiesParent, this method tolerates a null Batches collection.
        /// </summary>
        public void SetBatchesParent(ManagedProject parent)
        {
            if (Batches != null)
            {
                Batches.Parent = parent;
            }
        }

        public void SetActivitiesParent(ManagedProject parent)
        {
            Activities.Parent = parent;
        }

        /// <summary>
        /// Update activities with the server ones.
        /// </summary>
        public Activity[] UpdateActivitiesFromService()
        {
            return UpdateActivitiesFromService(ManagedProjectServiceFacade.CurrentService);
        }

        /// <summary>
        /// Update activities with the server ones.
        /// </summary>
        public Activity[] UpdateActivitiesFromService(IManagedProjectService service)
        {
            // The service call is made before the lock is taken. A null service or a null result
            // returns null and leaves the current activities untouched.
            ActivityCollection activities = service?.GetActivityCollection(Id);

            if (activities == null)
            {
                return null;
            }

            Activity[] result;

            // The swap happens under the lock, so other locked readers never see the old
            // collection half detached. On timeout the fetched collection is dropped and null is
            // returned.
            if (Monitor.TryEnter(this, ProjectManager.Timeout))
            {
                try
                {
                    // The old collection is detached before the new one is attached, so only one
                    // activity collection points at this project. The returned array is a copy
                    // that is not affected by later changes.
                    Activities.Parent = null;

                    activities.Parent = this;
                    Activities = activities;

                    result = Activities.ToArray();
                }
                finally
                {
                    Monitor.Exit(this);
                }
            }
            else
            {
                return null;
            }

            return result;
        }

        /// <summary>
        /// Update batches with the server ones.
        /// </summary>
        public ManagedBatch[] UpdateBatchesFromService()
        {
            return UpdateBatchesFromService(ManagedProjectServiceFacade.CurrentService);
        }

        /// <summary>
        /// Get a batch from the server.
        /// </summary>
        public ManagedBatch UpdateBatchFromService(Guid batchId)
        {
            return UpdateBatchFromService(ManagedProjectServiceFacade.CurrentService, batchId);
        }

        /// <summary>
        /// Get a batch from the server.
        /// </summary>
        public ManagedBatch UpdateBatchFromService(IManagedProjectService service, Guid batchId)
        {
            // Returns null when no service is given. Otherwise it returns whatever the service
            // gives back for this project's Id and the batch id.
            return service?.GetManagedBatch(Id, batchId);
        }

        /// <summary>
        /// Builds a new array on each read. If Batches is null or empty, the array is empty.
        /// </summary>
        public Guid[] BatchIds
        {
            get
            {
                var ids = new List<Guid>();

                if (Batches != null && Batches.Any())
                {
                    foreach (var batch in Batches)
                    {
                        ids.Add(batch.Id);
                    }
                }

                return ids.ToArray();
            }
        }

        /// <summary>
        /// Update batches with the server ones.
        /// </summary>
        public ManagedBatch[] UpdateBatchesFromService(IManagedProjectService service)
        {
            // With no service, nothing is detached or fetched.
            if (service == null)
            {
                return null;
            }

            // Example: local batches {A, B} and server ids {B, C}. A is detached below, and B and
            // C are requested from the service.
            var serviceIds = service.GetBatchIds(Id);

            // A batch that exists only locally is detached by clearing its Parent, not deleted.
            foreach (var batchIdToRemove in BatchIds.Except(serviceIds))
            {
                ManagedBatch toRemove = Batches.FirstOrDefault(b => b.Id == batchIdToRemove);
                if (toRemove != null)
                {
                    toRemove.Parent = null;
                }
            }

            foreach (var serviceId in serviceIds)
            {
                service.GetManagedBatch(Id, serviceId);
            }

            // The result reflects Batches after the loop above has run.
            return Batches.ToArray();
        }

        /// <summary>
        /// Gets the Batch collection.
        /// </summary>
        public BatchCollection Batches { get; set; }

        /// <summary>
        /// Gets the batches repository path
        /// </summary>
        public string BatchesPath
        {
            get
            {
                // Walks up the hierarchy to the owning ProjectManager. Example result:
                // <RepositoryPath>\Batches\<Id>. The result is null when the project is not
                // attached under a manager.
                var manager = this.FindAncestorOfType<ProjectManager>();
                return manager == null ? null : Path.Combine(manager.RepositoryPath, "Batches", Id.ToString());
            }
        }

        /// <summary>
        /// Gets the project local repository path
        /// </summary>
        public string LocalPath
        {
            // Uses the static local repository root, so unlike BatchesPath it needs no ancestor.
            // Example: <LocalRepositoryPath>\Projects\<Id>.
            get { return Path.Combine(ProjectManager.LocalRepositoryPath, "Projects", Id.ToString()); }
        }

        /// <summary>
        /// Gets Deleted flag: true - if project batches are deleted.
        /// </summary>
        public bool IsDeleted
        {
            get { return _isDeleted; }
            set
            {
                if (value == _isDeleted)
                {
                    return;
                }
                
                _isDeleted = value;
                OnPropertyChanged(() => IsDeleted);
            }
        }
        #endregion

        #region StatisticsPersistence

        /// <summary>
        /// Recomputes the on error and on hold counters from the given batch snapshots.
        /// </summary>
        public void UpdateStatistics(BatchSnapshot[] snapshots)
        {
            // Example: two error snapshots, one dated today, and one ready, unlocked, non-capture
            // snapshot whose activity is neither service- nor server-authorized. The result is
            // OnError full 2, daily 1, and OnHold full 1. Daily OnHold is 1 only if that snapshot
            // is also from today.
            var now = DateTime.Now;
            var fullCounter = new BatchCounter();
            var dailyCounter = new BatchCounter();
            // Processed is not derived from snapshots, so the existing totals are carried over.
            // Otherwise recomputing would zero them.
            fullCounter[BatchStatus.Processed] = FullCounter[BatchStatus.Processed];
            dailyCounter[BatchStatus.Processed] = DailyCounter[BatchStatus.Processed];

            foreach (var snapshot in snapshots)
            {
                // A snapshot whose activity is not found in this project is skipped and counts
                // toward nothing.
                Activity activity = Activities[snapshot.Activity];
                ActivityStatus status = snapshot.Status;

                if (activity == null)
                {
                    continue;
                }

                if (status == ActivityStatus.Error)
                {
                    fullCounter[BatchStatus.OnError]++;
                    // Snapshot.Time is a file-time value. A snapshot counts as daily when less
                    // than one whole day has passed since it, not by calendar date.
                    if ((now - DateTime.FromFileTimeUtc(snapshot.Time)).Days == 0)
                    {
                        dailyCounter[BatchStatus.OnError]++;
                    }
                }
                else if (status == ActivityStatus.Ready && snapshot.ContentState != 0 && !snapshot.Locked &&
                         !activity.IsServiceAuthorized && !activity.IsServerAuthorized && !activity.IsCapture)
                {
                    // A ready batch counts as on hold only when it has content, is not locked, and
                    // waits at a non-capture activity that no service or server processes
                    // automatically.
                    fullCounter[BatchStatus.OnHold]++;
                    if ((now - DateTime.FromFileTimeUtc(snapshot.Time)).Days == 0)
                    {
                        dailyCounter[BatchStatus.OnHold]++;
                    }
                }
            }

            // Through the FullCounter setter, changed OnError or OnHold values raise their
            // notifications. DailyCounter receives the new instance silently.
            FullCounter = fullCounter;
            DailyCounter = dailyCounter;
        }

        /// <summary>
        /// The rate setters raise notifications only for values that were not already zero.
        /// </summary>
        public void ResetStatistics()
        {
            ProcessesPerDay = 0;
            Ipd = 0;
            Ipm = 0;
            AvgIpm = 0;
            // The counters are cleared in place through their Reset method. This method raises no
            // notification for BatchOnError, BatchOnHold or BatchProcessed itself.
            DailyCounter.Reset();
            FullCounter.Reset();
        }

        /// <summary>
        /// Writes the statistics in the specified Xml writer.
        /// </summary>
        /// <param name="xml">Xml writer.</param>
        internal void WriteStatistics(XmlWriter xml)
        {
            // Writes the element that ReadStatistics expects: rate attributes on Statistics, with
            // the two counters nested inside it.
            var now = DateTime.Now;
            xml.WriteStartElement("Statistics");
            // The short date uses the current culture, and ReadStatistics parses it with the
            // current culture as well. Both sides therefore rely on the same culture settings.
            xml.WriteAttributeString("date", now.ToShortDateString());
            xml.WriteAttributeString("bpd", ProcessesPerDay.ToString());
            xml.WriteAttributeString("ipm", Ipm.ToString());
            xml.WriteAttributeString("avgIpm", AvgIpm.ToString());
            xml.WriteAttributeString("ipd", Ipd.ToString());
            FullCounter.Write(xml, "FullCounter");
            DailyCounter.Write(xml, "DailyCounter");
            xml.WriteEndElement();
        }

        /// <summary>
        /// Reads the statistics from an Xml reader.
        /// </summary>
        /// <param name="xml">Xml reader.</param>
        internal void ReadStatistics(XmlReader xml)
        {
            // Counters are cleared first, so any counter missing from the XML ends at zero rather
            // than keeping old values.
            DailyCounter.Reset();
            FullCounter.Reset();

            try
            {
                // A missing or unparsable date leaves this at now, and then the stored daily
                // counter is accepted.
                _dailyCounterDate = DateTime.Now;
                // With the reader on a non-empty Statistics element at depth d, objectDepth
                // becomes d-1 and then d after the increment below. Reading continues through the
                // children at d+1 and stops at the closing tag at depth d. For an empty element it
                // becomes d+1, so the next sibling at d stops the loop.
                int objectDepth = xml.Depth;

                if (!xml.IsEmptyElement)
                {
                    objectDepth--;
                }

                xml.MoveToContent();

                do
                {
                    if (xml.NodeType == XmlNodeType.Element)
                    {
                        if (xml.Name.Equals("Statistics", StringComparison.InvariantCultureIgnoreCase))
                        {
                            int value;
                            DateTime date;

                            string attribute = xml.GetAttribute("date", StringComparison.InvariantCultureIgnoreCase);
                            if (!string.IsNullOrEmpty(attribute) && DateTime.TryParse(attribute, out date))
                            {
                                _dailyCounterDate = date;
                            }

                            attribute = xml.GetAttribute("bpd", StringComparison.InvariantCultureIgnoreCase);
                            if (!string.IsNullOrEmpty(attribute) && int.TryParse(attribute, out value))
                            {
                                _processesPerDay = value;
                            }

                            attribute = xml.GetAttribute("ipm", StringComparison.InvariantCultureIgnoreCase);
                            if (!string.IsNullOrEmpty(attribute) && int.TryParse(attribute, out value))
                            {
                                _ipm = value;
                            }

                            attribute = xml.GetAttribute("avgIpm", StringComparison.InvariantCultureIgnoreCase);
                            if (!string.IsNullOrEmpty(attribute) && int.TryParse(attribute, out value))
                            {
                                _avgIpm = value;
                            }

                            attribute = xml.GetAttribute("ipd", StringComparison.InvariantCultureIgnoreCase);
                            if (!string.IsNullOrEmpty(attribute) && int.TryParse(attribute, out value))
                            {
                                _ipd = value;
                            }

                            // Raising the depth bound at this point keeps the loop inside the
                            // Statistics element, as traced where objectDepth is set.
                            objectDepth++;
                        }

                        if (xml.Name.Equals("FullCounter", StringComparison.InvariantCultureIgnoreCase))
                        {
                            FullCounter.Read(xml);
                        }
                        else if (xml.Name.Equals("DailyCounter", StringComparison.InvariantCultureIgnoreCase))
                        {
                            // The stored daily counts are restored only when the saved date is
                            // less than a day old. Otherwise DailyCounter stays reset for the new
                            // day.
                            if ((DateTime.Now - _dailyCounterDate).Days == 0)
                            {
                                DailyCounter.Read(xml);
                            }
                        }
                    }
                } while (xml.Read() && xml.Depth > objectDepth);
            }
            catch (Exception exception)
            {
                // Any read error is logged as a warning and swallowed. Values already assigned
                // before the failure are kept, and the rest stay at their reset or previous
                // values.
                Log.TraceWarning(exception.Message);
            }
        }
        #endregion

        #region LoadAndSerialize
        /// <summary>
        /// Constructor.
        /// </summary>
        public ManagedProject(XmlReader xml, ManagedProjectCollection parent)
        {
            // Reads the project from XML when a reader is given, then attaches it to the parent
            // collection. Any existing project in that collection with the same Id is detached
            // first, so the collection does not end up with two entries for one Id.
            BatchOnErrorCount = 0;
            BatchOnHoldCount = 0;
            Owner = null;

            if (xml != null)
            {
                Read(xml);
            }

            // Without a parent, the constructor returns before the footprint is recorded.
            if (parent == null)
            {
                return;
            }

            var item = parent.FirstOrDefault(m => Id == m.Id);
            if (item != null)
            {
                item.Parent = null;
            }

            Parent = parent;
            // The footprint is taken after Read has filled Activities, so it serves as the
            // baseline for HasChanges.
            _footprint = TakeFootprint();
        }

        /// <summary>
        /// Creates empty activity and batch collections owned by this project. No footprint is
        /// recorded here.
        /// </summary>
        public ManagedProject()
        {
            BatchOnErrorCount = 0;
            BatchOnHoldCount = 0;
            Owner = null;
            Activities = new ActivityCollection(this);
            Batches = new BatchCollection(this);
        }

        public ManagedProject(Project project)
        {
            BatchOnErrorCount = 0;
            BatchOnHoldCount = 0;
            Owner = null;
            // Every conversion from a Project gets a new Id, and the current user becomes both
            // creator and modifier.
            _id = Guid.NewGuid();
            CreationUserId = ProjectManager.CurrentUser.Id;
            CreationDateTime = project.CreationDateTime;
            ModificationUserId = CreationUserId;
            ModificationDateTime = project.ModificationDateTime;
            _name = project.DisplayName;
            var currentImage = project.CurrentImage;

            if (currentImage != null)
            {
                _sampleImage = currentImage.DisplayName;
            }

            _description = project.Description;
            _invoice = project.Invoice;

            // Only the file name without its extension is kept. For example, "C:\icons\star.png"
            // becomes "star", and IconPath resolves it later.
            if (!string.IsNullOrEmpty(project.IconString))
            {
                _icon = Path.GetFileNameWithoutExtension(project.IconString);
            }
            else
            {
                _icon = DefaultIcon;
            }

            // The source activities are cloned into this project when there are any. Otherwise the
            // default set is initialized for the current user.
            Activities = new ActivityCollection(this);
            if (project.Activities != null && project.Activities.Count > 0)
            {
                project.Activities.Clone(this);
            }
            else
            {
                Activities.Init(ProjectManager.CurrentUser);
            }

            Batches = new BatchCollection(this);
            Parent = null;
            // The project starts detached, with its footprint as the baseline for HasChanges.
            _footprint = TakeFootprint();
        }

        /// <summary>
        /// Marks the project as modified by the current user. Without a project the time is now in
        /// UTC. With a project, both its creation and modification times are copied.
        /// </summary>
        public void Touch(Project project = null)
        {
            ModificationUserId = ProjectManager.CurrentUser.Id;

            if (project == null)
            {
                ModificationDateTime = DateTime.UtcNow;
            }
            else
            {
                CreationDateTime = project.CreationDateTime;
                ModificationDateTime = project.ModificationDateTime;
            }

            // The latest version, chosen by Versions.Max, gets the same author and date as the
            // project.
            if (Versions != null && Versions.Any())
            {
                LastVersion.Author = ModificationUserId;
                LastVersion.Date = ModificationDateTime;
            }
        }

        /// <summary>
        /// The footprint is made of the project Id followed by each activity's Id and
        /// ExecutionMode, in collection order. Adding, removing or reordering activities, or
        /// changing an execution mode, therefore changes the footprint. Name, Description and other
        /// project fields do not affect it.
        /// </summary>
        private string TakeFootprint()
        {
            var stringBuilder = new StringBuilder();
            stringBuilder.Append(Id);

            foreach (var activity in Activities)
            {
                stringBuilder.Append(activity.Id);
                stringBuilder.Append(activity.ExecutionMode);
            }

            return stringBuilder.ToString();
        }

        /// <summary>
        /// Returns true when any activity reports its own changes, or when the footprint differs
        /// from the one recorded at construction or at the last Write.
        /// </summary>
        public bool HasChanges()
        {
            if (Activities.Any(activity => activity.HasChanges()))
            {
                return true;
            }

            // Ordinal string comparison. A null recorded footprint, for example from the
            // parentless XML constructor, always differs from a fresh one.
            return !string.Equals(_footprint, TakeFootprint());
        }

        /// <summary>
        /// Name, Description and SampleImage are assigned only when they differ, which avoids
        /// redundant notifications. IconPath is assigned every time and so notifies every time.
        /// </summary>
        public void UpdateFromCProject(Project project)
        {
            if (Name != project.DisplayName)
            {
                Name = project.DisplayName;
            }

            if (Description != project.Description)
            {
                Description = project.Description;
            }

            // A project without a current image makes SampleImage an empty string, not null.
            var currentImage = string.Empty;
            var imageDefinition = project.CurrentImage;

            if (imageDefinition != null)
            {
                currentImage = imageDefinition.DisplayName;
            }

            if (SampleImage != currentImage)
            {
                SampleImage = currentImage;
            }

            // Stores the bare file name, or DefaultIcon when the project has no icon string.
            IconPath = !string.IsNullOrEmpty(project.IconString) ? Path.GetFileNameWithoutExtension(project.IconString) : DefaultIcon;
        }

        /// <summary>
        /// Merges another instance into this one. Simple fields are assigned only when they differ,
        /// counters and statistics are copied, and batches and versions are merged through their
        /// collections' Update methods.
        /// </summary>
        public void Update(ManagedProject other, OnDelete onDelete)
        {
            if (Id != other.Id)
            {
                Id = other.Id;
            }

            if (Name != other.Name)
            {
                Name = other.Name;
            }

            if (SampleImage != other.SampleImage)
            {
                SampleImage = other.SampleImage;
            }

            if (Invoice != other.Invoice)
            {
                Invoice = other.Invoice;
            }

            if (Description != other.Description)
            {
                Description = other.Description;
            }

            // The FullCounter setter copies every differing status, while
            // DailyCounter takes the other object's instance itself, not a copy.
            FullCounter = other.FullCounter;
            DailyCounter = other.DailyCounter;
            BatchOnErrorCount = other.BatchOnErrorCount;
            BatchOnHoldCount = other.BatchOnHoldCount;

            if (other.IconPath != _icon)
            {
                IconPath = other._icon;
            }

            if (_shareProject != other.ShareProject)
            {
                ShareProject = other.ShareProject;
            }

            if (_shareBatches != other.ShareBatches)
            {
                ShareBatches = other.ShareBatches;
            }

            // Activity settings are copied by position, and only when both projects have the same
            // number of activities. With differing counts, no activity settings are copied.
            if (Activities.Count == other.Activities.Count)
            {
                for (int index = 0; index < Activities.Count; index++)
                {
                    Activity current = Activities[index];
                    Activity otherActivity = other.Activities[index];
                    current.AuthorizedGroupRefs = otherActivity.AuthorizedGroupRefs;
                    current.ExecutionMode = otherActivity.ExecutionMode;
                }
            }

            // The project-level OnDelete callback is wrapped in the collection-specific delegate
            // type. The wrapper is created only when a callback is given, and null is passed
            // otherwise.
            Batches.Update(other.Batches, onDelete == null ? null : new HierarchicalDataCollection<ManagedBatch>.OnDelete(onDelete.Invoke));

            //copylocalstatistics
            ProcessesPerDay = other.ProcessesPerDay;
            Ipm = other.Ipm;
            AvgIpm = other.AvgIpm;
            Ipd = other.Ipd;
            // Counted from this project's own Batches after the merge, not copied from the other
            // project.
            BatchCount = Batches.Count;
            // Skipped when this project has no version collection or its lock times out.
            Versions?.Update(other.Versions, onDelete == null ? null : new HierarchicalDataCollection<Version>.OnDelete(onDelete.Invoke));
        }

        public override string ToString()
        {
            return DisplayName;
        }

        /// <summary>
        /// Increments the status in both counters at once. No PropertyChanged event is raised for
        /// BatchOnError, BatchOnHold or BatchProcessed.
        /// </summary>
        public void Increment(BatchStatus status)
        {
            DailyCounter[status]++;
            FullCounter[status]++;
        }

        /// <summary>
        /// Gets the full or daily batch counter
        /// </summary>
        /// <param name="today">True if daily, False if full value, default value is False.</param>
        public BatchCounter GetBatchCounter(bool today = false)
        {
            if (!today)
            {
                return FullCounter;
            }

            return DailyCounter;
        }

        /// <summary>
        /// Copies into the existing counter through Copy instead of replacing it, unlike the
        /// DailyCounter setter.
        /// </summary>
        public void SetBatchCounter(BatchCounter other, bool today = false)
        {
            if (today)
            {
                DailyCounter.Copy(other);
            }
            else
            {
                FullCounter.Copy(other);
            }
        }

        public int BatchOnHoldCount { get; private set; }

        public int BatchOnErrorCount { get; private set; }

        /// <summary>
        /// Recounts from the live batches, separately from the snapshot-based counters in
        /// UpdateStatistics.
        /// </summary>
        public void UpdateBatchCount()
        {
            BatchOnHoldCount = 0;
            BatchOnErrorCount = 0;

            // Iterates over an array copy of Batches, and skips batches that are not checked in.
            foreach (var batch in Batches.ToArray())
            {
                if (!batch.CheckedIn)
                {
                    continue;
                }

                // The error state takes precedence. A batch on error is never also counted as on
                // hold.
                if (batch.IsOnError)
                {
                    ++BatchOnErrorCount;
                }
                else if (batch.IsReady && batch.CurrentActivity.IsAuthorized)
                {
                    ++BatchOnHoldCount;
                }
            }
        }

        /// <summary>
        /// A status that is absent from the chosen counter yields 0.
        /// </summary>
        public int GetBatchCount(BatchStatus status, bool today = false)
        {
            return GetBatchCounter(today).TryGetValue(status, out var count) ? count : 0;
        }
        #endregion

        #region Private

        /// <summary>
        /// The day that the daily counter belongs to. It is set by ReadStatistics, and there a
        /// stored date less than one day old lets the saved daily counts be restored.
        /// </summary>
        private DateTime _dailyCounterDate = DateTime.Now;
        public DateTime DailyCounterDate => _dailyCounterDate;

        /// <summary>
        /// A blank id maps to the anonymous user. Any other text must be a valid Guid, because
        /// Guid.Parse throws otherwise.
        /// </summary>
        private static Guid GetUser(string id)
        {
            return string.IsNullOrWhiteSpace(id) ? User.AnonymousUserId : Guid.Parse(id);
        }

        /// <summary>
        /// Starts as true, which matches DefaultShareBatches, the fallback that Read uses when the
        /// attribute is absent.
        /// </summary>
        private bool _shareBatches = true;

        private const bool DefaultShareProject = false;
        private const bool DefaultShareBatches = true;
        private const string DefaultIcon = "cube_green";
        /// <summary>
        /// Holds the bare icon name that the IconPath getter resolves, not a path.
        /// </summary>
        private string _icon = DefaultIcon;

        /// <summary>
        /// Reads the current object from an Xml reader.
        /// </summary>
        /// <param name="xml">Xml reader.</param>
        public void Read(XmlReader xml)
        {
            // Fresh, empty collections replace any previous ones before reading, so a reused
            // instance does not keep old activities or batches.
            Activities = new ActivityCollection(this);
            Batches = new BatchCollection(this);

            #region Read Attributes
            string creationUserId = xml.GetAttribute("creationUserId");
            string creationDateTime = xml.GetAttribute("creationDateTime");
            string modificationUserId = xml.GetAttribute("modificationUserId");
            string modificationDateTime = xml.GetAttribute("modificationDateTime");

            // The "icon" attribute takes precedence. "iconPath" is read only when "icon" is
            // missing or empty.
            string iconPath = xml.GetAttribute("icon");
            if (string.IsNullOrEmpty(iconPath))
            {
                iconPath = xml.GetAttribute("iconPath");
            }

            string guid = xml.GetAttribute("guid");
            string name = xml.GetAttribute("name");
            string sampleImage = xml.GetAttribute("sampleImage");
            string jalnevoAppID = xml.GetAttribute("JalnevoApplicationID");

            // The boolean flags are written straight into the fields, with the given defaults. No
            // notifications are raised.
            SerializeHelpers.Attribute(xml, "invoice", out _invoice, false);
            SerializeHelpers.Attribute(xml, "autoCheckout", out _autoCheckout, false);
            SerializeHelpers.Attribute(xml, "shareProject", out _shareProject, DefaultShareProject);
            SerializeHelpers.Attribute(xml, "shareBatches", out _shareBatches, DefaultShareBatches);

            // A non-blank guid also sets SystemVariables.ProjectId as a global value. A malformed
            // guid makes Guid.Parse throw.
            if (!string.IsNullOrWhiteSpace(guid))
            {
                Id = Guid.Parse(guid);
                SystemVariables.ProjectId = guid;
            }

            if (!string.IsNullOrWhiteSpace(jalnevoAppID) && int.TryParse(jalnevoAppID, out int result))
            {
                JalnevoApplicationID = result;
            }

            // creation user.
            CreationUserId = GetUser(creationUserId);
            // creation date.
            if (!string.IsNullOrWhiteSpace(creationDateTime) &&
                DateTime.TryParse(creationDateTime, null, DateTimeStyles.AdjustToUniversal, out DateTime tempDateTime))
            {
                CreationDateTime = tempDateTime;
            }

            // modification user
            ModificationUserId = GetUser(modificationUserId);
            // modification date
            if (!string.IsNullOrWhiteSpace(modificationDateTime) &&
                DateTime.TryParse(modificationDateTime, null, DateTimeStyles.AdjustToUniversal, out tempDateTime))
            {
                ModificationDateTime = tempDateTime;
            }

            // Blank name, sample image and icon attributes leave the current values in place
            // instead of clearing them.
            if (!string.IsNullOrWhiteSpace(name))
            {
                _name = name;
            }

            if (!string.IsNullOrWhiteSpace(sampleImage))
            {
                _sampleImage = sampleImage;
            }

            if (!string.IsNullOrEmpty(iconPath))
            {
                _icon = iconPath;
            }
            #endregion

            // Children is cleared before the child elements are read.
            Children.Clear();
            // The loop stops when the reader returns to this element's depth or shallower, which
            // is at the closing tag or the next sibling.
            int objectDepth = xml.Depth;

            // Reads Description and Activities until the reader leaves the element;
            // ReadElementContentAsString already advances the reader, so the node after
            // Description is checked in the same pass.
            do
            {
                if (xml.NodeType != XmlNodeType.Element)
                {
                    continue;
                }

                if (xml.Name.Equals("Description", StringComparison.InvariantCultureIgnoreCase))
                {
                    // The text content is read whether it was written as plain text or as CDATA.
                    // Assigning through the property raises a Description notification.
                    Description = xml.ReadElementContentAsString();
                }
                if (xml.NodeType == XmlNodeType.Element && xml.Name.Equals("Activities", StringComparison.InvariantCultureIgnoreCase))
                {
                    if (Activities == null)
                    {
                        Activities = new ActivityCollection(this);
                    }
                    Activities.Read(xml);
                }
            } while (xml.Read() && xml.Depth > objectDepth);

            // A version collection is created only when versioning is enabled on the service
            // facade.
            if (ManagedProjectServiceFacade.Versionning)
            {
                var createdVersionCollection = new VersionCollection(this);
            }

            var createBatchCollection = new BatchCollection(this);

            // Only the first capture activity decides the global watched-folder flag. Without a
            // capture activity the flag is left as it was.
            foreach (var activity in Activities)
            {
                if (activity.IsCapture)
                {
                    GlobalContext.IsWatchedFolder = activity.IsAutomatic;
                    break;
                }
            }
        }

        /// <summary>
        /// Writes the current project in the specified Xml writer.
        /// </summary>
        /// <param name="xml">Xml writer.</param>
        internal void Write(XmlWriter xml)
        {
            // Writes the element that Read consumes. The names must stay in step with Read.
            xml.WriteStartElement("ManagedProject");

            xml.WriteAttributeString("guid", Id.ToString());
            xml.WriteAttributeString("creationUserId", CreationUserId.ToString());
            // The "o" round-trip format keeps the full precision and kind, and Read parses it with
            // AdjustToUniversal.
            xml.WriteAttributeString("creationDateTime", CreationDateTime.ToString("o"));
            xml.WriteAttributeString("modificationUserId", ModificationUserId.ToString());
            xml.WriteAttributeString("modificationDateTime", ModificationDateTime.ToString("o"));
            xml.WriteAttributeString("name", Name);
            xml.WriteAttributeString("sampleImage", SampleImage);
            xml.WriteAttributeString("invoice", Invoice.ToString());
            xml.WriteAttributeString("autoCheckout", AutoCheckout.ToString());

            xml.WriteAttributeString("shareProject", ShareProject.ToString());
            xml.WriteAttributeString("shareBatches", ShareBatches.ToString());

            // The Jalnevo application id is written only for the Jalnevo build; Read accepts it
            // whenever it is present.
            if (SystemVariables.AssemblyName == "IPSxForJalnevo" || SystemVariables.AppRootDir == "IPSxForJalnevo")
            {
                xml.WriteAttributeString("JalnevoApplicationID", JalnevoApplicationID.ToString());
            }

            // With an empty _icon the attribute is omitted, so Read keeps the current icon name.
            if (!string.IsNullOrEmpty(_icon))
            {
                xml.WriteAttributeString("icon", _icon);
            }

            // Description
            xml.WriteStartElement("Description");
            // CDATA keeps markup characters in the description as they are, and Read takes them
            // back with ReadElementContentAsString.
            xml.WriteCData(_description);
            xml.WriteEndElement();

            // Activities
            Activities.Write(xml);

            // end of element
            xml.WriteEndElement();
            // After a successful write, the current state becomes the new baseline for HasChanges.
            _footprint = TakeFootprint();
        }
        #endregion

        /// <summary>
        /// This is a single callback type for the project. Update adapts it to the batch and
        /// version collections' own OnDelete delegates.
        /// </summary>
        public delegate void OnDelete(IHierarchicalData data);

        /// <summary>
        /// The snapshot compared by HasChanges. It is set by the constructors that attach or
        /// convert a project, and by Write.
        /// </summary>
        private string _footprint;
    }
}
