using System;
using System.Runtime.InteropServices;

using Zendelor;


namespace Zendelor.AddIn.DCID
{
	/// <summary>
	/// The DBLayout object defines Visual Designer DataBase specific information.
	/// </summary>
    [ComVisible(false)]
	[CLSCompliant(true)]
	public class DBLayout
	{
		/// <summary>
		/// The indexer is created in the constructor and reads this field at call time.
		/// </summary>
		internal Zendelor.DCID.Interop.IDBLayout m_InternalCOMObject;
		
		/// <summary>
		/// Creates a new DBLayout from the given Zendelor.DCID.Interop.DBLayout.
		/// </summary>
        [CLSCompliant(false)]
		public DBLayout(Zendelor.DCID.Interop.IDBLayout value)
		{
			m_InternalCOMObject = value;
			
			// Unlike Document's indexer, this one is read-only: DB layout graphs cannot be
			// replaced through it.
			m_CustomNodeIndexer = new DBLayout.CustomNodeIndexer(this);
		}
		
		/// <summary>
		/// Returns an indexer for the dgraph.<br>
		/// The graphs are numbered from 0 .. graph count - 1.
		/// </summary>
		public CustomNodeIndexer CustomNode
		{
			get { return m_CustomNodeIndexer; }
		}

		/// <summary>
		/// Returns master data tables.
		/// </summary>
		public MasterDataTables MasterDataTables
		{
            // Null when the layout has no master data tables; a new wrapper on each read.
            get { return (m_InternalCOMObject.MasterDataTables == null ? null : new MasterDataTables(m_InternalCOMObject.MasterDataTables)); }
		}
		
		/// <summary>
		/// Returns the match parameters.
		/// </summary>
		public MatchParameters MatchParameters
		{
            get { return (m_InternalCOMObject.MatchParameters == null ? null : new MatchParameters(m_InternalCOMObject.MatchParameters)); }
		}

        #region Nested Classes

		// Nested class / indexed property
		// This class enables access to the members of the collection by using  the name of the graph as an indexer.
		public class CustomNodeIndexer
		{
            private DBLayout m_Owner = null;

			public CustomNodeIndexer(DBLayout Owner)
			{
				m_Owner = Owner;
			}
			
			public Zendelor.AddIn.LibDGraph2.DGraph this[string Name]
			{
                // get_CustomNode is called twice; an unknown name gives null.
                get { return (m_Owner.m_InternalCOMObject.get_CustomNode(Name) == null ? null : new Zendelor.AddIn.LibDGraph2.DGraph(m_Owner.m_InternalCOMObject.get_CustomNode(Name))); }
			}
		}

        #endregion

        #region Internal Variables
		
		/// <summary>
		/// Set once in the constructor.
		/// </summary>
		internal CustomNodeIndexer m_CustomNodeIndexer;
		#endregion
	}
}
