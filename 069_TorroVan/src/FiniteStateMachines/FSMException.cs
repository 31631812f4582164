/*
 * Raised by FSM when a state name or event has no match.
 */
using System;

namespace TorroVan.FiniteStateMachines
{
	public class FSMException : Exception
	{
		public FSMException(string errorMessage) : base(errorMessage) { }
	}
}
