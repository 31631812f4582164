using System;
using System.Runtime.InteropServices;
using System.Collections;

using Zendelor;

namespace Zendelor.AddIn.DCID
{
	/// <summary>
	/// Provides collection of designer plugins.
	/// </summary>
    [ComVisible(false)]
	[CLSCompliant(true)]
	public class DesignerPlugIns : System.Collections.IEnumerable
	{
		/// <summary>
		/// Live view over the COM plug-in collection.
		/// </summary>
		internal Zendelor.DCID.Interop.IDesignerPlugIns m_InternalCOMObject;
		
		/// <summary>
		/// Creates a new DesignerPlugIns from the given Zendelor.DCID.Interop.DesignerPlugIns.
		/// </summary>
        [CLSCompliant(false)]
		public DesignerPlugIns(Zendelor.DCID.Interop.IDesignerPlugIns value)
		{
			m_InternalCOMObject = value;
		}
		
		/// <summary>
		/// Returns a single member of the DesignerPlugIns.
		/// </summary>
		public DesignerPlugIn this[int Index]
		{
            // Null members come back as null; the COM indexer is called twice.
            get { return (m_InternalCOMObject[Index] == null ? null : new DesignerPlugIn(m_InternalCOMObject[Index])); }
		}
		
		/// <summary>
		/// Returns the number of objects in the collection.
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
            return new DesignerPlugInsEnumerator(m_InternalCOMObject.GetEnumerator());
        }
		
		/// <summary>
		/// Clears the collection.
		/// </summary>
		public void Clear()
		{
			m_InternalCOMObject.Clear();
		}
		
		/// <summary>
		/// Creates a new DesignerPlugIn object and insert it at the specified position in the collection.
		/// </summary>
        public DesignerPlugIn Create(int IndexBefore = -1)
        {
            // Unlike the other Create methods there is no name argument; set Name on the result.
            Zendelor.DCID.Interop.IDesignerPlugIn created = m_InternalCOMObject.Create(IndexBefore);
            return (created == null ? null : new DesignerPlugIn(created));
		}
		
		/// <summary>
		/// Removes the specified DesignerPlugIn from the collection.
		/// </summary>
		public void Remove(int Index)
		{
			m_InternalCOMObject.Remove(Index);
		}
		
		/// <summary>
		/// Moves the specified designer plugin to a new position in the collection.
		/// </summary>
        public void Move(int Index, int NewIndex = -1)
        {
            // NewIndex defaults to -1 and is forwarded unchanged.
            m_InternalCOMObject.Move(Index, NewIndex);
        }
	}
}
