/*
 * Wraps another IWorkflowExecutionService and forwards every call to it unchanged. Each method
 * returns the wrapped service's result, and its exceptions pass straight through. The only state
 * is the wrapped reference, so counts, searches, loads, starts, cancellations, deletions, form
 * updates and detaching behave exactly as in the service given to the constructor. Unlike the
 * workflow graph wrapper beside it, nothing here is cached, so each call reaches the wrapped
 * service.
 */
using System.Collections.Generic;
using TorroVan.Messages;

namespace TorroVan.Services.Cache
{
    public class PresentationWorkflowExecutionService : IWorkflowExecutionService, IService
    {
        /// <summary>
        /// The service every method delegates to; it is set once in the constructor and never
        /// replaced.
        /// </summary>
        private IWorkflowExecutionService workFlowExecutionService;
                
        /// <summary>
        /// The argument is not checked, so a null here only surfaces as a NullReferenceException on
        /// the first forwarded call.
        /// </summary>
        public PresentationWorkflowExecutionService(IWorkflowExecutionService workFlowExecutionService)
        {
            this.workFlowExecutionService = workFlowExecutionService;
        }
    
        /// <summary>
        /// Count and the three search methods take the same criteria type, so one criteria object
        /// can be passed to each of them.
        /// </summary>
        public MInteger CountExecutions(MWFExecutionSearchCriteria tmpparamcriteria)
        {
            return workFlowExecutionService.CountExecutions(tmpparamcriteria);
        }
    
        public IList<MWFExecution> SearchExecutionInfo(MWFExecutionSearchCriteria tmpparamcriteria)
        {
            return workFlowExecutionService.SearchExecutionInfo(tmpparamcriteria);
        }
    
        public IList<MWFExecutionShortInfo> SearchExecutionShortInfo(MWFExecutionSearchCriteria tmpparamcriteria)
        {
            return workFlowExecutionService.SearchExecutionShortInfo(tmpparamcriteria);
        }
    
        /// <summary>
        /// The MCode returned is whatever the wrapped service gives back; nothing is recorded here.
        /// </summary>
        public MCode StartExecutionForObject(MCode tmpparamworkflow, MCode tmpparamobjectId)
        {
            return workFlowExecutionService.StartExecutionForObject(tmpparamworkflow, tmpparamobjectId);
        }
    
        public MWFExecution LoadExecution(MCode tmpthisinstance)
        {
            return workFlowExecutionService.LoadExecution(tmpthisinstance);
        }
    
        public MWFExecutionShortInfo LoadExecutionShortInfo(MCode tmpthisinstance)
        {
            return workFlowExecutionService.LoadExecutionShortInfo(tmpthisinstance);
        }      
    
        public MCode StartExecution(MCode tmpthisinstance)
        {
            return workFlowExecutionService.StartExecution(tmpthisinstance);
        }
    
        public void CancelExecution(MCode tmpthisinstance)
        {
            workFlowExecutionService.CancelExecution(tmpthisinstance);
        }
    
        public void DeleteExecution(MCode tmpthisinstance)
        {
            workFlowExecutionService.DeleteExecution(tmpthisinstance);
        }
    
        public void ForceDeleteExecution(MCode tmpparamexecutionId)
        {
            workFlowExecutionService.ForceDeleteExecution(tmpparamexecutionId);
        }
    
        public void UpdateForm(MCode tmpthisinstance, MWFForm form)
        {
            workFlowExecutionService.UpdateForm(tmpthisinstance, form);
        }
    
        public void DetachObjectFromExecution(MCode tmpthisinstance)
        {
            workFlowExecutionService.DetachObjectFromExecution(tmpthisinstance);
        }     
        public IList<MCode> SearchExecutionId (MWFExecutionSearchCriteria tmpparamcriteria)
        {
            return workFlowExecutionService.SearchExecutionId(tmpparamcriteria);
        }
        public IList<MCode> SearchWorkflowStartedByCurrentUser(MSearchPaging paging)
        {
            return workFlowExecutionService.SearchWorkflowStartedByCurrentUser(paging);
        }
    }
}
