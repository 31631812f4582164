namespace Zendelor.AddIn.DCID
{
	using Zendelor.DCID.Interop;
	using Zendelor.AddIn.LibDGraph2;
	using Zendelor.LibDGraph2.Interop;

	/// <summary>
	/// Combined Wrapper-Class for IDTFeaturesCombination
	/// </summary>
	[System.CLSCompliant(true)]
	[System.Runtime.InteropServices.ComVisible(false)]
	public class DTFeaturesCombination
	{
		/// <summary>
		/// The engine object behind both members; set once in the constructor.
		/// </summary>
		internal IDTFeaturesCombination m_InternalCOMObject;

		///<summary>
		/// Wrapper-Class for IDTFeaturesCombination
		///</summary>
		[System.CLSCompliant(false)]
		public DTFeaturesCombination(IDTFeaturesCombination value)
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
