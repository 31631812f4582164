/*
 * Drives import batches through API.ImportBatch over one Connection. StartCreate returns an MCode,
 * and the methods that take @tmpthisinstance accept that code to add, commit or roll back
 * documents, update, retry, cancel or delete the batch. Documents inside a batch are named by an
 * MString rather than a code, and logs are named the same way. Every method appends the stored
 * connection and returns the API result unchanged.
 */
using System;
using System.Collections.Generic;
using TorroVan.LowLevel;
using TorroVan.Messages;

namespace TorroVan.Services.Proprietary
{
	internal class ImportBatchProprietaryService : IImportBatchService
	{
		#region Instance properties and methods
		
		/// <summary>
		/// Shared connection from the factory, passed last to each API.ImportBatch call.
		/// </summary>
		private Connection dcc;
		
		#endregion
		
		#region Constructor
		
		public ImportBatchProprietaryService(Connection dcc)
		{
			this.dcc = dcc;
		}
		
		#endregion
		#region Service methods
		
		// ------------ CRUD methods ------------
		
		public TorroVan.Messages.MCode StartCreate(TorroVan.Messages.MImportBatchCreateData @batch)
		{
			// Returns the batch code used as @tmpthisinstance by AddDocument, CommitCreate,
			// RollbackCreate and the other batch-level methods.
			return API.ImportBatch.StartCreate(@batch, dcc);
		}

		public TorroVan.Messages.MInteger Count(TorroVan.Messages.MImportBatchSearchCriteria @criteria)
		{
			return API.ImportBatch.Count(@criteria, dcc);
		}

		public IList<TorroVan.Messages.MImportBatchInfo> Search(TorroVan.Messages.MImportBatchSearchCriteria @criteria)
		{
			return API.ImportBatch.Search(@criteria, dcc);
		}

		/// <summary>
		/// Returns the full-info type, whereas Search returns the shorter MImportBatchInfo for each
		/// match.
		/// </summary>
		public TorroVan.Messages.MImportBatchFullInfo Load(TorroVan.Messages.MCode @id)
		{
			return API.ImportBatch.Load(@id, dcc);
		}

		public void AddDocument(TorroVan.Messages.MCode @tmpthisinstance, TorroVan.Messages.MImportBatchDocumentCreateData @document)
		{
			// Sends one document's create data into the batch named by @tmpthisinstance; it
			// returns nothing, so the document is later addressed by its MString name.
			API.ImportBatch.AddDocument(@tmpthisinstance, @document, dcc);
		}

		public void CommitCreate(TorroVan.Messages.MCode @tmpthisinstance)
		{
			API.ImportBatch.CommitCreate(@tmpthisinstance, dcc);
		}

		public void RollbackCreate(TorroVan.Messages.MCode @tmpthisinstance)
		{
			API.ImportBatch.RollbackCreate(@tmpthisinstance, dcc);
		}

		public TorroVan.Messages.MImportBatchDocumentInfo LoadDocument(TorroVan.Messages.MCode @tmpthisinstance, TorroVan.Messages.MString @document)
		{
			// LoadDocument and LoadDocumentFullInfo take the same batch code and document name and
			// differ only in the message type returned.
			return API.ImportBatch.LoadDocument(@tmpthisinstance, @document, dcc);
		}

		public TorroVan.Messages.MImportBatchDocumentFullInfo LoadDocumentFullInfo(TorroVan.Messages.MCode @tmpthisinstance, TorroVan.Messages.MString @document)
		{
			return API.ImportBatch.LoadDocumentFullInfo(@tmpthisinstance, @document, dcc);
		}

		public TorroVan.Messages.MBinaryContent DownloadLog(TorroVan.Messages.MCode @tmpthisinstance, TorroVan.Messages.MString @log)
		{
			// @log is a name within the batch; the returned MBinaryContent holds the downloaded
			// content, and DeleteLog uses the same pair of arguments.
			return API.ImportBatch.DownloadLog(@tmpthisinstance, @log, dcc);
		}

		public void DeleteLog(TorroVan.Messages.MCode @tmpthisinstance, TorroVan.Messages.MString @log)
		{
			API.ImportBatch.DeleteLog(@tmpthisinstance, @log, dcc);
		}
		
		public void UpdateBatch(TorroVan.Messages.MCode @tmpthisinstance, TorroVan.Messages.MImportBatchUpdateData @data)
		{
			API.ImportBatch.UpdateBatch(@tmpthisinstance, @data, dcc);
		}

		public void UpdateDocument(TorroVan.Messages.MCode @tmpthisinstance, TorroVan.Messages.MString @document, TorroVan.Messages.MImportBatchDocumentUpdateData @data)
		{
			// Needs the batch code, the document name and the new data, in that order.
			API.ImportBatch.UpdateDocument(@tmpthisinstance, @document, @data, dcc);
		}

		public void DeleteDocument(TorroVan.Messages.MCode @tmpthisinstance, TorroVan.Messages.MString @document)
		{
			API.ImportBatch.DeleteDocument(@tmpthisinstance, @document, dcc);
		}

		public TorroVan.Messages.MImportBatchInfo Retry(TorroVan.Messages.MCode @tmpthisinstance)
		{
			// Retry and Cancel return the batch info produced by the API call, unlike Delete,
			// which returns nothing.
			return API.ImportBatch.Retry(@tmpthisinstance, dcc);
		}

		public TorroVan.Messages.MImportBatchInfo Cancel(TorroVan.Messages.MCode @tmpthisinstance)
		{
			return API.ImportBatch.Cancel(@tmpthisinstance, dcc);
		}

		public void Delete(TorroVan.Messages.MCode @tmpthisinstance)
		{
			API.ImportBatch.Delete(@tmpthisinstance, dcc);
		}
		
		#endregion
	}
}
