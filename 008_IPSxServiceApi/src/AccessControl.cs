// The missing part of IPSxServiceApi: the users, groups and permissions of a repository, kept in users.xml,
// groups.xml and permissions.xml beside its settings.xml (written from their callers).
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.IO;
using System.Linq;
using System.Xml;
using IPSxCore;

namespace IPSxServiceApi
{
    /// <summary>
    /// The users, groups and permissions of a repository. Once attached to a ProjectManager, each list is read from its
    /// file in the manager's repository whenever that file's write time differs from the one the manager last saw
    /// (lastUsersWriteTime, lastGroupsWriteTime, lastPermissionsWriteTime), so lists saved by another process are picked up.
    /// </summary>
    public partial class AccessControl : HierarchicalData
    {
        /// <summary>
        /// The names of the three files, resolved under the manager's RepositoryPath. LastWriteTime
        /// maps each name to the manager field that remembers that file's write time.
        /// </summary>
        public const string UsersFileName = "users.xml";
        public const string GroupsFileName = "groups.xml";
        public const string PermissionsFileName = "permissions.xml";

        /// <summary>
        /// Null until Attach is called. While it is null, the getters never read from disk and Save
        /// records no write time.
        /// </summary>
        private ProjectManager _manager;
        private UserCollection _users;
        private GroupCollection _groups;
        private PermissionCollection _permissions;

        /// <summary>
        /// Each list starts empty with this object as its parent, so Owner on those lists already
        /// finds this access control before anything is read.
        /// </summary>
        public AccessControl()
        {
            _users = new UserCollection(this);
            _groups = new GroupCollection(this);
            _permissions = new PermissionCollection(this);
        }

        /// <summary>
        /// Attach also registers this object as the manager's access control. From then on, a
        /// getter reads a file whenever its write time differs from the manager's field for it.
        /// </summary>
        public void Attach(ProjectManager manager)
        {
            _manager = manager;
            manager.AccessControl = this;
        }

        public UserCollection Users
        {
            get
            {
                // After a new users file is read, every held group's Members is rebuilt from the
                // new users' memberships. The loop goes over the _groups field, not the Groups
                // property, so it does not also reload groups.xml.
                if (Reload<UserCollection, User>(ref _users, UsersFileName, "User", () => new UserCollection(null), User.Read))
                    foreach (var group in _groups) group.RefreshMembers();
                return _users;
            }
        }

        public GroupCollection Groups
        {
            get
            {
                // Group.Read leaves Members empty, so after a new groups list is put in place its
                // members are rebuilt here. RefreshMembers goes through Users, which may read
                // users.xml in turn.
                if (Reload<GroupCollection, Group>(ref _groups, GroupsFileName, "Group", () => new GroupCollection(null), Group.Read))
                    foreach (var group in _groups) group.RefreshMembers();
                return _groups;
            }
        }

        public PermissionCollection Permissions
        {
            get
            {
                // Permissions keep nothing derived from the other lists, so a reload needs no
                // refresh. Group.GroupPermissions goes through this getter each time.
                Reload<PermissionCollection, Permission>(ref _permissions, PermissionsFileName, "Permission", () => new PermissionCollection(null), Permission.Read);
                return _permissions;
            }
        }

        /// <summary>
        /// Once attached, the list is read again when its file has another write time than the one last seen; the list
        /// read takes the place of the one held (and its footprint is taken). False when nothing was read.
        /// </summary>
        private bool Reload<TList, TItem>(ref TList list, string fileName, string elementName, Func<TList> create, Action<XmlReader, TList> readItem)
            where TList : AccessControlCollection<TItem> where TItem : HierarchicalData
        {
            string path;
            // Returns false at once when unattached. Changed records the new write time before the
            // file is read. If Read then fails, the held list stays, and the same file is not read
            // again until its write time changes once more.
            if (null == _manager || !Changed(fileName, ref LastWriteTime(fileName), out path))
                return false;
            // The new list is built without a parent, so its Owner is null while items are read
            // into it.
            var read = create();
            if (!Read(path, elementName, xml => readItem(xml, read)))
                return false;
            // The old list is detached, and the new one is parented to this access control before
            // it replaces the old one. Its footprint is then taken. Example: another process adds
            // a user, so the file's time differs and the list is replaced, and HasChangesDeep
            // stays false until something is edited here.
            list.Parent = null;
            read.Parent = this;
            list = read;
            list.TakeFootPrintDeep();
            return true;
        }

