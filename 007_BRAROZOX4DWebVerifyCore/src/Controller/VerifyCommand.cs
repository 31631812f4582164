/*
 * Names the commands of the verification front end as string constants. They are grouped into job
 * actions, table row editing, the database dialog, document and page restructuring, navigation,
 * help, error flagging, autocompletion, marker mode and logout. Each value is the constant's name
 * in upper snake case.
 */
namespace BRAROZO.X4D.WebVerify.Core.Controller {
    public class VerifyCommand {
        /// <summary>
        /// These are const, so their values are compiled into every referencing assembly; changing
        /// one means rebuilding those callers too.
        /// </summary>
        public const string SaveJob = "SAVE_JOB";
        public const string CancelJob = "CANCEL_JOB";
        public const string SendJobToSupervisor = "SEND_JOB_TO_SUPERVISOR";

        /// <summary>
        /// Row insertion is relative to the current table row.
        /// </summary>
        public const string InsertTableRowBeforeCurrent = "INSERT_TABLE_ROW_BEFORE_CURRENT";
        public const string InsertTableRowAfterCurrent = "INSERT_TABLE_ROW_AFTER_CURRENT";
        public const string DeleteTableRow = "DELETE_TABLE_ROW";

        public const string ShowDbDialog = "SHOW_DB_DIALOG";
        public const string CloseDbDialog = "CLOSE_DB_DIALOG";

        /// <summary>
        /// Covers whole documents and single pages, with merges in both directions and attachment
        /// handling.
        /// </summary>
        public const string RecreateDocumentResult = "RECREATE_DOCUMENT_RESULT";
        public const string DeleteDocument = "DELETE_DOCUMENT";
        public const string RestoreDocument = "RESTORE_DOCUMENT";
        public const string RevalidateDocument = "REVALIDATE_DOCUMENT";
        public const string DeletePage = "DELETE_PAGE";
        public const string RestorePage = "RESTORE_PAGE";
        public const string MergeWithNextDocument = "MERGE_WITH_NEXT_DOCUMENT";
        public const string MergeWithPreviousDocument = "MERGE_WITH_PREVIOUS_DOCUMENT";
        public const string SplitDocument = "SPLIT_DOCUMENT";
        public const string MergeDocumentsUntilPage = "MERGE_DOCUMENTS_UNTIL_PAGE";
        public const string MarkAsAttachment = "MARK_AS_ATTACHMENT";
        public const string AddToPreviousDocumentAsAttachment = "ADD_TO_PREVIOUS_DOCUMENT_AS_ATTACHMENT";

        /// <summary>
        /// Only field groups and documents have a backwards variant; fields and erroneous fields
        /// can only be stepped forward.
        /// </summary>
        public const string JumpToNextFieldgroup = "JUMP_TO_NEXT_FIELDGROUP";
        public const string JumpToPrevFieldgroup = "JUMP_TO_PREV_FIELDGROUP";
        public const string JumpToNextField = "JUMP_TO_NEXT_FIELD";
        public const string JumpToNextErroneousField = "JUMP_TO_NEXT_ERRONEOUS_FIELD";
        public const string JumpToNextDocument = "JUMP_TO_NEXT_DOCUMENT";
        public const string JumpToPrevDocument = "JUMP_TO_PREV_DOCUMENT";

        public const string ShowWebverifyHelp = "SHOW_WEBVERIFY_HELP";
        public const string ShowVerifyHelp = "SHOW_VERIFY_HELP";
        public const string ShowWebverifyAboutbox = "SHOW_WEBVERIFY_ABOUTBOX";

        public const string SetErrorFlag = "SET_ERROR_FLAG";

        public const string ShowAutocompletionList = "SHOW_AUTOCOMPLETION_LIST";
        public const string ToggleMarkerMode = "TOGGLE_MARKER_MODE";

        public const string Logout = "LOGOUT";
    }
}
