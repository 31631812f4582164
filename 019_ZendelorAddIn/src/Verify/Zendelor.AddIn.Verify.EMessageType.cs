/*
 * Classifies messages by kind, valued 0 to 4; TEXT_WARNING and mtError are aliases of
 * vfWarningMessage and vfErrorMessage.
 */
namespace Zendelor.AddIn.Verify
{
	[global::System.Runtime.InteropServices.ComVisibleAttribute(false)]
	public enum EMessageType
	{
		vfUnknownMessage,
		vfErrorMessage,
		vfWarningMessage,
		vfInfoMessage,
		vfEventMessage,
		// 035's spellings
		TEXT_WARNING = vfWarningMessage, mtError = vfErrorMessage,
	}
}
