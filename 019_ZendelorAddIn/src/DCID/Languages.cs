namespace Zendelor.AddIn.DCID
{
	using Zendelor.DCID.Interop;
	using Zendelor.AddIn.LibDGraph2;
	using Zendelor.LibDGraph2.Interop;

	/// <summary>
	/// Combined Wrapper-Class for ILanguages
	/// </summary>
	[System.Runtime.InteropServices.ComVisible(false)]
	[System.CLSCompliant(true)]
	public class Languages :  System.Collections.IEnumerable
	{
		/// <summary>
		/// The engine collection behind every member; set once in the constructor.
		/// </summary>
		internal ILanguages m_InternalCOMObject;
		internal ItemExistsIndexer m_ItemExistsIndexer;

		/// <summary>
		/// Wrapper-Class for ILanguages
		/// </summary>
		[System.CLSCompliant(false)]
		public Languages(ILanguages value)
		{
			m_InternalCOMObject = value;
			// The ItemExists indexer is built once and reused.
			m_ItemExistsIndexer = new ItemExistsIndexer(this);
		}

		///<summary>
		///Index operator 
		///</summary>
		public Language this[string Name]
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
					return new Language(m_InternalCOMObject.get_Item(Name));
				}
			} 
		}

		///<summary>
		///Get the collection size 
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
		///Get an item enumerator 
		///</summary>
		public System.Collections.IEnumerator GetEnumerator()
		{
			// The engine enumerator is wrapped so that foreach yields Language wrappers.
			return new LanguagesEnumerator(m_InternalCOMObject.GetEnumerator());
		}

		///<summary>
		///Delete all objects in the collection 
		///</summary>
		public void Clear()
		{
			m_InternalCOMObject.Clear();
		}

		///<summary>
		///Add a new object to the collection 
		///</summary>
		public Language Create(string Name)
		{
			// Create returns null when the engine gives no object; no exception is raised here.
			ILanguage ReturnValue = m_InternalCOMObject.Create(Name);
			if (ReturnValue == null)
			{
				return null; 
			}
			else
			{
				return new Language(ReturnValue);
			}
		}

		///<summary>
		///Delete an item 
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
		
			private Languages m_Owner; //Owner
		
			///<summary>Constructor</summary>
			public ItemExistsIndexer(Languages Owner)
			{
				m_Owner = Owner;
			}
		
			///<summary>Retrieve value</summary>
			public bool this[string Name]
			{
				get
				{
					// Answers whether the name is present without building a wrapper.
					return m_Owner.m_InternalCOMObject.get_ItemExists(Name);
				}
			}
		}
	}
}
