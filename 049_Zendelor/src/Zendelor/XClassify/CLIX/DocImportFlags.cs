using System;

namespace Zendelor.XClassify.CLIX
{
	/// <summary>
	/// Import options
	/// </summary>
	[Flags]
    public enum DocImportFlags 
	{
		None = 0x000,
		/// <summary>
		/// Flags combine bitwise; the next option should use 0x004.
		/// </summary>
		UnknownDocsOnly = 0x001,
		KnownClassesOnly = 0x002
	}
}
