namespace Zendelor.AddIn.DCID
{
	using Zendelor.DCID.Interop;
	using Zendelor.AddIn.LibDGraph2;
	using Zendelor.LibDGraph2.Interop;

	/// <summary>
	/// Combined Wrapper-Class for IDTFeatureMatchIterator
	/// </summary>
	[System.Runtime.InteropServices.ComVisible(false)]
	[System.CLSCompliant(true)]
	public class DTFeatureMatchIterator
	{
		/// <summary>
		/// The wrapper keeps no position of its own; CurrentItem and Next act on the engine
		/// iterator.
		/// </summary>
		internal IDTFeatureMatchIterator m_InternalCOMObject;

		///<summary>
		/// Wrapper-Class for IDTFeatureMatchIterator
		///</summary>
		[System.CLSCompliant(false)]
		public DTFeatureMatchIterator(IDTFeatureMatchIterator value)
		{
			m_InternalCOMObject = value;
		}

		///<summary>
		///Return the next DCID-object, if any (return NULL if not)
		///</summary>
		public DTFeatureMatch CurrentItem
		{
			get
			{
				// A null current item means the iteration has run past the last match.
				if (m_InternalCOMObject.CurrentItem == null)
				{
					return null; 
				}
				else
				{
					// Each read builds a fresh DTFeatureMatch wrapper, so two reads are never the
					// same instance.
					return new DTFeatureMatch(m_InternalCOMObject.CurrentItem);
				}
			} 
		}

		///<summary>
		/// Iterate to the next DCID-object (if any)
		///</summary>
		public void Next()
		{
			m_InternalCOMObject.Next();
		}
	}
}
