// The missing part of IPSxServiceApi: a managed project's batches and versions as the repository keeps them
// (<repository>/Batches/<project>/<batch>.ipmx with its signal files <batch>.ac.<activity>.<status>.<version> and
// <batch>.cs.<content state> and its completion <batch>.stat; <repository>/Projects/<project>/Versions/<version>.ipmx), written from their callers.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Xml;
using IPSxCore;

namespace IPSxServiceApi
{
    public partial class ManagedBatch
    {
        /// <summary>
        /// Project id taken from the batch file's project attribute or from SetProjectRef.
        /// ProjectRef uses it only when the batch is not in a project's collection.
        /// </summary>
        private Guid _projectRef;

        /// <summary>The batch's current step and its state; ActivityVersion counts the changes of either.</summary>
        public ActivityStatus CurrentActivityStatus { get; set; }
        /// <summary>
        /// Written as the last segment of the .ac signal file name and into the batch file. When
        /// the service and server snapshots are paired, the side with the higher version decides
        /// the activity, and a tie goes to the service side.
        /// </summary>
        public int ActivityVersion { get; set; }
        /// <summary>
        /// Written as the last segment of the .cs signal file name; ReadContentState sets it again
        /// from that file.
        /// </summary>
        public ContentState ContentState { get; set; }
        public bool CheckedIn { get; set; }
        /// <summary>
        /// Derived from Owner and not stored: Write does not put the owner into the batch file.
        /// </summary>
        public bool CheckedOut { get { return Owner != null; } }
        public string OwnerName { get { return Owner == null ? null : (string)Owner.Name; } }
        public bool IsOnError { get { return CurrentActivityStatus == ActivityStatus.Error; } }
        public bool IsReady { get { return CurrentActivityStatus == ActivityStatus.Ready; } }
        /// <summary>
        /// The activity's Name is what the batch file stores and what Read looks up, and it is
        /// lowercased in the signal file name.
        /// </summary>
        public string CurrentActivityLocalizedName { get { return CurrentActivity == null ? null : CurrentActivity.Name; } }
        public string CurrentActivityStatusDisplayName { get { return CurrentActivityStatus.ToString(); } }
        /// <summary>Activity and status together, as the two sides of a synchronisation compare them.</summary>
        public string BatchActivityStatus { get { return CurrentActivityLocalizedName + "." + CurrentActivityStatus; } }

        /// <summary>The project the batch belongs to: its collection's project, else the one set by SetProjectRef.</summary>
        public Guid ProjectRef
        {
            get
            {
                // The batch's parent is its BatchCollection, and that collection's parent is the
                // project, so the project is two steps up. A batch outside a collection, or in one
                // without a ManagedProject parent, falls back to _projectRef.
                var project = Parent == null ? null : Parent.Parent as ManagedProject;
                return project != null ? project.Id : _projectRef;
            }
        }

        /// <summary>
        /// Needed for a batch read on its own or not yet in a project's collection, so that
        /// BatchesPath points to that project's folder. The project must not be null.
        /// </summary>
        public void SetProjectRef(ManagedProject project) { _projectRef = project.Id; }

        private string BatchesPath(ProjectManager configuration)
        {
            // For example, the folder is <repository>/Batches/<project id in the Guid's default
            // hyphenated form>. Both the batch file and its signal files live there.
            return Path.Combine(configuration.RepositoryPath, "Batches", ProjectRef.ToString());
        }

