using System;
using System.Runtime.InteropServices;

using Zendelor;

namespace Zendelor.AddIn.DCID
{
	/// <summary>
	/// Provides indexed access to a group of Constraints.
	/// </summary>
    [ComVisible(false)]
	[CLSCompliant(true)]
	public class Constraints : System.Collections.IEnumerable
	{
		/// <summary>
		/// The collection is a live view: Count, indexes and enumeration reflect the COM collection
		/// at the moment of each call.
		/// </summary>
		internal Zendelor.DCID.Interop.IConstraints m_InternalCOMObject;
		
		/// <summary>
		/// Initializes a new Constraints object.
		/// </summary>
        [CLSCompliant(false)]
        public Constraints(Zendelor.DCID.Interop.IConstraints value)
		{
			m_InternalCOMObject = value;
		}
		
		/// <summary>
		/// Returns a single member of the Constraints.
		/// </summary>
		public Constraint this[int Index]
		{
            // The COM indexer is called twice, once for the null test and once for the wrapper, so
            // a change between the calls can give an unexpected result.
            get { return (m_InternalCOMObject[Index] == null ? null : new Constraint(m_InternalCOMObject[Index])); }
		}
		
		/// <summary>
		/// Returns the number of object in the collection.
		/// </summary>
		public int Count
		{
			get { return m_InternalCOMObject.Count; }
		}
		
		/// <summary>
		/// Returns an object supporting enumeration.
		/// </summary>
        public System.Collections.IEnumerator GetEnumerator()
        {
            // Enumeration wraps the COM enumerator, so adding or removing members while
            // enumerating depends on how the COM collection handles it.
            return new ConstraintsEnumerator(m_InternalCOMObject.GetEnumerator());
        }
		
		/// <summary>
		/// Clears the collection.
		/// </summary>
		public void Clear()
		{
			m_InternalCOMObject.Clear();
		}
		
		/// <summary>
		/// Creates a new constraint and inserts it at the specified position in the collection.
		/// </summary>
		public Constraint Create(string Name, int IndexBefore = -1)
		{
            // IndexBefore defaults to -1, which is passed through unchanged; a null result from
            // the COM side comes back as null rather than throwing.
            Zendelor.DCID.Interop.IConstraint created = m_InternalCOMObject.Create(Name, IndexBefore);
            return (created == null ? null : new Constraint(created));
		}
		
		/// <summary>
		/// Removes the specified constraint from the collection.
		/// </summary>
		public void Remove(int Index)
		{
			m_InternalCOMObject.Remove(Index);
		}
		
		/// <summary>
		/// Moves the specified constraint to a new position in the collection.
		/// </summary>
		public void Move(int Index, int NewIndex)
		{
			m_InternalCOMObject.Move(Index, NewIndex);
		}
		
		/// <summary>
		/// Copies the contents of another Constraints object into the collection.
		/// </summary>
        public void Assign(Constraints pIConstraints)
        {
            // Passing null forwards null to the COM Assign, and this collection's contents are
            // replaced with whatever the COM side does for that case.
            m_InternalCOMObject.Assign(pIConstraints == null ? null : pIConstraints.m_InternalCOMObject);
        }
	}
}
