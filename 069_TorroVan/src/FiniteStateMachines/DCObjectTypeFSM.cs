/*
 * Defines a lifecycle where create starts in Active, desactivate and reactivate switch between
 * Active and Inactive, update keeps any state, and delete from Active or Inactive gives a null
 * next state.
 */
using System;

namespace TorroVan.FiniteStateMachines
{
	public class DCObjectTypeFSM : FSM
	{
		public static readonly String STATE_RESERVED = "Reserved";
		public static readonly String STATE_ACTIVE = "Active";
		public static readonly String STATE_INACTIVE = "Inactive";

		public static readonly String EVENT_CREATE = "create";
		public static readonly String EVENT_UPDATE = "update";
		public static readonly String EVENT_DESACTIVATE = "desactivate";
		public static readonly String EVENT_DELETE = "delete";
		public static readonly String EVENT_REACTIVATE = "reactivate";

		public DCObjectTypeFSM()
			: base()
		{
			FSMContext context = Start();

			AddTransition(context, EVENT_CREATE, STATE_ACTIVE);

			// No transition in this machine leads into Reserved; from it only update is accepted,
			// which keeps it Reserved.
			AddSimpleState(context, STATE_RESERVED);
			AddTransition(context, EVENT_UPDATE, STATE_RESERVED);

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