        /// <summary>Writes the batch file &lt;repository&gt;/Batches/&lt;project&gt;/&lt;batch&gt;.ipmx.</summary>
        public void Write(ProjectManager configuration)
        {
            string file = Path.Combine(BatchesPath(configuration), Id + ".ipmx");
            FileIO.PrepareWrite(file);
            using (var xml = XmlWriter.Create(file, IPSxCore.Extensions.Xml.Settings))
            {
                xml.WriteStartElement("ManagedBatch");
                xml.WriteAttributeString("guid", Id.ToString());
                xml.WriteAttributeString("project", ProjectRef.ToString());
                xml.WriteAttributeString("name", Name ?? string.Empty);
                // Guid.Empty stands for "none" because Read parses both attributes with
                // Guid.Parse. An empty or missing value would make Read throw.
                xml.WriteAttributeString("substitute", SubstituteId == null ? Guid.Empty.ToString() : SubstituteId.ToString());
                xml.WriteAttributeString("version", VersionRef == null ? Guid.Empty.ToString() : VersionRef.ToString());
                // Anything but true is written as False, so bool.Parse in Read always gets a valid
                // value.
                xml.WriteAttributeString("autoCheckout", (AutoCheckout == true).ToString());
                xml.WriteAttributeString("checkedIn", CheckedIn.ToString());
                // Stored by name and looked up by name in Read. With no current activity, an empty
                // string is written.
                xml.WriteAttributeString("activity", CurrentActivityLocalizedName ?? string.Empty);
                xml.WriteAttributeString("status", CurrentActivityStatus.ToString());
                // Invariant culture, to match int.Parse with the invariant culture in Read.
                xml.WriteAttributeString("activityVersion", ActivityVersion.ToString(CultureInfo.InvariantCulture));
                xml.WriteElementString("Description", Description == null ? string.Empty : (string)Description);
                xml.WriteStartElement("HistoryLog");
                // A null history log still writes an empty HistoryLog element.
                foreach (HistoryLogEntry entry in HistoryLog ?? new List<HistoryLogEntry>())
                {
                    xml.WriteStartElement("Entry");
                    xml.WriteAttributeString("activity", Convert.ToString(entry.ActivityRef));
                    xml.WriteAttributeString("user", Convert.ToString(entry.UserRef));
                    xml.WriteAttributeString("userName", Convert.ToString(entry.UserName));
                    // The round-trip format "o" keeps the DateTime's kind. Read parses it with
                    // RoundtripKind.
                    xml.WriteAttributeString("start", ((DateTime)entry.Start).ToString("o"));
                    xml.WriteAttributeString("status", Convert.ToString(entry.Status));
                    xml.WriteAttributeString("comment", Convert.ToString(entry.Comment));
                    xml.WriteEndElement();
                }
                xml.WriteEndElement();
                xml.WriteEndElement();
            }
            // The completion line "size;image count" (.stat), which SetCompletion reads back.
            if (Size != null)
                File.WriteAllText(Path.ChangeExtension(file, "stat"), string.Format(CultureInfo.InvariantCulture, "{0};{1}", Size, ImageCount ?? 0));
        }

        /// <summary>Reads a batch file written by Write; the current activity is looked up by name in the project.</summary>
        public static ManagedBatch Read(string file, ManagedProject project)
        {
            // The log starts empty so that Entry elements can be added while reading.
            var batch = new ManagedBatch { HistoryLog = new List<HistoryLogEntry>() };
            using (var xml = XmlReader.Create(file))
            {
                // Moves past the XML declaration onto the root ManagedBatch element, whose
                // attributes are read next.
                xml.MoveToContent();
                // guid, substitute, version, autoCheckout, checkedIn, status and activityVersion
                // are required. The Parse calls throw on a missing or malformed value, so the file
                // must come from Write.
                batch.Id = Guid.Parse(xml.GetAttribute("guid"));
                batch.Name = xml.GetAttribute("name");
                batch.SubstituteId = Guid.Parse(xml.GetAttribute("substitute"));
                batch.VersionRef = Guid.Parse(xml.GetAttribute("version"));
                batch.AutoCheckout = bool.Parse(xml.GetAttribute("autoCheckout"));
                batch.CheckedIn = bool.Parse(xml.GetAttribute("checkedIn"));
                // Enum.Parse here is case-sensitive and matches the names ToString writes in
                // Write.
                batch.CurrentActivityStatus = (ActivityStatus)Enum.Parse(typeof(ActivityStatus), xml.GetAttribute("status"));
                batch.ActivityVersion = int.Parse(xml.GetAttribute("activityVersion"), CultureInfo.InvariantCulture);
                Guid projectRef;
                // project is optional. A missing or unparsable value leaves _projectRef at its
                // default, and ProjectRef still prefers the parent collection's project.
                if (Guid.TryParse(xml.GetAttribute("project"), out projectRef)) batch._projectRef = projectRef;
                string activity = xml.GetAttribute("activity");
                // Without a project or its activities, CurrentActivity stays unset while the
                // status is still read.
                if (project != null && project.Activities != null)
                    batch.CurrentActivity = project.Activities.GetActivity(activity);
                while (xml.Read())
                {
                    if (xml.NodeType != XmlNodeType.Element) continue;
                    // ReadElementContentAsString leaves the reader on the node after Description.
                    // In files from Write that node is the HistoryLog start tag, so the next Read
                    // skipping it loses no Entry.
                    if (xml.Name == "Description") batch.Description = xml.ReadElementContentAsString();
                    // The node type is checked again because the Description branch may already
                    // have moved the reader to a non-element node.
                    if (xml.NodeType == XmlNodeType.Element && xml.Name == "Entry")
                        batch.HistoryLog.Add(new HistoryLogEntry
                        {
                            ActivityRef = Guid.Parse(xml.GetAttribute("activity")),
                            UserRef = Guid.Parse(xml.GetAttribute("user")),
                            UserName = xml.GetAttribute("userName"),
                            Start = DateTime.Parse(xml.GetAttribute("start"), CultureInfo.InvariantCulture, DateTimeStyles.RoundtripKind),
                            Status = xml.GetAttribute("status"),
                            Comment = xml.GetAttribute("comment")
                        });
                }
            }
            return batch;
        }

