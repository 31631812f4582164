/*
 * Records and looks up recent documents by passing each request to API.RecentDocuments with the
 * instance's connection. SearchRecentDocuments yields only MCode values, not full document data.
 */
using System.Collections.Generic;
using TorroVan.Messages;
using TorroVan.LowLevel;
using API = TorroVan.Services.API;

namespace TorroVan.Services.Proprietary
{

	internal class RecentDocumentsProprietaryService : IRecentDocumentsService
	{
		
		private Connection dcc;
		
		public RecentDocumentsProprietaryService(Connection dcc)
		{
			this.dcc = dcc;
		}
		
		public void AddRecentDocument(MRecentDocumentData recentDocument)
		{
			API.RecentDocuments.AddRecentDocument(recentDocument, dcc);
		}
	
		public IList<MCode> SearchRecentDocuments(MRecentDocumentsSearchCriteria criteria)
		{
			return API.RecentDocuments.SearchRecentDocuments(criteria, dcc);
		}

	}
}
