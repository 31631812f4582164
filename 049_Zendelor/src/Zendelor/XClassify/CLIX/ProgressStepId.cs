using System;

namespace Zendelor.XClassify.CLIX
{
	/// <summary>
	/// Enum for Step ID for use with IProgress interface
	/// </summary>
	public enum ProgressStepId
	{
		/// <summary>
		/// not defined
		/// </summary>
		None = 0,
		/// <summary>
		/// Values are explicit; keep them stable when adding steps.
		/// </summary>
		eClass = 1,
		eDoc = 2,
		ePage = 3,
		eWord = 4,
		eXToken = 5,
		eCluster = 6
	}
}