        public void SaveUsers(string repositoryPath)
        {
            // Users is read through its getter before the ref argument is taken. If users.xml
            // changed on disk since it was last seen, it is reloaded first, and that list is what
            // gets written. The same holds for the two saves below.
            Save(repositoryPath, UsersFileName, "Users", Users.Write, ref LastWriteTime(UsersFileName));
        }

        public void SaveGroups(string repositoryPath)
        {
            Save(repositoryPath, GroupsFileName, "Groups", Groups.Write, ref LastWriteTime(GroupsFileName));
        }

        public void SavePermissions(string repositoryPath)
        {
            Save(repositoryPath, PermissionsFileName, "Permissions", Permissions.Write, ref LastWriteTime(PermissionsFileName));
        }

        /// <summary>What is held now becomes the state HasChangesDeep compares with.</summary>
        public void TakeFootPrint()
        {
            // Each getter runs first, so a list whose file has changed is read before its
            // footprint is taken.
            Users.TakeFootPrintDeep();
            Groups.TakeFootPrintDeep();
            Permissions.TakeFootPrintDeep();
        }

        /// <summary>
        /// The target of LastWriteTime while unattached. Save can write through it, and Reload
        /// never reads it, because Reload returns before calling Changed.
        /// </summary>
        private DateTime _unattached;

        private ref DateTime LastWriteTime(string fileName)
        {
            // Returns a reference, so Changed and Save update the manager's field itself. Any file
            // name other than the users and groups names maps to the permissions field.
            if (null == _manager)
                return ref _unattached;
            if (fileName == UsersFileName)
                return ref _manager.lastUsersWriteTime;
            if (fileName == GroupsFileName)
                return ref _manager.lastGroupsWriteTime;
            return ref _manager.lastPermissionsWriteTime;
        }

        /// <summary>True (and the time taken) when the file exists with another write time than the one last seen.</summary>
        private bool Changed(string fileName, ref DateTime lastWriteTime, out string path)
        {
            // _manager is set here, because Reload, the only caller, checks it first.
            path = Path.Combine(_manager.RepositoryPath, fileName);
            // A missing file counts as unchanged: the held list stays, and the recorded time is
            // not touched.
            if (!File.Exists(path))
                return false;

            // UTC times are compared for exact equality, so any difference, earlier or later,
            // counts as a change. For example, a file restored with an older time is read again.
            var writeTime = File.GetLastWriteTimeUtc(path);
            if (writeTime == lastWriteTime)
                return false;

            lastWriteTime = writeTime;
            return true;
        }

        /// <summary>Hands each element of the given name to read; an unreadable file is logged and changes nothing.</summary>
        private static bool Read(string path, string elementName, Action<XmlReader> read)
        {
            try
            {
                using (var xml = XmlReader.Create(path))
                {
                    // Every element of that name, at any depth, is handed on with the reader on
                    // its start element. The item's Read takes its attributes and children from
                    // there.
                    while (xml.Read())
                        if (xml.NodeType == XmlNodeType.Element && xml.Name == elementName)
                            read(xml);
                }
                return true;
            }
            catch (Exception ex) when (ex is XmlException || ex is IOException || ex is FormatException)
            {
                Log.TraceException(ex, path);
                // False makes Reload keep the list it held and drop anything already read into the
                // new one.
                return false;
            }
        }

