using System;
using System.Collections.Generic;

namespace TorroVan.FiniteStateMachines
{
	/// <summary>
	/// Base for named state machines. Subclasses build the graph in their constructors with Start,
	/// AddSimpleState, AddTransition and the meta-state calls; afterwards it is only read.
	/// </summary>
	public class FSM
	{
		private Dictionary<string, FSMSimpleState> NameToSimpleState;
		private LinkedList<FSMTransition> StartTransitions;

		public FSM()
		{
			NameToSimpleState = new Dictionary<string, FSMSimpleState>();
			StartTransitions = new LinkedList<FSMTransition>();
		}

		/// <summary>
		/// Gets the next state for a given current state and a given triggered event.
		/// </summary>
		/// <param name="currentState">The name of the current state. Can be null.</param>
		/// <param name="eventName">The name of the triggered event.</param>
		/// <returns>The name of the next state.</returns>
		public string GetNextState(String currentState, String eventName)
		{
			// A null current state means the object does not exist yet, so only start transitions
			// apply.
			if (currentState == null)
			{
				FSMTransition firstTransition = FindMatchingTransition(StartTransitions, eventName);
				if (firstTransition == null)
				{
					throw new FSMException("Unknown start event '" + eventName + "' in FSM class '" + this.GetType().Name + "'.");
				}
				// A transition whose target was null yields null, which means the object leaves
				// the machine (deleted, cancelled, unregistered).
				return GetNameOfSimpleState(firstTransition.GetNextState());
			}

			// Throws FSMException for an unknown state name; a null eventName throws from Equals
			// only if a transition is scanned.
			FSMSimpleState current = GetSimpleState(currentState);
			FSMTransition transition = FindMatchingTransition(current, eventName);
			if (transition == null)
			{
				throw new FSMException("Unkwown event '" + eventName + "' triggered from state '" + currentState + "' in FSM class '" + this.GetType().Name + "'.");
			}

			return GetNameOfSimpleState(transition.GetNextState());
		}

		/// <summary>
		/// Tests if an event is available for a given current state.
		/// </summary>
		/// <param name="currentState">The name of the current state.</param>
		/// <param name="eventName">The name of the event.</param>
		/// <returns><b>true</b> if the event is available in that state, <b>false</b> otherwise.</returns>
		public bool IsEventAvailable(String currentState, String eventName)
		{
			// Unlike GetNextState, a null state is not allowed here and throws from the dictionary
			// lookup.
			FSMState state = GetSimpleState(currentState);
			// Walks up through enclosing meta-states, so events declared on a meta-state apply to
			// all its inner states.
			while (state != null)
			{
				foreach (FSMTransition t in state.OutgoingTransitions)
				{
					if (t.GetEventName().Equals(eventName))
					{
						return true;
					}
				}
				state = state.ParentMetaState;
			}
			return false;
		}

		/// <summary>
		/// Returns the list of available event names for a given state.
		/// </summary>
		/// <param name="currentState">The current state.</param>
		/// <returns></returns>
		public LinkedList<string> GetAvailableEvents(string currentState)
		{
			LinkedList<String> result = new LinkedList<string>();
			if (currentState == null)
			{
				// Start events are listed as is, so a duplicate start event would appear twice.
				foreach (FSMTransition t in this.StartTransitions)
				{
					result.AddLast(t.GetEventName());
				}
			}
			else
			{
				FSMState state = GetSimpleState(currentState);
				while (state != null)
				{
					foreach (FSMTransition t in state.OutgoingTransitions)
					{
						// An event found again on an outer meta-state is skipped; the first,
						// innermost one wins.
						if (!result.Contains(t.GetEventName()))
						{
							result.AddLast(t.GetEventName());
						}
					}
					state = state.ParentMetaState;
				}
			}
			return result;
		}

		/// <summary>
		/// Returns the list of states allowing an event
		/// </summary>
		/// <param name="eventName">the name of the event</param>
		/// <returns></returns>
		public LinkedList<string> GetStatesAllowingEvent(string eventName)
		{
			LinkedList<string> result = new LinkedList<string>();
			// Start transitions are not considered, so no state list is returned for start events.
			foreach (string name in NameToSimpleState.Keys)
			{
				if (IsEventAvailable(name, eventName))
				{
					result.AddLast(name);
				}
			}
			return result;
		}

		private FSMSimpleState GetSimpleState(String name)
		{
			FSMSimpleState simpleState;
			NameToSimpleState.TryGetValue(name, out simpleState);
			if (simpleState == null)
			{
				throw new FSMException("Unknown state '" + name + "' in FSM class '" + this.GetType().Name + "'.");
			}
			return simpleState;
		}

