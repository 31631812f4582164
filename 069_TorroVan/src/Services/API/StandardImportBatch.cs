using System.Collections.Generic;
using System.Net.Http;
using Newtonsoft.Json;
using TorroVan.LowLevel;
using TorroVan.Messages;
using TorroVan.Types;

namespace TorroVan.Services.API
{
	/// <summary>
	/// Static wrapper over staged import batches. The routes nest batch, then unit, then document,
	/// then page, so every call needs the codes of all its parents, in that same order.
	/// </summary>
	public class
	StandardImportBatch
	{
		#region #================= Interface

		private StandardImportBatch(){}

		/// <summary>
		/// Creates the batch and returns its code. That code is the first route value in every
		/// later unit, document and page call.
		/// </summary>
		public static MCode
		StartCreateBatch(
			MSIBatchCreateData batch_, //!< [in] information needed to create a new batch
			Connection connection_ //!< [in] connection data
		)
		{
			return connection_.SendPost<MCode>(
				"/database/code({database})/standardimportbatch",
				new string[]{},
				new IMessage[]{},
				batch_);
		}

		public static MInteger
		CountBatch(
			MSIBatchSearchCriteria criteria_, //!< [in] search criteria to filter the returned results
			Connection connection_ //!< [in] connection data
		)
		{
			// Uses the same route as SearchBatchShortInfo; the "count" format returns only the
			// number of matching batches.
			return connection_.SendGet<MInteger>(
				"/database/code({database})/standardimportbatch",
				new string[]{},
				new IMessage[]{},
				new string[]{"format", "criteria"},
				new IMessage[]{new MCode("count"), criteria_});
		}

		public static IList<MSIBatchShortInfo>
		SearchBatchShortInfo(
			MSIBatchSearchCriteria criteria_, //!< [in] search criteria to filter the returned results
			Connection connection_ //!< [in] connection data
		)
		{
			return connection_.SendGet<IList<MSIBatchShortInfo>>(
				"/database/code({database})/standardimportbatch",
				new string[]{},
				new IMessage[]{},
				new string[]{"format", "criteria"},
				new IMessage[]{new MCode("shortinfo"), criteria_});
		}

		public static MSIBatchShortInfo
		LoadBatchShortInfo(
			MCode batch_, //!< [in] unique code of the batch
			Connection connection_ //!< [in] connection data
		)
		{
			// Loads one batch. Format "shortinfo" returns the lighter record; LoadBatchInfo below
			// uses "info" on the same route.
			return connection_.SendGet<MSIBatchShortInfo>(
				"/database/code({database})/standardimportbatch/code({batch})",
				new string[]{"batch"},
				new IMessage[]{batch_},
				new string[]{"format"},
				new IMessage[]{new MCode("shortinfo")});
		}

		public static MSIBatchInfo
		LoadBatchInfo(
			MCode batch_, //!< [in] unique code of the batch
			Connection connection_ //!< [in] connection data
		)
		{
			return connection_.SendGet<MSIBatchInfo>(
				"/database/code({database})/standardimportbatch/code({batch})",
				new string[]{"batch"},
				new IMessage[]{batch_},
				new string[]{"format"},
				new IMessage[]{new MCode("info")});
		}

		public static void
		UpdateBatch(
			MCode standardimportbatch_, //!< [in] unique code of the batch
			MSIBatchUpdateData data_, //!< [in] information needed to update the batch
			Connection connection_ //!< [in] connection data
		)
		{
			// Here the route placeholder is {standardimportbatch}, not {batch}, so the names array
			// must match this route's own spelling.
			connection_.SendPost<object>(
				"/database/code({database})/standardimportbatch/code({standardimportbatch})",
				new string[]{"standardimportbatch"},
				new IMessage[]{standardimportbatch_},
				data_);
		}

		public static void
		CommitBatch(
			MCode standardimportbatch_, //!< [in] unique code of the batch
			Connection connection_ //!< [in] connection data
		)
		{
			// This call and the ones through CancelBatch post no body. Each is a state change
			// picked by the last route segment: commit, processing, processed, processfail,
			// rollback, retry, cancel. Which transitions are allowed is decided by the server.
			connection_.SendPost<object>(
				"/database/code({database})/standardimportbatch/code({standardimportbatch})/commit",
				new string[]{"standardimportbatch"},
				new IMessage[]{standardimportbatch_},
				null);
		}

		public static void
		StartBatchProcessing(
			MCode standardimportbatch_, //!< [in] unique code of the batch
			Connection connection_ //!< [in] connection data
		)
		{
			connection_.SendPost<object>(
				"/database/code({database})/standardimportbatch/code({standardimportbatch})/processing",
				new string[]{"standardimportbatch"},
				new IMessage[]{standardimportbatch_},
				null);
		}

		public static void
		FinishBatchProcessing(
			MCode standardimportbatch_, //!< [in] unique code of the batch
			Connection connection_ //!< [in] connection data
		)
		{
			connection_.SendPost<object>(
				"/database/code({database})/standardimportbatch/code({standardimportbatch})/processed",
				new string[]{"standardimportbatch"},
				new IMessage[]{standardimportbatch_},
				null);
		}

		public static void
		FailBatchProcessing(
			MCode standardimportbatch_, //!< [in] unique code of the batch
			Connection connection_ //!< [in] connection data
		)
		{
			connection_.SendPost<object>(
				"/database/code({database})/standardimportbatch/code({standardimportbatch})/processfail",
				new string[]{"standardimportbatch"},
				new IMessage[]{standardimportbatch_},
				null);
		}

		public static void
		RollbackBatch(
			MCode standardimportbatch_, //!< [in] unique code of the batch
			Connection connection_ //!< [in] connection data
		)
		{
			connection_.SendPost<object>(
				"/database/code({database})/standardimportbatch/code({standardimportbatch})/rollback",
				new string[]{"standardimportbatch"},
				new IMessage[]{standardimportbatch_},
				null);
		}

		public static void
		RetryBatch(
			MCode standardimportbatch_, //!< [in] unique code of the batch
			Connection connection_ //!< [in] connection data
		)
		{
			connection_.SendPost<object>(
				"/database/code({database})/standardimportbatch/code({standardimportbatch})/retry",
				new string[]{"standardimportbatch"},
				new IMessage[]{standardimportbatch_},
				null);
		}

		public static void
		CancelBatch(
			MCode standardimportbatch_, //!< [in] unique code of the batch
			Connection connection_ //!< [in] connection data
		)
		{
			connection_.SendPost<object>(
				"/database/code({database})/standardimportbatch/code({standardimportbatch})/cancel",
				new string[]{"standardimportbatch"},
				new IMessage[]{standardimportbatch_},
				null);
		}

		public static void
		DeleteBatch(
			MCode standardimportbatch_, //!< [in] unique code of the batch
			Connection connection_ //!< [in] connection data
		)
		{
			connection_.SendDelete<object>(
				"/database/code({database})/standardimportbatch/code({standardimportbatch})",
				new string[]{"standardimportbatch"},
				new IMessage[]{standardimportbatch_});
		}

		public static MCode
		AddUnit(
			MCode standardimportbatch_, //!< [in] unique code of the batch
			MSIUnitCreateData unit_, //!< [in] information needed to create a new unit
			Connection connection_ //!< [in] connection data
		)
		{
			// The unit is created inside the given batch; the returned unit code is needed with
			// the batch code for every call on the unit.
			return connection_.SendPost<MCode>(
				"/database/code({database})/standardimportbatch/code({standardimportbatch})/unit",
				new string[]{"standardimportbatch"},
				new IMessage[]{standardimportbatch_},
				unit_);
		}

		public static MSIUnitShortInfo
		LoadUnitShortInfo(
			MCode standardimportbatch_, //!< [in] unique code of the batch
			MCode unit_, //!< [in] unique code of the batch unit
			Connection connection_ //!< [in] connection data
		)
		{
			return connection_.SendGet<MSIUnitShortInfo>(
				"/database/code({database})/standardimportbatch/code({standardimportbatch})/unit/code({unit})",
				new string[]{"standardimportbatch","unit"},
				new IMessage[]{standardimportbatch_,unit_},
				new string[]{"format"},
				new IMessage[]{new MCode("shortinfo")});
		}

		public static MSIUnitInfo
		LoadUnitInfo(
			MCode standardimportbatch_, //!< [in] unique code of the batch
			MCode unit_, //!< [in] unique code of the batch unit
			Connection connection_ //!< [in] connection data
		)
		{
			return connection_.SendGet<MSIUnitInfo>(
				"/database/code({database})/standardimportbatch/code({standardimportbatch})/unit/code({unit})",
				new string[]{"standardimportbatch","unit"},
				new IMessage[]{standardimportbatch_,unit_},
				new string[]{"format"},
				new IMessage[]{new MCode("info")});
		}

		public static void
		UpdateUnit(
			MCode standardimportbatch_, //!< [in] unique code of the batch
			MCode unit_, //!< [in] unique code of the batch unit
			MSIUnitUpdateData data_, //!< [in] information needed to update the batch unit
			Connection connection_ //!< [in] connection data
		)
		{
			connection_.SendPost<object>(
				"/database/code({database})/standardimportbatch/code({standardimportbatch})/unit/code({unit})",
				new string[]{"standardimportbatch","unit"},
				new IMessage[]{standardimportbatch_,unit_},
				data_);
		}

		public static void
		DeleteUnit(
			MCode standardimportbatch_, //!< [in] unique code of the batch
			MCode unit_, //!< [in] unique code of the batch unit
			Connection connection_ //!< [in] connection data
		)
		{
			connection_.SendDelete<object>(
				"/database/code({database})/standardimportbatch/code({standardimportbatch})/unit/code({unit})",
				new string[]{"standardimportbatch","unit"},
				new IMessage[]{standardimportbatch_,unit_});
		}

		public static MCode
		AddDocument(
			MCode standardimportbatch_, //!< [in] unique code of the batch
			MCode unit_, //!< [in] unique code of the batch unit
			MSIDocumentCreateData document_, //!< [in] information needed to create a new document
			Connection connection_ //!< [in] connection data
		)
		{
			// The document hangs under both the batch and the unit, so both codes are needed to
			// add it and to address it later.
			return connection_.SendPost<MCode>(
				"/database/code({database})/standardimportbatch/code({standardimportbatch})/unit/code({unit})/document",
				new string[]{"standardimportbatch","unit"},
				new IMessage[]{standardimportbatch_,unit_},
				document_);
		}

		public static MSIDocumentShortInfo
		LoadDocumentShortInfo(
			MCode standardimportbatch_, //!< [in] unique code of the batch
			MCode unit_, //!< [in] unique code of the batch unit
			MCode document_, //!< [in] unique code of the batch unit document
			Connection connection_ //!< [in] connection data
		)
		{
			return connection_.SendGet<MSIDocumentShortInfo>(
				"/database/code({database})/standardimportbatch/code({standardimportbatch})/unit/code({unit})/document/code({document})",
				new string[]{"standardimportbatch","unit","document"},
				new IMessage[]{standardimportbatch_,unit_,document_},
				new string[]{"format"},
				new IMessage[]{new MCode("shortinfo")});
		}

		public static MSIDocumentInfo
		LoadDocumentInfo(
			MCode standardimportbatch_, //!< [in] unique code of the batch
			MCode unit_, //!< [in] unique code of the batch unit
			MCode document_, //!< [in] unique code of the batch unit document
			Connection connection_ //!< [in] connection data
		)
		{
			return connection_.SendGet<MSIDocumentInfo>(
				"/database/code({database})/standardimportbatch/code({standardimportbatch})/unit/code({unit})/document/code({document})",
				new string[]{"standardimportbatch","unit","document"},
				new IMessage[]{standardimportbatch_,unit_,document_},
				new string[]{"format"},
				new IMessage[]{new MCode("info")});
		}

		public static void
		UploadDocument(
			MCode standardimportbatch_, //!< [in] unique code of the batch
			MCode unit_, //!< [in] unique code of the batch unit
			MCode document_, //!< [in] unique code of the batch unit document
			BinaryData inputFile_, //!< [in] file to upload
			Connection connection_ //!< [in] connection data
		)
		{
			// Sends the file contents with a PUT to the "/file" sub-route; the document's metadata
			// is changed through UpdateDocument instead.
			connection_.SendPutFile<object>(
				"/database/code({database})/standardimportbatch/code({standardimportbatch})/unit/code({unit})/document/code({document})/file",
				new string[]{"standardimportbatch","unit","document"},
				new IMessage[]{standardimportbatch_,unit_,document_},
				inputFile_);
		}

		public static BinaryData
		DownloadDocument(
			MCode standardimportbatch_, //!< [in] unique code of the batch
			MCode unit_, //!< [in] unique code of the batch unit
			MCode document_, //!< [in] unique code of the batch unit document
			Connection connection_ //!< [in] connection data
		)
		{
			// Same "/file" sub-route as the upload, read with a GET; the response is returned as
			// BinaryData rather than a message.
			return connection_.SendGet<BinaryData>(
				"/database/code({database})/standardimportbatch/code({standardimportbatch})/unit/code({unit})/document/code({document})/file",
				new string[]{"standardimportbatch","unit","document"},
				new IMessage[]{standardimportbatch_,unit_,document_},
				new string[]{},
				new IMessage[]{});
		}

		public static void
		UpdateDocument(
			MCode standardimportbatch_, //!< [in] unique code of the batch
			MCode unit_, //!< [in] unique code of the batch unit
			MCode document_, //!< [in] unique code of the batch unit document
			MSIDocumentUpdateData data_, //!< [in] information needed to update the batch unit
			Connection connection_ //!< [in] connection data
		)
		{
			connection_.SendPost<object>(
				"/database/code({database})/standardimportbatch/code({standardimportbatch})/unit/code({unit})/document/code({document})",
				new string[]{"standardimportbatch","unit","document"},
				new IMessage[]{standardimportbatch_,unit_,document_},
				data_);
		}

		public static void
		DeleteDocument(
			MCode standardimportbatch_, //!< [in] unique code of the batch
			MCode unit_, //!< [in] unique code of the batch unit
			MCode document_, //!< [in] unique code of the batch unit document
			Connection connection_ //!< [in] connection data
		)
		{
			connection_.SendDelete<object>(
				"/database/code({database})/standardimportbatch/code({standardimportbatch})/unit/code({unit})/document/code({document})",
				new string[]{"standardimportbatch","unit","document"},
				new IMessage[]{standardimportbatch_,unit_,document_});
		}

		public static MCode
		AddPage(
			MCode standardimportbatch_, //!< [in] unique code of the batch
			MCode unit_, //!< [in] unique code of the batch unit
			MCode document_, //!< [in] unique code of the batch unit document
			MSIPageCreateData page_, //!< [in] information needed to create a new page
			Connection connection_ //!< [in] connection data
		)
		{
			// The page is created under the document; the returned code is the fourth route value
			// for the page calls that follow.
			return connection_.SendPost<MCode>(
				"/database/code({database})/standardimportbatch/code({standardimportbatch})/unit/code({unit})/document/code({document})/page",
				new string[]{"standardimportbatch","unit","document"},
				new IMessage[]{standardimportbatch_,unit_,document_},
				page_);
		}

		public static MSIPageShortInfo
		LoadPageShortInfo(
			MCode standardimportbatch_, //!< [in] unique code of the batch
			MCode unit_, //!< [in] unique code of the batch unit
			MCode document_, //!< [in] unique code of the batch unit document
			MCode page_, //!< [in] unique code of the batch unit document page
			Connection connection_ //!< [in] connection data
		)
		{
			return connection_.SendGet<MSIPageShortInfo>(
				"/database/code({database})/standardimportbatch/code({standardimportbatch})/unit/code({unit})/document/code({document})/page/code({page})",
				new string[]{"standardimportbatch","unit","document","page"},
				new IMessage[]{standardimportbatch_,unit_,document_,page_},
				new string[]{"format"},
				new IMessage[]{new MCode("shortinfo")});
		}

		public static MSIPageInfo
		LoadPageInfo(
			MCode standardimportbatch_, //!< [in] unique code of the batch
			MCode unit_, //!< [in] unique code of the batch unit
			MCode document_, //!< [in] unique code of the batch unit document
			MCode page_, //!< [in] unique code of the batch unit document page
			Connection connection_ //!< [in] connection data
		)
		{
			return connection_.SendGet<MSIPageInfo>(
				"/database/code({database})/standardimportbatch/code({standardimportbatch})/unit/code({unit})/document/code({document})/page/code({page})",
				new string[]{"standardimportbatch","unit","document","page"},
				new IMessage[]{standardimportbatch_,unit_,document_,page_},
				new string[]{"format"},
				new IMessage[]{new MCode("info")});
		}

		public static void
		UploadPage(
			MCode standardimportbatch_, //!< [in] unique code of the batch
			MCode unit_, //!< [in] unique code of the batch unit
			MCode document_, //!< [in] unique code of the batch unit document
			MCode page_, //!< [in] unique code of the batch unit document page
			BinaryData inputFile_, //!< [in] file to update
			Connection connection_ //!< [in] connection data
		)
		{
			// Replaces the page file with a PUT on the page's "/file" sub-route.
			connection_.SendPutFile<object>(
				"/database/code({database})/standardimportbatch/code({standardimportbatch})/unit/code({unit})/document/code({document})/page/code({page})/file",
				new string[]{"standardimportbatch","unit","document","page"},
				new IMessage[]{standardimportbatch_,unit_,document_,page_},
				inputFile_);
		}

		public static BinaryData
		DownloadPage(
			MCode standardimportbatch_, //!< [in] unique code of the batch
			MCode unit_, //!< [in] unique code of the batch unit
			MCode document_, //!< [in] unique code of the batch unit document
			MCode page_, //!< [in] unique code of the batch unit document page
			Connection connection_ //!< [in] connection data
		)
		{
			return connection_.SendGet<BinaryData>(
				"/database/code({database})/standardimportbatch/code({standardimportbatch})/unit/code({unit})/document/code({document})/page/code({page})/file",
				new string[]{"standardimportbatch","unit","document","page"},
				new IMessage[]{standardimportbatch_,unit_,document_,page_},
				new string[]{},
				new IMessage[]{});
		}

		public static void
		UpdatePage(
			MCode standardimportbatch_, //!< [in] unique code of the batch
			MCode unit_, //!< [in] unique code of the batch unit
			MCode document_, //!< [in] unique code of the batch unit document
			MCode page_, //!< [in] unique code of the batch unit document page
			MSIPageUpdateData data_, //!< [in] information needed to update the batch unit
			Connection connection_ //!< [in] connection data
		)
		{
			connection_.SendPost<object>(
				"/database/code({database})/standardimportbatch/code({standardimportbatch})/unit/code({unit})/document/code({document})/page/code({page})",
				new string[]{"standardimportbatch","unit","document","page"},
				new IMessage[]{standardimportbatch_,unit_,document_,page_},
				data_);
		}

		public static void
		DeletePage(
			MCode standardimportbatch_, //!< [in] unique code of the batch
			MCode unit_, //!< [in] unique code of the batch unit
			MCode document_, //!< [in] unique code of the batch unit document
			MCode page_, //!< [in] unique code of the batch unit document page
			Connection connection_ //!< [in] connection data
		)
		{
			connection_.SendDelete<object>(
				"/database/code({database})/standardimportbatch/code({standardimportbatch})/unit/code({unit})/document/code({document})/page/code({page})",
				new string[]{"standardimportbatch","unit","document","page"},
				new IMessage[]{standardimportbatch_,unit_,document_,page_});
		}

		#endregion
	}
}
