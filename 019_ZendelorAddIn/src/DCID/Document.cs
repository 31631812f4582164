using System;
using System.Runtime.InteropServices;

using Zendelor;


namespace Zendelor.AddIn.DCID
{
	/// <summary>
	//  Defines a documenty. 
	/// </summary>
    [ComVisible(false)]
	[CLSCompliant(true)]
	public class Document
	{
		/// <summary>
		/// The central wrapper: every child object (pages, regions, constraints, scripts) is
		/// wrapped anew on each property read, so keep a reference if it will be reused.
		/// </summary>
		internal Zendelor.DCID.Interop.IDocument m_InternalCOMObject;

		/// <summary>
		/// Creates a new Document from the given Zendelor.DCID.Interop.Document.
		/// </summary>
        [CLSCompliant(false)]
		public Document(Zendelor.DCID.Interop.IDocument value)
		{
			m_InternalCOMObject = value;
			
			// The indexer keeps this wrapper as its owner, so it must be built after the COM
			// object is stored.
			m_CustomNodeIndexer = new Document.CustomNodeIndexer(this);
		}
		
		/// <summary>
		/// Returns the name of the document.
		/// </summary>
		public string Name
		{
			get { return m_InternalCOMObject.Name; }
		}
		
		/// <summary>
		/// Returns or sets the tag of the document.
		/// </summary>
		public string Tag
		{
			get { return m_InternalCOMObject.Tag; }
			set { m_InternalCOMObject.Tag = value; }
		}
		
		/// <summary>
		/// Returns an indexer for the Graph2 EFC.<br>
		/// Document level graphs are used normally to find anchor points.<br>
		/// They will be used to find anchor points only on this doc level.<br>
		/// Lower doc levels (page/scroll region) have to be set to use this doc level (page: doc level, scroll region: anchor level)<br>
		/// The graphs are always numbered from 0 .. graph count - 1.<br>
		/// Ensure that the doc level is not set to one of the internal doc levels provided by Visual Designer (ecidInvoice, ecidCheckable, etc.)<br>
		/// </summary>
		public CustomNodeIndexer CustomNode
		{
			get { return m_CustomNodeIndexer; }
		}
		
		/// <summary>
		/// Returns the regions.
		/// </summary>
		public Regions Regions
		{
			// A new Regions wrapper on each read; null when the document has none.
			get { return (m_InternalCOMObject.Regions== null ? null : new Regions(m_InternalCOMObject.Regions)); }
		}
		
		/// <summary>
		/// Returns the verify parameter.
		/// </summary>
		public VerifyDocument VerifyParameter
		{
            get { return (m_InternalCOMObject.VerifyParameter == null ? null : new VerifyDocument(m_InternalCOMObject.VerifyParameter)); }
		}
		
		/// <summary>
		/// Returns the document template.
		/// </summary>
		public DocumentTemplate Template
		{
			get { return (m_InternalCOMObject.Template == null ? null : new DocumentTemplate(m_InternalCOMObject.Template)); }
		}
		
		/// <summary>
		/// Returns the DocumentParts.
		/// </summary>
		public DocumentParts Parts
		{
			get { return (m_InternalCOMObject.Parts == null ? null : new DocumentParts(m_InternalCOMObject.Parts)); }
		}	
		
		/// <summary>
		/// sets or gets whether the document is designed for video coding, this means
		/// all ocr-processed results are immediately displayed in red. 
		/// </summary>
		public bool Videocoding
		{
			get { return m_InternalCOMObject.Videocoding; }
			set { m_InternalCOMObject.Videocoding = value; }
		}
		
		/// <summary>
		/// Returns the constraints of the document.
		/// </summary>
		public Constraints Constraints
		{
			// A new Constraints wrapper on each read; the collection itself is live.
			get { return (m_InternalCOMObject.Constraints == null ? null : new Constraints(m_InternalCOMObject.Constraints)); }
		}
		
		/// <summary>
		/// Returns the pages of the document
		/// </summary>
		public Pages Pages
		{
			// Null when the document has no pages; otherwise a fresh wrapper.
			get { return (m_InternalCOMObject.Pages == null ? null : new Pages(m_InternalCOMObject.Pages)); }
		}
		
