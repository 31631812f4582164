/*
 * Exposes scheduled jobs, their runs and their job types through IScheduledJobService, forwarding
 * each call to the API.ScheduledJob method of the same name with the instance's connection added
 * last. Methods that act on one run take the job's code first and the run's code second, matching
 * the API argument order. No state is held besides the connection, and no checks are added.
 */
using System.Collections.Generic;
using TorroVan.Messages;
using TorroVan.LowLevel;
using API = TorroVan.Services.API;

namespace TorroVan.Services.Proprietary
{

	internal class ScheduledJobProprietaryService : IScheduledJobService
	{
		
		private Connection dcc;
		
		public ScheduledJobProprietaryService(Connection dcc)
		{
			this.dcc = dcc;
		}
		
		public MCode Create(MScheduledJobCreateData job)
		{
			return API.ScheduledJob.Create(job, dcc);
		}
		
		public MInteger Count(MScheduledJobSearchCriteria criteria)
		{
			return API.ScheduledJob.Count(criteria, dcc);
		}
		
		public IList<MScheduledJobInfo> Search(MScheduledJobSearchCriteria criteria)
		{
			return API.ScheduledJob.Search(criteria, dcc);
		}
		
		public MScheduledJobInfo Load(MCode id)
		{
			return API.ScheduledJob.Load(id, dcc);
		}
		
		/// <summary>
		/// Runs are counted and searched with their own criteria type, separate from the job
		/// criteria used by Count and Search.
		/// </summary>
		public MInteger CountRuns(MScheduledJobRunSearchCriteria criteria)
		{
			return API.ScheduledJob.CountRuns(criteria, dcc);
		}
		
		public IList<MScheduledJobRunInfo> SearchRuns(MScheduledJobRunSearchCriteria criteria)
		{
			return API.ScheduledJob.SearchRuns(criteria, dcc);
		}
		
		/// <summary>
		/// Takes no criteria; only the connection is passed on.
		/// </summary>
		public IList<MScheduledJobTypeInfo> SearchJobTypes()
		{
			return API.ScheduledJob.SearchJobTypes(dcc);
		}
		
		public MScheduledJobTypeInfo LoadJobType(MCode id)
		{
			return API.ScheduledJob.LoadJobType(id, dcc);
		}
		
		public void Run(MCode tmpthisinstance)
		{
			API.ScheduledJob.Run(tmpthisinstance, dcc);
		}
		
		public void Update(MCode tmpthisinstance, MScheduledJobUpdateData job)
		{
			API.ScheduledJob.Update(tmpthisinstance, job, dcc);
		}
		
		public void Desactivate(MCode tmpthisinstance)
		{
			API.ScheduledJob.Desactivate(tmpthisinstance, dcc);
		}
		
		public void Reactivate(MCode tmpthisinstance)
		{
			API.ScheduledJob.Reactivate(tmpthisinstance, dcc);
		}
		
		/// <summary>
		/// CleanAllRuns needs only the job code, whereas CleanRun also needs the code of the one
		/// run.
		/// </summary>
		public void CleanAllRuns(MCode tmpthisinstance)
		{
			API.ScheduledJob.CleanAllRuns(tmpthisinstance, dcc);
		}
		
		public void CleanRun(MCode tmpthisinstance, MCode run)
		{
			API.ScheduledJob.CleanRun(tmpthisinstance, run, dcc);
		}
		
		/// <summary>
		/// Returns an IList of MBinaryContent, so callers handle any number of entries rather than
		/// a single content block.
		/// </summary>
		public IList<MBinaryContent> DownloadRunLog(MCode tmpthisinstance, MCode run)
		{
			return API.ScheduledJob.DownloadRunLog(tmpthisinstance, run, dcc);
		}
	
		public void Delete(MCode tmpthisinstance)
		{
			API.ScheduledJob.Delete(tmpthisinstance, dcc);
		}
	
	}
}
