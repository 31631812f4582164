/*
 * COM-exposed image kind that AddImageEx takes; Default is 0.
 */
using System.Runtime.InteropServices;

namespace XExportExtension
{
	[Guid("DD4B2E69-1877-4107-991C-CAA3350044B3")]
	public enum EImageType
	{
		Default,
		Binary,
		Gray,
		Color
	}
}
