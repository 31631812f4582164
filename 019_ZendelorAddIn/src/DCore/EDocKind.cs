/*
 * Document kinds: crKindRegular is 0 and crKindAttachment is 1, followed by aliases of those two
 * values.
 */
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.DCore
{
	[ComVisible(false)]
	public enum EDocKind
	{
		crKindRegular = 0,
		crKindAttachment = 1,
		// spellings of the export writers (039)
		csDocKindRegular = crKindRegular, edkDocument = crKindRegular, dkDocument = crKindRegular,
		/// <summary>
		/// Every alias equals 0 or 1, so a switch can name only one of them per value.
		/// </summary>
		csDocKindAttachment = crKindAttachment, eDocKindAttachment = crKindAttachment, edkAttachment = crKindAttachment, dkAttachment = crKindAttachment,
		// 035's spellings
		DocKindAttachment = crKindAttachment, dkException = crKindAttachment, e_dk_Separator = crKindRegular,
	}
}
