/*
 * Creates, finds, updates and deletes task comments by passing each call to API.TaskComment
 * together with the stored connection. Create and Update both take MTaskCommentData, so the same
 * data shape serves a new comment and a change to an existing one identified by tmpthisinstance.
 */
using System.Collections.Generic;
using TorroVan.Messages;
using TorroVan.LowLevel;
using API = TorroVan.Services.API;

namespace TorroVan.Services.Proprietary
{

	internal class TaskCommentProprietaryService : ITaskCommentService
	{
		private Connection dcc;
		
		public TaskCommentProprietaryService(Connection dcc)
		{
			this.dcc = dcc;
		}
	
		public MCode Create(MTaskCommentData comment)
		{
			return API.TaskComment.Create(comment, dcc);
		}
		
		public MInteger Count(MTaskCommentSearchCriteria criteria)
		{
			return API.TaskComment.Count(criteria, dcc);
		}
		
		public IList<MTaskCommentInfo> Search(MTaskCommentSearchCriteria criteria)
		{
			return API.TaskComment.Search(criteria, dcc);
		}
		
		public MTaskCommentInfo Load(MCode code)
		{
			return API.TaskComment.Load(code, dcc);
		}
		
		public void Update(MCode tmpthisinstance, MTaskCommentData data)
		{
			API.TaskComment.Update(tmpthisinstance, data, dcc);
		}
		
		public void Delete(MCode tmpthisinstance)
		{
			API.TaskComment.Delete(tmpthisinstance, dcc);
		}
	}
}
