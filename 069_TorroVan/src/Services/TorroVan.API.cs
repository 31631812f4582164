using System;
using System.Collections.Generic;
using TorroVan.LowLevel;
using TorroVan.Services;

//API for TorroVan.Services and TorroVan.Messages
namespace TorroVan.Services {

    /// <summary>
    /// This service allow to create / load / update / delete and manage TorroVan users
    /// </summary>
    public interface IUserService : IService {

        /// <summary>
        /// Prepare creation of a user.
        /// </summary>
        TorroVan.Messages.MUserCreateData PrepareCreate(TorroVan.Messages.MUserCreateData definition);

        /// <summary>
        /// This method will allocate a new user if rights allows it and initialize the persistent data with data given in parameter
        /// </summary>
        TorroVan.Messages.MCode Create(TorroVan.Messages.MUserCreateData user);

        /// <summary>
        /// Return the number of user satisfying the criteria given in parameter
        /// </summary>
        TorroVan.Messages.MInteger Count(TorroVan.Messages.MUserSearchCriteria criteria);

        /// <summary>
        /// Returns a list of code corresponding to user the user 
        /// satisfying the selection criteria.
        /// </summary>
        IList<TorroVan.Messages.MCode> SearchCode(TorroVan.Messages.MUserSearchCriteria criteria);

        /// <summary>
        /// The list of users satisfying the criteria. It contents summary information to populate lists in the UI faster.
        /// </summary>
        IList<TorroVan.Messages.MUserShortInfo> SearchShortInfo(TorroVan.Messages.MUserSearchCriteria criteria);

        /// <summary>
        /// The list of users satisfying the criteria.
        /// </summary>
        IList<TorroVan.Messages.MUserInfo> SearchInfo(TorroVan.Messages.MUserSearchCriteria criteria);

        /// <summary>
        /// Verifie that the code corresponds to an effectively used user
        /// </summary>
        TorroVan.Messages.MBool Test(TorroVan.Messages.MCode user);

        /// <summary>
        /// Load the informations of the user in parameter.
        /// </summary>
        TorroVan.Messages.MUserInfo Load(TorroVan.Messages.MCode user);

        /// <summary>
        /// Load the informations of the current user.
        /// </summary>
        TorroVan.Messages.MUserInfo LoadCurrentUser();

        /// <summary>
        /// Load the usersconfiguration for the database connection
        /// </summary>
        TorroVan.Messages.MUsersConfiguration LoadConfiguration();

        /// <summary>
        /// Save the usersconfiguration for the database connection
        /// </summary>
        void SaveConfiguration(TorroVan.Messages.MUsersConfiguration usersConfiguration);

        /// <summary>
        /// Modify the given index model based on the context given. Returns the modified index model.
        /// </summary>
        TorroVan.Messages.MIndexModelInfo UpdateIndexModelBasedOnContext(TorroVan.Messages.MIndexModelInfo model, TorroVan.Messages.MUserCreateData context);

        /// <summary>
        /// Update attributes of the external user identified by code in parameter
        /// </summary>
        void Update(TorroVan.Messages.MCode tmpthisinstance, TorroVan.Messages.MUserUpdateData data);

        /// <summary>
        /// Update index card of the external user. 
        /// Inverse operation is LoadIndexCard. For description of the index card, see it.
        /// </summary>
        void UpdateIndexCard(TorroVan.Messages.MCode tmpthisinstance, TorroVan.Messages.MIndexCard card);

        /// <summary>
        /// Update password of this external user.
        /// </summary>
        void ChangePassword(TorroVan.Messages.MCode tmpthisinstance, TorroVan.Messages.MPasswordChange passwordChange);

        /// <summary>
        /// Desactivates the external user instance. As consequence, it is no more usable except for updates.
        /// </summary>
        void Desactivate(TorroVan.Messages.MCode tmpthisinstance);

        /// <summary>
        /// Reactivates the external user instance. As consequence, it is again usable (if it has been desactivated)
        /// </summary>
        void Reactivate(TorroVan.Messages.MCode tmpthisinstance);

        /// <summary>
        /// Deletes physically the external user instance.
        /// </summary>
        void Delete(TorroVan.Messages.MCode tmpthisinstance);
    }
}

//API for TorroVan.Services and TorroVan.Messages
namespace TorroVan.Services {

    /// <summary>
    /// This service allow to manage WebDAV options at database level
    /// </summary>
    public interface IWebDAVService : IService {

        /// <summary>
        /// Load webdav options for the database. This include WebDAV activation
        /// and exposition properties
        /// </summary>
        TorroVan.Messages.MDatabaseWebDAVOptions LoadConfiguration();

        /// <summary>
        /// Save webdav options for the database. This include WebDAV activation
        /// and exposition properties
        /// </summary>
        void SaveConfiguration(TorroVan.Messages.MDatabaseWebDAVOptions webdavConfiguration);

        /// <summary>
        /// Perform a check of WebDAV compatibility (must be executed as WebDAV access)
        /// </summary>
        TorroVan.Messages.MBool ValidateWebDAVCompatibility();
    }
}

