/*
 * Tracks a registered database: register starts it in IEvaluating, and one of three internal
 * events sorts it into Inactive, NotInstalled or BadVersion. install or upgrade bring the latter
 * two to Inactive, from which reactivate makes it Active; unregister, which returns a null next
 * state, is accepted from NotInstalled, BadVersion and Inactive.
 */
using System;

namespace TorroVan.FiniteStateMachines
{
	public class DatabaseFSM : FSM
	{
		public static readonly String STATE_IEVALUATING = "IEvaluating";
		public static readonly String STATE_NOTINSTALLED = "NotInstalled";
		public static readonly String STATE_BADVERSION = "BadVersion";
		public static readonly String STATE_INACTIVE = "Inactive";
		public static readonly String STATE_ACTIVE = "Active";

		public static readonly String EVENT_REGISTER = "register";
		public static readonly String EVENT_INTERNAL_OK = "internal_ok";
		public static readonly String EVENT_INTERNAL_EMPTY = "internal_empty";
		public static readonly String EVENT_INTERNAL_UPGRADE = "internal_upgrade";
		public static readonly String EVENT_INSTALL = "install";
		public static readonly String EVENT_UNREGISTER = "unregister";
		public static readonly String EVENT_UPGRADE = "upgrade";
		public static readonly String EVENT_UPDATE = "update";
		public static readonly String EVENT_REACTIVATE = "reactivate";
		public static readonly String EVENT_DESACTIVATE = "desactivate";

		public DatabaseFSM()
			: base()
		{
			FSMContext context = Start();

			AddTransition(context, EVENT_REGISTER, STATE_IEVALUATING);

			// IEvaluating accepts only the three internal events, so register, install or
			// unregister here throws FSMException.
			AddSimpleState(context, STATE_IEVALUATING);
			AddTransition(context, EVENT_INTERNAL_OK, STATE_INACTIVE);
			AddTransition(context, EVENT_INTERNAL_EMPTY, STATE_NOTINSTALLED);
			AddTransition(context, EVENT_INTERNAL_UPGRADE, STATE_BADVERSION);

			AddSimpleState(context, STATE_NOTINSTALLED);
			AddTransition(context, EVENT_INSTALL, STATE_INACTIVE);
			AddTransition(context, EVENT_UNREGISTER, null);

			AddSimpleState(context, STATE_BADVERSION);
			AddTransition(context, EVENT_UPGRADE, STATE_INACTIVE);
			AddTransition(context, EVENT_UNREGISTER, null);

			AddSimpleState(context, STATE_INACTIVE);
			AddTransition(context, EVENT_UPDATE, STATE_INACTIVE);
			AddTransition(context, EVENT_REACTIVATE, STATE_ACTIVE);
			AddTransition(context, EVENT_UNREGISTER, null);

			// Active has no unregister transition, so a database must be desactivated to Inactive
			// before it can be unregistered.
			AddSimpleState(context, STATE_ACTIVE);
			AddTransition(context, EVENT_UPDATE, STATE_ACTIVE);
			AddTransition(context, EVENT_DESACTIVATE, STATE_INACTIVE);
		}
	}
}
