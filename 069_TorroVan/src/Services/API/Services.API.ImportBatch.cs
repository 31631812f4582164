/*
 * Exposes the remote "ImportBatch" operations as static calls through a Connection the caller
 * passes in, using the same packing as Import and IndexModel: wire names, types and message values
 * in index-aligned arrays, plus the service and operation strings. A batch is identified by the
 * MCode that StartCreate returns. AddDocument, CommitCreate, RollbackCreate and every later
 * instance call send such a code as "objid", with the leading boolean set to true. Documents and
 * logs inside a batch are named by MString rather than MCode. Nothing here enforces a create, add,
 * commit or rollback order, because each method is one independent call.
 */
using TorroVan.LowLevel;
using System;
using System.Collections.Generic;

namespace TorroVan.Services.API
{
	public class ImportBatch
	{
		private ImportBatch(){} // Not instantiable

		/// <summary>
		/// Passes false because no batch code exists yet; the returned MCode is what the instance
		/// methods below expect as tmpthisinstance.
		/// </summary>
		public static TorroVan.Messages.MCode StartCreate(TorroVan.Messages.MImportBatchCreateData batch, TorroVan.LowLevel.Connection connection)
		{
			TorroVan.Messages.MCode result = new TorroVan.Messages.MCode();
			// Built empty and returned as the same instance after CallSingle, so its contents are
			// whatever that call wrote into it.
			connection.CallSingle(false, "ImportBatch", "startCreate", new string[] {"batch"}, new System.Type[] {typeof(TorroVan.Messages.MImportBatchCreateData)}, new TorroVan.LowLevel.IMessage[] { batch } , result);
			return result;
		}

		/// <summary>
		/// Shares the MImportBatchSearchCriteria type and the "criteria" wire name with Search.
		/// </summary>
		public static TorroVan.Messages.MInteger Count(TorroVan.Messages.MImportBatchSearchCriteria criteria, TorroVan.LowLevel.Connection connection)
		{
			TorroVan.Messages.MInteger result = new TorroVan.Messages.MInteger();
			connection.CallSingle(false, "ImportBatch", "count", new string[] {"criteria"}, new System.Type[] {typeof(TorroVan.Messages.MImportBatchSearchCriteria)}, new TorroVan.LowLevel.IMessage[] { criteria } , result);
			return result;
		}

		public static IList<TorroVan.Messages.MImportBatchInfo> Search(TorroVan.Messages.MImportBatchSearchCriteria criteria, TorroVan.LowLevel.Connection connection)
		{
			// Returned even if CallList adds nothing, so an empty search yields an empty list, not
			// null.
			IList<TorroVan.Messages.MImportBatchInfo> result = new List<TorroVan.Messages.MImportBatchInfo>();
			connection.CallList(false, "ImportBatch", "search", new string[] {"criteria"}, new System.Type[] {typeof(TorroVan.Messages.MImportBatchSearchCriteria)}, new TorroVan.LowLevel.IMessage[] { criteria } , result);
			return result;
		}

		/// <summary>
		/// Returns MImportBatchFullInfo, a different message type from the MImportBatchInfo items
		/// that Search, Retry and Cancel produce.
		/// </summary>
		public static TorroVan.Messages.MImportBatchFullInfo Load(TorroVan.Messages.MCode id, TorroVan.LowLevel.Connection connection)
		{
			TorroVan.Messages.MImportBatchFullInfo result = new TorroVan.Messages.MImportBatchFullInfo();
			connection.CallSingle(false, "ImportBatch", "load", new string[] {"id"}, new System.Type[] {typeof(TorroVan.Messages.MCode)}, new TorroVan.LowLevel.IMessage[] { id } , result);
			return result;
		}

