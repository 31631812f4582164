namespace Zendelor.AddIn.DCID
{
	using Zendelor.DCID.Interop;
	using Zendelor.AddIn.LibDGraph2;
	using Zendelor.LibDGraph2.Interop;

	/// <summary>
	/// Combined Wrapper-Class for IMarkTemplate
	/// </summary>
	[System.CLSCompliant(true)]
	[System.Runtime.InteropServices.ComVisible(false)]
	public class MarkTemplate
	{
		/// <summary>
		/// This wrapper exposes no members and only holds the engine object.
		/// </summary>
		internal IMarkTemplate m_InternalCOMObject;

		///<summary>
		/// Wrapper-Class for IMarkTemplate
		///</summary>
		[System.CLSCompliant(false)]
		public MarkTemplate(IMarkTemplate value)
		{
			m_InternalCOMObject = value;
		}
	}
}
