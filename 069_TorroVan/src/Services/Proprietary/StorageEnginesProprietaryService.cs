/*
 * Finds storage engines and changes their state by forwarding each IStorageEnginesService call to
 * API.StorageEngines with the connection held by the instance. SearchCode, SearchInfo and Count
 * all take the same criteria type, so one criteria object can yield codes only, full info records
 * or a total.
 */
using System.Collections.Generic;
using TorroVan.Messages;
using TorroVan.LowLevel;
using API = TorroVan.Services.API;

namespace TorroVan.Services.Proprietary
{
	
	internal class StorageEnginesProprietaryService : IStorageEnginesService
	{
		private Connection dcc;
		
		public StorageEnginesProprietaryService(Connection dcc)
		{
			this.dcc = dcc;
		}
	
		public IList<MCode> SearchCode(MStorageEngineSearchCriteria criteria)
		{
			return API.StorageEngines.SearchCode(criteria, dcc);
		}
		
		public IList<MStorageEngineInfo> SearchInfo(MStorageEngineSearchCriteria criteria)
		{
			return API.StorageEngines.SearchInfo(criteria, dcc);
		}
		
		public MInteger Count(MStorageEngineSearchCriteria criteria)
		{
			return API.StorageEngines.Count(criteria, dcc);
		}
		
		public MStorageEngineInfo Load(MCode id)
		{
			return API.StorageEngines.Load(id, dcc);
		}
		
		/// <summary>
		/// ActivateReadOnly, Desactivate and Reactivate each take only tmpthisinstance and return
		/// nothing.
		/// </summary>
		public void ActivateReadOnly(MCode tmpthisinstance)
		{
			API.StorageEngines.ActivateReadOnly(tmpthisinstance, dcc);
		}
		
		public void Desactivate(MCode tmpthisinstance)
		{
			API.StorageEngines.Desactivate(tmpthisinstance, dcc);
		}
		
		public void Reactivate(MCode tmpthisinstance)
		{
			API.StorageEngines.Reactivate(tmpthisinstance, dcc);
		}
	
	}
}
