namespace Zendelor.AddIn.DCID
{
	using Zendelor.DCID.Interop;
	using Zendelor.AddIn.LibDGraph2;
	using Zendelor.LibDGraph2.Interop;

	/// <summary>
	/// Combined Wrapper-Class for IHistory
	/// </summary>
	[System.Runtime.InteropServices.ComVisible(false)]
	[System.CLSCompliant(true)]
	public class History :  System.Collections.IEnumerable
	{
		/// <summary>
		/// The engine collection behind every member; set once in the constructor.
		/// </summary>
		internal IHistory m_InternalCOMObject;

		///<summary>
		/// Wrapper-Class for IHistory
		///</summary>
		[System.CLSCompliant(false)]
		public History(IHistory value)
		{
			m_InternalCOMObject = value;
		}

		///<summary>
		///Index operator 
		///</summary>
		public Version this[int Index]
		{
			get
			{
				// The engine indexer is called twice, once for the null test and once to wrap the
				// item.
				if (m_InternalCOMObject[Index] == null)
				{
					return null; 
				}
				else
				{
					return new Version(m_InternalCOMObject[Index]);
				}
			} 
		}

		///<summary>
		///Return count of items 
		///</summary>
		public int Count
		{
			get
			{
				return m_InternalCOMObject.Count;
			}
		}

		///<summary>
		///Return a items enumerator 
		///</summary>
		public System.Collections.IEnumerator GetEnumerator()
		{
			// The engine enumerator is wrapped so that foreach yields add-in wrappers rather than
			// raw engine items.
			return new HistoryEnumerator(m_InternalCOMObject.GetEnumerator());
		}

		///<summary>
		///Remove an item by Id 
		///</summary>
		public void Remove(int Index)
		{
			// The argument goes to the engine as is; this wrapper checks no bounds.
			m_InternalCOMObject.Remove(Index);
		}

		///<summary>
		///Clear all history items 
		///</summary>
		public void Clear()
		{
			m_InternalCOMObject.Clear();
		}

		///<summary>
		///Push current object properties to a new history item and append this item 
		///</summary>
		public void Push()
		{
			// Push adds an item, so Count grows after it returns.
			m_InternalCOMObject.Push();
		}
	}
}
