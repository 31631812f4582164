/*
 * Manages MChunk records through ISpaceService by passing each call to API.Space with the stored
 * connection. Create returns nothing, so no code comes back from it, unlike the Create methods of
 * the other services here.
 */
using System.Collections.Generic;
using TorroVan.Messages;
using TorroVan.LowLevel;
using API = TorroVan.Services.API;

namespace TorroVan.Services.Proprietary
{

	internal class SpaceProprietaryService : ISpaceService
	{
		
		/// <summary>
		/// Assigned once in the constructor and used by every call.
		/// </summary>
		private Connection dcc;
		
		public SpaceProprietaryService(Connection dcc)
		{
			this.dcc = dcc;
		}
		
		public void Create(MChunkCreateData chunkData)
		{
			API.Space.Create(chunkData, dcc);
		}
		
		public IList<MChunkInfo> Search(MChunkSearchCriteria criteria)
		{
			return API.Space.Search(criteria, dcc);
		}
		
		public MChunkInfo Load(MCode id)
		{
			return API.Space.Load(id, dcc);
		}
		
		public void Update(MCode tmpthisinstance, MChunkData chunkData)
		{
			API.Space.Update(tmpthisinstance, chunkData, dcc);
		}
		
		public void Desactivate(MCode tmpthisinstance)
		{
			API.Space.Desactivate(tmpthisinstance, dcc);
		}
		
		public void Reactivate(MCode tmpthisinstance)
		{
			API.Space.Reactivate(tmpthisinstance, dcc);
		}
		
		/// <summary>
		/// Returns an MReportFullInfo, the type ReportProprietaryService.DownloadReport also
		/// returns, whereas GenerateCheckReport below returns only an MCode.
		/// </summary>
		public MReportFullInfo GenerateCheckReportDirectly(MCode tmpthisinstance)
		{
			return API.Space.GenerateCheckReportDirectly(tmpthisinstance, dcc);
		}
		
		public MCode GenerateCheckReport(MCode tmpthisinstance)
		{
			return API.Space.GenerateCheckReport(tmpthisinstance, dcc);
		}
		
		public void Delete(MCode tmpthisinstance)
		{
			API.Space.Delete(tmpthisinstance, dcc);
		}
	}
}