//API for TorroVan.Services and TorroVan.Messages
namespace TorroVan.Services {

    /// <summary>
    /// This service allow to manage execution of a workflow
    /// </summary>
    public interface IWorkflowExecutionService : IService {

        /// <summary>
        /// The count of workflow executions 
        /// </summary>
        TorroVan.Messages.MInteger CountExecutions(TorroVan.Messages.MWFExecutionSearchCriteria criteria);

        /// <summary>
        /// The list of workflow's executions satisfying the criteria.
        /// </summary>
        IList<TorroVan.Messages.MWFExecutionShortInfo> SearchExecutionShortInfo(TorroVan.Messages.MWFExecutionSearchCriteria criteria);

        /// <summary>
        /// The list of workflow's executions satisfying the criteria.
        /// </summary>
        IList<TorroVan.Messages.MWFExecution> SearchExecutionInfo(TorroVan.Messages.MWFExecutionSearchCriteria criteria);

        /// <summary>
        /// The list of workflow's executions satisfying the criteria.
        /// </summary>
        IList<TorroVan.Messages.MCode> SearchExecutionId(TorroVan.Messages.MWFExecutionSearchCriteria criteria);

        /// <summary>
        /// This operation will update objectForm of the execution
        /// </summary>
        void UpdateForm(TorroVan.Messages.MCode code, TorroVan.Messages.MWFForm form);

        /// <summary>
        /// Start the instanciation of the current workflow for the object given in parameter
        /// </summary>
        TorroVan.Messages.MCode StartExecutionForObject(TorroVan.Messages.MCode workflow, TorroVan.Messages.MCode objectId);

        /// <summary>
        /// This method will delete the executionId and all tasks and resources linked. It will not delete the graph.
        /// This operation is forced and don't take into account state of the execution. As a consequence, it might have side-effects (not deleted schedules, ...)
        /// This operation is addapted to be used by scripts
        /// </summary>
        void ForceDeleteExecution(TorroVan.Messages.MCode executionId);

        /// <summary>
        /// Return the code of (active) workflows where a task has been initiated by the current user
        /// </summary>
        IList<TorroVan.Messages.MCode> SearchWorkflowStartedByCurrentUser(TorroVan.Messages.MSearchPaging paging);

        /// <summary>
        /// Load the data of the instance in parameter
        /// </summary>
        TorroVan.Messages.MWFExecution LoadExecution(TorroVan.Messages.MCode tmpthisinstance);

        /// <summary>
        /// Load the data of the instance in parameter
        /// </summary>
        TorroVan.Messages.MWFExecutionShortInfo LoadExecutionShortInfo(TorroVan.Messages.MCode tmpthisinstance);

        /// <summary>
        /// Start the instanciation of the current workflow
        /// </summary>
        TorroVan.Messages.MCode StartExecution(TorroVan.Messages.MCode tmpthisinstance);

        /// <summary>
        /// Cancel the execution instance
        /// </summary>
        void CancelExecution(TorroVan.Messages.MCode tmpthisinstance);

        /// <summary>
        /// Logical delete of the execution instance: only available after execution terminated
        /// </summary>
        void DeleteExecution(TorroVan.Messages.MCode tmpthisinstance);

        /// <summary>
        /// Remove reference to object
        /// </summary>
        void DetachObjectFromExecution(TorroVan.Messages.MCode tmpthisinstance);
    }
}

//API for TorroVan.Services and TorroVan.Messages
namespace TorroVan.Services {

    /// <summary>
    /// This service allow to create / load / update / delete and manage the structure of a workflow
    /// </summary>
    public interface IWorkflowService : IService {

        /// <summary>
        /// Create a new graph
        /// </summary>
        void CreateGraph(TorroVan.Messages.MWFGraphCreateData graph);

        /// <summary>
        /// Returns the number of graph satisfying the criteria given in parameter
        /// </summary>
        TorroVan.Messages.MInteger CountGraphs(TorroVan.Messages.MWFGraphSearchCriteria criteria);

        /// <summary>
        /// The list of graph satisfying the criteria.
        /// </summary>
        IList<TorroVan.Messages.MWFGraphInfo> SearchGraph(TorroVan.Messages.MWFGraphSearchCriteria criteria);

        /// <summary>
        /// Return list of (executable) workflows that can be supervised by the current user
        /// </summary>
        IList<TorroVan.Messages.MCode> SearchWorkflowsToSuperviseForCurrentUser(TorroVan.Messages.MSearchPaging paging);

        /// <summary>
        /// Return list of task nodes that can be supervised by the current user, for the workflow given in parameter
        /// </summary>
        IList<TorroVan.Messages.MCode> SearchNodesToSuperviseForCurrentUser(TorroVan.Messages.MSearchPaging paging, TorroVan.Messages.MCode workflow);

        /// <summary>
        /// Load information of a graph from its code
        /// </summary>
        TorroVan.Messages.MWFGraphInfo LoadGraph(TorroVan.Messages.MCode code);

        /// <summary>
        /// Load the informations of the instance in parameter.
        /// </summary>
        TorroVan.Messages.MWFGraphInfo LoadGraphFromId(TorroVan.Messages.MCode code);

