/*
 * Defines nothing, so GetNextState throws FSMException for any state or event.
 */
namespace TorroVan.FiniteStateMachines
{
	public class IdGenerationFSM : FSM
	{
		public IdGenerationFSM()
			: base()
		{
		}
	}
}
