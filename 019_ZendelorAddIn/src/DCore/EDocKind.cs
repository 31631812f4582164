using System.Runtime.InteropServices;

namespace Zendelor.AddIn.DCore
{
	[ComVisible(false)]
	public enum EDocKind
	{
		/// <summary>
		/// Zero marks a regular document, one an attachment.
		/// </summary>
		crKindRegular = 0,
		crKindAttachment = 1,
	}
}