		public static void AddDocument(TorroVan.Messages.MCode tmpthisinstance, TorroVan.Messages.MImportBatchDocumentCreateData document, TorroVan.LowLevel.Connection connection)
		{
			// The batch code goes first as "objid" and the document data second as "document", in
			// the same position in all three arrays.
			connection.CallNone(true, "ImportBatch", "addDocument", new string[] {"objid", "document"}, new System.Type[] {typeof(TorroVan.Messages.MCode), typeof(TorroVan.Messages.MImportBatchDocumentCreateData)}, new TorroVan.LowLevel.IMessage[] { tmpthisinstance, document });
		}

		public static void CommitCreate(TorroVan.Messages.MCode tmpthisinstance, TorroVan.LowLevel.Connection connection)
		{
			// CommitCreate and RollbackCreate send identical arguments and differ only in the
			// operation string, so a typo in either string calls the other's remote operation.
			connection.CallNone(true, "ImportBatch", "commitCreate", new string[] {"objid"}, new System.Type[] {typeof(TorroVan.Messages.MCode)}, new TorroVan.LowLevel.IMessage[] { tmpthisinstance });
		}

		public static void RollbackCreate(TorroVan.Messages.MCode tmpthisinstance, TorroVan.LowLevel.Connection connection)
		{
			connection.CallNone(true, "ImportBatch", "rollbackCreate", new string[] {"objid"}, new System.Type[] {typeof(TorroVan.Messages.MCode)}, new TorroVan.LowLevel.IMessage[] { tmpthisinstance });
		}

		/// <summary>
		/// LoadDocument and LoadDocumentFullInfo take the same arguments under the same wire names;
		/// they differ only in operation string and result type.
		/// </summary>
		public static TorroVan.Messages.MImportBatchDocumentInfo LoadDocument(TorroVan.Messages.MCode tmpthisinstance, TorroVan.Messages.MString document, TorroVan.LowLevel.Connection connection)
		{
			TorroVan.Messages.MImportBatchDocumentInfo result = new TorroVan.Messages.MImportBatchDocumentInfo();
			connection.CallSingle(true, "ImportBatch", "loadDocument", new string[] {"objid", "document"}, new System.Type[] {typeof(TorroVan.Messages.MCode), typeof(TorroVan.Messages.MString)}, new TorroVan.LowLevel.IMessage[] { tmpthisinstance, document } , result);
			return result;
		}

		public static TorroVan.Messages.MImportBatchDocumentFullInfo LoadDocumentFullInfo(TorroVan.Messages.MCode tmpthisinstance, TorroVan.Messages.MString document, TorroVan.LowLevel.Connection connection)
		{
			TorroVan.Messages.MImportBatchDocumentFullInfo result = new TorroVan.Messages.MImportBatchDocumentFullInfo();
			connection.CallSingle(true, "ImportBatch", "loadDocumentFullInfo", new string[] {"objid", "document"}, new System.Type[] {typeof(TorroVan.Messages.MCode), typeof(TorroVan.Messages.MString)}, new TorroVan.LowLevel.IMessage[] { tmpthisinstance, document } , result);
			return result;
		}

		/// <summary>
		/// Returns a single MBinaryContent through CallSingle, with the log named by MString;
		/// Import.DownloadRunLog instead returns a list through CallList.
		/// </summary>
		public static TorroVan.Messages.MBinaryContent DownloadLog(TorroVan.Messages.MCode tmpthisinstance, TorroVan.Messages.MString log, TorroVan.LowLevel.Connection connection)
		{
			TorroVan.Messages.MBinaryContent result = new TorroVan.Messages.MBinaryContent();
			connection.CallSingle(true, "ImportBatch", "downloadLog", new string[] {"objid", "log"}, new System.Type[] {typeof(TorroVan.Messages.MCode), typeof(TorroVan.Messages.MString)}, new TorroVan.LowLevel.IMessage[] { tmpthisinstance, log } , result);
			return result;
		}

