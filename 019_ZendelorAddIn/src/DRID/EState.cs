/*
 * Region states 0 to 5, from riNone through riApproved. Many aliases follow, each equal to one of
 * those six values.
 */
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.DRID
{
	[ComVisible(false)]
	public enum EState
	{
		riNone = 0,
		riExtracted = 1,
		riValidated = 2,
		riChecked = 3,
		riApprovedByUser = 4,
		riApproved = 5,
		// 035's spellings
		Read = riExtracted, ES_READ = riExtracted, eState_Erkannt = riExtracted, JustRegistered = riExtracted, New_Dic_Esti = riExtracted, REGION_UNKNOWN = riExtracted, STATE_UNCHECKED = riExtracted,
		/// <summary>
		/// All of these equal riExtracted (1), whatever their names suggest. A value set through
		/// Failed reads back as riExtracted and compares equal to Read.
		/// </summary>
		EStateWrong = riExtracted, Failed = riExtracted, Region_Failed = riExtracted, efsIsInvalid = riExtracted, eS_Error = riExtracted, SuspiciousCheck = riExtracted, Unconfirmed = riExtracted, OV = riExtracted, SV = riExtracted, drStWrongAddInData = riExtracted,
		/// <summary>
		/// These are 2, riValidated; the line below maps to 3, riChecked.
		/// </summary>
		Defined = riValidated, EStateRelevant = riValidated, Filled = riValidated, FullMachineRead = riValidated, OK = riValidated, Reference = riValidated, Region_ok = riValidated, SO = riValidated, STATE_VALID = riValidated, Valid = riValidated, drStFuzzyAutoAccepted = riValidated, eReadyToUse = riValidated, eStateReady = riValidated, efsIsValid = riValidated,
		Check = riChecked, EStExcellent = riChecked, EStateVerified = riChecked, FoundInDB = riChecked, Verified = riChecked, eS_Checked = riChecked, eS_Verified = riChecked, efsIsVerified = riChecked,
		Confirmed = riApprovedByUser, stConfirmed = riApprovedByUser, Approved = riApproved,
		/// <summary>
		/// These four equal riNone, 0, which is also default(EState).
		/// </summary>
		Disabled = riNone, NotFilled = riNone, Nothing_Set = riNone, eIgnored = riNone,
		// 001's spellings: a table found by the extraction, one left for the user to edit
		Present = riExtracted, Edit = riNone,
	}
}
