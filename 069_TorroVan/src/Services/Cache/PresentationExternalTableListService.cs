/*
 * Wraps an IExternalTableListService and caches only the info returned by Load, keyed by code. All
 * searches, counts, and entry or value loads pass straight through. Changing members call the
 * service first and then clear the code's entry, so if the service throws, the cached info stays.
 */
using TorroVan.DataCache;
using TorroVan.Messages;
using TorroVan.Services;
using System;
using System.Collections.Generic;

namespace TorroVan.Services.Cache
{
    public class PresentationExternalTableListService : IExternalTableListService
    {
        // service implemented
        private IExternalTableListService externalTableListService;
        /// <summary>
        /// Per-code cache filled lazily by Load; Update, Desactivate, Reactivate and Delete clear the entry for their code.
        /// </summary>
        private Cache<MCode, MExternalTableListInfo> cache;

        public PresentationExternalTableListService(IExternalTableListService externalTableListService)
        {
            this.externalTableListService = externalTableListService;
            cache = new Cache<MCode, MExternalTableListInfo>();
        }

        public MCode Create(MExternalTableListCreateData ExternalTableList)
        {
            // Create does not touch the cache: a new code has no entry to clear, and its first
            // Load fetches it.
            return externalTableListService.Create(ExternalTableList);
        }

        public MInteger Count(MExternalTableListSearchCriteria criteria)
        {
            return externalTableListService.Count(criteria);
        }

        public IList<MExternalTableListInfo> Search(MExternalTableListSearchCriteria criteria)
        {
            return externalTableListService.Search(criteria);
        }

        /// <summary>
        /// The first Load of a code calls the service and stores the result; later calls return the
        /// stored object until Update, Desactivate, Reactivate or Delete on the same code clears it.
        /// </summary>
        public MExternalTableListInfo Load(MCode code)
        {
            MExternalTableListInfo cachedValue = cache.Get(code);
            if (cachedValue != null)
            {
                return cachedValue;
            }
            cachedValue = externalTableListService.Load(code);
            cache.Put(code, cachedValue);
            return cachedValue;
        }

        public MExternalTableListEntryData LoadEntry(MCode instance, MCode entry, MExternalTableListFilterList filters)
        {
            return externalTableListService.LoadEntry(instance, entry, filters);
        }

        public IList<MExternalTableListEntryData> LoadEntries(MCode instance, MExternalTableListFilterList filters)
        {
            // Entries depend on the filters and none are kept, so each call with the same filters
            // reaches the service again.
            return externalTableListService.LoadEntries(instance, filters);
        }

        public MExternalTableListValuesEntriesData LoadValues(MCode instance, MCode entry, MExternalTableListFilterList filters)
        {
            return externalTableListService.LoadValues(instance, entry, filters);
        }

        public MExternalTableListFullInfo LoadFullInfo(MExternalTableListFullInfo info)
        {
            // Every call reaches the service, even when the info passed in describes a list that
            // Load has already cached.
            return externalTableListService.LoadFullInfo(info);
        }

        public void Update(MCode tmpthisinstance, MExternalTableListData data)
        {
            externalTableListService.Update(tmpthisinstance, data);
            // Clears the entry by storing null rather than removing the key. Load treats a null
            // value as a miss, so the next Load for this code fetches fresh info.
            cache.Put(tmpthisinstance, null);
        }

        public void Desactivate(MCode tmpthisinstance)
        {
            externalTableListService.Desactivate(tmpthisinstance);
            cache.Put(tmpthisinstance, null);
        }

        public void Reactivate(MCode tmpthisinstance)
        {
            externalTableListService.Reactivate(tmpthisinstance);
            cache.Put(tmpthisinstance, null);
        }

        public void Delete(MCode tmpthisinstance)
        {
            externalTableListService.Delete(tmpthisinstance);
            cache.Put(tmpthisinstance, null);
        }
    }
}
