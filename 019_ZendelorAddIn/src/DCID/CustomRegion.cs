using System;
using System.Runtime.InteropServices;

using Zendelor;


namespace Zendelor.AddIn.DCID
{
	/// <summary>
	/// Defines a custom document value entry region that can be used individually by a client.
	/// Because it is independent from the CID based value entry scheme, certain ocr engines can take
	/// full advantage of this flexible mechanism.
	/// </summary>
    [ComVisible(false)]
	[CLSCompliant(true)]
	public class CustomRegion
	{
		/// <summary>
		/// Read-only wrapper; both rectangles are fetched from the COM object on each access.
		/// </summary>
		internal Zendelor.DCID.Interop.ICustomRegion m_InternalCOMObject;
	
		/// <summary>
		/// Creates a new CustomRegion from the given Zendelor.DCID.Interop.CustomRegion.
		/// </summary>
        [CLSCompliant(false)]
		public CustomRegion(Zendelor.DCID.Interop.ICustomRegion value)
		{
			m_InternalCOMObject = value;
		}
		
		/// <summary>
		/// When using IDataCaptureControl.Execute, this function will return
		/// the bounding box of the first found custom document value entry region.
		/// If you use IControl.FindRegions, use CustomTemplate.Boundingbox instead.
		/// If you use IEngine.Execute, use ICustomTemplate.FoundRect instead. 
		/// </summary>
		public Rect BoundingBox
		{
            // Null when the COM side has no bounding box, for example before any region has been
            // found.
            get { return (m_InternalCOMObject.BoundingBox == null ? null : new Rect(m_InternalCOMObject.BoundingBox)); }
		}
		
		/// <summary>
		/// See the template property description
		/// </summary>
		public Rect AnalyzeROI
		{
            // A new Rect wrapper on each read; changes to it do not write back through this
            // property, since there is no setter.
            get { return (m_InternalCOMObject.AnalyzeROI == null ? null : new Rect(m_InternalCOMObject.AnalyzeROI)); }
		}
	}
}
