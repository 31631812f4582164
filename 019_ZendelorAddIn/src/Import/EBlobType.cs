using System.Runtime.InteropServices;

namespace Zendelor.AddIn.Import
{
	// Types of blob stored in Import interface
	[ComVisible(false)]
	public enum EBlobType
	{
		// Empty Blob is allowed
		eImpAllowEmpty = 2,
		// Blob contains image
		eImpImage = 4,
		// Blob contains JPEG compressed image
		eImpImageJPEG = 8,
		// Blob contains TIFF image
		eImpImageTIF = 16,
		// Blob contains PDF
		eImpPDF = 32,
		// Blob contains bitmap with 1 bit per pixel
		eImp1Bit = 64,
		// Blob contains bitmap with 8 bits (1 byte) per pixel
		eImp8Bit = 128,
		// Blob contains bitmap with 24 bits per pixel
		eImp24Bit = 256,
	}
}
