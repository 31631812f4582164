/*
 * Wraps an IDTFeatureMatchObjectShape COM object. The size limits and the ROI are returned as new
 * Rect wrappers, or as null when the COM side has none. The pixel limits come back as a new
 * TRange, and named custom nodes pass through a nested indexer bound to this wrapper.
 */
namespace Zendelor.AddIn.DCID
{
	using Zendelor.DCID.Interop;
	using Zendelor.AddIn.LibDGraph2;
	using Zendelor.LibDGraph2.Interop;

	/// <summary>
	/// Combined Wrapper-Class for IDTFeatureMatchObjectShape
	/// </summary>
	[System.Runtime.InteropServices.ComVisible(false)]
	[System.CLSCompliant(true)]
	public class DTFeatureMatchObjectShape
	{
		internal IDTFeatureMatchObjectShape m_InternalCOMObject;
		internal CustomNodeIndexer m_CustomNodeIndexer;

		/// <summary>
		/// Wrapper-Class for IDTFeatureMatchObjectShape
		/// </summary>
		[System.CLSCompliant(false)]
		public DTFeatureMatchObjectShape(IDTFeatureMatchObjectShape value)
		{
			m_InternalCOMObject = value;
			// Created after the COM reference is stored, because the indexer reaches that
			// reference through this owner on every access.
			m_CustomNodeIndexer = new CustomNodeIndexer(this);
		}

		///<summary>
		///Get ObjectMinSize
		///</summary>
		public Rect ObjectMinSize
		{
			get
			{
				// The null test keeps callers from getting a Rect around a null COM object;
				// ObjectMaxSize and ROI follow the same pattern.
				if (m_InternalCOMObject.ObjectMinSize == null)
				{
					return null; 
				}
				else
				{
					return new Rect(m_InternalCOMObject.ObjectMinSize);
				}
			} 
		}

		///<summary>
		///Get ObjectMaxSize
		///</summary>
		public Rect ObjectMaxSize
		{
			get
			{
				if (m_InternalCOMObject.ObjectMaxSize == null)
				{
					return null; 
				}
				else
				{
					return new Rect(m_InternalCOMObject.ObjectMaxSize);
				}
			} 
		}

		///<summary>
		///Get ObjectPixel
		///</summary>
		public TRange ObjectPixel
		{
			get
			{
				// Min and Max are read off the COM range and copied into a new TRange on each
				// access.
				return new TRange(m_InternalCOMObject.ObjectPixel.Min, m_InternalCOMObject.ObjectPixel.Max);
			} 
		}

		///<summary>
		///Get ROI
		///</summary>
		public Rect ROI
		{
			get
			{
				if (m_InternalCOMObject.ROI == null)
				{
					return null; 
				}
				else
				{
					return new Rect(m_InternalCOMObject.ROI);
				}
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
		
			private DTFeatureMatchObjectShape m_Owner; //Owner
		
			///<summary>Constructor</summary>
			public CustomNodeIndexer(DTFeatureMatchObjectShape Owner)
			{
				m_Owner = Owner;
			}
		
			///<summary>Set or retrieve value</summary>
			public Zendelor.AddIn.LibDGraph2.DGraph this[string Name]
			{
				get
				{
					// For a name that is found, get_CustomNode is called twice: once to test for
					// null and once to get the object to wrap.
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
                        // A null value goes straight to set_CustomNode, and what happens to the
                        // named node is left to the COM object.
                        m_Owner.m_InternalCOMObject.set_CustomNode(Name, null);
					}
					else
					{
						m_Owner.m_InternalCOMObject.set_CustomNode(Name, value.m_InternalCOMObject);
					}
			
				}
			}
		}
	}
}
