/*
 * Exposes the remote "Import" operations as static methods that forward each call through a
 * Connection the caller passes in. Every method packs its arguments into three index-aligned
 * arrays (wire parameter names, declared types, message values) and hands them to the connection
 * with the service and operation names. Single results go through CallSingle with a new result
 * message, list results go through CallList with a new List, and calls with no result go through
 * CallNone. The leading boolean is true exactly when the first argument is a job code sent as
 * "objid". It is false for Create, the counts, the searches and Load.
 */
using TorroVan.LowLevel;
using System;
using System.Collections.Generic;

namespace TorroVan.Services.API
{
	/// <summary>
	/// Holds only static members. Create returns an MCode, which is the same message type that Load
	/// takes as id and that the remaining methods send as "objid".
	/// </summary>
	public class Import
	{
		private Import(){} // Not instantiable

		public static TorroVan.Messages.MCode Create(TorroVan.Messages.MImportJobCreateData job, TorroVan.LowLevel.Connection connection)
		{
			// The result is built before the call and returned afterwards as the same instance, so
			// the caller gets whatever CallSingle stores in it; nothing here checks its contents.
			TorroVan.Messages.MCode result = new TorroVan.Messages.MCode();
			connection.CallSingle(false, "Import", "create", new string[] {"job"}, new System.Type[] {typeof(TorroVan.Messages.MImportJobCreateData)}, new TorroVan.LowLevel.IMessage[] { job } , result);
			return result;
		}

		/// <summary>
		/// Takes the same MImportJobSearchCriteria type as SearchJobs, sent under the same wire
		/// name "criteria", so one criteria object can serve both calls.
		/// </summary>
		public static TorroVan.Messages.MInteger CountJobs(TorroVan.Messages.MImportJobSearchCriteria criteria, TorroVan.LowLevel.Connection connection)
		{
			TorroVan.Messages.MInteger result = new TorroVan.Messages.MInteger();
			connection.CallSingle(false, "Import", "countJobs", new string[] {"criteria"}, new System.Type[] {typeof(TorroVan.Messages.MImportJobSearchCriteria)}, new TorroVan.LowLevel.IMessage[] { criteria } , result);
			return result;
		}

		public static IList<TorroVan.Messages.MImportJobInfo> SearchJobs(TorroVan.Messages.MImportJobSearchCriteria criteria, TorroVan.LowLevel.Connection connection)
		{
			// Starts as an empty List that CallList is given to fill and is then returned as is,
			// so the caller never gets null here, only a possibly empty list.
			IList<TorroVan.Messages.MImportJobInfo> result = new List<TorroVan.Messages.MImportJobInfo>();
			connection.CallList(false, "Import", "searchJobs", new string[] {"criteria"}, new System.Type[] {typeof(TorroVan.Messages.MImportJobSearchCriteria)}, new TorroVan.LowLevel.IMessage[] { criteria } , result);
			return result;
		}

		/// <summary>
		/// Uses the run-specific criteria type rather than the job criteria, and pairs with
		/// SearchRuns the same way CountJobs pairs with SearchJobs.
		/// </summary>
		public static TorroVan.Messages.MInteger CountRuns(TorroVan.Messages.MImportJobRunSearchCriteria criteria, TorroVan.LowLevel.Connection connection)
		{
			TorroVan.Messages.MInteger result = new TorroVan.Messages.MInteger();
			connection.CallSingle(false, "Import", "countRuns", new string[] {"criteria"}, new System.Type[] {typeof(TorroVan.Messages.MImportJobRunSearchCriteria)}, new TorroVan.LowLevel.IMessage[] { criteria } , result);
			return result;
		}

		public static IList<TorroVan.Messages.MImportJobRunInfo> SearchRuns(TorroVan.Messages.MImportJobRunSearchCriteria criteria, TorroVan.LowLevel.Connection connection)
		{
			IList<TorroVan.Messages.MImportJobRunInfo> result = new List<TorroVan.Messages.MImportJobRunInfo>();
			connection.CallList(false, "Import", "searchRuns", new string[] {"criteria"}, new System.Type[] {typeof(TorroVan.Messages.MImportJobRunSearchCriteria)}, new TorroVan.LowLevel.IMessage[] { criteria } , result);
			return result;
		}

		public static TorroVan.Messages.MImportJobInfo Load(TorroVan.Messages.MCode id, TorroVan.LowLevel.Connection connection)
		{
			TorroVan.Messages.MImportJobInfo result = new TorroVan.Messages.MImportJobInfo();
			// Sent under "id" with the flag false even though it targets one job: the flag follows
			// the "objid" parameter, not whether a single job is addressed.
			connection.CallSingle(false, "Import", "load", new string[] {"id"}, new System.Type[] {typeof(TorroVan.Messages.MCode)}, new TorroVan.LowLevel.IMessage[] { id } , result);
			return result;
		}

