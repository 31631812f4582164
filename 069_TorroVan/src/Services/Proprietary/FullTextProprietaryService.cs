using System;
using System.Collections.Generic;
using TorroVan.LowLevel;
using TorroVan.Messages;

namespace TorroVan.Services.Proprietary
{
	/// <summary>
	/// Proxy over API.FullText covering engine setup, query helpers, the pending indexing queue and
	/// per-document renditions.
	/// </summary>
	internal class FullTextProprietaryService : IFullTextService
	{
		#region Instance properties and methods
		
		private Connection dcc;
		
		#endregion
		
		#region Constructor
		
		public FullTextProprietaryService(Connection dcc)
		{
			this.dcc = dcc;
		}
		
		#endregion
		#region Service methods
		
		// ------------ Engines ------------
		
		/// <summary>
		/// GetAvailableEngines : List available full text engines
		/// </summary>
		/// <returns>List of full text engine informations</returns>
		public IList<TorroVan.Messages.MFullTextCapabilities> GetAvailableEngines()
		{
			return API.FullText.GetAvailableEngines(dcc);
		}

		/// <summary>
		/// ConfigureEngine : Configure how the Full text engine works. If the corresponding engine is embedded, it will be restarted.
		/// </summary>
		/// <param name="configuration">configuration</param>
		public void ConfigureEngine(TorroVan.Messages.MFullTextConfiguration @configuration)
		{
			API.FullText.ConfigureEngine(@configuration, dcc);
		}

		/// <summary>
		/// GetEngineConfiguration : Get the configuration currently used by the engine choosen for full text search and watching.
		/// </summary>
		public TorroVan.Messages.MFullTextConfiguration GetEngineConfiguration()
		{
			return API.FullText.GetEngineConfiguration(dcc);
		}

		/// <summary>
		/// GetCapabilities : Get the capabilities of the current engine
		/// </summary>
		public TorroVan.Messages.MFullTextCapabilities GetCapabilities()
		{
			return API.FullText.GetCapabilities(dcc);
		}

		/// <param name="elements">Query terms structured</param>
		public TorroVan.Messages.MString ConstructQueryString(TorroVan.Messages.MFullTextQueryElements @elements)
		{
			return API.FullText.ConstructQueryString(@elements, dcc);
		}

		/// <param name="queryString">Raw query string to be analyzed</param>
		public TorroVan.Messages.MString AnalyzeQuery(TorroVan.Messages.MString @queryString)
		{
			return API.FullText.AnalyzeQuery(@queryString, dcc);
		}

		/// <param name="queryString">Raw query string from which words will be extracted</param>
		public IList<TorroVan.Messages.MString> ExtractWordsFromQueryString(TorroVan.Messages.MString @queryString)
		{
			return API.FullText.ExtractWordsFromQueryString(@queryString, dcc);
		}

		/// <param name="criteria">Criteria used to search in pending indexing</param>
		public TorroVan.Messages.MInteger Count(TorroVan.Messages.MPendingIndexingSearchCriteria @criteria)
		{
			return API.FullText.Count(@criteria, dcc);
		}

		/// <param name="criteria">Criteria used to search in pending indexing</param>
		public IList<TorroVan.Messages.MPendingIndexingInfo> Search(TorroVan.Messages.MPendingIndexingSearchCriteria @criteria)
		{
			return API.FullText.Search(@criteria, dcc);
		}

		/// <summary>
		/// Acts on the whole pending indexing queue; Retry and Cancel below act on one document.
		/// </summary>
		public void RetryAll()
		{
			API.FullText.RetryAll(dcc);
		}

		public void CancelAll()
		{
			API.FullText.CancelAll(dcc);
		}

		/// <param name="tmpthisinstance">Current document</param>
		/// <param name="rawQueryString">The raw query string used to select and highlight words</param>
		public TorroVan.Messages.MBinaryContent ComputeHtmlHighlightedRendition(TorroVan.Messages.MCode @tmpthisinstance, TorroVan.Messages.MString @rawQueryString)
		{
			return API.FullText.ComputeHtmlHighlightedRendition(@tmpthisinstance, @rawQueryString, dcc);
		}

		/// <param name="tmpthisinstance">Current document</param>
		/// <param name="theme">The theme used to generate the summary</param>
		public TorroVan.Messages.MBinaryContent ComputeHtmlSummary(TorroVan.Messages.MCode @tmpthisinstance, TorroVan.Messages.MString @theme)
		{
			return API.FullText.ComputeHtmlSummary(@tmpthisinstance, @theme, dcc);
		}

		/// <param name="tmpthisinstance">Current document</param>
		public IList<TorroVan.Messages.MWeightedTheme> ComputeThemes(TorroVan.Messages.MCode @tmpthisinstance)
		{
			return API.FullText.ComputeThemes(@tmpthisinstance, dcc);
		}

		/// <param name="tmpthisinstance">Current document</param>
		public void Retry(TorroVan.Messages.MCode @tmpthisinstance)
		{
			API.FullText.Retry(@tmpthisinstance, dcc);
		}

		/// <param name="tmpthisinstance">Current document</param>
		public void Cancel(TorroVan.Messages.MCode @tmpthisinstance)
		{
			API.FullText.Cancel(@tmpthisinstance, dcc);
		}
		
		#endregion
	}
}
