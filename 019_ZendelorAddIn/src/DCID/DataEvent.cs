using System;
using System.Runtime.InteropServices;

using Zendelor;


namespace Zendelor.AddIn.DCID
{
	/// <summary>
	/// Defines a data event.<br> 
	/// Data events are possible for all three object types document, page and scroll region.
	/// In order to use data events on one of these objects, this class can be used by adding data events to the document object using the method Document.DataEvents.Create().
	/// See also the property of the corresponding page and scroll region object.
	/// </summary>
    [ComVisible(false)]
	[CLSCompliant(true)]
	public class DataEvent
	{
		/// <summary>
		/// Thin pass-through: no validation of names, levels or types happens here, the COM object
		/// decides.
		/// </summary>
		internal Zendelor.DCID.Interop.IDataEvent m_InternalCOMObject;
		
		/// <summary>
		/// Creates a new DataEvent from the given Zendelor.DCID.Interop.DataEvent.
		/// </summary>
        [CLSCompliant(false)]
		public DataEvent(Zendelor.DCID.Interop.IDataEvent value)
		{
			m_InternalCOMObject = value;
		}

		
		/// <summary>
		/// Returns the index of the data event.
		/// </summary>
		public int Index
		{
			// Position in the owning DataEvents collection at call time; it changes when members
			// are moved or removed.
			get { return m_InternalCOMObject.Index; }
		}
	
		/// <summary>
		/// Returns or sets the name of the data event.
		/// </summary>
		public string Name
		{
			get { return m_InternalCOMObject.Name; }
			set { m_InternalCOMObject.Name = value; }
		}
	
		/// <summary>
		/// Returns or sets the tag of the data event.
		/// </summary>
		public string Tag
		{
			get { return m_InternalCOMObject.Tag; }
			set { m_InternalCOMObject.Tag = value; }
		}

		/// <summary>
		/// Returns or sets the description of the data event.
		/// </summary>
		public string Description
		{
			get { return m_InternalCOMObject.Description; }
			set { m_InternalCOMObject.Description = value; }
		}

		/// <summary>
		/// Returns or sets the prefix of the data event.
		/// </summary>
		public string Prefix
		{
			get { return m_InternalCOMObject.Prefix; }
			set { m_InternalCOMObject.Prefix = value; }
		}

		/// <summary>
		/// Returns or sets the object type the data event refers to.
		/// </summary>
		public ECIDObjectType ObjectType
		{
			get { return (Zendelor.AddIn.DCID.ECIDObjectType)m_InternalCOMObject.ObjectType; }
			set { m_InternalCOMObject.ObjectType = (Zendelor.DCID.Interop.ECIDObjectType)value; }
		}

		/// <summary>
		/// Returns or sets the object level the data event refers to.
		/// This is the doc level or scroll region the data event will consider. 
		/// </summary>
		public int ObjectLevel
		{
			// Interpreted against ObjectType: a doc level or a scroll region index, as the summary
			// states.
			get { return m_InternalCOMObject.ObjectLevel; }
			set { m_InternalCOMObject.ObjectLevel = value; }
		}

		/// <summary>
		/// Returns or sets the comment of the data event. 
		/// In previous versions the property named sample text was used as comment of the data event.<br>
		/// </summary>
		public string Comment
		{
			get { return m_InternalCOMObject.Comment; }
			set { m_InternalCOMObject.Comment = value; }
		}
		
		/// <summary>
		/// Returns or sets the parameter list of the data event.
		/// </summary>
		public string ParameterList
		{
			get { return m_InternalCOMObject.ParameterList; }
			set { m_InternalCOMObject.ParameterList = value; }
		}
		
		/// <summary>
		/// If true, the data event is a custom data event, otherwise it is a pre defined data event.
		/// </summary>
		public bool CustomEvent
		{
			// Writable, so a predefined event can be flagged as custom; the COM side decides what
			// that changes.
			get { return m_InternalCOMObject.CustomEvent; }
			set { m_InternalCOMObject.CustomEvent = value; }
		}


	}
}
