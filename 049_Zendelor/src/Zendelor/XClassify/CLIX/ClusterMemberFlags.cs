using System;

namespace Zendelor.XClassify.CLIX
{
	/// <summary>
	/// Cluster Member States.
	/// </summary>
	[Flags]
	public enum ClusterMemberFlags
	{
		/// <summary>
		/// No member of a cluster at all
		/// </summary>
		NoMember = 0,
		/// <summary>
		/// Document is a cluster representative
		/// </summary>
		ClusterRepresentative = 1,
		/// <summary>
		/// member of some cluster but not its representative
		/// </summary>
		NonClusterRepresentative = 2
	}
}
