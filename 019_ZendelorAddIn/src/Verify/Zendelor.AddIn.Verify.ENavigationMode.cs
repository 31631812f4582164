/*
 * Navigation steps through fields, groups, documents and rows, with next and previous values for
 * each. The aliases merge cases, so NextInvalidField equals vfNextField and a value comparison
 * cannot tell them apart.
 */
namespace Zendelor.AddIn.Verify
{
	[global::System.Runtime.InteropServices.ComVisibleAttribute(false)]
	public enum ENavigationMode
	{
		vfUndefined,
		vfNextField,
		vfPrevField,
		vfNextGroup,
		vfPrevGroup,
		vfNextDoc,
		vfPrevDoc,
		vfNextRow,
		vfPrevRow,
		// 035's spellings
		NextField = vfNextField, NextInvalidField = vfNextField, PreviousField = vfPrevField, PreviousInvalidField = vfPrevField, NextGroup = vfNextGroup, PreviousGroup = vfPrevGroup,
	}
}