        /// <summary>Replaces the batch's signal files by &lt;batch&gt;.ac.&lt;activity&gt;.&lt;status&gt;.&lt;version&gt; and &lt;batch&gt;.cs.&lt;content state&gt;.</summary>
        public void WriteSignal(ProjectManager configuration)
        {
            string dir = BatchesPath(configuration);
            Directory.CreateDirectory(dir);
            // Old signals are removed first, so each batch keeps one .ac and one .cs file.
            // ReadContentState relies on this by taking the first .cs file it finds.
            foreach (var old in Directory.GetFiles(dir, Id + ".ac.*").Concat(Directory.GetFiles(dir, Id + ".cs.*")))
                FileIO.TryDelete(old);
            // The files are empty; all their information is in the name. For example, activity
            // "Scan", status InProgress and version 3 give "<id>.ac.scan.inprogress.3". With no
            // activity, the segment is "none".
            File.WriteAllText(Path.Combine(dir, string.Join(".", Id, "ac", (CurrentActivityLocalizedName ?? "none").ToLowerInvariant(), SignalName(CurrentActivityStatus), ActivityVersion)), string.Empty);
            File.WriteAllText(Path.Combine(dir, string.Join(".", Id, "cs", SignalName(ContentState))), string.Empty);
        }

        // The names the signal files use (the enums have several names for some values).
        private static string SignalName(ActivityStatus status)
        {
            // The explicit cases fix the names of values that carry aliases (Completed is also
            // Valid), because Enum.GetName may return either alias. Other values use their
            // lowercased name, for example Error becomes "error".
            switch (status)
            {
                case ActivityStatus.Ready: return "ready";
                case ActivityStatus.InProgress: return "inprogress";
                case ActivityStatus.Completed: return "completed";
                case ActivityStatus.Discarded: return "discarded";
                default: return Enum.GetName(typeof(ActivityStatus), status).ToLowerInvariant();
            }
        }

        private static string SignalName(ContentState state)
        {
            // Indexed by the numeric value, so the array order must stay Empty=0 through Failed=5.
            // Aliases share a slot: ServiceDeleted is 3, which gives "deleted". A value outside
            // 0–5 throws.
            return new[] { "empty", "complete", "requested", "deleted", "canceled", "failed" }[(int)state];
        }

        /// <summary>Takes the content state from the batch's .cs signal file; Empty when there is none.</summary>
        public ContentState ReadContentState(ProjectManager configuration)
        {
            string dir = BatchesPath(configuration);
            var file = Directory.Exists(dir) ? Directory.GetFiles(dir, Id + ".cs.*").FirstOrDefault() : null;
            ContentState state;
            // The last dot segment is parsed ignoring case, so "<id>.cs.requested" gives
            // Requested. A missing folder, a missing file or an unknown name gives Empty. The
            // result is also stored in ContentState.
            ContentState = file != null && Enum.TryParse(Path.GetFileName(file).Split('.').Last(), true, out state) ? state : ContentState.Empty;
            return ContentState;
        }
    }

    public partial class BatchCollection
    {
        public BatchCollection() { }
        /// <summary>A project's batch collection: it becomes the project's Batches.</summary>
        public BatchCollection(ManagedProject project) { Parent = project; }

        public override IHierarchicalData Parent
        {
            get { return base.Parent; }
            // Links both ways: a ManagedProject parent also gets this collection as its Batches.
            // The assignment is skipped when the project already holds it.
            set { base.Parent = value; var project = value as ManagedProject; if (project != null && project.Batches != this) project.Batches = this; }
        }

