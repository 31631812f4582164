namespace Zendelor.AddIn.DCID
{
	using Zendelor.DCID.Interop;
	using Zendelor.AddIn.LibDGraph2;
	using Zendelor.LibDGraph2.Interop;

	/// <summary>
	/// Combined Wrapper-Class for IDTFeatureMatchTextLine
	/// </summary>
	[System.CLSCompliant(true)]
	[System.Runtime.InteropServices.ComVisible(false)]
	public class DTFeatureMatchTextLine
	{
		/// <summary>
		/// The engine object behind every member; set once in the constructor.
		/// </summary>
		internal IDTFeatureMatchTextLine m_InternalCOMObject;
		internal CustomNodeIndexer m_CustomNodeIndexer;

		/// <summary>
		/// Wrapper-Class for IDTFeatureMatchTextLine
		/// </summary>
		[System.CLSCompliant(false)]
		public DTFeatureMatchTextLine(IDTFeatureMatchTextLine value)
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
				// Returns null when the engine has no rectangle; otherwise a fresh Rect wrapper
				// each time.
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
		///Get WordCount
		///</summary>
		public TRange WordCount
		{
			get
			{
				// WordCount is copied into a new TRange, so edits to the result are not written
				// back.
				return new TRange(m_InternalCOMObject.WordCount.Min, m_InternalCOMObject.WordCount.Max);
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
		///Get and set TextLines
		///</summary>
		public string[] TextLines
		{
			get
			{
				// The variant list of text lines is converted into a new string array on every
				// read.
				return Converter.ConvertVariantToStringArray(m_InternalCOMObject.TextLines);
			} 
			set
			{
				// The array goes straight to the engine; this setter does not convert it.
				m_InternalCOMObject.TextLines = value;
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
				// TrueOnEmpty and TrueOnNotEmpty are independent flags; nothing here keeps them
				// consistent.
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
		
			private DTFeatureMatchTextLine m_Owner; //Owner
		
			///<summary>Constructor</summary>
			public CustomNodeIndexer(DTFeatureMatchTextLine Owner)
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
						m_Owner.m_InternalCOMObject.set_CustomNode(Name, value.m_InternalCOMObject);
					}
			
				}
			}
		}
	}
}
