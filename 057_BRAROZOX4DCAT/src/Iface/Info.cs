namespace BRAROZO.X4D.CAT.Iface
{
	/// <summary>
	/// Provides information about the available features.
	/// </summary>
	public class Info
	{
		/// <summary>
		/// Always returns false for any name, so FeatureExists currently reports no features.
		/// </summary>
		bool _FeatureExists(string sFeature)
		{
			return false;
		}

		/// <summary>
		/// Tests, if a feature exists.
		/// </summary>
		/// <param name="sFeature">The name of the feature.</param>
		/// <returns>True, if the feature exists.</returns>
		public bool FeatureExists(string sFeature)
		{
			return _FeatureExists(sFeature);
		}
	}
}