		/// <summary>
		/// Returns the scripts.
		/// </summary>
		public Scripts Scripts
		{
			get { return (m_InternalCOMObject.Scripts == null ? null : new Scripts(m_InternalCOMObject.Scripts)); }
		}
		/// <summary>
		/// Sets or gets whether all constraints will be overriden, even if
		/// the constraint functions fail. For example, numbers would be accepted
		/// even when the check digit is wrong. This is like a verification option 
		/// but for constraints.
		/// </summary>
		public bool OverrideConstraints
		{
			get { return m_InternalCOMObject.OverrideConstraints; }
			// When true, failing constraint checks, such as a wrong check digit, no longer reject
			// the value.
			set { m_InternalCOMObject.OverrideConstraints = value; }
		}	
		
		/// <summary>
		/// Provides access to user defined document variables. Use this
		/// members to exchange data between the preprocessing module and the 
		/// individual scripts or data capture scripts. 
		/// </summary>		
		public DocumentParameters DocumentParameters
		{
            // A new wrapper on each read; the parameters are shared with the preprocessing module
            // through the COM object.
            get { return (m_InternalCOMObject.DocumentParameters == null ? null : new DocumentParameters(m_InternalCOMObject.DocumentParameters)); }
		}
		
		/// <summary>
		/// Provides access to document information objects.
		/// </summary>
		public DocumentInfos DocumentInfos
		{
            get { return (m_InternalCOMObject.DocumentInfos == null ? null : new DocumentInfos(m_InternalCOMObject.DocumentInfos)); }
		}
		
		/// <summary>
		/// Returns whether the document supports attachments.
		/// </summary>
		public bool AllowAttachments
		{
			get { return m_InternalCOMObject.AllowAttachments; }
		}
		
		/// <summary>
		/// sets or gets the selection status of the document (other property: ecidSelectedOnly).<br>
		/// </summary>
		public bool Selected
		{
			get { return m_InternalCOMObject.Selected; }
			// Matters when Control.SaveSelectedOnly is true: only selected documents are then
			// saved.
			set { m_InternalCOMObject.Selected = value; }
		}
		
		/// <summary>
		/// Returns or sets whether the document has been modified.
		/// </summary>
		public bool Modified
		{
			get { return m_InternalCOMObject.Modified; }
			// Matters when Control.SaveModifiedOnly is true: unmodified documents are then left
			// out of the save.
			set { m_InternalCOMObject.Modified = value; }
		}
		
		/// <summary>
		/// Returns or sets whether the document has been changed by the client.
		/// In other words the document's data have been changed outside the
		/// data capture module and the document's data now differs from the image.
		/// This value should usually be set with AddIn.LibDGraph2.Document.Modified property.
		/// When the client has changed the data in the displayed graphs, this
		/// property and the AddIn.LibDGraph2.Document.Modified value should be set to true,
		/// so that the displayed image is recalculated by the data capture module.
		/// </summary>
		public bool ChangedByClient
		{
			get { return m_InternalCOMObject.ChangedByClient; }
			// Set together with the LibDGraph2 document's Modified flag so the data capture module
			// recalculates the image.
			set { m_InternalCOMObject.ChangedByClient = value; }
		}
		
		/// <summary>
		/// sets or gets the first page determining the cover sheet or transaction sheet of a document.
		/// Like a content sensitive help this page is always consulted by entering this field.
		/// This is useful if the incoming mail has to be checked before entering the form content.
		/// </summary>
		public string FallbackPage
		{
			get { return m_InternalCOMObject.FallbackPage; }
			set { m_InternalCOMObject.FallbackPage = value; }
		}
		
		/// <summary>
		/// Rename the document.
		/// </summary>
		public void Rename(string NewName)
		{
			m_InternalCOMObject.Rename(NewName);
		}
		
		/// <summary>
		/// Retrieves the minimum number of sheets defined for this document.
		/// Depending on customization, you cannot save the document unless
		/// the document contains that many sheets. 
		/// </summary>
		public int GetMinSheets()
		{
			// The value comes from customization; the wrapper itself enforces nothing at save
			// time.
			return m_InternalCOMObject.GetMinSheets();
		}
		
		/// <summary>
		/// Retrieves the maximum number of sheets defined for this document type. 
		/// If the maximum number is -1, there is no upper limit. Depending on customization, 
		/// you cannot save the document if it contains more sheets than that.
		/// </summary>
		public int GetMaxSheets()
		{
			// -1 means no upper limit, so test for it before comparing sheet counts.
			return m_InternalCOMObject.GetMaxSheets();
		}
		
