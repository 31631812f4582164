// The missing part of IPSxServiceApi: the repository's dashboard, which takes each project's batch statistics from the
// batches' signal files and tells when the totals it shows have changed (written from its callers).
using System.Linq;

namespace IPSxServiceApi
{
    public partial class Dashboard
    {
        private readonly ProjectManager _manager;
        private BatchCounter _shownToday = new BatchCounter();
        private BatchCounter _shownTotal = new BatchCounter();

        public Dashboard(ProjectManager manager)
        {
            _manager = manager;
        }

        /// <summary>Each project's counters of batches on error and on hold, from the snapshots of its batches.</summary>
        public void UpdateAllBatches(ManagedProjectCollection managedProjects)
        {
            foreach (ManagedProject managedProject in managedProjects)
                managedProject.UpdateStatistics(_manager.GetBatchSnapshots(managedProject.Id));
        }

        /// <summary>True when the manager's daily or full totals differ from those shown last; they are then the ones shown.</summary>
        public bool UpdateCounters()
        {
            var today = _manager.GetBatchCounter(true);
            var total = _manager.GetBatchCounter(false);
            if (Same(today, _shownToday) && Same(total, _shownTotal))
                return false;

            _shownToday = new BatchCounter();
            _shownToday.Copy(today);
            _shownTotal = new BatchCounter();
            _shownTotal.Copy(total);
            return true;
        }

        private static bool Same(BatchCounter a, BatchCounter b)
        {
            return a.Keys.Union(b.Keys).All(status => a[status] == b[status]);
        }
    }
}
