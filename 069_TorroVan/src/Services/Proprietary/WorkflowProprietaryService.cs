using System.Collections.Generic;
using TorroVan.LowLevel;
using TorroVan.Messages;

using IService = TorroVan.Services.IService;
using IWorkflowService = TorroVan.Services.IWorkflowService;

namespace TorroVan.Services.Proprietary
{


/// <summary>
/// Adapts IWorkflowService to TorroVan.Services.API.Workflow, which operates on workflow graphs.
/// Arguments are forwarded, followed by the connection.
/// </summary>
internal class WorkflowProprietaryService : IWorkflowService,IService
{
	/// <summary>
	/// The single database connection for all graph operations of this instance.
	/// </summary>
	private Connection dcc;


	/// <summary>
	/// Construit un service managé.
	/// </summary>
	/// <param name="dcc">
	/// Connexion à la base de données.
	/// </param>
	public WorkflowProprietaryService(Connection dcc)
	{
		// Stored without validation.
		this.dcc = dcc;
	}


	/// <summary>
	/// Create a workflow graph
	/// </summary>
	/// <param name="graph">
	/// EN - Definition of workflow graph to create
	/// </param>
	public void CreateGraph
	(
		MWFGraphCreateData graph
	)
	{
		// Returns nothing, unlike the other Create methods, so the caller must find the new graph
		// through SearchGraph.
		TorroVan.Services.API.Workflow.CreateGraph
		(
			 graph
			,dcc
		);
	}


	/// <summary>
	/// Counts graph workflows.
	/// </summary>
	/// <param name="criteria">
	/// EN - Search criteria.
	/// </param>
	public MInteger CountGraphs
	(
		MWFGraphSearchCriteria criteria
	)
	{
		return
			TorroVan.Services.API.Workflow.CountGraphs
			(
				 criteria
				,dcc
			);
	}


	/// <summary>
	/// Searches graph workflows.
	/// </summary>
	/// <param name="criteria">
	/// EN - Search criteria.
	/// </param>
	public IList<MWFGraphInfo> SearchGraph
	(
		MWFGraphSearchCriteria criteria
	)
	{
		return
			TorroVan.Services.API.Workflow.SearchGraph
			(
				 criteria
				,dcc
			);
	}


	/// <summary>
	/// EN - Search workflows supervised by current user
	/// </summary>
	/// <param name="paging">
	/// EN - Search paging.
	/// </param>
	public IList<MCode> SearchWorkflowsToSuperviseForCurrentUser
	(
		MSearchPaging paging
	)
	{
		// The current user comes from the connection. Paging is passed through as given.
		return
			TorroVan.Services.API.Workflow.SearchWorkflowsToSuperviseForCurrentUser
			(
				 paging
				,dcc
			);
	}


	/// <summary>
	/// EN - Search nodes supervised by current user from a workflow
	/// </summary>
	/// <param name="paging">
	/// EN - Search paging.
	/// </param>
	/// <param name="workflow">
	/// EN - The workflow.
	/// </param>
	public IList<MCode> SearchNodesToSuperviseForCurrentUser
	(
		MSearchPaging paging
		, MCode workflow
	)
	{
		// Paging comes first and the workflow second. Swapping two MCode-typed arguments would
		// still compile at call sites with a similar shape.
		return
			TorroVan.Services.API.Workflow.SearchNodesToSuperviseForCurrentUser
			(
				 paging
				, workflow
				,dcc
			);
	}


	/// <summary>
	/// Load a workflow graph.
	/// </summary>
	/// <param name="code">
	/// EN - The identifier of the graph.
	/// </param>
	public MWFGraphInfo LoadGraph
	(
		MCode code
	)
	{
		// LoadGraph takes the graph's code. LoadGraphFromId takes the workflow's id. Both are
		// MCode, so mixing them up compiles but loads the wrong thing.
		return
			TorroVan.Services.API.Workflow.LoadGraph
			(
				 code
				,dcc
			);
	}


	/// <summary>
	/// Load a workflow graph.
	/// </summary>
	/// <param name="code">
	/// EN - The workflow's id.
	/// </param>
	public MWFGraphInfo LoadGraphFromId
	(
		MCode code
	)
	{
		return
			TorroVan.Services.API.Workflow.LoadGraphFromId
			(
				 code
				,dcc
			);
	}


	/// <summary>
	/// Updates a workflow graph.
	/// </summary>
	/// <param name="tmpthisinstance">
	/// EN - The graph's identifier.
	/// </param>
	/// <param name="data">
	/// EN - Definition of the graph content to update
	/// </param>
	public void UpdateGraph
	(
		MCode tmpthisinstance
		, MWFGraphData data
	)
	{
		// The graph is identified by tmpthisinstance. The new content comes from data.
		TorroVan.Services.API.Workflow.UpdateGraph
		(
			 tmpthisinstance
			, data
			,dcc
		);
	}


	/// <summary>
	/// Deactivates a workflow graph.
	/// </summary>
	/// <param name="tmpthisinstance">
	/// EN - The workflow's unique identifier.
	/// </param>
	public void Desactivate
	(
		MCode tmpthisinstance
	)
	{
		// Reversible through Reactivate. DeleteGraph is the irreversible path.
		TorroVan.Services.API.Workflow.Desactivate
		(
			 tmpthisinstance
			,dcc
		);
	}


	/// <summary>
	/// Reactivates a deactivated workflow graph.
	/// </summary>
	/// <param name="tmpthisinstance">
	/// EN - The workflow's unique identifier.
	/// </param>
	public void Reactivate
	(
		MCode tmpthisinstance
	)
	{
		TorroVan.Services.API.Workflow.Reactivate
		(
			 tmpthisinstance
			,dcc
		);
	}


	/// <summary>
	/// Delete a graph workflow.
	/// </summary>
	/// <param name="tmpthisinstance">
	/// EN - The workflow's unique identifier.
	/// </param>
	public void DeleteGraph
	(
		MCode tmpthisinstance
	)
	{
		TorroVan.Services.API.Workflow.DeleteGraph
		(
			 tmpthisinstance
			,dcc
		);
	}


}
}
