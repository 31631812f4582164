/*
 * Gives access to logged entries and to the logging configuration by delegating each
 * ILoggingService method to API.Logging, passing the connection held by the instance. Search
 * returns MLoggingShortData items, while Load returns an MLoggingData for a single MCode.
 */
using System.Collections.Generic;
using TorroVan.Messages;
using TorroVan.LowLevel;
using API = TorroVan.Services.API;

namespace TorroVan.Services.Proprietary
{
	
	internal class LoggingProprietaryService : ILoggingService
	{
		
		private Connection dcc;
		
		public LoggingProprietaryService(Connection dcc)
		{
			this.dcc = dcc;
		}
		
		public MInteger Count(MLoggingSearchCriteria criteria) {
			return API.Logging.Count(criteria, dcc);
		}
		
		public IList<MLoggingShortData> Search(MLoggingSearchCriteria criteria) {
			return API.Logging.Search(criteria, dcc);
		}
		
		public MLoggingData Load(MCode id) {
			return API.Logging.Load(id, dcc);
		}
		
		public void SaveConfiguration(MLoggingConfiguration configuration) {
			API.Logging.SaveConfiguration(configuration, dcc);
		}

		/// <summary>
		/// Takes no arguments; the connection is the only input passed to
		/// API.Logging.LoadConfiguration.
		/// </summary>
		public MLoggingConfiguration LoadConfiguration() {
			return API.Logging.LoadConfiguration(dcc);
		}
	
	}
}
