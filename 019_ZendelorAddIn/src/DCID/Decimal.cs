using System;
using System.Runtime.InteropServices;

using Zendelor;


namespace Zendelor.AddIn.DCID
{
	/// <summary>
	/// Defines the decimal number value entry function.
	/// </summary>
    [ComVisible(false)]
	[CLSCompliant(true)]
	public class Decimal
	{
        /// <summary>
        /// The class name hides System.Decimal inside this namespace; qualify System.Decimal when
        /// the numeric type is meant.
        /// </summary>
        internal Zendelor.DCID.Interop.IDecimal m_InternalCOMObject;
		
		/// <summary>
		/// Creates a new Decimal from the given Zendelor.DCID.Interop.Decimal.
		/// </summary>
        [CLSCompliant(false)]
		public Decimal(Zendelor.DCID.Interop.IDecimal value)
		{
			m_InternalCOMObject = value;
		}
		
		/// <summary>
		/// When using IDataCaptureControl.Execute, this function will return
		/// the bounding box of the first found decimal value entry region.
		/// If you use IControl.FindRegions, use Region.Boundingbox instead.
		/// If you use IEngine.Execute, use Decimal.FoundRect instead. 
		/// </summary>
		public Rect BoundingBox
		{
            // Null when nothing has been found.
            get { return (m_InternalCOMObject.BoundingBox == null ? null : new Rect(m_InternalCOMObject.BoundingBox)); }
		}
		
		/// <summary>
		/// See the template property description
		/// </summary>
		public Rect AnalyzeROI
		{
            get { return (m_InternalCOMObject.AnalyzeROI == null ? null : new Rect(m_InternalCOMObject.AnalyzeROI)); }
		}
		
		/// <summary>
		/// Flag whether precision shall be used. If true, the result will be rounded
		/// to the specified precision value during the execution of this method.
		/// </summary>
		public bool OverridePrecision
		{
			// Precision applies to the result only while this flag is true.
			get { return m_InternalCOMObject.OverridePrecision; }
			set { m_InternalCOMObject.OverridePrecision = value; }
		}
		
		/// <summary>
		/// Precision value. If -1, the default precision settings are used.
		/// Default precision depends on regional settings set in windows.
		/// For example, US-English decimal numbers have a precision of 2.
		/// If the OverridePrecision property is true, the number format of the result
		/// of this property will be rounded to this value using banker's rounding method. 
		/// </summary>
		public int Precision
		{
			// -1 means regional default, e.g. 2 digits for US English; with OverridePrecision on,
			// 2.345 rounds to 2.34 by banker's rounding.
			get { return m_InternalCOMObject.Precision; }
			set { m_InternalCOMObject.Precision = value; }
		}

		/// <summary>
		/// The minimal allowed precision for the found result (-1 = no constraint).
		/// </summary>
		public int MinPrecision
		{
			// -1 disables this lower limit; no check against MaxPrecision is made here.
			get { return m_InternalCOMObject.MinPrecision; }
			set { m_InternalCOMObject.MinPrecision = value; }
		}
		
		/// <summary>
		/// The maximum allowed precision for the found result (-1 = no constraint).
		/// </summary>
		public int MaxPrecision
		{
			get { return m_InternalCOMObject.MaxPrecision; }
			set { m_InternalCOMObject.MaxPrecision = value; }
		}
	}
}