		/// <summary>
		/// Returns the right FSMTransition object for a triggered event in a given state.
		/// </summary>
		/// <param name="s">The current state.</param>
		/// <param name="eventName">The name of the event.</param>
		/// <returns>The found FSMTransition object or null.</returns>
		private FSMTransition FindMatchingTransition(FSMState s, String eventName)
		{
			// The innermost match wins, so a simple state can override a transition defined on an
			// enclosing meta-state.
			FSMTransition result = null;
			while (s != null)
			{
				result = FindMatchingTransition(s.OutgoingTransitions, eventName);
				if (result != null)
				{
					return result;
				}
				s = s.ParentMetaState;
			}
			return null;
		}

		/// <summary>
		/// Returns the right FSMTransition object for a triggered event in a given transition list.
		/// </summary>
		/// <param name="transitions">The list of transitions.</param>
		/// <param name="eventName">The name of the event.</param>
		/// <returns>The found FSMTransition object or null.</returns>
		private FSMTransition FindMatchingTransition(LinkedList<FSMTransition> transitions, String eventName)
		{
			foreach (FSMTransition t in transitions)
			{
				if (t.GetEventName().Equals(eventName))
				{
					return t;
				}
			}
			return null;
		}

		/// <summary>
		/// Returns null or the name of a FSMSimpleState object.
		/// </summary>
		/// <param name="ss">A FSMSimpleState object.</param>
		/// <returns>null or the name of a FSMSimpleState object.</returns>
		private String GetNameOfSimpleState(FSMSimpleState ss)
		{
			if (ss == null)
			{
				return null;
			}
			else
			{
				return ss.Name;
			}
		}

		protected FSMContext Start()
		{
			return new FSMContext();
		}

		/// <summary>
		/// Opens a nested meta-state; states added until the matching PopMetaState become its inner
		/// states, and following transitions attach to it.
		/// </summary>
		protected void AddMetaState(FSMContext context)
		{
			FSMMetaState metaState = new FSMMetaState();
			metaState.ParentMetaState = context.LastMetaState;
			context.LastMetaState = metaState;
			context.LastState = metaState;
		}

		/// <summary>
		/// Makes the named state current, so later AddTransition calls attach to it. It may already
		/// exist as the target of an earlier transition.
		/// </summary>
		protected void AddSimpleState(FSMContext context, String name)
		{
			FSMSimpleState simpleState = GetOrCreateSimpleState(context, name);
			if (context.LastMetaState != null)
			{
				simpleState.ParentMetaState = context.LastMetaState;
				context.LastMetaState.InnerStates.AddLast(simpleState);
			}
			context.LastState = simpleState;
		}

		/// <summary>
		/// With no current state yet, the transition becomes a start transition. A null nextState
		/// marks an exit from the machine.
		/// </summary>
		protected void AddTransition(FSMContext context, String eventName, String nextState)
		{
			FSMSimpleState simpleState = GetOrCreateSimpleState(context, nextState);
			FSMTransition transition = new FSMTransition(eventName, simpleState);
			if (context.LastState == null)
			{
				StartTransitions.AddLast(transition);
			}
			else
			{
				context.LastState.OutgoingTransitions.AddLast(transition);
			}
		}

		/// <summary>
		/// Throws NullReferenceException if no meta-state is open.
		/// </summary>
		protected void PopMetaState(FSMContext context)
		{
			context.LastMetaState = context.LastMetaState.ParentMetaState;
		}

		/// <summary>
		/// A null name returns null without registering anything, so exit targets never show up as
		/// states.
		/// </summary>
		private FSMSimpleState GetOrCreateSimpleState(FSMContext context, String name)
		{
			if (name == null)
			{
				return null;
			}
			FSMSimpleState simpleState = null;
			if (NameToSimpleState.ContainsKey(name))
			{
				simpleState = NameToSimpleState[name];
			}
			if (simpleState == null)
			{
				simpleState = new FSMSimpleState(name);
				NameToSimpleState.Add(name, simpleState);
			}
			return simpleState;
		}

		/// <summary>
		/// Returns a copy of the state names in dictionary order, which is not guaranteed to be the
		/// order they were added.
		/// </summary>
		public List<String> GetAllState()
		{
			List<String> listOfState = new List<string>();

			foreach (string s in NameToSimpleState.Keys)
			{
				listOfState.Add(s);
			}

			return listOfState;
		}
	} // class FSM
}
