namespace Zendelor.AddIn.DCID
{
	using Zendelor.DCID.Interop;
	using Zendelor.AddIn.LibDGraph2;
	using Zendelor.LibDGraph2.Interop;

	/// <summary>
	/// Combined Wrapper-Class for IMasterDataColumns
	/// </summary>
	[System.Runtime.InteropServices.ComVisible(false)]
	[System.CLSCompliant(true)]
	public class MasterDataColumns :  System.Collections.IEnumerable
	{
		/// <summary>
		/// The engine collection behind every member; set once in the constructor.
		/// </summary>
		internal IMasterDataColumns m_InternalCOMObject;
		internal ItemExistsIndexer m_ItemExistsIndexer;

		/// <summary>
		/// Wrapper-Class for IMasterDataColumns
		/// </summary>
		[System.CLSCompliant(false)]
		public MasterDataColumns(IMasterDataColumns value)
		{
			m_InternalCOMObject = value;
			// The ItemExists indexer is built once and reused.
			m_ItemExistsIndexer = new ItemExistsIndexer(this);
		}

		///<summary>
		///Returns a column by item name 
		///</summary>
		public MasterDataColumn this[string Name]
		{
			get
			{
				// An unknown name yields null; the engine lookup runs twice for a name that
				// exists.
				if (m_InternalCOMObject.get_Item(Name) == null)
				{
					return null; 
				}
				else
				{
					return new MasterDataColumn(m_InternalCOMObject.get_Item(Name));
				}
			} 
		}

		///<summary>
		///Gets the count of columns 
		///</summary>
		public int Count
		{
			get
			{
				return m_InternalCOMObject.Count;
			}
		}

		///<summary>
		///ItemExists
		///</summary>
		public ItemExistsIndexer ItemExists
		{
			get
			{
				return m_ItemExistsIndexer;
			}
		}

		///<summary>
		///Gets an enumeration object 
		///</summary>
		public System.Collections.IEnumerator GetEnumerator()
		{
			// The engine enumerator is wrapped so that foreach yields MasterDataColumn wrappers.
			return new MasterDataColumnsEnumerator(m_InternalCOMObject.GetEnumerator());
		}

		///<summary>
		///Clears all columns in the collection 
		///</summary>
		public void Clear()
		{
			m_InternalCOMObject.Clear();
		}

		///<summary>
		///Create a new column in the collection 
		///</summary>
		public MasterDataColumn Create(string Name)
		{
			// Create returns null when the engine gives no column; no exception is raised here.
			IMasterDataColumn ReturnValue = m_InternalCOMObject.Create(Name);
			if (ReturnValue == null)
			{
				return null; 
			}
			else
			{
				return new MasterDataColumn(ReturnValue);
			}
		}

		///<summary>
		///Remove a column 
		///</summary>
		public void Remove(string Name)
		{
			m_InternalCOMObject.Remove(Name);
		}
		/// <summary>
		///Indexer for ItemExists
		/// </summary>
		public class ItemExistsIndexer
		{
		
			private MasterDataColumns m_Owner; //Owner
		
			///<summary>Constructor</summary>
			public ItemExistsIndexer(MasterDataColumns Owner)
			{
				m_Owner = Owner;
			}
		
			///<summary>Retrieve value</summary>
			public bool this[string Name]
			{
				get
				{
					// Answers whether the column is present without building a wrapper.
					return m_Owner.m_InternalCOMObject.get_ItemExists(Name);
				}
			}
		}
	}
}
