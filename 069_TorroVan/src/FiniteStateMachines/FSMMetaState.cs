/*
 * A grouping state: FSM falls back to its transitions for states whose ParentMetaState is it.
 */
using System.Collections.Generic;

namespace TorroVan.FiniteStateMachines
{
	public class FSMMetaState : FSMState
	{
		public LinkedList<FSMState> InnerStates;

		public FSMMetaState()
		{
			this.InnerStates = new LinkedList<FSMState>();
		}
	} // class FSMMetaState
}
