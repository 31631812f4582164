// The missing part of IPSxServiceApi: users, groups and the activities of a managed project (capture, validation,
// exportation) with the groups authorised for them, as the .ipmx files keep them (written from their callers).
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Xml;
using IPSxCore;

namespace IPSxServiceApi
{
    /// <summary>
    /// Manual is the first member, so an activity whose mode is never set, or fails to parse, is
    /// manual.
    /// </summary>
    public enum ExecutionMode { Manual, Automatic }

    public partial class User
    {
        public static readonly Guid AnonymousUserId = Guid.Empty;
        /// <summary>
        /// Fixed ids, so the built-in users can be recognised by id through IsAutoSyncUser and the
        /// other checks below.
        /// </summary>
        public static readonly Guid AutoSyncUserId = new Guid("5d0e3c1a-0000-4000-8000-000000000001");
        public static readonly Guid AutomaticUserId = new Guid("5d0e3c1a-0000-4000-8000-000000000002");
        public static readonly Guid ServerUserId = new Guid("5d0e3c1a-0000-4000-8000-000000000003");

        /// <summary>
        /// Leaves id and name unset, with an empty Memberships.
        /// </summary>
        public User() { Memberships = new ObservableCollection<Guid>(); }
        /// <summary>
        /// The params become the user's initial memberships; for example, AutoSyncUser is a member
        /// of all users and of the service group.
        /// </summary>
        public User(Guid id, string name, params Guid[] memberships) { Id = id; Name = name; Memberships = new ObservableCollection<Guid>(memberships); }

        public ObservableCollection<Guid> Memberships { get; set; }
        public string Password { get; set; }
        public string Domain { get; set; }

        public static User AnonymousUser { get; } = new User(AnonymousUserId, "Anonymous", Group.AllUserId);
        /// <summary>The user the service synchronises as: a member of all users and of the service group.</summary>
        public static User AutoSyncUser { get; } = new User(AutoSyncUserId, "AutoSync", Group.AllUserId, Group.ServiceGroupId);
        /// <summary>
        /// AutomaticUser has the same two groups as AutoSyncUser, so an activity authorised for the
        /// service group is authorised for both.
        /// </summary>
        public static User AutomaticUser { get; } = new User(AutomaticUserId, "Automatic", Group.AllUserId, Group.ServiceGroupId);
        /// <summary>
        /// ServerUser belongs to the server group rather than the service group, so
        /// IsServerAuthorized, not IsServiceAuthorized, covers it.
        /// </summary>
        public static User ServerUser { get; } = new User(ServerUserId, "Server", Group.AllUserId, Group.ServerGroupId);

        public static bool IsAnonymousUser(Guid id) { return id == AnonymousUserId; }
        public static bool IsAutoSyncUser(Guid id) { return id == AutoSyncUserId; }
        public static bool IsAutomaticUser(Guid id) { return id == AutomaticUserId; }
        public static bool IsServerUser(Guid id) { return id == ServerUserId; }
    }

    public partial class Group
    {
        /// <summary>
        /// Fixed ids, so Init and the authorisation checks can find the built-in groups among an
        /// activity's group refs and a user's memberships.
        /// </summary>
        public static readonly Guid AllUserId = new Guid("5d0e3c1a-0000-4000-8000-0000000000a1");
        public static readonly Guid SupervisorsId = new Guid("5d0e3c1a-0000-4000-8000-0000000000a2");
        public static readonly Guid ServiceGroupId = new Guid("5d0e3c1a-0000-4000-8000-0000000000a3");
        public static readonly Guid ServerGroupId = new Guid("5d0e3c1a-0000-4000-8000-0000000000a4");
    }

    /// <summary>A step of a project's batch flow and the groups that may perform it.</summary>
    public partial class Activity
    {
        /// <summary>
        /// Used by Read. It leaves Id unset and _footprint null, so HasChanges is true until a
        /// footprint is taken.
        /// </summary>
        public Activity() { }
        /// <summary>
        /// The footprint is taken at construction, so a new activity reports no changes until its
        /// mode or groups are edited.
        /// </summary>
        public Activity(string name, ExecutionMode mode, params Guid[] groups) { Id = Guid.NewGuid(); Name = name; ExecutionMode = mode; AuthorizedGroupRefs.AddRange(groups); _footprint = FootPrint(); }

        private string _footprint;
        /// <summary>
        /// Example: Automatic followed by a colon and the group ids joined with commas. The order
        /// of the groups counts, while Name and Id are not part of it, so renaming is not a change.
        /// </summary>
        private string FootPrint() { return ExecutionMode + ":" + string.Join(",", AuthorizedGroupRefs); }
        /// <summary>True when the mode or the authorised groups differ from those last read or written.</summary>
        public bool HasChanges() { return !string.Equals(_footprint, FootPrint()); }

        public ExecutionMode ExecutionMode { get; set; }
        public bool IsAutomatic { get { return ExecutionMode == ExecutionMode.Automatic; } }
        public bool IsCapture { get { return string.Equals(Name, "Capture", StringComparison.OrdinalIgnoreCase); } }
        public bool IsValidation { get { return string.Equals(Name, "Validation", StringComparison.OrdinalIgnoreCase); } }
        public bool IsExportation { get { return string.Equals(Name, "Exportation", StringComparison.OrdinalIgnoreCase); } }

        /// <summary>Setting it makes that group the only one authorised.</summary>
        public Guid AuthorizedGroup
        {
            // Returns Guid.Empty when no group is authorised, and the first group when several
            // are.
            get { return AuthorizedGroupRefs.FirstOrDefault(); }
            // Setting replaces the whole list with that one group.
            set { AuthorizedGroupRefs.Clear(); AuthorizedGroupRefs.Add(value); OnPropertyChanged("AuthorizedGroup"); }
        }

