/*
 * Wraps an IDCObjectTypeService and keeps object type info in memory so that repeated lookups
 * avoid the inner service. Two caches work together: one holds the whole type list, fetched with
 * default search criteria and stored under one fixed key, and the other is a per-code map that the
 * same fetch fills with every listed type. Load always makes sure the list is present, then looks
 * up the code, and falls back to the service for codes the list lacked. Members that change types
 * call the service first and then evict, so a call that throws leaves both caches as they were.
 */
using TorroVan.DataCache;
using TorroVan.Messages;
using TorroVan.Services;
using System;
using System.Collections.Generic;

namespace TorroVan.Services.Cache
{
    public class PresentationDCObjectTypeService : IDCObjectTypeService
    {
        // service implemented
        private IDCObjectTypeService dcobjectTypeService;

        // caches
        private Cache<MCode, MDCObjectTypeInfo> cache;
        private Cache<string, IList<MDCObjectTypeInfo>> cacheFull;


        public PresentationDCObjectTypeService(IDCObjectTypeService dcobjectTypeService)
        {
            this.dcobjectTypeService = dcobjectTypeService;
            cache = new Cache<MCode, MDCObjectTypeInfo>();
            cacheFull = new Cache<string, IList<MDCObjectTypeInfo>>();
        }

        /// <summary>
        /// Fetches only when the list entry is missing. On a refetch, the per-code entry of every
        /// returned type is overwritten, so stale values for listed types are replaced even if they
        /// were never removed. It returns the same list object that the cache holds.
        /// </summary>
        private IList<MDCObjectTypeInfo> FillCacheIfRequired()
        {
            var typeList = cacheFull.Get(string.Empty);
            if (typeList == null)
            {
                typeList = this.dcobjectTypeService.SearchInfo(new MDCObjectTypeSearchCriteria());
                cacheFull.Put(string.Empty, typeList);
                foreach (var type in typeList)
                {
                    cache.Put(type.Code, type);
                }
            }
            return typeList;
        }

        public MCode Create(MDCObjectTypeCreateData tmpparamdata)
        {
            MCode created = this.dcobjectTypeService.Create(tmpparamdata);
            // Only the full list is dropped, because the new code has no per-code entry yet; the
            // next Load or SearchInfo(null) rebuilds the list from the service.
            this.cacheFull.Remove(string.Empty);
            return created;
        }

        public IList<MCode> SearchCode(MDCObjectTypeSearchCriteria tmpparamcriteria)
        {
            return this.dcobjectTypeService.SearchCode(tmpparamcriteria);
        }

        public IList<MDCObjectTypeInfo> SearchInfo(MDCObjectTypeSearchCriteria criteria)
        {
            // Only a null criteria object is served from the cache, as the default search. Any
            // non-null criteria, even one equal to the default, goes to the service, and its
            // result is not stored.
            if(criteria == null)
            {
                return FillCacheIfRequired();
            }
            return this.dcobjectTypeService.SearchInfo(criteria);
        }

        public MCode SearchCommonIndexModel(MDCObjectTypeSearchCriteria tmpparamcriteria)
        {
            return this.dcobjectTypeService.SearchCommonIndexModel(tmpparamcriteria);
        }

        public IList<MCodeList> ComputeTypePaths(MCode tmpparaminstance)
        {
            return this.dcobjectTypeService.ComputeTypePaths(tmpparaminstance);
        }

        public MInteger Count(MDCObjectTypeSearchCriteria tmpparamcriteria)
        {
            return this.dcobjectTypeService.Count(tmpparamcriteria);
        }

        public MDCObjectTypeInfo Load(MCode tmpparaminstance)
        {
            FillCacheIfRequired();
            // Example: after Update on code A the list is gone, so the call above refetches it,
            // A's new info lands in the per-code map, and this lookup hits without a second
            // service call.
            MDCObjectTypeInfo cachedValue = cache.Get(tmpparaminstance);
            if(cachedValue != null)
            {
                return cachedValue;
            }
            // Reached only for codes absent from the full list, and the answer is stored. A null
            // answer is stored too, but hits test for non-null, so the next Load asks the service
            // again.
            cachedValue = this.dcobjectTypeService.Load(tmpparaminstance);
            cache.Put(tmpparaminstance, cachedValue);
            return cachedValue;
        }

        public MIndexModelInfo UpdateIndexModelBasedOnContext(MIndexModelInfo tmpparamindexCard, MDCObjectTypeCreateData tmpparamcontext)
        {
            return this.dcobjectTypeService.UpdateIndexModelBasedOnContext(tmpparamindexCard, tmpparamcontext);
        }

        public void Update(MCode tmpthisinstance, MDCObjectTypeData tmpparamdata)
        {
            this.dcobjectTypeService.Update(tmpthisinstance, tmpparamdata);
            // The per-code entry and the full list under the empty-string key are both dropped,
            // and the next Load re-fetches the full list from the service.
            this.cache.Remove(tmpthisinstance);
            this.cacheFull.Remove(string.Empty);
        }

        public void Desactivate(MCode tmpthisinstance)
        {
            this.dcobjectTypeService.Desactivate(tmpthisinstance);
            this.cache.Remove(tmpthisinstance);
            this.cacheFull.Remove(string.Empty);
        }

        public void Reactivate(MCode tmpthisinstance)
        {
            this.dcobjectTypeService.Reactivate(tmpthisinstance);
            this.cache.Remove(tmpthisinstance);
            this.cacheFull.Remove(string.Empty);
        }

        public void Delete(MCode tmpthisinstance)
        {
            this.dcobjectTypeService.Delete(tmpthisinstance);
            this.cache.Remove(tmpthisinstance);
            this.cacheFull.Remove(string.Empty);
        }

        public MDCObjectTypeBCTemplateFullInfo LoadBinaryContentTemplate(MCode tmpthisinstance, MCode templateCode)
        {
            return this.dcobjectTypeService.LoadBinaryContentTemplate(tmpthisinstance, templateCode);
        }

        public MCode AddBinaryContentTemplate(MCode tmpthisinstance, MDCObjectTypeBCTemplateCreateData template)
        {
            return this.dcobjectTypeService.AddBinaryContentTemplate(tmpthisinstance, template);
        }

        public void RemoveBinaryContentTemplate(MCode tmpthisinstance, MCode templateCode)
        {
            this.dcobjectTypeService.RemoveBinaryContentTemplate(tmpthisinstance, templateCode);
        }
    }
}