		/// <summary>
		/// Retrieve all frontpage/backpage combinations arrays for this document type
		/// up to the specified sheets limit. Retrieved in sheets then appear in
		/// pairs as page names of front pages in the even indices of the returned array
		/// and page names of back pages in the odd indices of the returned value.
		/// For example, this is what you get for one sheet: 
		/// ' index=0 - front page page name
		/// ' index=1 - back page page name
		/// ' The next two contain page names for the second sheet
		/// ' index=2 - front page page name
		/// ' index=3 - back page page name
		/// ' etc...
		/// Depending on customization, the page name array will be empty until the
		/// document is customized. After that, the page names in the array
		/// do not depend on the sheets numbers, but there will be an empty valued
		/// array for the next sheet to move on (the next variable will be concealed somehow). 
		/// Front page names will be -1 and back page names will be -1 if they aren't
		/// being defined or don't exist. Use Page.GetCoverTransactionPages if you 
		/// want to get many combinations at once in convenient way. 
		/// </summary>
		public string[] GetFrontPages(int lSheets, int lSheetIndex)
		{
			// Front page names sit at even indices; for 2 sheets, indices 0 and 2 are fronts and 1
			// and 3 are backs.
			return Converter.ConvertVariantToStringArray(m_InternalCOMObject.GetFrontPages(lSheets, lSheetIndex));
		}
		
		/// <summary>
		/// Retrieve all frontpage/backpage combinations arrays for this document type
		/// up to the specified sheets limit. Retrieved in sheets then appear in
		/// pairs as page names of front pages in the even indices of the returned array
		/// and page names of back pages in the odd indices of the returned value.
		/// For example, this is what you get for one sheet: 
		/// ' index=0 - front page page name
		/// ' index=1 - back page page name
		/// ' The next two contain page names for the second sheet
		/// ' index=2 - front page page name
		/// ' index=3 - back page page name
		/// ' etc...
		/// Depending on customization, the page name array will be empty until the
		/// document is customized. After that, the page names in the array
		/// do not depend on the sheets numbers, but there will be an empty valued
		/// array for the next sheet to move on (the next variable will be concealed somehow). 
		/// Front page names will be -1 and back page names will be -1 if they aren't
		/// being defined or don't exist. Use migrated Page.GetCoverTransactionPages 
		/// if you want to get many combinations at once in convenient way. 
		/// </summary>
		public string[] GetBackPages(int lSheets, int lSheetIndex)
		{
			// Same layout as GetFrontPages; the variant is converted to a new string array on each
			// call.
			return Converter.ConvertVariantToStringArray(m_InternalCOMObject.GetBackPages(lSheets, lSheetIndex));
		}
		
		/// <summary>
		/// Adds the specified page to the document.
		/// </summary>
		public void AddPage(string Name)
		{
			// Pages are added and removed by name; unknown or duplicate names are handled by the
			// COM side.
			m_InternalCOMObject.AddPage(Name);
		}
		
		/// <summary>
		/// Removes the specified page from the document.
		/// </summary>
		public void RemovePage(string Name)
		{
			m_InternalCOMObject.RemovePage(Name);
		}
        #region Nested Classes

		// Nested class / indexed property
		// This class enables access to the members of the collection by using the name of the graph as an indexer.
		public class CustomNodeIndexer
		{
            private Document m_Owner = null;

			public CustomNodeIndexer(Document Owner)
			{
				m_Owner = Owner;
			}
			
			/// <summary>
			/// A missing graph name gives null; assigning null clears that graph.
			/// </summary>
			public Zendelor.AddIn.LibDGraph2.DGraph this[string Name]
			{
                // get_CustomNode is called twice for one read.
                get { return (m_Owner.m_InternalCOMObject.get_CustomNode(Name) == null ? null : new Zendelor.AddIn.LibDGraph2.DGraph(m_Owner.m_InternalCOMObject.get_CustomNode(Name))); }
                // Stores the graph's COM object, so later changes made through the same DGraph
                // wrapper reach the document.
                set { m_Owner.m_InternalCOMObject.set_CustomNode(Name, value == null ? null : value.m_InternalCOMObject); }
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
