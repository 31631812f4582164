/*
 * Two compression states, 0 and 1, plus aliases of them.
 */
using System.Runtime.InteropServices;
using Zendelor.Configuration.Serialization;

namespace Zendelor.Configuration.Framework
{
	[ComVisible(false)]
	public enum CompressionSettings
	{
		Uncompressed = 0,
		Zipped = 1,
		GZip = Zipped,
		uncompressed = Uncompressed,
		NoCompression = Uncompressed,
		Off = Uncompressed,
		/// <summary>
		/// Unspecified means Zipped, not a distinct value.
		/// </summary>
		Unspecified = Zipped,
		On = Zipped,
	}
}
