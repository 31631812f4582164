// The missing part of IPSxServiceApi, written from its callers (bodies of members no job here runs throw NotImplementedException).
using System;
using System.Collections.Generic;
using IPSxCore;
using IPSxCore.Expression;

namespace IPSxServiceApi
{
    public partial class AccessControl
    {
        public static dynamic Service { get; set; }
    }
    public partial class Activity : HierarchicalData
    {
        public List<Guid> AuthorizedGroupRefs { get; set; } = new List<Guid>();
    }
    public partial class ActivityCollection : HierarchicalDataCollection<Activity>
    {
        public ActivityCollection(params object[] args) { }
    }
    public partial class BatchCollection : HierarchicalDataCollection<ManagedBatch>
    {
        public virtual dynamic Update(params object[] args) { throw new NotImplementedException(); }
    }
    public enum BatchStatus { OnError, OnHold, Processed }
    public enum DataFlow {  }
    public partial class DocumentDefinition : IPSxCore.IndexingDefinition
    {
        private bool _isDefault;
        /// <summary>Whether documents are of this type unless another's condition holds; the default one is the project's default document type.</summary>
        public bool IsDefault { get { return _isDefault; } set { _isDefault = value; if (value) IndexingTypeCollection.DefaultDocumentType = IndexingType; } }
        public dynamic Images { get; set; }
    }
    public partial class Group : HierarchicalData
    {
    }
    public partial class IManagedProjectErrorDispatcher
    {
    }
    public partial class IManagedProjectService
    {
        public virtual Guid[] GetBatchIds(Guid projectId) { throw new NotImplementedException(); }
        public virtual int ReadCounter(ManagedProject project, string type, IndexingType indexingType) { string d; return ReadCounter(project, type, out d, indexingType); }
        public virtual int ReadCounter(ManagedProject project, string type, out string date, IndexingType indexingType) { throw new NotImplementedException(); }
        public virtual ObservableCollectionEx<ManagedProjectTO> Projects { get; set; } = new ObservableCollectionEx<ManagedProjectTO>();
    }
    public partial class IProjectAsyncService
    {
    }
    public partial class IProjectManagerRemoteService
    {
        public dynamic Projects { get; set; }
        public virtual dynamic GetManagedProject(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic GetVersionCollection(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic GetBatchCollection(params object[] args) { throw new NotImplementedException(); }
    }
    public partial class InputType
    {
        public string Name { get; set; }
        public static System.Collections.ObjectModel.ObservableCollection<InputType> AllInputTypes { get; set; } = new System.Collections.ObjectModel.ObservableCollection<InputType>();
        public dynamic IsDefault { get; set; }
        public dynamic Settings { get; set; }
    }
    public partial class Logs
    {
        public Logs(params object[] args) { }
    }
    public partial class ManagedBatch : HierarchicalData
    {
        public ManagedBatch(params object[] args) { }
        /// <summary>A batch from the current row of (guid, name, description, substitute_guid, version_guid, autocheckout); it takes the place of a batch of the same id in parent.</summary>
        public ManagedBatch(string connectionString, System.Data.Odbc.OdbcDataReader reader, BatchCollection parent, ManagedProject project)
        {
            Id = Guid.Parse(reader.GetString(0));
            Name = reader.IsDBNull(1) ? null : reader.GetString(1);
            Description = reader.IsDBNull(2) ? null : reader.GetString(2);
            SubstituteId = reader.IsDBNull(3) ? Guid.Empty : Guid.Parse(reader.GetString(3));
            VersionRef = reader.IsDBNull(4) ? Guid.Empty : Guid.Parse(reader.GetString(4));
            AutoCheckout = !reader.IsDBNull(5) && reader.GetString(5) == "T";
            if (parent == null) return;
            foreach (var old in parent.LockedToArray())
                if (old.Id.Equals(Id)) parent.Remove(old);
            Parent = parent;
        }
        public Activity CurrentActivity { get; set; }
        public dynamic Size { get; set; }
        public dynamic ImageCount { get; set; }
        public dynamic SubstituteId { get; set; }
        public dynamic Owner { get; set; }
        /// <summary>Takes the completion line "size;image count" (.stat file or stats table); an empty or unreadable line changes nothing.</summary>
        public virtual void SetCompletion(string line)
        {
            var parts = (line ?? string.Empty).Split(';');
            long size;
            int images;
            if (parts.Length == 2 && long.TryParse(parts[0], System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture, out size) &&
                int.TryParse(parts[1], System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture, out images))
            {
                Size = size;
                ImageCount = images;
            }
        }
        public dynamic HistoryLog { get; set; }
        public dynamic VersionRef { get; set; }
        public dynamic Description { get; set; }
        public dynamic AutoCheckout { get; set; }
    }
    public partial class ManagedProjectLocalService : IManagedProjectService
    {
    }
    public partial class ManagedProjectRemoteService : IManagedProjectService
    {
    }
    public partial class MangedProjectErrorArgs
    {
        public MangedProjectErrorArgs(params object[] args) { }
    }
    public enum MigrationType { None, ToDb, ToFs }
    public partial class PageDefinition : IPSxCore.IndexingDefinition
    {
        public dynamic Images { get; set; } = new ImageDefinitionCollection();
        private PageDefinitionCollection _pages;
        /// <summary>The page types below this one: an empty list where there are none (the designer lists them and shows a leaf's confidence).</summary>
        public dynamic Pages { get { return _pages ?? (_pages = new PageDefinitionCollection()); } set { _pages = value; } }
        public dynamic Fields { get { return IndexingType == null ? null : IndexingType.Fields; } set { IndexingType.Fields = value; } }
    }
    public partial class PageDefinitionCollection : HierarchicalDataCollection<PageDefinition>
    {
    }
    public partial class Permission : HierarchicalData
    {
    }
    public partial class Project
    {
        public dynamic CurrentImage { get; set; }
    }
    public partial class ProjectManagerRemoteService : ManagedProjectRemoteService
    {
    }
    public partial class ProjectManagerService
    {
    }
    public enum ReposType { Client }
    public enum Role { None, Capture, Validation, Exportation }
    public enum ScanOperation { AppendSimple, InsertAfter, InsertBefore }
    public partial class User : HierarchicalData
    {
    }
    public enum UserStatus {  }
    public partial class Version : HierarchicalData
    {
    }
    public partial class VersionCollection : HierarchicalDataCollection<Version>
    {
        public virtual dynamic Update(params object[] args) { throw new NotImplementedException(); }
    }
}