        /// <summary>Reads a batch file into the collection, in place of a batch of the same id.</summary>
        public ManagedBatch ReadBatch(string file, Guid batchId, ManagedProject project)
        {
            // Returns null and leaves the collection unchanged when the file is missing or holds
            // another batch's id.
            if (!File.Exists(file)) return null;
            var batch = ManagedBatch.Read(file, project);
            if (batch.Id != batchId) return null;
            // ToArray copies the matches first, because removing from the collection while
            // enumerating it would break the enumeration.
            foreach (var old in this.Where(b => b.Id == batchId).ToArray()) Remove(old);
            // With this collection as parent, ProjectRef now resolves through the collection's
            // project.
            batch.Parent = this;
            return batch;
        }
    }

    public partial class Version : IComparable<Version>, IComparable
    {
        /// <summary>A version of the project: a new one (loaded false) gets a fresh id, the current user and the time now;
        /// either is added to the project's versions, which are made when it has none.</summary>
        public Version(ManagedProject project, bool loaded)
        {
            // A loaded version (true) keeps an empty id, author and date for the reader to set, as
            // ReadVersion does in its object initializer.
            if (!loaded)
            {
                Id = Guid.NewGuid();
                Author = ProjectManager.CurrentUser == null ? User.AnonymousUserId : ProjectManager.CurrentUser.Id;
                Date = DateTime.UtcNow;
            }
            // A null project adds the version nowhere. ReadVersion relies on this and adds the
            // version to its own collection.
            if (project == null) return;
            // The VersionCollection constructor sets itself as the project's Versions through its
            // Parent setter. The new object needs no variable, and the Add on the next line finds
            // it.
            if (project.Versions == null) new VersionCollection(project);
            project.Versions.Add(this);
        }

        public Guid Author { get; set; }
        public DateTime Date { get; set; }
        public string Description { get; set; }

        public int CompareTo(Version other)
        {
            if (other == null) return 1;
            // Orders by date, then by id, so versions with the same date still get a stable order.
            // Any version sorts after null.
            int c = Date.CompareTo(other.Date);
            return c != 0 ? c : Id.CompareTo(other.Id);
        }

        /// <summary>
        /// An object that is not a Version is treated like null, so the result is 1.
        /// </summary>
        int IComparable.CompareTo(object obj) { return CompareTo(obj as Version); }

        public void Write(XmlWriter xml)
        {
            xml.WriteStartElement("Version");
            xml.WriteAttributeString("guid", Id.ToString());
            xml.WriteAttributeString("author", Author.ToString());
            xml.WriteAttributeString("date", Date.ToString("o"));
            // Description is always written, even when empty, and ReadVersion reads it back from
            // this element.
            xml.WriteElementString("Description", Description ?? string.Empty);
            xml.WriteEndElement();
        }
    }

    public partial class VersionCollection
    {
        /// <summary>
        /// A parameterless collection has no parent until one is set.
        /// </summary>
        public VersionCollection() { }
        /// <summary>A project's version collection: it becomes the project's Versions.</summary>
        public VersionCollection(ManagedProject project) { Parent = project; }

        public override IHierarchicalData Parent
        {
            get { return base.Parent; }
            // Same two-way link as BatchCollection: a ManagedProject parent also gets this
            // collection as its Versions.
            set { base.Parent = value; var project = value as ManagedProject; if (project != null && project.Versions != this) project.Versions = this; }
        }

        /// <summary>Reads the Version element the reader is on into the collection.</summary>
        public static Version ReadVersion(XmlReader xml, VersionCollection versions)
        {
            // Uses loaded true and no project, so no fresh id or author is made and the version is
            // not added twice. guid, author and date are required and throw when malformed.
            var version = new Version(null, true)
            {
                Id = Guid.Parse(xml.GetAttribute("guid")),
                Author = Guid.Parse(xml.GetAttribute("author")),
                Date = DateTime.Parse(xml.GetAttribute("date"), CultureInfo.InvariantCulture, DateTimeStyles.RoundtripKind)
            };
            // An empty Version element has no children to read. Otherwise the reader moves forward
            // while it stays deeper than the Version element.
            if (!xml.IsEmptyElement)
            {
                int depth = xml.Depth;
                while (xml.Read() && xml.Depth > depth)
                    if (xml.NodeType == XmlNodeType.Element && xml.Name == "Description") version.Description = xml.ReadElementContentAsString();
            }
            // versions must not be null; the version is added only here.
            versions.Add(version);
            return version;
        }
    }
}
