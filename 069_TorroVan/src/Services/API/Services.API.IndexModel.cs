/*
 * Forwards the remote "IndexModel" operations through a Connection the caller passes in, packing
 * each call's arguments into index-aligned arrays of wire names, types and message values. Create,
 * Load, Count and the three searches pass false as the leading boolean. Update, Desactivate,
 * Reactivate and Delete send the model's MCode as "objid" and pass true.
 */
using TorroVan.LowLevel;
using System;
using System.Collections.Generic;

namespace TorroVan.Services.API
{
	public class IndexModel
	{
		private IndexModel(){} // Not instantiable

		public static TorroVan.Messages.MCode Create(TorroVan.Messages.MIndexModelCreateData definition, TorroVan.LowLevel.Connection connection)
		{
			TorroVan.Messages.MCode result = new TorroVan.Messages.MCode();
			// The definition goes out under "definition"; the returned MCode is the type Load
			// takes and the instance methods send as "objid".
			connection.CallSingle(false, "IndexModel", "create", new string[] {"definition"}, new System.Type[] {typeof(TorroVan.Messages.MIndexModelCreateData)}, new TorroVan.LowLevel.IMessage[] { definition } , result);
			return result;
		}

		public static TorroVan.Messages.MIndexModelInfo Load(TorroVan.Messages.MCode instance, TorroVan.LowLevel.Connection connection)
		{
			TorroVan.Messages.MIndexModelInfo result = new TorroVan.Messages.MIndexModelInfo();
			// Here the code travels under the wire name "instance" rather than "id" or "objid",
			// with the flag false.
			connection.CallSingle(false, "IndexModel", "load", new string[] {"instance"}, new System.Type[] {typeof(TorroVan.Messages.MCode)}, new TorroVan.LowLevel.IMessage[] { instance } , result);
			return result;
		}

		public static TorroVan.Messages.MInteger Count(TorroVan.Messages.MIndexModelSearchCriteria criteria, TorroVan.LowLevel.Connection connection)
		{
			TorroVan.Messages.MInteger result = new TorroVan.Messages.MInteger();
			connection.CallSingle(false, "IndexModel", "count", new string[] {"criteria"}, new System.Type[] {typeof(TorroVan.Messages.MIndexModelSearchCriteria)}, new TorroVan.LowLevel.IMessage[] { criteria } , result);
			return result;
		}

		public static IList<TorroVan.Messages.MIndexModelInfo> Search(TorroVan.LowLevel.Connection connection)
		{
			IList<TorroVan.Messages.MIndexModelInfo> result = new List<TorroVan.Messages.MIndexModelInfo>();
			// Takes no criteria: all three arrays are empty, so only the service and operation
			// names reach CallList, and the result is a list of MIndexModelInfo.
			connection.CallList(false, "IndexModel", "search", new string[] { } , new System.Type[] { } , new TorroVan.LowLevel.IMessage[] { } , result);
			return result;
		}

		public static IList<TorroVan.Messages.MCode> SearchId(TorroVan.Messages.MIndexModelSearchCriteria criteria, TorroVan.LowLevel.Connection connection)
		{
			IList<TorroVan.Messages.MCode> result = new List<TorroVan.Messages.MCode>();
			// Returns codes only, as MCode items that can be passed to Load or used as
			// tmpthisinstance for the instance methods.
			connection.CallList(false, "IndexModel", "searchId", new string[] {"criteria"}, new System.Type[] {typeof(TorroVan.Messages.MIndexModelSearchCriteria)}, new TorroVan.LowLevel.IMessage[] { criteria } , result);
			return result;
		}

		public static IList<TorroVan.Messages.MIndexModelInfo> SearchWithCriteria(TorroVan.Messages.MIndexModelSearchCriteria criteria, TorroVan.LowLevel.Connection connection)
		{
			IList<TorroVan.Messages.MIndexModelInfo> result = new List<TorroVan.Messages.MIndexModelInfo>();
			// Uses the same criteria type and wire name as Count and SearchId, but returns
			// MIndexModelInfo items like Search.
			connection.CallList(false, "IndexModel", "searchWithCriteria", new string[] {"criteria"}, new System.Type[] {typeof(TorroVan.Messages.MIndexModelSearchCriteria)}, new TorroVan.LowLevel.IMessage[] { criteria } , result);
			return result;
		}

		public static void Update(TorroVan.Messages.MCode tmpthisinstance, TorroVan.Messages.MIndexModelData model, TorroVan.LowLevel.Connection connection)
		{
			// The model data goes second under "model", after the code sent as "objid".
			connection.CallNone(true, "IndexModel", "update", new string[] {"objid", "model"}, new System.Type[] {typeof(TorroVan.Messages.MCode), typeof(TorroVan.Messages.MIndexModelData)}, new TorroVan.LowLevel.IMessage[] { tmpthisinstance, model });
		}

		public static void Desactivate(TorroVan.Messages.MCode tmpthisinstance, TorroVan.LowLevel.Connection connection)
		{
			// The operation string is spelled "desactivate" and must match the remote name as
			// written.
			connection.CallNone(true, "IndexModel", "desactivate", new string[] {"objid"}, new System.Type[] {typeof(TorroVan.Messages.MCode)}, new TorroVan.LowLevel.IMessage[] { tmpthisinstance });
		}

		public static void Reactivate(TorroVan.Messages.MCode tmpthisinstance, TorroVan.LowLevel.Connection connection)
		{
			connection.CallNone(true, "IndexModel", "reactivate", new string[] {"objid"}, new System.Type[] {typeof(TorroVan.Messages.MCode)}, new TorroVan.LowLevel.IMessage[] { tmpthisinstance });
		}

		public static void Delete(TorroVan.Messages.MCode tmpthisinstance, TorroVan.LowLevel.Connection connection)
		{
			// Same single-"objid" shape as Desactivate and Reactivate, differing only in the
			// operation string.
			connection.CallNone(true, "IndexModel", "delete", new string[] {"objid"}, new System.Type[] {typeof(TorroVan.Messages.MCode)}, new TorroVan.LowLevel.IMessage[] { tmpthisinstance });
		}
	}
}
