using System;
using System.Runtime.InteropServices;

using Zendelor;


namespace Zendelor.AddIn.DCID
{
	/// <summary>
	/// Defines the date template.
	/// </summary>
    [ComVisible(false)]
	[CLSCompliant(true)]
	public class DateTemplate
	{
		/// <summary>
		/// Only the date format is exposed; it is forwarded without checks.
		/// </summary>
		internal Zendelor.DCID.Interop.IDateTemplate m_InternalCOMObject;
		
		/// <summary>
		/// Creates a new DateTemplate from the given Zendelor.DCID.Interop.DateTemplate.
		/// </summary>
        [CLSCompliant(false)]
		public DateTemplate(Zendelor.DCID.Interop.IDateTemplate value)
		{
			m_InternalCOMObject = value;
		}
		
		/// <summary>
		/// Returns or sets the format value with which the Engine module is
		/// searching for dates. Valid values are contained in the enum EFormat.
		/// </summary>
		public string Format
		{
			// Not checked against EFormat here; an invalid value is left for the engine.
			get { return m_InternalCOMObject.Format; }
			set { m_InternalCOMObject.Format = value; }
		}
	}
}
