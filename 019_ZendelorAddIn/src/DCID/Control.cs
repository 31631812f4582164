using System;
using System.Runtime.InteropServices;

using Zendelor;


namespace Zendelor.AddIn.DCID
{
	/// <summary>
	// Defines a document from the data capture xml file schema.
	/// </summary>
    [ComVisible(false)]
	[CLSCompliant(true)]
	public class Control
	{
		/// <summary>
		/// All properties forward to this COM object; nothing is cached, so values change as soon
		/// as the engine changes them.
		/// </summary>
		internal Zendelor.DCID.Interop.IControl m_InternalCOMObject;

		/// <summary>
		/// Creates a new Control from the given Zendelor.DCID.Interop.Control.
		/// </summary>
        [CLSCompliant(false)]
		public Control(Zendelor.DCID.Interop.IControl value)
		{
			m_InternalCOMObject = value;
		}
		
		/// <summary>
		/// Returns the CID version.
		/// </summary>
		public string CIDVersion
		{
			get { return m_InternalCOMObject.CIDVersion; }
		}
		
		/// <summary>
		/// Returns or sets the tag of the control. 
		/// </summary>
		public string Tag
		{
			get { return m_InternalCOMObject.Tag; }
			set { m_InternalCOMObject.Tag = value; }
		}
		
		/// <summary>
		/// Returns the current version of the control.
		/// </summary>
		public Version CurrentVersion
		{
            // A new Version wrapper is built on each read, and null is returned when the control
            // has no current version.
            get { return (m_InternalCOMObject.CurrentVersion == null ? null : new Version(m_InternalCOMObject.CurrentVersion)); }
		}
		
		/// <summary>
		/// Returns the history of the revisions of the control.
		/// </summary>
		public History History
		{
            // A new History wrapper is built on each read; null when the COM side has none.
            get { return (m_InternalCOMObject.History == null ? null : new History(m_InternalCOMObject.History)); }
		}
		
		/// <summary>
		/// Returns or sets the trace level of error handling during processing the control.
		/// If a runtime error occurs during execution, the trace level will specify whether there will be a warning, an error message or whether the method simply stops.
		/// </summary>
		public int TraceLevel
		{
			get { return m_InternalCOMObject.TraceLevel; }
			set { m_InternalCOMObject.TraceLevel = value; }
		}
		
		/// <summary>
		/// Returns or sets the client the control document has been created for.
		/// </summary>
		public string Client
		{
			get { return m_InternalCOMObject.Client; }
			set { m_InternalCOMObject.Client = value; }
		}
		
		/// <summary>
		/// Sets or gets whether the method will only be created in the selected documents.
		/// Additional to the selection statement references to the classes Document and Page the selection can also be adjusted using for example the property Page.Selected.<br>
		/// Default is False, ensure that this property is set to False when saving the document, otherwise the XML control document will not be complete! <br>
		/// </summary>
		public bool SaveSelectedOnly
		{
			// Leaving this true at save time writes only the selected documents, so the saved
			// control document lacks the others.
			get { return m_InternalCOMObject.SaveSelectedOnly; }
			set { m_InternalCOMObject.SaveSelectedOnly = value; }
		}
		
		/// <summary>
		/// Sets or gets whether the method will only be created in the modified documents.
		/// To save modified documents only, the property Document.Modified can be set<br>
		/// Default is False, ensure that this property is set to False when saving the document, otherwise the XML control document will not be complete! <br>
		/// </summary>
		public bool SaveModifiedOnly
		{
			// Same rule as SaveSelectedOnly: leave it false before a full save or unmodified
			// documents are left out.
			get { return m_InternalCOMObject.SaveModifiedOnly; }
			set { m_InternalCOMObject.SaveModifiedOnly = value; }
		}
		
		/// <summary>
		/// Returns whether the method has been stored in multiple files.<br>
		/// </summary>
		public bool IsSplitted
		{
			get { return m_InternalCOMObject.IsSplitted; }
		}
		
		/// <summary>
		/// When saving a method to the xml schema, the Save method uses the Split property with the above mentioned values.<br>
		/// In order to save to the xml schema with a split filename, the following steps have to be taken:<br>
		/// - Set the Split property<br>
		/// - Use the Save method without parameters (see the example below)<br>
		/// </summary>
		public bool Split
		{
			// Write-only; read IsSplitted to find out whether a loaded method was stored split.
			set {m_InternalCOMObject.Split = value;}
		}
	}
}
