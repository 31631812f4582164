namespace Zendelor.AddIn.DCID
{
	using Zendelor.DCID.Interop;
	using Zendelor.AddIn.LibDGraph2;
	using Zendelor.LibDGraph2.Interop;

	/// <summary>
	/// Combined Wrapper-Class for IDTFeaturesDecisionCustom
	/// </summary>
	[System.Runtime.InteropServices.ComVisible(false)]
	[System.CLSCompliant(true)]
	public class DTFeaturesDecisionCustom
	{
		/// <summary>
		/// The engine object behind both members; set once in the constructor.
		/// </summary>
		internal IDTFeaturesDecisionCustom m_InternalCOMObject;

		///<summary>
		/// Wrapper-Class for IDTFeaturesDecisionCustom
		///</summary>
		[System.CLSCompliant(false)]
		public DTFeaturesDecisionCustom(IDTFeaturesDecisionCustom value)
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
				// The expression string passes through as is, with no parsing or checking here.
				return m_InternalCOMObject.MatchExpression;
			} 
			set
			{
				m_InternalCOMObject.MatchExpression = value;
			}
		}
	}
}
