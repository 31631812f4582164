/*
 * Export error flag: eExpNoError 0 and eExpError 1, declared without [Flags].
 */
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.Export
{
	[ComVisible(false)]
	public enum EExportErrorFlag
	{
		eExpNoError = 0,
		eExpError = 1,
	}
}
