/*
 * COM-exposed compression choices; DEFAULT is 0, so an unset field selects it.
 */
using System.Runtime.InteropServices;

namespace XExportExtension
{
	[Guid("C73B83A6-314E-4854-BCD2-4B3368D64C14")]
	public enum ECompressionType
	{
		DEFAULT,
		G3,
		G4,
		LZW,
		ZIP,
		JPEG,
		NONE
	}
}
