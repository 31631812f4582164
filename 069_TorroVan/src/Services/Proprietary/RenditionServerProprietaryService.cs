/*
 * Provides counting and searching of rendition servers by forwarding to API.RenditionServer with
 * the stored connection. Count and Search accept the same criteria type, so one criteria object
 * can be used for both.
 */
using System.Collections.Generic;
using TorroVan.Messages;
using TorroVan.LowLevel;
using API = TorroVan.Services.API;

namespace TorroVan.Services.Proprietary
{
	
	internal class RenditionServerProprietaryService : IRenditionServerService
	{
		private Connection dcc;
		
		public RenditionServerProprietaryService(Connection dcc)
		{
			this.dcc = dcc;
		}
		
		public MInteger Count(MRenditionServerSearchCriteria criteria)
		{
			return API.RenditionServer.Count(criteria, dcc);
		}
		
		public IList<MRenditionServerInfo> Search(MRenditionServerSearchCriteria criteria)
		{
			return API.RenditionServer.Search(criteria, dcc);
		}
	
	}
}
