/*
 * Wraps the Workflow remote service for workflow graphs: creating, counting, searching, loading,
 * updating, deactivating, reactivating and deleting them. It also lists the workflows and nodes
 * the current user supervises. Each static method sends its arguments as parallel name, type and
 * message arrays through the given Connection. It uses CallNone when nothing comes back,
 * CallSingle for one message and CallList for a list. Every CallNone call here passes true as the
 * first argument, and every read passes false.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using TorroVan.LowLevel;
using TorroVan.Messages;
namespace TorroVan.Services.API
{
	public class Workflow
	{
		private Workflow()
		{
		}
		public static void CreateGraph(MWFGraphCreateData graph, Connection connection)
		{
			connection.CallNone(true, "Workflow", "createGraph", new string[]{"graph"}, new Type[]{typeof(MWFGraphCreateData)}, new IMessage[]{graph});
		}
		public static MInteger CountGraphs(MWFGraphSearchCriteria criteria, Connection connection)
		{
			MInteger result = new MInteger();
			connection.CallSingle<MInteger>(false, "Workflow", "countGraphs", new string[]{"criteria"}, new Type[]{typeof(MWFGraphSearchCriteria)}, new IMessage[]{criteria}, result);
			return result;
		}
		public static IList<MWFGraphInfo> SearchGraph(MWFGraphSearchCriteria criteria, Connection connection)
		{
			// The list is created empty, handed to CallList and then returned, so the caller gets
			// this list object back, never null.
			IList<MWFGraphInfo> result = new List<MWFGraphInfo>();
			connection.CallList<MWFGraphInfo>(false, "Workflow", "searchGraph", new string[]{"criteria"}, new Type[]{typeof(MWFGraphSearchCriteria)}, new IMessage[]{criteria}, result);
			return result;
		}
		public static IList<MCode> SearchWorkflowsToSuperviseForCurrentUser(MSearchPaging paging, Connection connection)
		{
			IList<MCode> result = new List<MCode>();
			connection.CallList<MCode>(false, "Workflow", "searchWorkflowsToSuperviseForCurrentUser", new string[]{"paging"}, new Type[]{typeof(MSearchPaging)}, new IMessage[]{paging}, result);
			return result;
		}
		public static IList<MCode> SearchNodesToSuperviseForCurrentUser(MSearchPaging paging, MCode workflow, Connection connection)
		{
			IList<MCode> result = new List<MCode>();
			// Paging and the workflow code are sent in that order, under the names "paging" and
			// "workflow".
			connection.CallList<MCode>(false, "Workflow", "searchNodesToSuperviseForCurrentUser", new string[]{"paging", "workflow"}, new Type[]{typeof(MSearchPaging), typeof(MCode)}, new IMessage[]{paging, workflow}, result);
			return result;
		}
		public static MWFGraphInfo LoadGraph(MCode code, Connection connection)
		{
			MWFGraphInfo result = new MWFGraphInfo();
			connection.CallSingle<MWFGraphInfo>(false, "Workflow", "loadGraph", new string[]{"code"}, new Type[]{typeof(MCode)}, new IMessage[]{code}, result);
			return result;
		}
		public static MWFGraphInfo LoadGraphFromId(MCode code, Connection connection)
		{
			MWFGraphInfo result = new MWFGraphInfo();
			// LoadGraphFromId sends the same MCode under the same "code" name as LoadGraph; only
			// the remote method name tells the two apart.
			connection.CallSingle<MWFGraphInfo>(false, "Workflow", "loadGraphFromId", new string[]{"code"}, new Type[]{typeof(MCode)}, new IMessage[]{code}, result);
			return result;
		}
		public static void UpdateGraph(MCode tmpthisinstance, MWFGraphData data, Connection connection)
		{
			// The parameter tmpthisinstance is sent under the wire name "objid", not its C# name,
			// and the next three methods identify their graph the same way.
			connection.CallNone(true, "Workflow", "updateGraph", new string[]{"objid", "data"}, new Type[]{typeof(MCode), typeof(MWFGraphData)}, new IMessage[]{tmpthisinstance, data});
		}
		public static void Desactivate(MCode tmpthisinstance, Connection connection)
		{
			connection.CallNone(true, "Workflow", "desactivate", new string[]{"objid"}, new Type[]{typeof(MCode)}, new IMessage[]{tmpthisinstance});
		}
		public static void Reactivate(MCode tmpthisinstance, Connection connection)
		{
			connection.CallNone(true, "Workflow", "reactivate", new string[]{"objid"}, new Type[]{typeof(MCode)}, new IMessage[]{tmpthisinstance});
		}
		public static void DeleteGraph(MCode tmpthisinstance, Connection connection)
		{
			connection.CallNone(true, "Workflow", "deleteGraph", new string[]{"objid"}, new Type[]{typeof(MCode)}, new IMessage[]{tmpthisinstance});
		}
	}
}
