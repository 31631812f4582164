/*
 * Tracks a barcode from creation to an outcome: create puts it in Waiting, which can expire, be
 * deleted or move to Reconciliation, and Expired accepts the same reconciliation and delete
 * events. Reconciliation then ends in one of five outcome states, Unknown, Uploaded, Imported,
 * Error or Duplicata, none of which accept any further event.
 */
using System;

namespace TorroVan.FiniteStateMachines
{
	public class BarcodeFSM : FSM
	{
		public static readonly String STATE_WAITING = "Waiting";
		public static readonly String STATE_RECONCILIATION = "Reconciliation";
		public static readonly String STATE_EXPIRED = "Expired";
		public static readonly String STATE_IMPORTED = "Imported";
		public static readonly String STATE_UPLOADED = "Uploaded";
		public static readonly String STATE_DUPLICATA = "Duplicata";
		public static readonly String STATE_UNKNOWN = "Unknown";
		public static readonly String STATE_ERROR = "Error";

		public static readonly String EVENT_CREATE = "create";
		public static readonly String EVENT_EXPIRE = "expire";
		public static readonly String EVENT_RECONCILIATE = "reconciliate";
		public static readonly String EVENT_RECONCILIATEFROMIMAGE = "reconciliateFromImage";
		public static readonly String EVENT_DELETE = "delete";
		public static readonly String EVENT_UNKNOW = "unknow";
		public static readonly String EVENT_UPLOAD = "upload";
		public static readonly String EVENT_IMPORT = "import";
		public static readonly String EVENT_ERRONED = "erroned";
		public static readonly String EVENT_DUPLICATE = "duplicate";

		public BarcodeFSM()
			: base()
		{
			FSMContext context = Start();

			AddTransition(context, EVENT_CREATE, STATE_WAITING);

			AddSimpleState(context, STATE_WAITING);
			AddTransition(context, EVENT_EXPIRE, STATE_EXPIRED);
			AddTransition(context, EVENT_RECONCILIATE, STATE_RECONCILIATION);
			AddTransition(context, EVENT_RECONCILIATEFROMIMAGE, STATE_RECONCILIATION);
			// delete gives a null next state; Reconciliation has no delete transition, so delete
			// is accepted only from Waiting and Expired.
			AddTransition(context, EVENT_DELETE, null);

			// Both reconciliate events, from Waiting or from Expired, land here; the next event
			// fired picks the outcome state.
			AddSimpleState(context, STATE_RECONCILIATION);
			AddTransition(context, EVENT_UNKNOW, STATE_UNKNOWN);
			AddTransition(context, EVENT_UPLOAD, STATE_UPLOADED);
			AddTransition(context, EVENT_IMPORT, STATE_IMPORTED);
			AddTransition(context, EVENT_ERRONED, STATE_ERROR);
			AddTransition(context, EVENT_DUPLICATE, STATE_DUPLICATA);

			AddSimpleState(context, STATE_EXPIRED);
			AddTransition(context, EVENT_RECONCILIATE, STATE_RECONCILIATION);
			AddTransition(context, EVENT_RECONCILIATEFROMIMAGE, STATE_RECONCILIATION);
			AddTransition(context, EVENT_DELETE, null);

			// These five states get no transitions, so GetNextState throws FSMException for any
			// event in them and IsEventAvailable returns false.
			AddSimpleState(context, STATE_IMPORTED);
			AddSimpleState(context, STATE_UPLOADED);
			AddSimpleState(context, STATE_DUPLICATA);
			AddSimpleState(context, STATE_UNKNOWN);
			AddSimpleState(context, STATE_ERROR);
		}
	}
}
