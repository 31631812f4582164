namespace Zendelor.AddIn.DCID
{
	using Zendelor.DCID.Interop;
	using Zendelor.AddIn.LibDGraph2;
	using Zendelor.LibDGraph2.Interop;

	/// <summary>
	/// Combined Wrapper-Class for IDTFeatureMatchTextKey
	/// </summary>
	[System.Runtime.InteropServices.ComVisible(false)]
	[System.CLSCompliant(true)]
	public class DTFeatureMatchTextKey
	{
		/// <summary>
		/// The engine object behind every member; set once in the constructor.
		/// </summary>
		internal IDTFeatureMatchTextKey m_InternalCOMObject;
		internal CustomNodeIndexer m_CustomNodeIndexer;

		/// <summary>
		/// Wrapper-Class for IDTFeatureMatchTextKey
		/// </summary>
		[System.CLSCompliant(false)]
		public DTFeatureMatchTextKey(IDTFeatureMatchTextKey value)
		{
			m_InternalCOMObject = value;
			m_CustomNodeIndexer = new CustomNodeIndexer(this);
		}

		///<summary>
		///Get Size
		///</summary>
		public Rect Size
		{
			get
			{
				// Returns null when the engine has no rectangle, so callers must check before use.
				if (m_InternalCOMObject.Size == null)
				{
					return null; 
				}
				else
				{
					return new Rect(m_InternalCOMObject.Size);
				}
			} 
		}

		///<summary>
		///Get MinSize
		///</summary>
		public Rect MinSize
		{
			get
			{
				if (m_InternalCOMObject.MinSize == null)
				{
					return null; 
				}
				else
				{
					return new Rect(m_InternalCOMObject.MinSize);
				}
			} 
		}

		///<summary>
		///Get MaxSize
		///</summary>
		public Rect MaxSize
		{
			get
			{
				if (m_InternalCOMObject.MaxSize == null)
				{
					return null; 
				}
				else
				{
					return new Rect(m_InternalCOMObject.MaxSize);
				}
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
		///Get and set Confidence
		///</summary>
		public double Confidence
		{
			get
			{
				// Confidence is passed through unchanged; the wrapper checks no range.
				return m_InternalCOMObject.Confidence;
			} 
			set
			{
				m_InternalCOMObject.Confidence = value;
			}
		}

		///<summary>
		///Get and set TextKeys
		///</summary>
		public string[] TextKeys
		{
			get
			{
				// The engine keeps text keys as a variant; each read converts it into a new string
				// array.
				return Converter.ConvertVariantToStringArray(m_InternalCOMObject.TextKeys);
			} 
			set
			{
				// The string array goes straight to the engine; later edits to the caller's array
				// are not read back by this wrapper.
				m_InternalCOMObject.TextKeys = value;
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

		///<summary>
		///Get and set Resegment
		///</summary>
		public bool Resegment
		{
			get
			{
				return m_InternalCOMObject.Resegment;
			} 
			set
			{
				m_InternalCOMObject.Resegment = value;
			}
		}

		///<summary>
		///Get and set TrueOnEmpty
		///</summary>
		public bool TrueOnEmpty
		{
			get
			{
				// TrueOnEmpty and TrueOnNotEmpty are separate engine flags; the wrapper does not
				// keep them consistent with each other.
				return m_InternalCOMObject.TrueOnEmpty;
			} 
			set
			{
				m_InternalCOMObject.TrueOnEmpty = value;
			}
		}

		///<summary>
		///Get and set TrueOnNotEmpty
		///</summary>
		public bool TrueOnNotEmpty
		{
			get
			{
				return m_InternalCOMObject.TrueOnNotEmpty;
			} 
			set
			{
				m_InternalCOMObject.TrueOnNotEmpty = value;
			}
		}

		///<summary>
		///Get and set Positioning
		///</summary>
		public bool Positioning
		{
			get
			{
				return m_InternalCOMObject.Positioning;
			} 
			set
			{
				m_InternalCOMObject.Positioning = value;
			}
		}
		/// <summary>
		///Indexer for CustomNode
		/// </summary>
		public class CustomNodeIndexer
		{
		
			private DTFeatureMatchTextKey m_Owner; //Owner
		
			///<summary>Constructor</summary>
			public CustomNodeIndexer(DTFeatureMatchTextKey Owner)
			{
				m_Owner = Owner;
			}
		
			///<summary>Set or retrieve value</summary>
			public Zendelor.AddIn.LibDGraph2.DGraph this[string Name]
			{
				get
				{
					// A missing node gives null; the engine is queried again to wrap a node that
					// is present.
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
                        // The typed null cast selects the DGraph overload of set_CustomNode.
                        m_Owner.m_InternalCOMObject.set_CustomNode(Name, null);
					}
					else
					{
						// Only the inner engine graph is stored, not the add-in wrapper.
						m_Owner.m_InternalCOMObject.set_CustomNode(Name, value.m_InternalCOMObject);
					}
			
				}
			}
		}
	}
}
