/*
 * Base for states: FSM searches its transitions in insertion order, first match wins, then the
 * parent meta state's.
 */
using System.Collections.Generic;

namespace TorroVan.FiniteStateMachines
{
	public abstract class FSMState
	{
		public FSMMetaState ParentMetaState;
		public LinkedList<FSMTransition> OutgoingTransitions;

		public FSMState()
		{
			this.ParentMetaState = null;
			this.OutgoingTransitions = new LinkedList<FSMTransition>();
		}
	} // class FSMState
}
