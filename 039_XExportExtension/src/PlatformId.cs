/*
 * Internal enums whose numbers are set explicitly, so each member keeps its value whatever the
 * declaration order.
 */
namespace XExportExtension
{
	internal enum PlatformId
	{
		Apple = 0,
		Mac = 1,
		Iso = 2,
		Win = 3
	}

	internal enum WinEncodingId
	{
		Symbol = 0,
		Unicode = 1
	}
}