        /// <summary>Writes the list to the repository; when that is the attached manager's, its write time is the one seen.</summary>
        private void Save(string repositoryPath, string fileName, string rootName, Action<XmlWriter> write, ref DateTime lastWriteTime)
        {
            var path = Path.Combine(repositoryPath, fileName);
            FileIO.PrepareWrite(path);
            // The root element, named Users, Groups or Permissions, wraps what the list's Write
            // emits. Read looks only for the item elements and never checks the root.
            using (var xml = XmlWriter.Create(path, IPSxCore.Extensions.Xml.Settings))
            {
                xml.WriteStartElement(rootName);
                write(xml);
                xml.WriteEndElement();
            }

            // The write time is recorded only when the folder written to is the attached
            // manager's, so the getter does not read back the file just saved. Paths are compared
            // in full form, with trailing separators removed and case ignored, so C:\Repo\ and
            // c:\repo match. Saving elsewhere leaves the time alone.
            if (null != _manager && string.Equals(Path.GetFullPath(repositoryPath).TrimEnd('/', '\\'),
                    Path.GetFullPath(_manager.RepositoryPath).TrimEnd('/', '\\'), StringComparison.InvariantCultureIgnoreCase))
                lastWriteTime = File.GetLastWriteTimeUtc(path);
        }
    }

    /// <summary>A list of the access control whose footprint (its written form) tells whether it changed.</summary>
    public abstract class AccessControlCollection<T> : HierarchicalDataCollection<T> where T : HierarchicalData
    {
        /// <summary>
        /// The footprint is the list's items written as an XML fragment. Compared as a string, it
        /// shows whether anything Write emits has changed, order included.
        /// </summary>
        private string _footprint = string.Empty;

        protected AccessControlCollection(IHierarchicalData parent)
        {
            Parent = parent;
            // The footprint is taken while the list is still empty, so a new list with no items
            // reports no changes.
            _footprint = FootPrint();
        }

        protected abstract void Write(XmlWriter xml, T item);

        public void Write(XmlWriter xml)
        {
            foreach (var item in this)
                Write(xml, item);
        }

        private string FootPrint()
        {
            var text = new System.Text.StringBuilder();
            // Fragment conformance lets several top-level item elements be written without a root.
            using (var xml = XmlWriter.Create(text, new XmlWriterSettings { ConformanceLevel = ConformanceLevel.Fragment }))
                Write(xml);
            return text.ToString();
        }

        public bool HasChangesDeep()
        {
            // Example: renaming a user changes its name attribute, so the strings differ and this
            // returns true; renaming it back makes them equal again. A group's Members and a
            // user's Permissions are not written, so changes to them never count.
            return !string.Equals(_footprint, FootPrint());
        }

        public void TakeFootPrintDeep()
        {
            _footprint = FootPrint();
        }

        /// <summary>
        /// Null for a list without a parent, such as one Reload is still filling. Members that look
        /// up the other lists through it return empty results then.
        /// </summary>
        internal AccessControl Owner { get { return Parent as AccessControl; } }
    }

    public partial class User
    {
        public User(string name, string password, UserStatus status, ObservableCollection<Guid> memberships, UserCollection parent)
        {
            // Each constructed user gets a fresh Id; Read replaces it with the guid from the file.
            Id = Guid.NewGuid();
            Name = name;
            Password = password;
            Status = status;
            // A null memberships argument leaves an empty collection, so this constructor never
            // sets Memberships to null.
            Memberships = memberships ?? new ObservableCollection<Guid>();
            Parent = parent;
        }

        public override string DisplayName { get { return Name; } set { Name = value; } }
        public UserStatus Status { get; set; }
        public string RulerUnit { get; set; }
        public string Language { get; set; }

        /// <summary>The permissions the user holds through the groups it is a member of, each once.</summary>
        public IEnumerable<Guid> Permissions
        {
            get
            {
                // A user whose parent is not a UserCollection, or whose list has no owner, has no
                // permissions.
                var owner = Parent is UserCollection ? ((UserCollection)Parent).Owner : null;
                if (null == owner || null == Memberships)
                    return new Guid[0];

                var groups = owner.Groups;
                // Membership ids are resolved in owner.Groups, which may reload groups.xml. Ids
                // with no matching group are skipped, inactive group permissions are dropped and
                // duplicates are removed. Example: group A grants P and Q, group B grants P, so a
                // member of both gets P and Q. ToList fixes the result at the moment of the call.
                return Memberships
                    .Select(id => groups.FirstOrDefault(g => g.Id == id))
                    .Where(g => null != g)
                    .SelectMany(g => g.GroupPermissions)
                    .Where(p => p.Active)
                    .Select(p => p.PermissionId)
                    .Distinct()
                    .ToList();
            }
        }

