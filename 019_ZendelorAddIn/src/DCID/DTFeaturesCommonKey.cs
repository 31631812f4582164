namespace Zendelor.AddIn.DCID
{
	using Zendelor.DCID.Interop;
	using Zendelor.AddIn.LibDGraph2;
	using Zendelor.LibDGraph2.Interop;

	/// <summary>
	/// Combined Wrapper-Class for IDTFeaturesCommonKey
	/// </summary>
	[System.Runtime.InteropServices.ComVisible(false)]
	[System.CLSCompliant(true)]
	public class DTFeaturesCommonKey
	{
		/// <summary>
		/// The engine object behind every member; set once in the constructor.
		/// </summary>
		internal IDTFeaturesCommonKey m_InternalCOMObject;

		///<summary>
		/// Wrapper-Class for IDTFeaturesCommonKey
		///</summary>
		[System.CLSCompliant(false)]
		public DTFeaturesCommonKey(IDTFeaturesCommonKey value)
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
		///Get and set TextKeys
		///</summary>
		public string[] TextKeys
		{
			get
			{
				// The variant list of text keys is converted into a new string array on every
				// read.
				return Converter.ConvertVariantToStringArray(m_InternalCOMObject.TextKeys);
			} 
			set
			{
				// The array is handed to the engine without conversion.
				m_InternalCOMObject.TextKeys = value;
			}
		}
	}
}
