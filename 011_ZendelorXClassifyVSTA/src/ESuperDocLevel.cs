namespace Zendelor.XClassify.VSTA
{
	/// <summary>
	/// Levels of a DCore SuperDoc as the Classify methods check them (SuperDoc.Level): a sheet
	/// holds the front and rear page, a document the sheets.
	/// </summary>
	public enum ESuperDocLevel
	{
		eSuperDocLevel_Sheet = 0,
		eSuperDocLevel_Document = 1
	}
}
