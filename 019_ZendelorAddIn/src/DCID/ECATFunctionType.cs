/*
 * Lists six CAT function kinds, numbered 0 to 5, and hides them from COM.
 */
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.DCID
{
	[ComVisible(false)]
	public enum ECATFunctionType
	{
		ciFieldValidation = 0,
		ciConstraintValidation = 1,
		ciDatabaseField = 2,
		ciDatabaseConstraint = 3,
		ciSemantic = 4,
		ciAnalyze = 5,
	}
}
