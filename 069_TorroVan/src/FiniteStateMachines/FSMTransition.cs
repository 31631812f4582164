/*
 * Pairs an event name with a target state; a null target makes GetNextState return null for that
 * event.
 */
using System;

namespace TorroVan.FiniteStateMachines
{
	public class FSMTransition
	{
		private String EventName;
		private FSMSimpleState NextState;

		public FSMTransition(String eventName, FSMSimpleState nextState)
		{
			this.EventName = eventName;
			this.NextState = nextState;
		}

		public string GetEventName()
		{
			return EventName;
		}

		public FSMSimpleState GetNextState()
		{
			return NextState;
		}
	} // class FSMTransition
}
