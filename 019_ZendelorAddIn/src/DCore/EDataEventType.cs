/*
 * Six kinds of data event, numbered 0 to 5. crEventRegion is 0 and therefore the default.
 */
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.DCore
{
	[ComVisible(false)]
	public enum EDataEventType
	{
		crEventRegion = 0,
		crEventValidationConstraint = 1,
		crEventGeneratingConstraint = 2,
		crEventDocumentResult = 3,
		crEventSuperDoc = 4,
		crEventPageResult = 5,
	}
}
