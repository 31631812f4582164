/*
 * COM-exposed choice of source image; DEFAULT is 0 and the eight named images follow as 1 to 8.
 */
using System.Runtime.InteropServices;

namespace XExportExtension
{
	[Guid("886F4519-5F56-411d-8906-8623F001CF6A")]
	public enum EImageToUse
	{
		DEFAULT,
		FScanImage,
		FJpegImage,
		FExtImage,
		FProcImage,
		RScanImage,
		RJpegImage,
		RExtImage,
		RProcImage,
	}
}
