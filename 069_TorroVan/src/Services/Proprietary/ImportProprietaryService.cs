using System.Collections.Generic;
using TorroVan.LowLevel;
using TorroVan.Messages;

namespace TorroVan.Services.Proprietary
{
	/// <summary>
	/// Proxy over API.Import for import jobs and their runs; jobs are counted and searched apart
	/// from runs.
	/// </summary>
	internal class ImportProprietaryService : IImportService
	{
		#region Instance properties and methods
		
		private Connection dcc;
		
		#endregion
		
		#region Constructor
		
		public ImportProprietaryService(Connection dcc)
		{
			this.dcc = dcc;
		}
		
		#endregion
		#region Service methods
		
		// ------------ CRUD methods ------------
		
		/// <summary>
		/// Create : Create a new import job
		/// </summary>
		/// <param name="job">Data of new import job</param>
		public TorroVan.Messages.MCode Create(TorroVan.Messages.MImportJobCreateData @job)
		{
			return API.Import.Create(@job, dcc);
		}

		/// <param name="criteria">Criteria used to select import jobs</param>
		public TorroVan.Messages.MInteger CountJobs(TorroVan.Messages.MImportJobSearchCriteria @criteria)
		{
			return API.Import.CountJobs(@criteria, dcc);
		}

		/// <param name="criteria">Criteria used to select import jobs</param>
		public IList<TorroVan.Messages.MImportJobInfo> SearchJobs(TorroVan.Messages.MImportJobSearchCriteria @criteria)
		{
			return API.Import.SearchJobs(@criteria, dcc);
		}

		/// <param name="criteria">Criteria used to select import job runs</param>
		public TorroVan.Messages.MInteger CountRuns(TorroVan.Messages.MImportJobRunSearchCriteria @criteria)
		{
			return API.Import.CountRuns(@criteria, dcc);
		}

		/// <param name="criteria">Criteria used to select import job runs</param>
		public IList<TorroVan.Messages.MImportJobRunInfo> SearchRuns(TorroVan.Messages.MImportJobRunSearchCriteria @criteria)
		{
			return API.Import.SearchRuns(@criteria, dcc);
		}

		/// <summary>
		/// Load : Return Info on import job given its business code
		/// </summary>
		/// <param name="id">Business code of import job</param>
		public TorroVan.Messages.MImportJobInfo Load(TorroVan.Messages.MCode @id)
		{
			return API.Import.Load(@id, dcc);
		}

		/// <summary>
		/// Starts a run of the job; its runs are then read through SearchRuns, DownloadRunLog and
		/// CleanRun.
		/// </summary>
		public void Run(TorroVan.Messages.MCode @tmpthisinstance)
		{
			API.Import.Run(@tmpthisinstance, dcc);
		}

		/// <summary>
		/// Update : Update import job
		/// </summary>
		/// <param name="tmpthisinstance">Business code of import job which will be updated</param>
		/// <param name="job">Data of import job</param>
		public void Update(TorroVan.Messages.MCode @tmpthisinstance, TorroVan.Messages.MImportJobUpdateData @job)
		{
			API.Import.Update(@tmpthisinstance, @job, dcc);
		}

		/// <summary>
		/// CleanAllRuns : Purge all job runs
		/// </summary>
		/// <param name="tmpthisinstance">Job code</param>
		public void CleanAllRuns(TorroVan.Messages.MCode @tmpthisinstance)
		{
			API.Import.CleanAllRuns(@tmpthisinstance, dcc);
		}

		/// <summary>
		/// CleanRun : Remove job run log
		/// </summary>
		/// <param name="tmpthisinstance">Job code</param>
		/// <param name="run">Run id</param>
		public void CleanRun(TorroVan.Messages.MCode @tmpthisinstance, TorroVan.Messages.MCode @run)
		{
			API.Import.CleanRun(@tmpthisinstance, @run, dcc);
		}

		/// <summary>
		/// DownloadRunLog : Download run log files
		/// </summary>
		/// <param name="tmpthisinstance">Job code</param>
		/// <param name="run">Run idenitifier</param>
		public IList<TorroVan.Messages.MBinaryContent> DownloadRunLog(TorroVan.Messages.MCode @tmpthisinstance, TorroVan.Messages.MCode @run)
		{
			return API.Import.DownloadRunLog(@tmpthisinstance, @run, dcc);
		}

		/// <summary>
		/// GetRunLogSize : Get the size of run logs
		/// </summary>
		/// <param name="tmpthisinstance">Job code</param>
		/// <param name="run">Run idenitifier</param>
		public TorroVan.Messages.MLong GetRunLogSize(TorroVan.Messages.MCode @tmpthisinstance, TorroVan.Messages.MCode @run)
		{
			return API.Import.GetRunLogSize(@tmpthisinstance, @run, dcc);
		}
		
		public void Desactivate(TorroVan.Messages.MCode @tmpthisinstance)
		{
			API.Import.Desactivate(@tmpthisinstance, dcc);
		}

		public void Reactivate(TorroVan.Messages.MCode @tmpthisinstance)
		{
			API.Import.Reactivate(@tmpthisinstance, dcc);
		}

		public void Delete(TorroVan.Messages.MCode @tmpthisinstance)
		{
			API.Import.Delete(@tmpthisinstance, dcc);
		}
		
		#endregion
	}
}
