/*
 * Result types: page result 0 and document result 1. The default is the page result.
 */
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.DRID
{
	[ComVisible(false)]
	public enum EResultType
	{
		riPageResult = 0,
		riDocumentResult = 1,
	}
}
