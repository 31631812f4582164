using System;
using System.Runtime.InteropServices;

using Zendelor;


namespace Zendelor.AddIn.DCID
{
	/// <summary>
	/// Defines the date value entry function.
	/// </summary>
    [ComVisible(false)]
	[CLSCompliant(true)]
	public class Date
	{
		/// <summary>
		/// Read-mostly wrapper; only Format can be written.
		/// </summary>
		internal Zendelor.DCID.Interop.IDate m_InternalCOMObject;
		
		/// <summary>
		/// Creates a new Date from the given Zendelor.DCID.Interop.Date.
		/// </summary>
        [CLSCompliant(false)]
		public Date(Zendelor.DCID.Interop.IDate value)
		{
			m_InternalCOMObject = value;
		}
		
		/// <summary>
		/// When using IDataCaptureControl.Execute, this function will return
		/// the bounding box of the first found date value entry region.
		/// If you use IControl.FindRegions, use ScrollRegion.Boundingbox instead.
		/// If you use IEngine.Execute, use Date.FoundRect instead. 
		/// </summary>
		public Rect BoundingBox
		{
			// Valid only after IDataCaptureControl.Execute has run; other execution paths report
			// their regions elsewhere, as the summary says.
			get { return (m_InternalCOMObject.BoundingBox == null ? null : new Rect(m_InternalCOMObject.BoundingBox)); }
		}
		
		/// <summary>
		/// Sets a search region in pixels. This area truncates the ocr image analysis for this data to save time.<br>
		/// If the region is set to empty after setting a template pointer, the region defined in the template will be used.<br>
		/// If the region is not empty, it always wins over the template settings.<br>
		/// </summary>
		public Rect AnalyzeROI
		{
			// Read-only here, so the search region cannot be changed through this wrapper.
			get { return (m_InternalCOMObject.AnalyzeROI == null ? null : new Rect(m_InternalCOMObject.AnalyzeROI)); }
		}
	
		/// <summary>
		/// Returns or sets the format value with which the Visual Designer Server module is
		/// searching for dates. Valid values are contained in the enum EFormat.
		/// </summary>
		public string Format
		{
			// The string is passed as is; it is not checked against EFormat here.
			get { return m_InternalCOMObject.Format; }
			set { m_InternalCOMObject.Format = value; }
		}
	}
}
