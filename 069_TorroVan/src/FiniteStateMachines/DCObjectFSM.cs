/*
 * Models an object lifecycle: create starts it in Created, from which it can be updated, reserved,
 * logically deleted, deleted outright or sent into the LTA states. Each AddSimpleState call opens
 * a state and the AddTransition calls that follow list the events it accepts, so the order of
 * calls decides which state owns each transition. The LTASync pending states move on sync to
 * LTACreated, LTAReplaced or LTADeleted, and endLTA from LTASynced, LTAReplaced, LTADeleted or
 * LTACreated leads to LTAExpired.
 */
using System;

namespace TorroVan.FiniteStateMachines
{
	public class DCObjectFSM : FSM
	{
		// State
		public static readonly String STATE_CREATED = "Created";
		public static readonly String STATE_DELETED = "Deleted";
		public static readonly String STATE_RESERVED = "Reserved";
		public static readonly String STATE_LTATRANSFERING = "LTATransfering";
		public static readonly String STATE_LTARESTORING = "LTARestoring";
		public static readonly String STATE_LTASYNCED = "LTASynced";
		public static readonly String STATE_LTAUNSYNCED = "LTAUnSynced";
		public static readonly String STATE_LTASYNCUPDATED = "LTASyncUpdated";
		public static readonly String STATE_LTASYNCREPLACED = "LTASyncReplaced";
		public static readonly String STATE_LTAREPLACED = "LTAReplaced";
		public static readonly String STATE_LTASYNCREPLACEMENT = "LTASyncReplacement";
		public static readonly String STATE_LTASYNCDELETED = "LTASyncDeleted";
		public static readonly String STATE_LTADELETED = "LTADeleted";
		public static readonly String STATE_LTASYNCCREATED = "LTASyncCreated";
		public static readonly String STATE_LTACREATED = "LTACreated";
		public static readonly String STATE_LTAEXPIRED = "LTAExpired";
		public static readonly String STATE_SYSTEM = "System";
		// Event
		public static readonly String EVENT_CREATE = "create";
		public static readonly String EVENT_UPDATE = "update";
		public static readonly String EVENT_LOGICALDELETE = "logicalDelete";
		public static readonly String EVENT_RESERVE = "reserve";

		public static readonly String EVENT_ASKLTATRANSFER = "askLTATransfer";
		public static readonly String EVENT_CREATELTA = "createLTA";
		public static readonly String EVENT_REPLACEMENTLTA = "replacementLTA";
		public static readonly String EVENT_DELETE = "delete";
		public static readonly String EVENT_LOGICALUNDELETE = "logicalUndelete";
		public static readonly String EVENT_UNRESERVE = "unreserve";
		public static readonly String EVENT_SYNC = "sync";
		public static readonly String EVENT_SYNCERROR = "syncError";
		public static readonly String EVENT_ENDLTA = "endLTA";
		public static readonly String EVENT_ASKLTARESTORE = "askLTARestore";
		public static readonly String EVENT_REVERT = "revert";
		public static readonly String EVENT_REPLACE = "replace";

