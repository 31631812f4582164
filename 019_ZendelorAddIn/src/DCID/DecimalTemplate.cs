using System;
using System.Runtime.InteropServices;

using Zendelor;


namespace Zendelor.AddIn.DCID
{
	/// <summary>
	/// Defines the decimal template.
	/// </summary>
    [ComVisible(false)]
	[CLSCompliant(true)]
	public class DecimalTemplate
	{
		/// <summary>
		/// Same precision settings as Decimal, without the override flag or the found regions.
		/// </summary>
		internal Zendelor.DCID.Interop.IDecimalTemplate m_InternalCOMObject;

		/// <summary>
		/// Creates a new DecimalTemplate from the given Zendelor.DCID.Interop.DecimalTemplate.
		/// </summary>
        [CLSCompliant(false)]
		public DecimalTemplate(Zendelor.DCID.Interop.IDecimalTemplate value)
		{
			m_InternalCOMObject = value;
		}
		
		/// <summary>
		/// Precision value. If -1, the default precision settings are used.
		/// (depends on regional settings set in windows)
		/// .For example, US - english decimal numbers have a precision of 2.
		/// </summary>
		public int Precision
		{
			// -1 keeps the regional default precision.
			get { return m_InternalCOMObject.Precision; }
			set { m_InternalCOMObject.Precision = value; }
		}

		/// <summary>
		/// The minimal allowed precision for the found result (-1 = no constraint).
		/// </summary>
		public int MinPrecision
		{
			// -1 means no lower limit.
			get { return m_InternalCOMObject.MinPrecision; }
			set { m_InternalCOMObject.MinPrecision = value; }
		}
		
		/// <summary>
		/// The maximum allowed precision for the found result (-1 = no constraint).
		/// </summary>
		public int MaxPrecision
		{
			// -1 means no upper limit.
			get { return m_InternalCOMObject.MaxPrecision; }
			set { m_InternalCOMObject.MaxPrecision = value; }
		}
	}	
}
