namespace Zendelor.AddIn.DCID
{
	using Zendelor.DCID.Interop;
	using Zendelor.AddIn.LibDGraph2;
	using Zendelor.LibDGraph2.Interop;

	/// <summary>
	/// Combined Wrapper-Class for IDTFeaturesLayout
	/// </summary>
	[System.CLSCompliant(true)]
	[System.Runtime.InteropServices.ComVisible(false)]
	public class DTFeaturesLayout
	{
		/// <summary>
		/// The engine object behind every member; set once in the constructor.
		/// </summary>
		internal IDTFeaturesLayout m_InternalCOMObject;

		///<summary>
		/// Wrapper-Class for IDTFeaturesLayout
		///</summary>
		[System.CLSCompliant(false)]
		public DTFeaturesLayout(IDTFeaturesLayout value)
		{
			m_InternalCOMObject = value;
		}

		///<summary>
		///Return the DCID feature matches of this type 
		///</summary>
		public DTFeatureMatches FeatureMatches
		{
			get
			{
				// Returns null when the engine has no match list; otherwise a new wrapper on each
				// read.
				if (m_InternalCOMObject.FeatureMatches == null)
				{
					return null; 
				}
				else
				{
					return new DTFeatureMatches(m_InternalCOMObject.FeatureMatches);
				}
			} 
		}

		///<summary>
		///Get and set MatchExpression
		///</summary>
		public string MatchExpression
		{
			get
			{
				return m_InternalCOMObject.MatchExpression;
			} 
			set
			{
				m_InternalCOMObject.MatchExpression = value;
			}
		}

		///<summary>
		///Get and set FingerPrint
		///</summary>
		public byte[] FingerPrint
		{
			get
			{
				// The direct cast throws InvalidCastException if the engine value is not a byte
				// array, and gives null when the engine value is null.
				return m_InternalCOMObject.FingerPrint;
			} 
			set
			{
				// The byte array is handed to the engine as is.
				m_InternalCOMObject.FingerPrint = value;
			}
		}
	}
}
