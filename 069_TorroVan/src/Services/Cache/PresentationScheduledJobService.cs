/*
 * Forwards every scheduled-job call to the wrapped service and adds no caching. All members
 * implement the interface explicitly, so they can be reached only through an IScheduledJobService
 * reference, not through the class type. Jobs, their runs and job types are queried here. Jobs are
 * also created, run, updated, switched off and on, cleaned of runs and deleted, each through a
 * single call to the matching member of the wrapped service.
 */
using TorroVan.Messages;
using System.Collections.Generic;
using System.Linq;

namespace TorroVan.Services.Cache
{
	public class PresentationScheduledJobService : IScheduledJobService, IService
	{
		#region Construction
		public PresentationScheduledJobService(IScheduledJobService scheduledJobService)
		{
			this.scheduledJobService = scheduledJobService;
		}
		#endregion
		#region Fields
		/// <summary>
		/// Set once in the constructor and used by every member; no cache sits beside it.
		/// </summary>
		IScheduledJobService scheduledJobService;
		#endregion
		#region Methods
		#region API
		MCode IScheduledJobService.Create(MScheduledJobCreateData job)
		{
			return scheduledJobService.Create(job);
		}

		MInteger IScheduledJobService.Count(MScheduledJobSearchCriteria criteria)
		{
			return scheduledJobService.Count(criteria);
		}

		IList<MScheduledJobInfo> IScheduledJobService.Search(MScheduledJobSearchCriteria criteria)
		{
			return scheduledJobService.Search(criteria);
		}

		MScheduledJobInfo IScheduledJobService.Load(MCode id)
		{
			return scheduledJobService.Load(id);
		}

		MInteger IScheduledJobService.CountRuns(MScheduledJobRunSearchCriteria criteria)
		{
			return scheduledJobService.CountRuns(criteria);
		}

		IList<MScheduledJobRunInfo> IScheduledJobService.SearchRuns(MScheduledJobRunSearchCriteria criteria)
		{
			return scheduledJobService.SearchRuns(criteria);
		}

		IList<MScheduledJobTypeInfo> IScheduledJobService.SearchJobTypes()
		{
			return scheduledJobService.SearchJobTypes();
		}

		MScheduledJobTypeInfo IScheduledJobService.LoadJobType(MCode id)
		{
			return scheduledJobService.LoadJobType(id);
		}

		void IScheduledJobService.Run(MCode tmpthisinstance)
		{
			scheduledJobService.Run(tmpthisinstance);
		}

		void IScheduledJobService.Update(MCode tmpthisinstance, MScheduledJobUpdateData job)
		{
			scheduledJobService.Update(tmpthisinstance, job);
		}

		void IScheduledJobService.Desactivate(MCode tmpthisinstance)
		{
			scheduledJobService.Desactivate(tmpthisinstance);
		}

		void IScheduledJobService.Reactivate(MCode tmpthisinstance)
		{
			scheduledJobService.Reactivate(tmpthisinstance);
		}

		void IScheduledJobService.CleanAllRuns(MCode tmpthisinstance)
		{
			scheduledJobService.CleanAllRuns(tmpthisinstance);
		}

		/// <summary>
		/// Cleans one run, named by run, of the job named by tmpthisinstance; CleanAllRuns takes
		/// only the job.
		/// </summary>
		void IScheduledJobService.CleanRun(MCode tmpthisinstance, MCode run)
		{
			scheduledJobService.CleanRun(tmpthisinstance, run);
		}

		/// <summary>
		/// Run logs come back as a list of binary contents, straight from the wrapped service.
		/// </summary>
		IList<MBinaryContent> IScheduledJobService.DownloadRunLog(MCode tmpthisinstance, MCode run)
		{
			return scheduledJobService.DownloadRunLog(tmpthisinstance, run);
		}

		void IScheduledJobService.Delete(MCode tmpthisinstance)
		{
			scheduledJobService.Delete(tmpthisinstance);
		}
		#endregion
		#endregion
	}
}
