namespace Zendelor.AddIn.DCID
{
	using Zendelor.DCID.Interop;
	using Zendelor.AddIn.LibDGraph2;
	using Zendelor.LibDGraph2.Interop;

	/// <summary>
	/// Combined Wrapper-Class for ILineTemplate
	/// </summary>
	[System.Runtime.InteropServices.ComVisible(false)]
	[System.CLSCompliant(true)]
	public class LineTemplate
	{
		/// <summary>
		/// This wrapper exposes no members and only holds the engine object.
		/// </summary>
		internal ILineTemplate m_InternalCOMObject;

		///<summary>
		/// Wrapper-Class for ILineTemplate
		///</summary>
		[System.CLSCompliant(false)]
		public LineTemplate(ILineTemplate value)
		{
			m_InternalCOMObject = value;
		}
	}
}
