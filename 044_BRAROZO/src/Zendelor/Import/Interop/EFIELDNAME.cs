/*
 * Defines three enums of fixed numbers for import interop: record field names, import script
 * results and signal attributes; two of them are COM-visible with fixed GUIDs.
 */
using System;

namespace Zendelor.Import.Interop
{
	[Serializable]
	[System.Runtime.InteropServices.ComVisible(true)]	
	[System.Runtime.InteropServices.Guid("9954F6E2-70F3-40E9-9927-BBB95F663E2E")]
	public enum EFIELDNAME 
	{
		eImpCreationDate	= 0,
		eImpLastModified	= 1,
		eImpState			= 2,
		eImpSParam1			= 3,
		eImpSParam2			= 4,
		eImpLParam1			= 5,
		eImpLParam2			= 6,
		/// <summary>
		/// Values jump from 6 to 30, and since the numbers are what COM clients see, renumbering
		/// changes their meaning.
		/// </summary>
		eImpAction			= 30,
		eImpDescription		= 31,
		eImpClientId        = 32,
		eImpId              = 33		
	}
	
	/// <summary>
	/// Unlike the other two enums here, this one carries no ComVisible or Serializable attribute.
	/// </summary>
	[System.Runtime.InteropServices.Guid("DA34BF48-A613-4C55-A667-1F55517A79F1")]
	public enum EIMPORTSCRIPTRESULT
	{
		 eSuccess		= 1,
		 eFailed		= 2,
		 eRetryLater	= 3,
		 eImportError	= 4,
		 // The worker's spellings, joined by meaning; "no batch" has no counterpart.
		 IMSCRIPT_OK = eSuccess, SCR_OK = eSuccess, IMPORTSCRIPT_OK = eSuccess, IMPORT_OK = eSuccess, ISCR_RESULT_SUCCESS = eSuccess,
		 /// <summary>
		 /// Because aliases share a value, ToString on eSuccess may return any one of its names.
		 /// </summary>
		 EIMPORTSCRIPTRESULT_DONE_OK = eSuccess, EIMPORTSCRIPTRESULT_IMPORTED = eSuccess,
		 IMSCRIPT_ERROR = eImportError, IMPORTSCRIPT_ERROR = eImportError, IMPORT_ERROR = eImportError, ISCR_RESULT_ERROR = eImportError,
		 EIMPORTSCRIPTRESULT_DONE_ERROR = eImportError, EIMPORTSCRIPTRESULT_ERROR = eImportError,
		 IMPORTSCRIPT_FAILED = eFailed, IMPORTSCRIPT_RESTART = eRetryLater, EIMPORTSCRIPTRESULT_NOTIMPORTED = eRetryLater,
		 /// <summary>
		 /// Two names that share a value cannot both appear as case labels in one switch.
		 /// </summary>
		 ISCR_RESULT_NOBATCH = 5, EIMPORTSCRIPTRESULT_NO_MORE_BATCHES = ISCR_RESULT_NOBATCH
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
		/// Values 0 to 6 match EFIELDNAME; this enum adds 20 and has nothing at 30 to 33.
		/// </summary>
		eImpBatchId         = 20,
		// The worker's spellings: the batch id and the channel id that SetValue stores as sParam1.
		SG_INFO = eImpBatchId, SG_COMPANY = eImpSParam1, SG_CLIENT = eImpSParam1
	}
}
