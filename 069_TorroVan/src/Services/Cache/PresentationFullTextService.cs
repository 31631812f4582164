/*
 * Wraps an IFullTextService and caches only the engine capabilities; every other member forwards
 * to the wrapped service. The capabilities are kept under one constant key and never evicted.
 * After the first non-null result of GetCapabilities, the same object is returned for the life of
 * this instance.
 */
using TorroVan.DataCache;
using TorroVan.Messages;
using TorroVan.Services;
using System;
using System.Collections.Generic;

namespace TorroVan.Services.Cache
{
    public class PresentationFullTextService : IFullTextService
    {
        /// <summary>
        /// Key of the single capabilities entry; the cache is never used with any other key.
        /// </summary>
        private const string FULLTEXT = "fulltext";

        private IFullTextService fullTextService;
        private Cache<string, MFullTextCapabilities> cache;
        
        public PresentationFullTextService(IFullTextService fullTextService)
        {
            this.fullTextService = fullTextService;
            cache = new Cache<string, MFullTextCapabilities>();
        }

        public IList<MFullTextCapabilities> GetAvailableEngines()
        {
            // The engine list is fetched on each call and is kept apart from the cached
            // capabilities.
            return this.fullTextService.GetAvailableEngines();
        }

        public void ConfigureEngine(MFullTextConfiguration tmpparamconfiguration)
        {
            // Does not clear the cached capabilities, so GetCapabilities keeps returning what it
            // held before this configuration change.
            this.fullTextService.ConfigureEngine(tmpparamconfiguration);
        }

        public MFullTextConfiguration GetEngineConfiguration()
        {
            return this.fullTextService.GetEngineConfiguration();
        }

        public MFullTextCapabilities GetCapabilities()
        {
            MFullTextCapabilities cachedValue = cache.Get(FULLTEXT);
            if(cachedValue != null)
            {
                return cachedValue;
            }
            // Reached on the first call, and again on every call while the service keeps answering
            // null, because a stored null fails the hit test above.
            cachedValue = this.fullTextService.GetCapabilities();
            cache.Put(FULLTEXT, cachedValue);
            return cachedValue;
        }

        public MString ConstructQueryString(MFullTextQueryElements tmpparamelements)
        {
            return this.fullTextService.ConstructQueryString(tmpparamelements);
        }

        public IList<MString> ExtractWordsFromQueryString(MString tmpparamqueryString)
        {
            return this.fullTextService.ExtractWordsFromQueryString(tmpparamqueryString);
        }

        public MInteger Count(MPendingIndexingSearchCriteria tmpparamcriteria)
        {
            return this.fullTextService.Count(tmpparamcriteria);
        }

        public IList<MPendingIndexingInfo> Search(MPendingIndexingSearchCriteria tmpparamcriteria)
        {
            return this.fullTextService.Search(tmpparamcriteria);
        }

        /// <summary>
        /// Bulk retry and cancel go straight through and leave the capabilities entry unaffected.
        /// </summary>
        public void RetryAll()
        {
            this.fullTextService.RetryAll();
        }

        public void CancelAll()
        {
            this.fullTextService.CancelAll();
        }

        public MBinaryContent ComputeHtmlHighlightedRendition(MCode tmpthisinstance, MString tmpparamrawQueryString)
        {
            return this.fullTextService.ComputeHtmlHighlightedRendition(tmpthisinstance, tmpparamrawQueryString);
        }

        public MBinaryContent ComputeHtmlSummary(MCode tmpthisinstance, MString tmpparamtheme)
        {
            return this.fullTextService.ComputeHtmlSummary(tmpthisinstance, tmpparamtheme);
        }

        public IList<MWeightedTheme> ComputeThemes(MCode tmpthisinstance)
        {
            return this.fullTextService.ComputeThemes(tmpthisinstance);
        }

        public void Retry(MCode tmpthisinstance)
        {
            this.fullTextService.Retry(tmpthisinstance);
        }

        public void Cancel(MCode tmpthisinstance)
        {
            this.fullTextService.Cancel(tmpthisinstance);
        }

        public MString AnalyzeQuery(MString tmpparamqueryString)
        {
            return this.fullTextService.AnalyzeQuery(tmpparamqueryString);
        }
    }
}
