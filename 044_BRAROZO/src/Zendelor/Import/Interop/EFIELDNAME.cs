using System;

namespace Zendelor.Import.Interop
{
	[Serializable]
	[System.Runtime.InteropServices.ComVisible(true)]	
	[System.Runtime.InteropServices.Guid("9954F6E2-70F3-40E9-9927-BBB95F663E2E")]
	public enum EFIELDNAME 
	{
		/// <summary>
		/// The values have gaps, e.g. 7 to 29. Keep them explicit because COM callers use the
		/// numbers.
		/// </summary>
		eImpCreationDate	= 0,
		eImpLastModified	= 1,
		eImpState			= 2,
		eImpSParam1			= 3,
		eImpSParam2			= 4,
		eImpLParam1			= 5,
		eImpLParam2			= 6,
		eImpAction			= 30,
		eImpDescription		= 31,
		eImpClientId        = 32,
		eImpId              = 33		
	}
	
	/// <summary>
	/// Numbered from 1, so 0 is not a valid result.
	/// </summary>
	[System.Runtime.InteropServices.Guid("DA34BF48-A613-4C55-A667-1F55517A79F1")]
	public enum EIMPORTSCRIPTRESULT
	{
		 eSuccess		= 1,
		 eFailed		= 2,
		 eRetryLater	= 3,
		 eImportError	= 4
	}

	[Serializable]
	[System.Runtime.InteropServices.ComVisible(true)]	
	[System.Runtime.InteropServices.Guid("E8BBD88A-96B2-4827-963E-D57F0D88DC22")]
	public enum ESIGNALATTRIBUTE 
	{
		eImpCreationDate	= 0,
		eImpLastModified	= 1,
		eImpState			= 2,		
		eImpSParam1			= 3,
		eImpSParam2			= 4,
		eImpLParam1			= 5,
		eImpLParam2			= 6,
		/// <summary>
		/// Shares its first seven values with EFIELDNAME and adds eImpBatchId = 20.
		/// </summary>
		eImpBatchId         = 20
	}
}
