/*
 * A named state; FSM keeps exactly one instance per name.
 */
namespace TorroVan.FiniteStateMachines
{
	public class FSMSimpleState : FSMState
	{
		public string Name;

		public FSMSimpleState(string name)
		{
			this.Name = name;
		}
	} // class FSMSimpleState
}