        internal void Write(XmlWriter xml)
        {
            xml.WriteStartElement("User");
            xml.WriteAttributeString("guid", Id.ToString());
            xml.WriteAttributeString("name", Name ?? string.Empty);
            xml.WriteAttributeString("domain", Domain ?? string.Empty);
            xml.WriteAttributeString("password", Password ?? string.Empty);
            // Status is written as its number in the invariant culture, which Read parses back.
            xml.WriteAttributeString("status", ((int)Status).ToString(System.Globalization.CultureInfo.InvariantCulture));
            // rulerUnit and language are left out when null, so Read returns null for them again.
            // Name, domain and password are always written, as empty strings when null.
            if (null != RulerUnit) xml.WriteAttributeString("rulerUnit", RulerUnit);
            if (null != Language) xml.WriteAttributeString("language", Language);
            foreach (var group in Memberships)
            {
                xml.WriteStartElement("Membership");
                xml.WriteAttributeString("guid", group.ToString());
                xml.WriteEndElement();
            }
            xml.WriteEndElement();
        }

        internal static void Read(XmlReader xml, UserCollection parent)
        {
            int status;
            // An absent or non-numeric status leaves status at 0, which is then cast to
            // UserStatus.
            int.TryParse(xml.GetAttribute("status"), out status);
            // The constructor gets a null parent, and Parent is set only at the end, once the
            // memberships have been read.
            var user = new User(xml.GetAttribute("name"), xml.GetAttribute("password"), (UserStatus)status, new ObservableCollection<Guid>(), null)
            {
                Id = Guid.Parse(xml.GetAttribute("guid")),
                Domain = xml.GetAttribute("domain") ?? string.Empty,
                RulerUnit = xml.GetAttribute("rulerUnit"),
                Language = xml.GetAttribute("language")
            };
            IPSxCore.Extensions.XmlReading.ForEachChild(xml, m => { if (m.Name == "Membership") user.Memberships.Add(Guid.Parse(m.GetAttribute("guid"))); });
            user.Parent = parent;
        }
    }

    public partial class UserCollection : AccessControlCollection<User>
    {
        public UserCollection() : base(null) { }
        public UserCollection(IHierarchicalData parent) : base(parent) { }
        protected override void Write(XmlWriter xml, User item) { item.Write(xml); }
    }

    public partial class Group
    {
        /// <summary>
        /// Takes the id as given. The built-in groups use it with their fixed ids, and Read uses it
        /// with ids from the file.
        /// </summary>
        private Group(Guid id, string name)
        {
            Id = id;
            Name = name;
            Permissions = new ObservableCollection<Guid>();
            Members = new ObservableCollection<Guid>();
        }

        public Group(string name, string description, ObservableCollection<Guid> permissions, GroupCollection parent)
            : this(Guid.NewGuid(), name)
        {
            Description = description;
            // A null permissions argument keeps the empty collection made by the private
            // constructor.
            if (null != permissions)
                Permissions = permissions;
            Parent = parent;
            // Members can be filled only after Parent is set; without an owner they stay empty.
            RefreshMembers();
        }

        /// <summary>
        /// The built-in groups have no parent, so their GroupPermissions is empty and
        /// RefreshMembers leaves them no members.
        /// </summary>
        public static Group AllUserGroup { get; } = new Group(AllUserId, "All users");
        public static Group ServiceGroup { get; } = new Group(ServiceGroupId, "Service");
        public static Group ServerGroup { get; } = new Group(ServerGroupId, "Server");

        public override string DisplayName { get { return Name; } set { Name = value; } }
        public string Description { get; set; }

        /// <summary>Ids of the permissions granted to the group's members.</summary>
        public ObservableCollection<Guid> Permissions { get; set; }

        /// <summary>Ids of the users that are members; RefreshMembers takes them from the users' memberships.</summary>
        public ObservableCollection<Guid> Members { get; private set; }

