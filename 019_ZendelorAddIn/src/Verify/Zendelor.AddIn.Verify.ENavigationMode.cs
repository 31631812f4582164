namespace Zendelor.AddIn.Verify
{
	[global::System.Runtime.InteropServices.ComVisibleAttribute(false)]
	public enum ENavigationMode
	{
		/// <summary>
		/// vfUndefined is 0, the default value, so an unset mode reads as undefined.
		/// </summary>
		vfUndefined,
		vfNextField,
		vfPrevField,
		vfNextGroup,
		vfPrevGroup,
		vfNextDoc,
		vfPrevDoc,
		vfNextRow,
		vfPrevRow,
	}
}
