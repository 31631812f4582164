using System;
using System.Runtime.InteropServices;

using Zendelor;


namespace Zendelor.AddIn.DCID
{
	/// <summary>
	/// Provides indexed access to a group of DocumentInfo objects.
	/// </summary>
    [ComVisible(false)]
	[CLSCompliant(true)]
	public class DocumentInfos : System.Collections.IEnumerable
	{
		/// <summary>
		/// Unlike the other collections this one is keyed by name, not index.
		/// </summary>
		internal Zendelor.DCID.Interop.IDocumentInfos m_InternalCOMObject;
		/// <summary>
		/// Creates a new DocumentInfos from the given Zendelor.DCID.Interop.DocumentInfos.
		/// </summary>
        [CLSCompliant(false)]
		public DocumentInfos(Zendelor.DCID.Interop.IDocumentInfos value)
		{
			m_InternalCOMObject = value;
			
            // A single ItemExists indexer per wrapper, bound to this instance.
            m_ItemExistsIndexer = new ItemExistsIndexer(this);
		}
		
		/// <summary>
		/// Returns a single member of the DocumentInfos.
		/// </summary>
		public DocumentInfo this[string Name]
		{
            // get_Item is called twice; test ItemExists first if a missing name might throw on the
            // COM side.
            get { return (m_InternalCOMObject.get_Item(Name)== null ? null : new DocumentInfo(m_InternalCOMObject.get_Item(Name))); }
		}
		
		/// <summary>
		/// Returns the number of objects in the collection.
		/// </summary>
		public int Count
		{
			get { return m_InternalCOMObject.Count; }
		}

		/// <summary>
		/// Returns an indexer telling whether a document info with the given name exists.
		/// </summary>
		public ItemExistsIndexer ItemExists
		{
			// Allows ItemExists["name"] syntax, since C# has no named indexed properties.
			get { return m_ItemExistsIndexer; }
		}
		
		/// <summary>
		/// Returns an object supporting enumeration.
		/// </summary>
        public System.Collections.IEnumerator GetEnumerator()
        {
            return new DocumentInfosEnumerator(m_InternalCOMObject.GetEnumerator());
        }
		

		
		/// <summary>
		/// Clears the collection.
		/// </summary>
		public void Clear()
		{
			m_InternalCOMObject.Clear();
		}
		
		/// <summary>
		/// Creates a new DocumentInfo object.
		/// </summary>
		public DocumentInfo Create(string Name)
		{
            // Null from the COM Create is passed on as null; duplicate names are left to the COM
            // side.
            Zendelor.DCID.Interop.IDocumentInfo created = m_InternalCOMObject.Create(Name);
            return (created == null ? null : new DocumentInfo(created));
		}
		
		/// <summary>
		/// Removes the specified DocumentInfo from the collection.
		/// </summary>
		public void Remove(string Name)
		{
			// Removal is by name; the COM side decides what happens for an unknown name.
			m_InternalCOMObject.Remove(Name);
		}
        #region Nested Classes

		// Nested class / indexed property
		// This class enables access to the members of the collection by using the name of the document info as an indexer.
		public class ItemExistsIndexer
		{
            private DocumentInfos m_Owner = null;

			public ItemExistsIndexer(DocumentInfos Owner)
			{
				m_Owner = Owner;
			}
			
			public bool this[string Name]
			{
				// Goes straight to the COM object, so the answer reflects the collection at call
				// time.
				get { return m_Owner.m_InternalCOMObject.get_ItemExists(Name); }
			}
		}

        #endregion

        #region Internal Variables
		
		/// <summary>
		/// Set once in the constructor.
		/// </summary>
		internal ItemExistsIndexer m_ItemExistsIndexer;
		#endregion

	}
}
