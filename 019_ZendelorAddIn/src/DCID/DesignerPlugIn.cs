using System;
using System.Runtime.InteropServices;

using Zendelor;


namespace Zendelor.AddIn.DCID
{
	/// <summary>
	/// Provides members to specify designer plugins.
	/// </summary>
    [ComVisible(false)]
	[CLSCompliant(true)]
	public class DesignerPlugIn
	{

		/// <summary>
		/// Plain pass-through of plug-in settings to the COM object.
		/// </summary>
		internal Zendelor.DCID.Interop.IDesignerPlugIn m_InternalCOMObject;
		
		/// <summary>
		/// Creates a new DesignerPlugIn from the given Zendelor.DCID.Interop.DesignerPlugIn.
		/// </summary>
        [CLSCompliant(false)]
		public DesignerPlugIn(Zendelor.DCID.Interop.IDesignerPlugIn value)
		{
			m_InternalCOMObject = value;
		}
		
		/// <summary>
		/// Returns the index of the designer plugin
		/// </summary>
		public int Index
		{
			// Position in DesignerPlugIns at call time; it shifts after Remove or Move.
			get { return m_InternalCOMObject.Index; }
		}
	
		/// <summary>
		/// Returns or sets the name of the designer plugin
		/// </summary>
		public string Name
		{
			get { return m_InternalCOMObject.Name; }
			set { m_InternalCOMObject.Name = value; }
		}
		
		/// <summary>
		/// Returns or sets the display name of the designer plugin item (optional).
		/// This is the name being displayed in the Designer GUI.
		/// </summary>
		public string DisplayName
		{
			get { return m_InternalCOMObject.DisplayName; }
			set { m_InternalCOMObject.DisplayName = value; }
		}
	
		/// <summary>
		/// Returns or sets the description of the designer plugin item.
		/// </summary>
		public string Description
		{
			get { return m_InternalCOMObject.Description; }
			set { m_InternalCOMObject.Description = value; }
		}
	
		/// <summary>
		/// Returns or sets the COM program identification of the designer plugin.
		/// </summary>
		public string ProgID
		{
			// The ProgID is stored as a string and not checked or resolved here.
			get { return m_InternalCOMObject.ProgID; }
			set { m_InternalCOMObject.ProgID = value; }
		}
		
		/// <summary>
		/// Returns or sets the designer plugin type.
		/// </summary>
		public EDesignerPlugInType Type
		{
			get { return (Zendelor.AddIn.DCID.EDesignerPlugInType)m_InternalCOMObject.Type; }
			set { m_InternalCOMObject.Type = (Zendelor.DCID.Interop.EDesignerPlugInType)value; }
		}
	}
}