        /// <summary>All users, or the signed-in user (ProjectManager.CurrentUser) through one of its groups, may perform it.</summary>
        public bool IsAuthorized { get { return AuthorizedGroupRefs.Contains(Group.AllUserId) || IsAuthorizedFor(ProjectManager.CurrentUser); } }
        public bool IsServiceAuthorized { get { return AuthorizedGroupRefs.Contains(Group.ServiceGroupId); } }
        public bool IsServerAuthorized { get { return AuthorizedGroupRefs.Contains(Group.ServerGroupId); } }
        /// <summary>
        /// True when any group the user belongs to is among the refs; false for a null user or null
        /// memberships.
        /// </summary>
        public bool IsAuthorizedFor(User user) { return user != null && user.Memberships != null && user.Memberships.Any(AuthorizedGroupRefs.Contains); }

        public void Write(XmlWriter xml)
        {
            xml.WriteStartElement("Activity");
            // An activity with an empty Id, such as one read without a guid, is written without
            // the guid attribute and reads back with an empty Id again.
            if (Id != Guid.Empty) xml.WriteAttributeString("guid", Id.ToString());
            xml.WriteAttributeString("name", Name);
            xml.WriteAttributeString("executionMode", ExecutionMode.ToString());
            foreach (var g in AuthorizedGroupRefs) { xml.WriteStartElement("Group"); xml.WriteAttributeString("id", g.ToString()); xml.WriteEndElement(); }
            xml.WriteEndElement();
            // Writing counts as saving: the footprint is taken again, so HasChanges becomes false.
            _footprint = FootPrint();
        }

        public static Activity Read(XmlReader xml)
        {
            var a = new Activity { Name = xml.GetAttribute("name") };
            Guid id;
            if (Guid.TryParse(xml.GetAttribute("guid"), out id)) a.Id = id;
            ExecutionMode mode;
            // The mode is matched ignoring case. An absent or unknown value keeps Manual.
            if (Enum.TryParse(xml.GetAttribute("executionMode"), true, out mode)) a.ExecutionMode = mode;
            // For a non-empty element, the loop reads until the end element at the same depth,
            // leaving the reader on the Activity's end element. For an empty element, the reader
            // stays on the start element.
            if (!xml.IsEmptyElement)
            {
                int depth = xml.Depth;
                while (xml.Read() && xml.Depth > depth)
                    if (xml.NodeType == XmlNodeType.Element && xml.Name == "Group") a.AuthorizedGroupRefs.Add(Guid.Parse(xml.GetAttribute("id")));
            }
            // Taken after the groups are read, so an activity just read reports no changes.
            a._footprint = a.FootPrint();
            return a;
        }
    }

    public partial class ActivityCollection
    {
        public ActivityCollection() { }
        public ActivityCollection(IHierarchicalData parent) { Parent = parent; }
        /// <summary>Reads the Activities element the reader is on.</summary>
        public ActivityCollection(XmlReader xml, IHierarchicalData parent) { Read(xml); Parent = parent; }

        /// <summary>The default flow: capture and validation by all users, exportation automatic by the service.</summary>
        public void Init(User user)
        {
            // Cleared first, so any existing flow is replaced. Each new activity gets a new id and
            // reports no changes.
            Clear();
            Add(new Activity("Capture", ExecutionMode.Manual, Group.AllUserId));
            Add(new Activity("Validation", ExecutionMode.Manual, Group.AllUserId));
            Add(new Activity("Exportation", ExecutionMode.Automatic, Group.ServiceGroupId));
        }

        /// <summary>Given to a project, the collection becomes that project's activities (as LoadActivities hands it over).</summary>
        public override IHierarchicalData Parent
        {
            get { return base.Parent; }
            set
            {
                base.Parent = value;
                var project = value as ManagedProject;
                // The ReferenceEquals check assigns only when the project holds a different
                // collection, so setting the same parent again does nothing more.
                if (project != null && !ReferenceEquals(project.Activities, this)) project.Activities = this;
            }
        }

        /// <summary>The activity at that position of the flow; null when there is none.</summary>
        public new Activity this[int index] { get { return index >= 0 && index < Count ? base[index] : null; } }

        /// <summary>
        /// The first activity whose name matches, ignoring case; null when none does.
        /// </summary>
        public Activity GetActivity(string name) { return this.FirstOrDefault(a => string.Equals(a.Name, name, StringComparison.OrdinalIgnoreCase)); }

        public void Clone(IHierarchicalData owner)
        {
            // Does nothing when the owner is not a project. Otherwise the project's list is
            // cleared first, and the copies get new ids and fresh footprints.
            var project = owner as ManagedProject;
            if (project == null) return;
            project.Activities.Clear();
            foreach (var a in this) project.Activities.Add(new Activity(a.Name, a.ExecutionMode, a.AuthorizedGroupRefs.ToArray()));
        }

        /// <summary>
        /// Each Activity.Write takes its footprint again, so writing the collection clears every
        /// activity's HasChanges.
        /// </summary>
        public void Write(XmlWriter xml)
        {
            xml.WriteStartElement("Activities");
            foreach (var a in this) a.Write(xml);
            xml.WriteEndElement();
        }

        public void Read(XmlReader xml)
        {
            Clear();
            // For an empty Activities element, the reader is moved past it. Otherwise the loop
            // stops on the Activities end element.
            if (xml.IsEmptyElement) { xml.Read(); return; }
            int depth = xml.Depth;
            // Activity.Read leaves the reader on its own end element, or on the start element when
            // it is empty, so the next Read here moves on to the following node.
            while (xml.Read() && xml.Depth > depth)
                if (xml.NodeType == XmlNodeType.Element && xml.Name == "Activity") Add(Activity.Read(xml));
        }
    }
}