        /// <summary>
        /// Update attributes of the instance of the graph in parameter
        /// </summary>
        void UpdateGraph(TorroVan.Messages.MCode tmpthisinstance, TorroVan.Messages.MWFGraphData data);

        /// <summary>
        /// Desactivates the instance. As consequence, it is no more usable except for updates.
        /// </summary>
        void Desactivate(TorroVan.Messages.MCode tmpthisinstance);

        /// <summary>
        /// Reactivates the instance. As consequence, it is again usable (if it has been desactivated)
        /// </summary>
        void Reactivate(TorroVan.Messages.MCode tmpthisinstance);

        /// <summary>
        /// Deletes the instance.
        /// </summary>
        void DeleteGraph(TorroVan.Messages.MCode tmpthisinstance);
    }
}

//API for TorroVan.Services and TorroVan.Messages
namespace TorroVan.Services {

    /// <summary>
    /// This service allow to manage executable tasks
    /// </summary>
    public interface IWorkflowTaskService : IService {

        /// <summary>
        /// Returns the number of tasks satisfying the criteria given in parameter
        /// </summary>
        TorroVan.Messages.MInteger CountTasks(TorroVan.Messages.MWFTaskSearchCriteria criteria);

        /// <summary>
        /// Returns the list of the tasks satisfying the criteria given in parameter
        /// </summary>
        IList<TorroVan.Messages.MWFTask> SearchTasks(TorroVan.Messages.MWFTaskSearchCriteria criteria);

        /// <summary>
        /// Return list of (active) workflows where the user has tasks to complete
        /// </summary>
        IList<TorroVan.Messages.MCode> SearchWorkflowsHavingTasksForUser(TorroVan.Messages.MSearchPaging paging, TorroVan.Messages.MCode user);

        /// <summary>
        /// Return list of (active) node tasks where the user has tasks to complete
        /// </summary>
        IList<TorroVan.Messages.MCode> SearchNodesHavingTasksForUser(TorroVan.Messages.MSearchPaging paging, TorroVan.Messages.MCode workflow, TorroVan.Messages.MCode user);

        /// <summary>
        /// Accepts the task i.e. take the task on hand
        /// </summary>
        void AcceptTask(TorroVan.Messages.MCode tmpthisinstance);

        /// <summary>
        /// Completes the task
        /// </summary>
        void CompleteTask(TorroVan.Messages.MCode tmpthisinstance);

        /// <summary>
        /// Reassigns the task after having updated data. It will generate a new task.
        /// </summary>
        void ReassignTask(TorroVan.Messages.MCode tmpthisinstance, TorroVan.Messages.MCode newUser);

        /// <summary>
        /// Unassign the task: the task will not be assigned to the user. 
        /// </summary>
        void UnassignTask(TorroVan.Messages.MCode tmpthisinstance);

        /// <summary>
        /// This method will return a message type containing all the information about the workflow task
        /// </summary>
        TorroVan.Messages.MWFTask LoadTask(TorroVan.Messages.MCode tmpthisinstance);

        /// <summary>
        /// This operation will update data without completing the task.
        /// </summary>
        void UpdateTaskData(TorroVan.Messages.MCode tmpthisinstance, TorroVan.Messages.MWFTask data);

        /// <summary>
        /// This operation will update data and complete it.
        /// </summary>
        void CompleteTaskWithData(TorroVan.Messages.MCode tmpthisinstance, TorroVan.Messages.MWFTask data);

        /// <summary>
        /// Allow the current user to adapt workflow form definition : from WFForm ==> WFFormDefinition that can be displayed.
        /// </summary>
        TorroVan.Messages.MWFFormDefinition AdaptWorkflowFormDefinition(TorroVan.Messages.MCode tmpthisinstance, TorroVan.Messages.MWFForm currentForm);
    }
}
namespace TorroVan.ValueDescription {

    /// <summary>
    /// Describes one value type V and lets callers create, copy and check values of it without
    /// knowing the concrete type. CreateValue gives a value of the described type, and
    /// DuplicateValue gives a new value set up from the one passed in. GetValueType reports the
    /// runtime type the descriptor stands for, so code holding only the descriptor can still branch
    /// on that type. ValidateValue returns nothing: its findings go into the ErrorBag the caller
    /// supplies. A caller must therefore inspect that bag afterwards, and one bag can collect the
    /// results of several checks.
    /// </summary>
    public interface ValueDescription<V> {
    
        /// <summary>
        /// This method will allocate a value of the type described by this
        /// descriptor
        /// </summary>
        V CreateValue();
    
        /// <summary>
        /// This method will allocate a value of the type described by this
        /// descriptor initialized with the value in parameter
        /// </summary>
        V DuplicateValue(V toDuplicate);
    
        /// <summary>
        /// Returns the class of the described value
        /// </summary>
        System.Type GetValueType();
    
        /// <summary>
        /// Perform integrity verification on a value and returns the result
        /// </summary>
        /// <param name="value">The value to validate</param>
        /// <param name="errorBag">Where the result of the validation is stored</param>
        void ValidateValue(V value, ErrorBag errorBag);
    }
}
