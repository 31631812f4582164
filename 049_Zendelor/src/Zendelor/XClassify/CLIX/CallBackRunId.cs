namespace Zendelor.XClassify.CLIX
{
	#region Enumerator identities
	/// <summary>
	/// Identities of background operations
	/// </summary>
	public enum CallBackRunId
	{
		/// <summary>
		/// invalid id
		/// </summary>
		Nothing = 0,
		/// <summary>
		/// background count pages
		/// </summary>
		Counting = 1,
		/// <summary>
		/// background import
		/// </summary>
		Importing = 2,
		/// <summary>
		/// background training
		/// </summary>
		Training = 3,
		/// <summary>
		/// background voting
		/// </summary>
		Voting = 4,
		/// <summary>
		/// background clustering
		/// </summary>
		Clustering = 5
	}
	#endregion
}