		public static void DeleteLog(TorroVan.Messages.MCode tmpthisinstance, TorroVan.Messages.MString log, TorroVan.LowLevel.Connection connection)
		{
			// Uses the same "log" wire name and MString type as DownloadLog, so a name read for
			// one can be passed to the other.
			connection.CallNone(true, "ImportBatch", "deleteLog", new string[] {"objid", "log"}, new System.Type[] {typeof(TorroVan.Messages.MCode), typeof(TorroVan.Messages.MString)}, new TorroVan.LowLevel.IMessage[] { tmpthisinstance, log });
		}

		public static void UpdateBatch(TorroVan.Messages.MCode tmpthisinstance, TorroVan.Messages.MImportBatchUpdateData data, TorroVan.LowLevel.Connection connection)
		{
			// The update payload is sent under the wire name "data", matching its C# parameter
			// name.
			connection.CallNone(true, "ImportBatch", "updateBatch", new string[] {"objid", "data"}, new System.Type[] {typeof(TorroVan.Messages.MCode), typeof(TorroVan.Messages.MImportBatchUpdateData)}, new TorroVan.LowLevel.IMessage[] { tmpthisinstance, data });
		}

		public static void UpdateDocument(TorroVan.Messages.MCode tmpthisinstance, TorroVan.Messages.MString document, TorroVan.Messages.MImportBatchDocumentUpdateData data, TorroVan.LowLevel.Connection connection)
		{
			// The three arguments must stay in the order "objid", "document", "data" in every
			// array, because each index pairs a name, a type and a value.
			connection.CallNone(true, "ImportBatch", "updateDocument", new string[] {"objid", "document", "data"}, new System.Type[] {typeof(TorroVan.Messages.MCode), typeof(TorroVan.Messages.MString), typeof(TorroVan.Messages.MImportBatchDocumentUpdateData)}, new TorroVan.LowLevel.IMessage[] { tmpthisinstance, document, data });
		}

		public static void DeleteDocument(TorroVan.Messages.MCode tmpthisinstance, TorroVan.Messages.MString document, TorroVan.LowLevel.Connection connection)
		{
			// Same two-argument shape as LoadDocument, with no result object passed to CallNone.
			connection.CallNone(true, "ImportBatch", "deleteDocument", new string[] {"objid", "document"}, new System.Type[] {typeof(TorroVan.Messages.MCode), typeof(TorroVan.Messages.MString)}, new TorroVan.LowLevel.IMessage[] { tmpthisinstance, document });
		}

		public static TorroVan.Messages.MImportBatchInfo Retry(TorroVan.Messages.MCode tmpthisinstance, TorroVan.LowLevel.Connection connection)
		{
			TorroVan.Messages.MImportBatchInfo result = new TorroVan.Messages.MImportBatchInfo();
			// Unlike Delete, Retry and Cancel go through CallSingle and return an MImportBatchInfo
			// built here and filled by that call.
			connection.CallSingle(true, "ImportBatch", "retry", new string[] {"objid"}, new System.Type[] {typeof(TorroVan.Messages.MCode)}, new TorroVan.LowLevel.IMessage[] { tmpthisinstance } , result);
			return result;
		}

		public static TorroVan.Messages.MImportBatchInfo Cancel(TorroVan.Messages.MCode tmpthisinstance, TorroVan.LowLevel.Connection connection)
		{
			TorroVan.Messages.MImportBatchInfo result = new TorroVan.Messages.MImportBatchInfo();
			connection.CallSingle(true, "ImportBatch", "cancel", new string[] {"objid"}, new System.Type[] {typeof(TorroVan.Messages.MCode)}, new TorroVan.LowLevel.IMessage[] { tmpthisinstance } , result);
			return result;
		}

		public static void Delete(TorroVan.Messages.MCode tmpthisinstance, TorroVan.LowLevel.Connection connection)
		{
			// Ends the class with the plain one-argument "objid" shape and no result.
			connection.CallNone(true, "ImportBatch", "delete", new string[] {"objid"}, new System.Type[] {typeof(TorroVan.Messages.MCode)}, new TorroVan.LowLevel.IMessage[] { tmpthisinstance });
		}
	}
}
