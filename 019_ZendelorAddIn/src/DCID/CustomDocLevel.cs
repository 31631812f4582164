using System;
using System.Runtime.InteropServices;

using Zendelor;


namespace Zendelor.AddIn.DCID
{
	/// <summary>
	/// Defines a custom doc level of a document to handle a special query for value entry functions.
	/// The idea is: do not change the existing doc levels of the predefined DC documents (e.g. Invoice, DeliveryNote, ...)! 
	/// If you want to add specific functionality (e.g. using a special graph for the anchor point detection) you have to use
	/// the customdoc level functionality mentioned here.
	/// Anchor points for value entry functions can be defined and determined on three different
	/// doc levels:<br>
	/// The custom doc level has to be filled in the same way the document level would have been filled<br>
	///e.g. the corresponding graph on document level can be accessed through the property Document.CustomNode("MyAnchorPoint")<br>
	///- The property of the page level is ecidCustomDocLevel, the corresponding graph on page level can be accessed through<br>
	/// the property Page.CustomNodes("MyAnchorPoint") if the property Page.CustomDocLevel is set to "MyAnchorPointDocLevel".<br>
	///The following screenshot shows how to define a custom doc level in the designer program:<br>
	///<br>
	/// </summary>
    [ComVisible(false)]
	[CLSCompliant(true)]
	public class CustomDocLevel
	{
        /// <summary>
        /// The indexer below reads this field through its owner, so it must be set before any
        /// CustomNode access.
        /// </summary>
        internal Zendelor.DCID.Interop.ICustomDocLevel m_InternalCOMObject;
       
		/// <summary>
		/// Creates a new CustomDocLevel from the given Zendelor.DCID.Interop.CustomDocLevel.
		/// </summary>
        [CLSCompliant(false)]
		public CustomDocLevel(Zendelor.DCID.Interop.ICustomDocLevel value)
		{
			// The indexer is created after the COM object is stored and keeps a reference to this
			// wrapper, not to the COM object, so both always agree.
			m_InternalCOMObject = value;
			
		    // One indexer per wrapper, returned on every CustomNode read; it holds no state
		    // besides its owner.
		    m_CustomNodeIndexer = new CustomNodeIndexer(this);
		}
		
		/// <summary>
		/// Returns or sets the name of the custom doc level object.
		/// </summary>
		public string Name
		{
			get { return m_InternalCOMObject.Name; }
			set { m_InternalCOMObject.Name = value; }
		}
		
		/// <summary>
		/// Returns or sets the tag of the custom doc level object.
		/// </summary>
		public string Tag
		{
			get { return m_InternalCOMObject.Tag; }
			set { m_InternalCOMObject.Tag = value; }
		}
		
		/// <summary>
		/// Returns the index of the custom doc level object.
		/// </summary>
		public int Index
		{
			get { return m_InternalCOMObject.Index; }
		}
		
		/// <summary>
		/// Returns an indexer for the dgraph.<br>
		/// The fill level of the doc level can be accessed through the property CustomNode of the Document class.<br>
		/// The document level properties ecidCustomNode of the page has to be set to "MyAnchorPoint", such that the <br>
		/// page/document corresponding in the page list will use this doc level.<br>
		/// </summary>
		public CustomNodeIndexer CustomNode
		{
			// Gives CustomNode["name"] syntax, since C# has no named indexed properties.
			get { return m_CustomNodeIndexer; }
		}
		
		/// <summary>
		/// Returns the scripts.
		/// </summary>
		public Scripts Scripts
		{
            // Null when the doc level has no scripts; otherwise a new wrapper on each read.
            get { return (m_InternalCOMObject.Scripts == null ? null : new Scripts(m_InternalCOMObject.Scripts)); }
		}
		
		/// <summary>
		/// sets or gets an alternative display name (optional).
		/// the name can refer to a specific language already existing in the MDB or to 
		/// non-existing destination objects or languages which will be created by the EFC.
		/// </summary>
		public string DisplayName
		{
			get { return m_InternalCOMObject.DisplayName; }
			set { m_InternalCOMObject.DisplayName = value; }
		}

        #region Nested Classes

		// Nested class / indexed property
		// This class enables access to the members of the collection by using the name of the graph as an indexer.
		public class CustomNodeIndexer
		{
            /// <summary>
            /// Reads go through the owner's field at call time, so the indexer always uses the
            /// owner's current COM object.
            /// </summary>
            private CustomDocLevel m_Owner = null;

			public CustomNodeIndexer(CustomDocLevel Owner)
			{
				m_Owner = Owner;
			}
			
		    public Zendelor.AddIn.LibDGraph2.DGraph this[string Name]
			{
                // get_CustomNode is called twice per read; a missing graph name returns null
                // rather than throwing here.
                get { return (m_Owner.m_InternalCOMObject.get_CustomNode(Name) == null ? null : new Zendelor.AddIn.LibDGraph2.DGraph(m_Owner.m_InternalCOMObject.get_CustomNode(Name))); }
                // Assigning null passes null to set_CustomNode, clearing the graph stored under
                // that name.
                set { m_Owner.m_InternalCOMObject.set_CustomNode(Name, value == null ? null : value.m_InternalCOMObject); }
			}
		}

        #endregion

        #region Internal Variables
		
		/// <summary>
		/// Set once in the constructor and never reassigned.
		/// </summary>
		internal CustomNodeIndexer m_CustomNodeIndexer;
		#endregion
	}
}