		public DCObjectFSM()
			: base()
		{
			FSMContext context = Start();

			// 0

			AddTransition(context, EVENT_CREATE, STATE_CREATED);

			// 1

			AddSimpleState(context, STATE_CREATED);
			AddTransition(context, EVENT_UPDATE, STATE_CREATED);
			AddTransition(context, EVENT_LOGICALDELETE, STATE_DELETED);
			AddTransition(context, EVENT_RESERVE, STATE_RESERVED);
			// Three ways into the LTA states: askLTATransfer waits for a sync result, while
			// createLTA and replacementLTA enter pending states that settle in LTACreated on sync.
			AddTransition(context, EVENT_ASKLTATRANSFER, STATE_LTATRANSFERING);
			AddTransition(context, EVENT_CREATELTA, STATE_LTASYNCCREATED);
			AddTransition(context, EVENT_REPLACEMENTLTA, STATE_LTASYNCREPLACEMENT);
			// delete yields a null next state, removing the object from every state, while
			// logicalDelete keeps it in Deleted, from which logicalUndelete restores Created.
			AddTransition(context, EVENT_DELETE, null);

			// 2

			AddSimpleState(context, STATE_DELETED);
			AddTransition(context, EVENT_LOGICALUNDELETE, STATE_CREATED);
			AddTransition(context, EVENT_DELETE, null);

			// 3

			AddSimpleState(context, STATE_RESERVED);
			AddTransition(context, EVENT_UPDATE, STATE_RESERVED);
			// unreserve returns to Created; Reserved has no LTA events, so the object must leave
			// Reserved before entering the LTA states.
			AddTransition(context, EVENT_UNRESERVE, STATE_CREATED);
			AddTransition(context, EVENT_LOGICALDELETE, STATE_DELETED);
			AddTransition(context, EVENT_DELETE, null);

			// 4

			AddSimpleState(context, STATE_LTATRANSFERING);
			// LTATransfering and LTARestoring accept only the sync outcome: sync to LTASynced,
			// syncError to LTAUnSynced.
			AddTransition(context, EVENT_SYNC, STATE_LTASYNCED);
			AddTransition(context, EVENT_SYNCERROR, STATE_LTAUNSYNCED);

			// 5

			AddSimpleState(context, STATE_LTARESTORING);
			AddTransition(context, EVENT_SYNC, STATE_LTASYNCED);
			AddTransition(context, EVENT_SYNCERROR, STATE_LTAUNSYNCED);

			// 6

			AddSimpleState(context, STATE_LTASYNCED);
			AddTransition(context, EVENT_ENDLTA, STATE_LTAEXPIRED);
			AddTransition(context, EVENT_ASKLTARESTORE, STATE_LTARESTORING);

			// 7

			AddTransition(context, EVENT_UPDATE, STATE_LTAUNSYNCED);

			// The update transition added just before this call still belongs to LTASynced,
			// because LastState only changes here; so update from LTASynced moves to LTAUnSynced.
			AddSimpleState(context, STATE_LTAUNSYNCED);
			AddTransition(context, EVENT_UPDATE, STATE_LTAUNSYNCED);
			AddTransition(context, EVENT_ASKLTARESTORE, STATE_LTARESTORING);
			AddTransition(context, EVENT_ASKLTATRANSFER, STATE_LTATRANSFERING);
			// revert returns to LTASynced directly, while askLTATransfer goes through
			// LTATransfering again.
			AddTransition(context, EVENT_REVERT, STATE_LTASYNCED);

			// 8

			AddSimpleState(context, STATE_LTASYNCUPDATED);
			AddTransition(context, EVENT_UPDATE, STATE_LTASYNCUPDATED);
			// sync here leads back to LTACreated, so an update on LTACreated cycles through
			// LTASyncUpdated and returns to LTACreated on sync.
			AddTransition(context, EVENT_SYNC, STATE_LTACREATED);

			// 9

			AddSimpleState(context, STATE_LTASYNCREPLACED);
			// revert returns to LTACreated; sync settles in LTAReplaced, whose only event is
			// endLTA.
			AddTransition(context, EVENT_REVERT, STATE_LTACREATED);
			AddTransition(context, EVENT_SYNC, STATE_LTAREPLACED);

			// 10

			AddSimpleState(context, STATE_LTAREPLACED);
			AddTransition(context, EVENT_ENDLTA, STATE_LTAEXPIRED);

			// 11

			AddSimpleState(context, STATE_LTASYNCREPLACEMENT);
			AddTransition(context, EVENT_UPDATE, STATE_LTASYNCREPLACEMENT);
			AddTransition(context, EVENT_SYNC, STATE_LTACREATED);
			AddTransition(context, EVENT_DELETE, null);
			// Unlike LTACreated, this pending state accepts delete, and its logicalDelete goes to
			// plain Deleted rather than LTASyncDeleted.
			AddTransition(context, EVENT_LOGICALDELETE, STATE_DELETED);

			// 12

			AddSimpleState(context, STATE_LTASYNCDELETED);
			// logicalUndelete before sync returns to LTACreated; sync settles in LTADeleted.
			AddTransition(context, EVENT_LOGICALUNDELETE, STATE_LTACREATED);
			AddTransition(context, EVENT_SYNC, STATE_LTADELETED);

			// 13

			AddSimpleState(context, STATE_LTADELETED);
			AddTransition(context, EVENT_ENDLTA, STATE_LTAEXPIRED);

			// 14

			AddSimpleState(context, STATE_LTASYNCCREATED);
			AddTransition(context, EVENT_UPDATE, STATE_LTASYNCCREATED);
			AddTransition(context, EVENT_SYNC, STATE_LTACREATED);
			AddTransition(context, EVENT_DELETE, null);
			AddTransition(context, EVENT_LOGICALDELETE, STATE_DELETED);

			// 15

			AddSimpleState(context, STATE_LTACREATED);
			AddTransition(context, EVENT_UPDATE, STATE_LTASYNCUPDATED);
			AddTransition(context, EVENT_ENDLTA, STATE_LTAEXPIRED);
			AddTransition(context, EVENT_REPLACE, STATE_LTASYNCREPLACED);
			AddTransition(context, EVENT_REPLACEMENTLTA, STATE_LTASYNCREPLACEMENT);
			// logicalDelete from LTACreated goes through LTASyncDeleted, whereas from Created it
			// goes straight to Deleted.
			AddTransition(context, EVENT_LOGICALDELETE, STATE_LTASYNCDELETED);


			// 16

			AddSimpleState(context, STATE_LTAEXPIRED);
			// Among the LTA states, delete is accepted only here, in LTASyncReplacement and in
			// LTASyncCreated.
			AddTransition(context, EVENT_DELETE, null);
			AddTransition(context, EVENT_LOGICALDELETE, STATE_LTASYNCDELETED);

			// Finally add the system sate that prevents any state changes

			AddSimpleState(context, STATE_SYSTEM);
		}
	}
}
