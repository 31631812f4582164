// The missing part of IPSxServiceApi: a listed batch takes the state of the same batch read again (the project manager's
// batch list is refreshed in place, so views bound to the listed batch keep it), written from its caller (ProjectManager.SyncManagedBatches).
namespace IPSxServiceApi
{
    public partial class ManagedBatch
    {
        /// <summary>Takes over the other batch's name, description, activity and status, content state, owner, completion and version.</summary>
        public virtual void Update(ManagedBatch other)
        {
            Name = other.Name;
            Description = other.Description;
            SubstituteId = other.SubstituteId;
            CurrentActivity = other.CurrentActivity;
            CurrentActivityStatus = other.CurrentActivityStatus;
            ActivityVersion = other.ActivityVersion;
            ContentState = other.ContentState;
            CheckedIn = other.CheckedIn;
            Owner = other.Owner;
            Size = other.Size;
            ImageCount = other.ImageCount;
            VersionRef = other.VersionRef;
            AutoCheckout = other.AutoCheckout;
            HistoryLog = other.HistoryLog;
            OnPropertyChanged(string.Empty);
        }
    }
}
