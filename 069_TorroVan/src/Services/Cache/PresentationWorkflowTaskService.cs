/*
 * Wraps an IWorkflowTaskService and forwards each call unchanged, returning the wrapped result and
 * letting exceptions through. The only state is the wrapped reference, and nothing is cached. Task
 * counts and searches, accept, unassign, reassign, completion, data updates and form adaptation
 * therefore behave exactly as in the service given to the constructor.
 */
using System.Collections.Generic;
using TorroVan.Messages;

namespace TorroVan.Services.Cache
{
    public class PresentationWorkflowTaskService : IWorkflowTaskService, IService
    {
        /// <summary>
        /// Set once in the constructor and not checked for null, so a null fails only when a method
        /// is first called.
        /// </summary>
        private IWorkflowTaskService taskService;
        
        public PresentationWorkflowTaskService(IWorkflowTaskService taskService)
        {
            this.taskService = taskService;
        }

        public MInteger CountTasks(MWFTaskSearchCriteria tmpparamcriteria)
        {
            return taskService.CountTasks(tmpparamcriteria);
        }

        public IList<MWFTask> SearchTasks(MWFTaskSearchCriteria tmpparamcriteria)
        {
            return taskService.SearchTasks(tmpparamcriteria);
        }

        public void AcceptTask(MCode tmpthisinstance)
        {
            taskService.AcceptTask(tmpthisinstance);
        }

        public void UnassignTask(MCode tmpthisinstance)
        {
            taskService.UnassignTask(tmpthisinstance);
        }

        public void ReassignTask(MCode tmpthisinstance, MCode newUser)
        {
            taskService.ReassignTask(tmpthisinstance, newUser);
        }

        public void CompleteTask(MCode tmpthisinstance)
        {
            taskService.CompleteTask(tmpthisinstance);
        }

        public MWFTask LoadTask(MCode tmpthisinstance)
        {
            return taskService.LoadTask(tmpthisinstance);
        }

        /// <summary>
        /// The paging argument is passed through as is; any limits on it are applied by the wrapped
        /// service.
        /// </summary>
        public IList<MCode> SearchWorkflowsHavingTasksForUser(MSearchPaging tmpparampaging, MCode user)
        {
            return taskService.SearchWorkflowsHavingTasksForUser(tmpparampaging, user);
        }

        public IList<MCode> SearchNodesHavingTasksForUser(MSearchPaging tmpparampaging, MCode tmpparamworkflow, MCode user)
        {
            return taskService.SearchNodesHavingTasksForUser(tmpparampaging, tmpparamworkflow, user);
        }

        /// <summary>
        /// Both data methods pass the task code and the MWFTask object through without reading or
        /// copying them here.
        /// </summary>
        public void UpdateTaskData(MCode taskCode, MWFTask data)
        {
            taskService.UpdateTaskData(taskCode, data);
        }

        public void CompleteTaskWithData(MCode taskCode, MWFTask data)
        {
            taskService.CompleteTaskWithData(taskCode, data);
        }

        /// <summary>
        /// Returns the wrapped service's form definition as is; the form argument is not inspected
        /// here.
        /// </summary>
        public MWFFormDefinition AdaptWorkflowFormDefinition(MCode tmpthisinstance, MWFForm form)
        {
            return taskService.AdaptWorkflowFormDefinition(tmpthisinstance, form);
        }
    }
}
