/*
 * Wraps an IGlobalParameter COM object. It forwards the RejectChar string in both directions and
 * gives read-only access to named custom nodes through a nested indexer that holds this wrapper as
 * its owner.
 */
namespace Zendelor.AddIn.DCID
{
	using Zendelor.DCID.Interop;
	using Zendelor.AddIn.LibDGraph2;
	using Zendelor.LibDGraph2.Interop;

	/// <summary>
	/// Combined Wrapper-Class for IGlobalParameter
	/// </summary>
	[System.Runtime.InteropServices.ComVisible(false)]
	[System.CLSCompliant(true)]
	public class GlobalParameter
	{
		internal IGlobalParameter m_InternalCOMObject;
		internal CustomNodeIndexer m_CustomNodeIndexer;

		/// <summary>
		/// Wrapper-Class for IGlobalParameter
		/// </summary>
		[System.CLSCompliant(false)]
		public GlobalParameter(IGlobalParameter value)
		{
			m_InternalCOMObject = value;
			// The indexer is built once here and returned by CustomNode on every call, so all
			// callers share it.
			m_CustomNodeIndexer = new CustomNodeIndexer(this);
		}

		///<summary>
		///CustomNode
		///</summary>
		public CustomNodeIndexer CustomNode
		{
			get
			{
				return m_CustomNodeIndexer;
			}
		}

		///<summary>
		///Get and set RejectChar
		///</summary>
		public string RejectChar
		{
			get
			{
				return m_InternalCOMObject.RejectChar;
			} 
			set
			{
				m_InternalCOMObject.RejectChar = value;
			}
		}
		/// <summary>
		///Indexer for CustomNode
		/// </summary>
		public class CustomNodeIndexer
		{
		
			private GlobalParameter m_Owner; //Owner
		
			///<summary>Constructor</summary>
			public CustomNodeIndexer(GlobalParameter Owner)
			{
				m_Owner = Owner;
			}
		
			///<summary>Retrieve value</summary>
			public Zendelor.AddIn.LibDGraph2.DGraph this[string Name]
			{
				get
				{
					// Only a getter exists, so custom nodes can be read but not assigned through
					// this wrapper; a null from the COM side stays null.
					if (m_Owner.m_InternalCOMObject.get_CustomNode(Name) == null)
					{
						return null; 
					}
					else
					{
						return new Zendelor.AddIn.LibDGraph2.DGraph(m_Owner.m_InternalCOMObject.get_CustomNode(Name));
					}
				} 
			}
		}
	}
}