        /// <summary>Every permission of the access control, active where the group grants it.</summary>
        public IEnumerable<GroupPermission> GroupPermissions
        {
            get
            {
                var owner = Parent is GroupCollection ? ((GroupCollection)Parent).Owner : null;
                if (null == owner)
                    return new GroupPermission[0];

                // One entry for every permission of the access control, not only the granted ones,
                // with Active telling whether this group's Permissions holds that id. Example:
                // permissions X and Y, with the group granting Y, give X inactive and Y active.
                // Granted ids with no matching permission appear in no entry.
                return owner.Permissions.Select(p => new GroupPermission { PermissionId = p.Id, Active = Permissions.Contains(p.Id) }).ToList();
            }
        }

        public void RefreshMembers()
        {
            // Cleared first, so without an owner the group ends with no members rather than stale
            // ones.
            Members.Clear();
            var owner = Parent is GroupCollection ? ((GroupCollection)Parent).Owner : null;
            if (null == owner)
                return;

            // owner.Users may reload users.xml, which in turn refreshes every group of the held
            // list.
            foreach (var user in owner.Users)
                if (null != user.Memberships && user.Memberships.Contains(Id))
                    Members.Add(user.Id);
        }

        internal void Write(XmlWriter xml)
        {
            xml.WriteStartElement("Group");
            xml.WriteAttributeString("guid", Id.ToString());
            xml.WriteAttributeString("name", Name ?? string.Empty);
            xml.WriteAttributeString("description", Description ?? string.Empty);
            // Only the permission ids are stored. Members is not written; it is derived from the
            // users' memberships.
            foreach (var permission in Permissions)
            {
                xml.WriteStartElement("Permission");
                xml.WriteAttributeString("guid", permission.ToString());
                xml.WriteEndElement();
            }
            xml.WriteEndElement();
        }

        internal static void Read(XmlReader xml, GroupCollection parent)
        {
            // Description is null when the attribute is absent, and Write writes it back as an
            // empty string.
            var group = new Group(Guid.Parse(xml.GetAttribute("guid")), xml.GetAttribute("name")) { Description = xml.GetAttribute("description") };
            IPSxCore.Extensions.XmlReading.ForEachChild(xml, p => { if (p.Name == "Permission") group.Permissions.Add(Guid.Parse(p.GetAttribute("guid"))); });
            group.Parent = parent;
        }
    }

    public partial class GroupCollection : AccessControlCollection<Group>
    {
        public GroupCollection() : base(null) { }
        public GroupCollection(IHierarchicalData parent) : base(parent) { }
        protected override void Write(XmlWriter xml, Group item) { item.Write(xml); }
    }

    /// <summary>A right that groups grant to their members, known by its name (e.g. "Administrate").</summary>
    public partial class Permission
    {
        public Permission(string name, string description, PermissionCollection parent)
        {
            // Each new permission gets a fresh Id. In Read, the object initializer assigns the
            // file's guid after this constructor has already set Parent.
            Id = Guid.NewGuid();
            Name = name;
            Description = description;
            Parent = parent;
        }

        public override string DisplayName { get { return Name; } set { Name = value; } }
        public string Description { get; set; }

        internal void Write(XmlWriter xml)
        {
            xml.WriteStartElement("Permission");
            xml.WriteAttributeString("guid", Id.ToString());
            xml.WriteAttributeString("name", Name ?? string.Empty);
            xml.WriteAttributeString("description", Description ?? string.Empty);
            xml.WriteEndElement();
        }

        internal static void Read(XmlReader xml, PermissionCollection parent)
        {
            // Read keeps no reference of its own; the new permission is reachable only through the
            // parent passed to the constructor.
            new Permission(xml.GetAttribute("name"), xml.GetAttribute("description"), parent) { Id = Guid.Parse(xml.GetAttribute("guid")) };
        }
    }

    public partial class PermissionCollection : AccessControlCollection<Permission>
    {
        public PermissionCollection() : base(null) { }
        public PermissionCollection(IHierarchicalData parent) : base(parent) { }
        protected override void Write(XmlWriter xml, Permission item) { item.Write(xml); }
    }
}
