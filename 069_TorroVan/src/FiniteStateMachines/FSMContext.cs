/*
 * Carries the builder position: the open meta state and the state receiving new transitions.
 */
namespace TorroVan.FiniteStateMachines
{
	public class FSMContext
	{
		public FSMMetaState LastMetaState;
		public FSMState LastState;

		public FSMContext()
		{
			this.LastMetaState = null;
			this.LastState = null;
		}
	} // class FSMContext
}
