/*
 * Tracks an item through Queued, Started and Error: create queues it, start moves it to Started,
 * endKO sends it to Error, and retry requeues it from Started or Error. endOK and cancel return a
 * null next state, and cancel works from all three states.
 */
using System;

namespace TorroVan.FiniteStateMachines
{
	public class FullTextFSM : FSM
	{
		public static readonly String STATE_QUEUED = "Queued";
		public static readonly String STATE_STARTED = "Started";
		public static readonly String STATE_ERROR = "Error";

		public static readonly String EVENT_CREATE = "create";
		public static readonly String EVENT_START = "start";
		public static readonly String EVENT_CANCEL = "cancel";
		public static readonly String EVENT_ENDOK = "endOK";
		public static readonly String EVENT_ENDKO = "endKO";
		public static readonly String EVENT_RETRY = "retry";

		public FullTextFSM()
			: base()
		{
			FSMContext context = Start();

			AddTransition(context, EVENT_CREATE, STATE_QUEUED);

			AddSimpleState(context, STATE_QUEUED);
			AddTransition(context, EVENT_START, STATE_STARTED);
			AddTransition(context, EVENT_CANCEL, null);

			AddSimpleState(context, STATE_STARTED);
			// endOK has no target, so a finished item ends with no state rather than a completed
			// state.
			AddTransition(context, EVENT_ENDOK, null);
			AddTransition(context, EVENT_ENDKO, STATE_ERROR);
			AddTransition(context, EVENT_CANCEL, null);
			AddTransition(context, EVENT_RETRY, STATE_QUEUED);

			AddSimpleState(context, STATE_ERROR);
			AddTransition(context, EVENT_CANCEL, null);
			AddTransition(context, EVENT_RETRY, STATE_QUEUED);
		}
	}
}
