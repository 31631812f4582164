/*
 * Wraps an IWorkflowService and adds a per-instance cache of graphs read through LoadGraph, keyed
 * by the graph code. LoadGraph serves from the cache when it holds a non-null entry; otherwise it
 * asks the wrapped service and stores the answer. UpdateGraph, Desactivate, Reactivate and
 * DeleteGraph first forward the change and then drop that code's entry, so the next LoadGraph
 * reloads it. All other methods, including LoadGraphFromId and SearchGraph, bypass the cache.
 */
using System.Collections.Generic;
using TorroVan.Messages;
using TorroVan.DataCache;

namespace TorroVan.Services.Cache
{
    public class PresentationWorkflowService : IWorkflowService, IService
    {
        private IWorkflowService workflowService;
        
        /// <summary>
        /// Filled only by LoadGraph and emptied only by the four write methods below, so changes
        /// made through any other path are not seen here.
        /// </summary>
        private Cache<MCode, MWFGraphInfo> cache;

        public PresentationWorkflowService(IWorkflowService workflowService)
        {
            this.workflowService = workflowService;
            this.cache = new Cache<MCode, MWFGraphInfo>();
        }

        /// <summary>
        /// A new graph has no cache entry yet, so there is nothing to drop.
        /// </summary>
        public void CreateGraph(MWFGraphCreateData tmpparamgraph)
        {
            workflowService.CreateGraph(tmpparamgraph);
        }

        public MInteger CountGraphs(MWFGraphSearchCriteria tmpparamcriteria)
        {
            return workflowService.CountGraphs(tmpparamcriteria);
        }

        public IList<MWFGraphInfo> SearchGraph(MWFGraphSearchCriteria tmpparamcriteria)
        {
            return workflowService.SearchGraph(tmpparamcriteria);
        }

        public MWFGraphInfo LoadGraph(MCode tmpparamcode)
        {
            MWFGraphInfo result = cache.Get(tmpparamcode);
            // A null from Get counts as a miss, so a graph for which the wrapped service returns
            // null is fetched again on every call.
            if (result != null) return result;
            result = workflowService.LoadGraph(tmpparamcode);
            cache.Put(tmpparamcode, result);
            return result;         
        }

        public MWFGraphInfo LoadGraphFromId(MCode tmpparamcode)
        {
            // Neither reads nor fills the cache, even though it returns the same type as
            // LoadGraph.
            return workflowService.LoadGraphFromId(tmpparamcode);
        }

        public void UpdateGraph(MCode tmpthisinstance, MWFGraphData tmpparamdata)
        {
            workflowService.UpdateGraph(tmpthisinstance, tmpparamdata);
            // The entry is removed only after the update returns; if the wrapped call throws, the
            // old entry stays cached.
            cache.Remove(tmpthisinstance);
        }
        public void Desactivate(MCode tmpthisinstance)
        {
            workflowService.Desactivate(tmpthisinstance);
            cache.Remove(tmpthisinstance);
        }
        public void Reactivate(MCode tmpthisinstance)
        {
            workflowService.Reactivate(tmpthisinstance);
            cache.Remove(tmpthisinstance);
        }
        public void DeleteGraph(MCode tmpthisinstance)
        {
            workflowService.DeleteGraph(tmpthisinstance);
            cache.Remove(tmpthisinstance);
        }

        public IList<MCode> SearchWorkflowsToSuperviseForCurrentUser(MSearchPaging paging)
        {
            return workflowService.SearchWorkflowsToSuperviseForCurrentUser(paging);
        }

        public IList<MCode> SearchNodesToSuperviseForCurrentUser(MSearchPaging paging, MCode workflow) 
        {
            return workflowService.SearchNodesToSuperviseForCurrentUser(paging, workflow);
        }
    }
}
