/*
 * Defines a lifecycle where create starts in Active, desactivate and reactivate switch between
 * Active and Inactive, update keeps the state, and delete from either yields no next state.
 */
using System;

namespace TorroVan.FiniteStateMachines
{
	public class DCObjectClassFSM : FSM
	{
		public static readonly String STATE_RESERVED = "Reserved";
		public static readonly String STATE_ACTIVE = "Active";
		public static readonly String STATE_INACTIVE = "Inactive";

		public static readonly String EVENT_CREATE = "create";
		public static readonly String EVENT_UPDATE = "update";
		public static readonly String EVENT_DESACTIVATE = "desactivate";
		public static readonly String EVENT_DELETE = "delete";
		public static readonly String EVENT_REACTIVATE = "reactivate";

		public DCObjectClassFSM()
			: base()
		{
			FSMContext context = Start();

			AddTransition(context, EVENT_CREATE, STATE_ACTIVE);

			// Declared with no transitions of its own, so any event from Reserved throws; the
			// AddTransition calls after the next AddSimpleState attach to Active.
			AddSimpleState(context, STATE_RESERVED);

			AddSimpleState(context, STATE_ACTIVE);
			AddTransition(context, EVENT_UPDATE, STATE_ACTIVE);
			AddTransition(context, EVENT_DESACTIVATE, STATE_INACTIVE);
			AddTransition(context, EVENT_DELETE, null);

			AddSimpleState(context, STATE_INACTIVE);
			AddTransition(context, EVENT_UPDATE, STATE_INACTIVE);
			AddTransition(context, EVENT_REACTIVATE, STATE_ACTIVE);
			AddTransition(context, EVENT_DELETE, null);
		}
	}
}
