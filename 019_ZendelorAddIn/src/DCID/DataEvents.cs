using System;
using System.Runtime.InteropServices;
using System.Collections;

using Zendelor;

namespace Zendelor.AddIn.DCID
{
	/// <summary>
	/// Provides indexed access to the doc level's data events.
	/// </summary>
    [ComVisible(false)]
	[CLSCompliant(true)]
	public class DataEvents : System.Collections.IEnumerable
	{

		/// <summary>
		/// Live view over the COM collection of data events.
		/// </summary>
		internal Zendelor.DCID.Interop.IDataEvents m_InternalCOMObject;
		
		/// <summary>
		/// Creates a new DataEvents from the given Zendelor.DCID.Interop.DataEvents.
		/// </summary>
        [CLSCompliant(false)]
		public DataEvents(Zendelor.DCID.Interop.IDataEvents value)
		{
			m_InternalCOMObject = value;
		}
		
		/// <summary>
		/// Returns a single member of the DataEvents.
		/// </summary>
		public DataEvent this[int Index]
		{
            // A null member from the COM indexer is returned as null rather than wrapped.
            get { return (m_InternalCOMObject[Index] == null ? null : new DataEvent(m_InternalCOMObject[Index])); }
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
            // Each enumerated item is wrapped as a DataEvent by the enumerator wrapper.
            return new DataEventsEnumerator(m_InternalCOMObject.GetEnumerator());

        }
		
		/// <summary>
		/// Clears the collection.
		/// </summary>
		public void Clear()
		{
			m_InternalCOMObject.Clear();
		}
		
		/// <summary>
		/// Creates a new DataEvent object and inserts it at the specified position in the collection.
		/// </summary>
        public DataEvent Create(string Name, int IndexBefore = -1)
        {
            // Null from the COM Create is passed on as null.
            Zendelor.DCID.Interop.IDataEvent created = m_InternalCOMObject.Create(Name, IndexBefore);
            return (created == null ? null : new DataEvent(created));
		}
		
		/// <summary>
		/// Removes the specified DataEvent from the collection.
		/// </summary>
		public void Remove(int Index)
		{
			m_InternalCOMObject.Remove(Index);
		}
		
		/// <summary>
		/// Moves the specified DataEvent to a new position in the collection.
		/// </summary>
        public void Move(int Index, int NewIndex = -1)
        {
            // NewIndex defaults to -1 here, unlike Constraints.Move where it must be given; -1 is
            // forwarded unchanged.
            m_InternalCOMObject.Move(Index, NewIndex);
        }
	}
}
