/*
 * Wraps an IGlobalScripts COM object. PageScripts comes back wrapped in a new Scripts object, or
 * as null. Named custom nodes are read through a nested indexer that reaches the COM object via
 * this wrapper.
 */
namespace Zendelor.AddIn.DCID
{
	using Zendelor.DCID.Interop;
	using Zendelor.AddIn.LibDGraph2;
	using Zendelor.LibDGraph2.Interop;

	/// <summary>
	/// Combined Wrapper-Class for IGlobalScripts
	/// </summary>
	[System.CLSCompliant(true)]
	[System.Runtime.InteropServices.ComVisible(false)]
	public class GlobalScripts
	{
		internal IGlobalScripts m_InternalCOMObject;
		internal CustomNodeIndexer m_CustomNodeIndexer;

		/// <summary>
		/// Wrapper-Class for IGlobalScripts
		/// </summary>
		[System.CLSCompliant(false)]
		public GlobalScripts(IGlobalScripts value)
		{
			m_InternalCOMObject = value;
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
		///Return list of page scripts 
		///</summary>
		public Scripts PageScripts
		{
			get
			{
				// A new Scripts wrapper is made on each read, so two reads give two distinct
				// wrapper instances.
				if (m_InternalCOMObject.PageScripts == null)
				{
					return null; 
				}
				else
				{
					return new Scripts(m_InternalCOMObject.PageScripts);
				}
			} 
		}
		/// <summary>
		///Indexer for CustomNode
		/// </summary>
		public class CustomNodeIndexer
		{
		
			private GlobalScripts m_Owner; //Owner
		
			///<summary>Constructor</summary>
			public CustomNodeIndexer(GlobalScripts Owner)
			{
				m_Owner = Owner;
			}
		
			///<summary>Retrieve value</summary>
			public Zendelor.AddIn.LibDGraph2.DGraph this[string Name]
			{
				get
				{
					// The indexer is read-only because no setter is offered; a null from
					// get_CustomNode gives null instead of a DGraph wrapping null.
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
