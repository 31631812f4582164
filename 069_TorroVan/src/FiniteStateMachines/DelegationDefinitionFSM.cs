/*
 * Describes a delegation definition lifecycle: create starts it Active, desactivate and reactivate
 * swap Active and Inactive, update keeps the state, and delete gives a null next state.
 */
using System;

namespace TorroVan.FiniteStateMachines
{
	public class DelegationDefinitionFSM : FSM
	{
		public static readonly String STATE_ACTIVE = "Active";
		public static readonly String STATE_INACTIVE = "Inactive";

		public static readonly String EVENT_CREATE = "create";
		public static readonly String EVENT_DESACTIVATE = "desactivate";
		public static readonly String EVENT_UPDATE = "update";
		public static readonly String EVENT_DELETE = "delete";
		public static readonly String EVENT_REACTIVATE = "reactivate";

		public DelegationDefinitionFSM()
			: base()
		{
			FSMContext context = Start();

			AddTransition(context, EVENT_CREATE, STATE_ACTIVE);

			AddSimpleState(context, STATE_ACTIVE);
			AddTransition(context, EVENT_DESACTIVATE, STATE_INACTIVE);
			AddTransition(context, EVENT_UPDATE, STATE_ACTIVE);

			// Separated by a blank line but still attached to Active, since LastState stays Active
			// until the next AddSimpleState.
			AddTransition(context, EVENT_DELETE, null);

			AddSimpleState(context, STATE_INACTIVE);
			AddTransition(context, EVENT_REACTIVATE, STATE_ACTIVE);
			AddTransition(context, EVENT_UPDATE, STATE_INACTIVE);

			AddTransition(context, EVENT_DELETE, null);
		}
	}
}
