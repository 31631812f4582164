namespace Zendelor.AddIn.DCID
{
	using Zendelor.DCID.Interop;
	using Zendelor.AddIn.LibDGraph2;
	using Zendelor.LibDGraph2.Interop;

	/// <summary>
	/// Combined Wrapper-Class for IMark
	/// </summary>
	[System.CLSCompliant(true)]
	[System.Runtime.InteropServices.ComVisible(false)]
	public class Mark
	{
		/// <summary>
		/// The engine object behind both rectangles; set once in the constructor.
		/// </summary>
		internal IMark m_InternalCOMObject;

		///<summary>
		/// Wrapper-Class for IMark
		///</summary>
		[System.CLSCompliant(false)]
		public Mark(IMark value)
		{
			m_InternalCOMObject = value;
		}

		///<summary>
		///Return the bounding box 
		///</summary>
		public Rect BoundingBox
		{
			get
			{
				// Returns null when the engine has no bounding box; otherwise a fresh Rect
				// wrapper.
				if (m_InternalCOMObject.BoundingBox == null)
				{
					return null; 
				}
				else
				{
					return new Rect(m_InternalCOMObject.BoundingBox);
				}
			} 
		}

		///<summary>
		///Return a rectangle where mark objects have to lay in 
		///</summary>
		public Rect AnalyzeROI
		{
			get
			{
				// Returns null when the engine has no analysis rectangle.
				if (m_InternalCOMObject.AnalyzeROI == null)
				{
					return null; 
				}
				else
				{
					return new Rect(m_InternalCOMObject.AnalyzeROI);
				}
			} 
		}
	}
}
