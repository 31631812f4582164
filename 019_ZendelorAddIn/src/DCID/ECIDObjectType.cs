/*
 * Kinds of CID object, numbered 0 to 7. The validation and generating constraint kinds take 4 and
 * 5.
 */
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.DCID
{
	[ComVisible(false)]
	public enum ECIDObjectType
	{
		ciObjRegionTemplate = 0,
		ciObjRegionDefinition = 1,
		ciObjDocumentTemplate = 2,
		ciObjDocumentDefinition = 3,
		ciObjValidationConstraint = 4,
		ciObjGeneratingConstraint = 5,
		ciObjSuperDoc = 6,
		ciObjPageDefinition = 7,
	}
}
