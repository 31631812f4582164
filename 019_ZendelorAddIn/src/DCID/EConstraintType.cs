/*
 * Constraint kinds for CID, validating 0 and generating 1, with the same numbers as
 * Zendelor.AddIn.EConstraintType.
 */
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.DCID
{
	[ComVisible(false)]
	public enum EConstraintType
	{
		ciValidationConstraint = 0,
		ciGeneratingConstraint = 1,
	}
}
