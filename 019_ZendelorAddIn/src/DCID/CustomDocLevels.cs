using System;
using System.Runtime.InteropServices;

using Zendelor;


namespace Zendelor.AddIn.DCID
{
	/// <summary>
	// Provides indexed access to a group of CustomDocLevel objects.
	/// </summary>
    [ComVisible(false)]
	[CLSCompliant(true)]
	public class CustomDocLevels : System.Collections.IEnumerable
	{
		/// <summary>
		/// Live view over the COM collection; indexes shift after Remove and Move.
		/// </summary>
		internal Zendelor.DCID.Interop.ICustomDocLevels m_InternalCOMObject;
		
		/// <summary>
		/// Initializes a new CustomDocLevels object.
		/// </summary>
        [CLSCompliant(false)]
		public CustomDocLevels(Zendelor.DCID.Interop.ICustomDocLevels value)
		{
			m_InternalCOMObject = value;
		}
		
		/// <summary>
		/// Returns a single member of the CustomDocLevels.
		/// </summary>
		public CustomDocLevel this[int Index]
		{
            // The COM indexer is called twice; null members come back as null instead of an empty
            // wrapper.
            get { return (m_InternalCOMObject[Index] == null ? null : new CustomDocLevel(m_InternalCOMObject[Index])); }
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
            // The COM enumerator is wrapped so that each item is handed out as a CustomDocLevel.
            return new CustomDocLevelsEnumerator(m_InternalCOMObject.GetEnumerator());
        }
		
		/// <summary>
		/// Clears the collection.
		/// </summary>
		public void Clear()
		{
			m_InternalCOMObject.Clear();
		}
		
		/// <summary>
		/// Creates a new CustomDocLevel object and inserts it at the specified position in the collection.
		/// </summary>
        public CustomDocLevel Create(string Name, int IndexBefore = -1)
        {
            // IndexBefore of -1 is the default forwarded to the COM side; null from Create comes
            // back as null.
            Zendelor.DCID.Interop.ICustomDocLevel created = m_InternalCOMObject.Create(Name, IndexBefore);
            return (created == null ? null : new CustomDocLevel(created));
		}
		
		/// <summary>
		/// Removes the specified CustomDocLevel from the collection.
		/// </summary>
		public void Remove(int Index)
		{
			m_InternalCOMObject.Remove(Index);
		}
		
		/// <summary>
		/// Moves the specified CustomDocLevel to a new position in the collection.
		/// </summary>
		public void Move(int Index, int NewIndex)
		{
			m_InternalCOMObject.Move(Index, NewIndex);
		}
	}
}
