using System;
using System.Runtime.InteropServices;

using Zendelor;


namespace Zendelor.AddIn.DCID
{
	/// <summary>
	///  Defines a document data object.
	/// </summary>
	[ComVisible(false)]
	[CLSCompliant(true)]
	public class DocumentInfo
	{

		/// <summary>
		/// Entries are keyed by name in DocumentInfos, so Name is read-only and changed only
		/// through Rename.
		/// </summary>
		internal Zendelor.DCID.Interop.IDocumentInfo m_InternalCOMObject;
		/// <summary>
		/// Creates a new DocumentInfo from the given Zendelor.DCID.Interop.DocumentInfo.
		/// </summary>
        [CLSCompliant(false)]
		public DocumentInfo(Zendelor.DCID.Interop.IDocumentInfo value)
		{
			m_InternalCOMObject = value;
		}
		
		/// <summary>
		/// Returns the name of the document info.
		/// </summary>
		public string Name
		{
			// No setter: use Rename so the owning collection stays keyed correctly.
			get { return m_InternalCOMObject.Name; }
		}
	
		/// <summary>
		/// Returns or sets the tag of the document info. 
		/// </summary>
		public string Tag
		{
			get { return m_InternalCOMObject.Tag; }
			set { m_InternalCOMObject.Tag = value; }
		}
		
		/// <summary>
		/// Returns or sets the value of the document info. 
		/// </summary>
		public string Value
		{
			get { return m_InternalCOMObject.Value; }
			set { m_InternalCOMObject.Value = value; }
		}
	
		 
	
		/// <summary>
		/// Change the name of the document info.
		/// </summary>
		public void Rename(string NewName)
		{
			// Name clashes and unknown names are left to the COM side to handle.
			m_InternalCOMObject.Rename(NewName);
		}
	}
}
