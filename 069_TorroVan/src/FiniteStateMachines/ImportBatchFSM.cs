/*
 * Tracks an import batch: startCreate opens it in Creating, where documents are added until
 * commitCreate moves it to Waiting or rollbackCreate or cancel leave it Incomplete. From Waiting,
 * startImport leads to Importing, which ends in Imported, InError or Cancelled. Cancelled, InError
 * and Incomplete accept edits that keep their state and retry back to Waiting; delete, giving a
 * null next state, is accepted everywhere except Importing.
 */
using System;

namespace TorroVan.FiniteStateMachines
{
	public class ImportBatchFSM : FSM
	{
		public static readonly String STATE_CREATING = "Creating";
		public static readonly String STATE_WAITING = "Waiting";
		public static readonly String STATE_IMPORTING = "Importing";
		public static readonly String STATE_IMPORTED = "Imported";
		public static readonly String STATE_CANCELLED = "Cancelled";
		public static readonly String STATE_INERROR = "InError";
		public static readonly String STATE_INCOMPLETE = "Incomplete";

		public static readonly String EVENT_STARTCREATE = "startCreate";
		public static readonly String EVENT_ADDDOCUMENT = "addDocument";
		public static readonly String EVENT_UPDATEBATCH = "updateBatch";
		public static readonly String EVENT_COMMITCREATE = "commitCreate";
		public static readonly String EVENT_ROLLBACKCREATE = "rollbackCreate";
		public static readonly String EVENT_CANCEL = "cancel";
		public static readonly String EVENT_DELETE = "delete";
		public static readonly String EVENT_LOADDOCUMENT = "loadDocument";
		public static readonly String EVENT_UPDATEDOCUMENT = "updateDocument";
		public static readonly String EVENT_DELETEDOCUMENT = "deleteDocument";
		public static readonly String EVENT_DELETELOG = "deleteLog";
		public static readonly String EVENT_STARTIMPORT = "startImport";
		public static readonly String EVENT_FINISHIMPORT = "finishImport";
		public static readonly String EVENT_FAILIMPORT = "failImport";
		public static readonly String EVENT_RETRY = "retry";

		public ImportBatchFSM()
			: base()
		{
			FSMContext context = Start();

			AddTransition(context, EVENT_STARTCREATE, STATE_CREATING);

			AddSimpleState(context, STATE_CREATING);
			// addDocument is accepted only in Creating; once committed, Waiting takes loadDocument
			// instead.
			AddTransition(context, EVENT_ADDDOCUMENT, STATE_CREATING);
			AddTransition(context, EVENT_UPDATEBATCH, STATE_CREATING);
			AddTransition(context, EVENT_COMMITCREATE, STATE_WAITING);
			AddTransition(context, EVENT_ROLLBACKCREATE, STATE_INCOMPLETE);
			AddTransition(context, EVENT_CANCEL, STATE_INCOMPLETE);
			AddTransition(context, EVENT_DELETE, null);

			AddSimpleState(context, STATE_WAITING);
			// The document, batch and log events in Waiting all loop back to Waiting, so the batch
			// can change before startImport.
			AddTransition(context, EVENT_LOADDOCUMENT, STATE_WAITING);
			AddTransition(context, EVENT_UPDATEBATCH, STATE_WAITING);
			AddTransition(context, EVENT_UPDATEDOCUMENT, STATE_WAITING);
			AddTransition(context, EVENT_DELETEDOCUMENT, STATE_WAITING);
			AddTransition(context, EVENT_DELETELOG, STATE_WAITING);
			// startImport is accepted only from Waiting, so a batch in Cancelled, InError or
			// Incomplete must retry first.
			AddTransition(context, EVENT_STARTIMPORT, STATE_IMPORTING);
			AddTransition(context, EVENT_CANCEL, STATE_CANCELLED);
			AddTransition(context, EVENT_DELETE, null);

			// Importing accepts only its three outcome events; delete, edits and retry here throw
			// FSMException.
			AddSimpleState(context, STATE_IMPORTING);
			AddTransition(context, EVENT_FINISHIMPORT, STATE_IMPORTED);
			AddTransition(context, EVENT_FAILIMPORT, STATE_INERROR);
			AddTransition(context, EVENT_CANCEL, STATE_CANCELLED);

			// Imported accepts delete alone; retry and edits are not available once in this state.
			AddSimpleState(context, STATE_IMPORTED);
			AddTransition(context, EVENT_DELETE, null);

			AddSimpleState(context, STATE_CANCELLED);
			AddTransition(context, EVENT_UPDATEBATCH, STATE_CANCELLED);
			AddTransition(context, EVENT_UPDATEDOCUMENT, STATE_CANCELLED);
			AddTransition(context, EVENT_DELETEDOCUMENT, STATE_CANCELLED);
			AddTransition(context, EVENT_DELETELOG, STATE_CANCELLED);
			// retry sends a cancelled batch back to Waiting, not Importing, so startImport must be
			// fired again.
			AddTransition(context, EVENT_RETRY, STATE_WAITING);
			AddTransition(context, EVENT_DELETE, null);

			AddSimpleState(context, STATE_INERROR);
			AddTransition(context, EVENT_UPDATEBATCH, STATE_INERROR);
			AddTransition(context, EVENT_UPDATEDOCUMENT, STATE_INERROR);
			AddTransition(context, EVENT_DELETEDOCUMENT, STATE_INERROR);
			AddTransition(context, EVENT_DELETELOG, STATE_INERROR);
			AddTransition(context, EVENT_RETRY, STATE_WAITING);
			AddTransition(context, EVENT_DELETE, null);

			// Incomplete is entered only from Creating, by rollbackCreate or cancel; retry takes
			// it to Waiting without passing commitCreate.
			AddSimpleState(context, STATE_INCOMPLETE);
			AddTransition(context, EVENT_UPDATEBATCH, STATE_INCOMPLETE);
			AddTransition(context, EVENT_UPDATEDOCUMENT, STATE_INCOMPLETE);
			AddTransition(context, EVENT_DELETEDOCUMENT, STATE_INCOMPLETE);
			AddTransition(context, EVENT_DELETELOG, STATE_INCOMPLETE);
			AddTransition(context, EVENT_RETRY, STATE_WAITING);
			AddTransition(context, EVENT_DELETE, null);
		}
	}
}
