/*
 * Wraps an IDTFeatureMatchImageSize COM object so callers see managed types. Width and height
 * limits come back as new TRange values, and named custom nodes are read or replaced through a
 * nested indexer that forwards to the same COM object.
 */
namespace Zendelor.AddIn.DCID
{
	using Zendelor.DCID.Interop;
	using Zendelor.AddIn.LibDGraph2;
	using Zendelor.LibDGraph2.Interop;

	/// <summary>
	/// Combined Wrapper-Class for IDTFeatureMatchImageSize
	/// </summary>
	[System.CLSCompliant(true)]
	[System.Runtime.InteropServices.ComVisible(false)]
	public class DTFeatureMatchImageSize
	{
		internal IDTFeatureMatchImageSize m_InternalCOMObject;
		internal CustomNodeIndexer m_CustomNodeIndexer;

		/// <summary>
		/// Wrapper-Class for IDTFeatureMatchImageSize
		/// </summary>
		[System.CLSCompliant(false)]
		public DTFeatureMatchImageSize(IDTFeatureMatchImageSize value)
		{
			m_InternalCOMObject = value;
			// The indexer keeps a back-reference to this wrapper, so it is created after
			// m_InternalCOMObject is set; CustomNode then hands out this one instance on every
			// call.
			m_CustomNodeIndexer = new CustomNodeIndexer(this);
		}

		///<summary>
		///Get ImageWidth
		///</summary>
		public TRange ImageWidth
		{
			get
			{
				// Each read builds a fresh TRange from the COM range's Min and Max, reading
				// ImageWidth once per bound.
				return new TRange(m_InternalCOMObject.ImageWidth.Min, m_InternalCOMObject.ImageWidth.Max);
			} 
		}

		///<summary>
		///Get ImageHeight
		///</summary>
		public TRange ImageHeight
		{
			get
			{
				return new TRange(m_InternalCOMObject.ImageHeight.Min, m_InternalCOMObject.ImageHeight.Max);
			} 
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

		/// <summary>
		///Indexer for CustomNode
		/// </summary>
		public class CustomNodeIndexer
		{
		
			private DTFeatureMatchImageSize m_Owner; //Owner
		
			///<summary>Constructor</summary>
			public CustomNodeIndexer(DTFeatureMatchImageSize Owner)
			{
				m_Owner = Owner;
			}
		
			///<summary>Set or retrieve value</summary>
			public Zendelor.AddIn.LibDGraph2.DGraph this[string Name]
			{
				get
				{
					// A missing node yields null rather than a DGraph around null; otherwise the
					// node is fetched again and wrapped.
					if (m_Owner.m_InternalCOMObject.get_CustomNode(Name) == null)
					{
						return null; 
					}
					else
					{
						return new Zendelor.AddIn.LibDGraph2.DGraph(m_Owner.m_InternalCOMObject.get_CustomNode(Name));
					}
				} 
				set
				{
					if (value == null)
					{
                        m_Owner.m_InternalCOMObject.set_CustomNode(Name, null);
					}
					else
					{
						// Only the inner COM object of the DGraph is handed over, not the managed
						// wrapper itself.
						m_Owner.m_InternalCOMObject.set_CustomNode(Name, value.m_InternalCOMObject);
					}
			
				}
			}
		}
	}
}