		public static void Run(TorroVan.Messages.MCode tmpthisinstance, TorroVan.LowLevel.Connection connection)
		{
			// tmpthisinstance travels under the wire name "objid", not its C# name, and CallNone
			// gets no result object, so nothing comes back to the caller.
			connection.CallNone(true, "Import", "run", new string[] {"objid"}, new System.Type[] {typeof(TorroVan.Messages.MCode)}, new TorroVan.LowLevel.IMessage[] { tmpthisinstance });
		}

		public static void Update(TorroVan.Messages.MCode tmpthisinstance, TorroVan.Messages.MImportJobUpdateData job, TorroVan.LowLevel.Connection connection)
		{
			// Each index across the three arrays describes one argument, here "objid" then "job",
			// so any reorder or added parameter has to be applied to all three arrays together.
			connection.CallNone(true, "Import", "update", new string[] {"objid", "job"}, new System.Type[] {typeof(TorroVan.Messages.MCode), typeof(TorroVan.Messages.MImportJobUpdateData)}, new TorroVan.LowLevel.IMessage[] { tmpthisinstance, job });
		}

		public static void CleanAllRuns(TorroVan.Messages.MCode tmpthisinstance, TorroVan.LowLevel.Connection connection)
		{
			connection.CallNone(true, "Import", "cleanAllRuns", new string[] {"objid"}, new System.Type[] {typeof(TorroVan.Messages.MCode)}, new TorroVan.LowLevel.IMessage[] { tmpthisinstance });
		}

		public static void CleanRun(TorroVan.Messages.MCode tmpthisinstance, TorroVan.Messages.MCode run, TorroVan.LowLevel.Connection connection)
		{
			// Both arguments are MCode, so swapping job and run still compiles but sends each
			// under the other's wire name.
			connection.CallNone(true, "Import", "cleanRun", new string[] {"objid", "run"}, new System.Type[] {typeof(TorroVan.Messages.MCode), typeof(TorroVan.Messages.MCode)}, new TorroVan.LowLevel.IMessage[] { tmpthisinstance, run });
		}

		public static IList<TorroVan.Messages.MBinaryContent> DownloadRunLog(TorroVan.Messages.MCode tmpthisinstance, TorroVan.Messages.MCode run, TorroVan.LowLevel.Connection connection)
		{
			IList<TorroVan.Messages.MBinaryContent> result = new List<TorroVan.Messages.MBinaryContent>();
			// Returns a list of MBinaryContent through CallList, unlike GetRunLogSize below, which
			// returns one MLong through CallSingle for the same pair of codes.
			connection.CallList(true, "Import", "downloadRunLog", new string[] {"objid", "run"}, new System.Type[] {typeof(TorroVan.Messages.MCode), typeof(TorroVan.Messages.MCode)}, new TorroVan.LowLevel.IMessage[] { tmpthisinstance, run } , result);
			return result;
		}

		public static TorroVan.Messages.MLong GetRunLogSize(TorroVan.Messages.MCode tmpthisinstance, TorroVan.Messages.MCode run, TorroVan.LowLevel.Connection connection)
		{
			TorroVan.Messages.MLong result = new TorroVan.Messages.MLong();
			connection.CallSingle(true, "Import", "getRunLogSize", new string[] {"objid", "run"}, new System.Type[] {typeof(TorroVan.Messages.MCode), typeof(TorroVan.Messages.MCode)}, new TorroVan.LowLevel.IMessage[] { tmpthisinstance, run } , result);
			return result;
		}

		public static void Desactivate(TorroVan.Messages.MCode tmpthisinstance, TorroVan.LowLevel.Connection connection)
		{
			// The operation string is sent exactly as written, "desactivate", so it has to match
			// the remote name independently of the C# method name.
			connection.CallNone(true, "Import", "desactivate", new string[] {"objid"}, new System.Type[] {typeof(TorroVan.Messages.MCode)}, new TorroVan.LowLevel.IMessage[] { tmpthisinstance });
		}

		public static void Reactivate(TorroVan.Messages.MCode tmpthisinstance, TorroVan.LowLevel.Connection connection)
		{
			connection.CallNone(true, "Import", "reactivate", new string[] {"objid"}, new System.Type[] {typeof(TorroVan.Messages.MCode)}, new TorroVan.LowLevel.IMessage[] { tmpthisinstance });
		}

		public static void Delete(TorroVan.Messages.MCode tmpthisinstance, TorroVan.LowLevel.Connection connection)
		{
			// Same one-argument "objid" shape as Run, Desactivate and Reactivate; only the
			// operation string differs.
			connection.CallNone(true, "Import", "delete", new string[] {"objid"}, new System.Type[] {typeof(TorroVan.Messages.MCode)}, new TorroVan.LowLevel.IMessage[] { tmpthisinstance });
		}
	}
}
