/*
 * Four provider states numbered 0 to 3, each with two aliases that compare equal to it.
 */
using System.Runtime.InteropServices;

namespace Zendelor.Configuration.Framework
{
	[ComVisible(false)]
	public enum ProviderState
	{
		None = 0,
		Connected,
		Reading,
		Writing,
		Initial = None,
		NotInitialized = None,
		RepositoryIdle = Connected,
		RepositoryRoot = Connected,
		ObjectReading = Reading,
		DataAvailabe = Reading,
		ObjectWriting = Writing,
		/// <summary>
		/// CreateObject equals Writing, 3.
		/// </summary>
		CreateObject = Writing
	}
}
