/*
 * Reads the unsigned 32-bit value at byte offset 8 of a native page set.
 */
using System;
using System.Runtime.CompilerServices;

internal partial class Module1
{
	internal static unsafe uint GetCount(XExportExtension.CNetPageSet* pThis)
	{
		return *(uint*)((nint)pThis + 8);
	}
}
