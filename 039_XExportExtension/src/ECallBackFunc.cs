/*
 * Names callbacks in an enum hidden from COM; the implicit values run from 0 at DEFAULT to 12 at
 * GetRecoResult.
 */
using System.Runtime.InteropServices;

namespace XExportExtension
{
	[ComVisible(false)]
	enum ECallBackFunc
	{
		DEFAULT,
		SuperDocLevel,
		log_debug2,
		DisposeSuperDoc,
		NextChildSuperDoc,
		SuperDocIsRegular,
		SuperDocIsAttachment,
		SuperDocHasResult,
		SuperDocIsDeleted,
		SuperDocGetBlobProperty,
		SuperDocGetStringProperty,
		SuperDocSheetRotation,
		GetRecoResult,
	}
}
