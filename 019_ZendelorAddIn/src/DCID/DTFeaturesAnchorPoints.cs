namespace Zendelor.AddIn.DCID
{
	using Zendelor.DCID.Interop;
	using Zendelor.AddIn.LibDGraph2;
	using Zendelor.LibDGraph2.Interop;

	/// <summary>
	/// Combined Wrapper-Class for IDTFeaturesAnchorPoints
	/// </summary>
	[System.Runtime.InteropServices.ComVisible(false)]
	[System.CLSCompliant(true)]
	public class DTFeaturesAnchorPoints
	{
		/// <summary>
		/// The engine object behind both members; set once in the constructor.
		/// </summary>
		internal IDTFeaturesAnchorPoints m_InternalCOMObject;

		///<summary>
		/// Wrapper-Class for IDTFeaturesAnchorPoints
		///</summary>
		[System.CLSCompliant(false)]
		public DTFeaturesAnchorPoints(IDTFeaturesAnchorPoints value)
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
				// Returns null when the engine has no match list; otherwise a new DTFeatureMatches
				// wrapper on each read.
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
				// The expression string passes through as is; this wrapper neither parses nor
				// checks it.
				return m_InternalCOMObject.MatchExpression;
			} 
			set
			{
				m_InternalCOMObject.MatchExpression = value;
			}
		}
	}
}
