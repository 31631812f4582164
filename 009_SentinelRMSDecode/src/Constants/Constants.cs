using System;

namespace SentinelRMSDecode.Constants
{
    /// <summary>
    /// Holds the native decoding library's return codes, buffer limits and option values, so each
    /// value has to match the native side exactly; changing a number here changes how native
    /// results are read, not what the native side sends.
    /// </summary>
    public class Constants
    {
        #region Error codes
        /// <summary>
        /// Zero is the only success code among these; the other decode error codes run from 2
        /// upward with gaps, so code that compares results should test for equality with this value
        /// rather than treat any range as success.
        /// </summary>
        public const uint VLScg_SUCCESS = 0;
        public const uint VLScg_NO_FEATURE_NAME = 2;
        public const uint VLScg_INVALID_INT_TYPE = 3;
        public const uint VLScg_EXCEEDS_MAX_VALUE = 4;
        public const uint VLScg_LESS_THAN_MIN_VALUE = 5;
        public const uint VLScg_EXCEEDS_MAX_STRLEN = 6;
        public const uint VLScg_NOT_MULTIPLE = 7;
        public const uint VLScg_INVALID_DEATH_YEAR = 8;
        public const uint VLScg_INVALID_BIRTH_YEAR = 9;
        public const uint VLScg_INVALID_DATE = 10;
        public const uint VLScg_INVALID_HEX_TYPE = 11;
        public const uint VLScg_INVALID_IP_TYPE = 12;
        public const uint VLScg_INVALID_YEAR = 13;
        public const uint VLScg_RESERV_STR_ERR = 14;
        public const uint VLScg_INVALID_RANGE = 15;
        public const uint VLScg_INVALID_CHARS = 16;
        public const uint VLScg_SHORT_STRING = 17;
        public const uint VLScg_PREMATURE_TERM = 18;
        public const uint VLScg_REMAP_DEFAULT = 19;
        public const uint VLScg_DECRYPT_FAIL = 20;
        public const uint VLScg_DYNAMIC_DECRYPT_FAILURE = 21;
        public const uint VLScg_INVALID_CHKSUM = 22;
        public const uint VLScg_FIXED_STR_ERROR = 23;
        public const uint VLScg_SECRET_DECRYPT_FAILURE = 24;
        public const uint VLScg_SIMPLE_ERROR = 25;
        public const uint VLScg_MALLOC_FAILURE = 26;
        public const uint VLScg_INTERNAL_ERROR = 27;
        public const uint VLScg_UNKNOWN_LOCK = 28;
        public const uint VLScg_VALUE_LARGE = 29;
        public const uint VLScg_INVALID_INPUT = 30;
        public const uint VLScg_MAX_LIMIT_CROSSED = 31;
        public const uint VLScg_NO_RESOURCES = 32;
        public const uint VLScg_BAD_HANDLE = 33;
        public const uint VLScg_FAIL = 34;
        public const uint VLScg_INVALID_VENDOR_CODE = 35;
        public const uint VLScg_VENDOR_ENCRYPTION_FAIL = 36;
        public const uint VLScg_INVALID_EXP_DATE = 37;
        public const uint VLScg_INVALID_EXP_YEAR = 38;
        public const uint VLScg_INVALID_EXP_MONTH = 39;
        public const uint VLScg_LICMETER_EXCEPTION = 40;
        /// <summary>
        /// This name ends in DECREMENT_OK but is still a plain numeric code, so a caller that
        /// treats every nonzero return as failure will also treat this one as failure.
        /// </summary>
        public const uint VLScg_LICMETER_DECREMENT_OK = 41;
        public const uint VLScg_LICMETER_ACCESS_ERROR = 42;
        public const uint VLScg_LICMETER_COUNTER_TOOLOW = 43;
        public const uint VLScg_LICMETER_CORRUPT = 44;
        public const uint VLScg_LICMETER_VERSION_MISMATCH = 45;
        public const uint VLScg_LICMETER_EMPTY = 46;
        public const uint VLScg_PORTSERV_EXCEPTION = 47;
        public const uint VLScg_PORTSERV_ACCESS_ERROR = 48;
        public const uint VLScg_PORTSERV_VERSION_MISMATCH = 49;
        public const uint VLScg_PORTSERV_CORRUPT = 50;
        public const uint VLScg_EXPIRED_LICENSE = 51;
        public const uint VLScg_INVALID_LICTYPE = 52;
        public const uint VLScg_INVALID_TRIALDAYS = 53;
        public const uint VLScg_INVALID_TRIAL_COUNT = 54;
        public const uint VLScg_TRIALMETER_EMPTY = 55;
        /// <summary>
        /// This name ends in SUCCESS but the value is 56, not VLScg_SUCCESS, so checks written as
        /// "result == VLScg_SUCCESS" will not accept it.
        /// </summary>
        public const uint VLScg_TRIAL_SUCCESS = 56;
        public const uint VLScg_NO_NETWORK_AUTHORIZATION = 57;
        public const uint VLScg_NO_ENABLE_FEATURE = 58;
        public const uint VLScg_VI18N_INITIALIZE_FAIL = 59;
        public const uint VLScg_INVALID_NUM_SERVERS = 60;
        public const uint VLScg_NO_CAPACITY_AUTHORIZATION = 61;
        /// <summary>
        /// The numbering jumps from 61 to 70 here, so the codes cannot be used as dense array
        /// indexes.
        /// </summary>
        public const uint VLScg_LICMETER_NOT_SUPPORTED = 70;
        public const uint VLScg_INCORRECT_BASE_FEATURE_VAL = 71;
        public const uint VLScg_ENCRYPTION_FAIL = 72;
        public const uint VLScg_INVALID_CAPACITY_SETTINGS = 73;
        public const uint VLScg_EXP_DATE_BEFORE_START_DATE = 74;
        public const uint VLScg_INVALID_TRIALHOURS = 75;
        public const uint VLScg_INVALID_TRIAL_EXECUTIONCOUNT = 76;
        public const uint VLScg_GETLOCK_FAIL = 77;
        public const uint VLScg_GETLOCK_TIMEOUT = 78;
        public const uint VLScg_VENDOR_DECRYPTION_FAIL = 79;
        public const uint VLScg_RT_VERSION_MISMATCH = 80;
        public const uint VLScg_RT_REHOST_LINE_CORRUPT = 81;
        public const uint VLScg_RT_TRANSACTION_ID_MISMATCH = 82;
        public const uint VLScg_RT_LOCK_CODE_MISMATCH = 83;
        public const uint VLScg_RT_REQUESTED_ACTION_NOT_PERFORMED = 84;
        public const uint VLScg_RT_NON_REQUESTED_ACTION_PERFORMED = 85;
        public const uint VLScg_RT_ACTION_STATUS_NOT_SUCCESS = 86;
        public const uint VLScg_RT_REQUEST_EMPTY = 87;
        public const uint VLScg_RT_REQUEST_LINE_INVALID = 88;
        public const uint VLScg_RT_REHOST_TICKET_INVALID_TLV_STRUCT = 89;
        public const uint VLScg_RT_REHOST_TAG_MISSING = 90;
        public const uint VLScg_RT_VERSION_TAG_MISSING = 91;
        public const uint VLScg_RT_TRANSACTION_ID_TAG_MISSING = 92;
        public const uint VLScg_RT_LOCK_SELECTOR_TAG_MISSING = 93;
        public const uint VLScg_RT_LOCK_SELECTOR_MISMATCH = 94;
        public const uint VLScg_RT_LOCK_CODE_TAG_MISSING = 95;
        public const uint VLScg_RT_REHOST_LINE_TAG_MISSING = 96;
        public const uint VLScg_RT_HASH_TAG_MISSING = 97;
        public const uint VLScg_RT_TIME_STAMP_MISMATCH = 98;
        public const uint VLScg_RT_TIME_STAMP_TAG_MISSING = 99;
        public const uint VLScg_RT_VERIFY_SINGLE_ERROR = 100;
        public const uint VLScg_RT_VERIFY_MULTIPLE_ERRORS = 101;
        public const uint VLScg_RT_BUFFER_TOO_SMALL = 102;
        public const uint VLScg_RT_PARAMETERS_ERROR = 103;
        public const uint VLScg_RT_ALLOCATE_MEMORY_FAILURE = 104;
        public const uint VLScg_RT_UNSUPPORTED_OPERATION_TYPE = 105;
        public const uint VLScg_RT_INVALID_REQUEST_DATA = 106;
        public const uint VLScg_RT_TAG_NOT_FOUND = 107;
        public const uint VLScg_BUFFER_TOO_SMALL = 108;
        public const uint VLScg_RT_INSUFFICIENT_TOKENS_TO_REVOKE = 109;
        public const uint VLScg_RT_MIXED_OPERATION_TYPE_UNSUPPORTED = 110;
        public const uint VLScg_RT_INFINITE_LIC_FINITE_REQ = 111;
        public const uint VLScg_RT_RDNT_LIC_UNSUPPORED = 112;
        public const uint VLScg_RT_CORRUPT_ORIG_REQ = 113;
        public const uint VLScg_RT_CUSTOM_DATA_TAG_MISSING = 114;
        public const uint VLScg_RT_CUSTOM_DATA_MISMATCH = 115;
        public const uint VLScg_RT_REVOCATION_TYPE_MISMATCH = 116;
        public const uint VLScg_TOO_MANY_OPERATIONS_FOR_SINGLE_PT = 117;
        public const uint VLScg_VENDOR_ID_MISMATCH = 118;
        public const uint VLScg_CODGEN_VERSION_UNSUPPORTED = 119;
        public const uint VLScg_DEFERRED_REVOKE_DAYS_INVALID = 120;
        public const uint VLScg_OLD_PT_GENERATION_UNSUPPORTED = 121;
        public const uint VLScg_INVALID_LICENSE = 122;
        /// <summary>
        /// The numbering jumps again to 130, and then to 500 for the last two codes.
        /// </summary>
        public const uint VLScg_RESERV_CHAR_ERR = 130;
        public const uint VLScg_LOWER_THAN_MIN_STRLEN = 131;
        /// <summary>
        /// Codes 500 and up sit apart from the library's own numbered ranges.
        /// </summary>
        public const uint VLScg_NULL_VALUE_PARAMETER = 500;
        public const uint VLScg_SYSTEM_EXCEPTION = 501;
        #endregion

        #region Codegen constants
        /// <summary>
        /// Lengths in this region size fixed buffers inside the marshalled structs, so they have to
        /// stay equal to the native sizes for a struct's layout to line up.
        /// </summary>
        public const uint VLS_MAXFEALEN = 64;/* Max length of a Feature name string */
        public const uint RMS_MAX_PARAMETER_LEN = 512;/*Max length of a parameter*/
        public const uint RMS_MAX_NUM_SERVER_LOCK = 11;
        public const uint RMS_MAX_NUM_CLIENT_LOCK = 7;
        public const uint RMS_MAX_NUM_SUBNET = 7;
        public const uint RMS_MAX_SUBNET_LEN = 16;/* Max length of a subnet attribute including subnet mask*/
        /// <summary>
        /// By the comment's own count, 14 bytes of information plus the checksum come to fewer than
        /// 20, so the size leaves some room beyond its content.
        /// </summary>
        public const uint RMS_MAX_LOCK_CODE_LEN = 20;/* Max length of a slock code comp string (14 bytes of info + checksum)*/
        public const uint RMS_LICENSE_SZ = 2048;/* Size of the license character buffer*/
        /// <summary>
        /// The count includes the null terminator, so a name can hold at most 49 characters.
        /// </summary>
        public const uint RMS_MAX_TEMPLATE_NAME_SZ = 50;/* Max number of bytes in template name including 1 for null terminator*/
        public const uint RMS_MAX_TMPLGROUP_NAME_SZ = 50;/* Max number of bytes in template group name including 1 for null terminator*/
        public const uint RMS_MAX_NUM_TEMPLATES = 40;/* Max number of templates in a template file*/
        public const uint RMS_MAX_STRING_DATA_VALUE_SZ = 512;
        public const uint VLS_MAXSRVLOCKLEN = 250;/* Max length of the combined server side locks MAC and SDID*/
        public const uint MAX_BUFFER_LEN = 1024;
        /// <summary>
        /// These version numbers sit alongside the versioned CodeT structs; a decode has to use the
        /// struct that matches the license's version.
        /// </summary>
        public const uint VLScg_CODEGEN_VERSION_7 = 7;
        public const uint VLScg_CODEGEN_VERSION_8 = 8;
        public const uint VLScg_CODEGEN_VERSION_9 = 9;
        public const uint VLScg_CODEGEN_VERSION_10 = 10;
        public const uint VLScg_CODEGEN_VERSION_11 = 11;
        /// <summary>
        /// Several groups below reuse the same small values (0, 1, 2), so a constant has meaning
        /// only within its own group and should not be compared with one from another group.
        /// </summary>
        public const uint VLScg_SHORT_CODE = 0; /*Short License Code*/
        public const uint VLScg_LONG_CODE = 1; /*Long License Code*/
        public const uint VLScg_SHORT_NUMERIC_CODE = 2;     /* Short Numeric (ctrl part+hash+ chksum )License Code*/
        public const uint VLScg_ADDITIVE = 0; /* Additive license*/
        public const uint VLScg_EXCLUSIVE = 1; /* Exclusive license*/
        /// <summary>
        /// Floating and additive licenses both use 0; keep the groups apart when reading decoded
        /// fields.
        /// </summary>
        public const uint VLScg_FLOATING = 0; /* Floating license*/
        public const uint VLScg_BOTH_NODE_LOCKED = 1; /* Licensee and client nodes locked*/
        public const uint VLScg_DEMO_MODE = 2;  /* Demo(No HASP) dongle*/
        public const uint VLScg_CLIENT_NODE_LOCKED = 3; /* Client nodes locked license*/
        public const uint VLScg_HOLD_NONE = 0; /* Hold based on none*/
        public const uint VLScg_HOLD_VENDOR = 1; /* Hold based on Vendor*/
        public const uint VLScg_HOLD_CODE = 2; /* Hold by license code*/
        public const uint VLScg_NO_SHARING = 0; /* No sharing Enabled*/
        public const uint VLScg_USER_SHARING = 1; /* User sharing Enabled*/
        public const uint VLScg_HOSTNAME_SHARING = 2; /* Hostname sharing Enabled*/
        public const uint VLScg_XDISPLAY_SHARING = 3; /* X display sharing Enabled*/
        public const uint VLScg_VENDOR_SHARING = 4; /* Vendor based sharing Enabled*/
        public const uint VLScg_NO_TEAM = 0; /* No team policy*/
        public const uint VLScg_USER_BASED_TEAM = 1; /* User based team policy */
        public const uint VLScg_HOSTNAME_BASED_TEAM = 2; /* Hostname based team policy*/
        public const uint VLScg_XDISPLAY_BASED_TEAM = 3; /* X display based team policy*/
        public const uint VLScg_VENDOR_BASED_TEAM = 4; /* Vendor based team policy*/
        public const uint VLScg_NETWORK = 0; /* Network license*/
        public const uint VLScg_STANDALONE = 1; /* Standalone license*/
        public const uint VLScg_PERPETUAL = 2;  /*perpetual license */
        public const uint VLScg_MAX_NUM_SERVERS = 11; /*Max number of server locks in a PC*/
        public const uint VLScg_MAX_NUM_NL_CLIENTS = 7; /*Max number of node locked clients in a PC*/
        /// <summary>
        /// Additional node-locked clients have their own much larger limit of 1000, separate from
        /// the 7 held in the main client lock list.
        /// </summary>
        public const uint VLScg_MAX_NUM_ADDL_NL_CLIENTS = 1000;/*Max number of additonal node locked clients*/
        /// <summary>
        /// The comment's reasoning is that 512 is used for numeric codes because a buffer sized
        /// from the server and client counts would be far larger than needed.
        /// </summary>
        public const uint VLScg_MAX_CODE_COMP_LEN = 512;     /*512 in case of Numeric VLScg_MAX_NUM_NL_CLIENTS + VLScg_MAX_NUM_SERVERS would be an overkill */
        /// <summary>
        /// Each lock entry takes 16 bytes, including the checksum and the terminating NUL.
        /// </summary>
        public const uint VLScg_MAX_SERVER_LOCK_INFO_LEN = 16;/*Max length of a server lock (12 bytes of info + checksum amd NULL)*/
        public const uint VLScg_MAX_NL_CLIENT_INFO_LEN = 16;/*Max length of a client node lock (12 bytes of info + checksum amd NULL)*/
        public const uint VLScg_MAX_NUM_FEATURES = 63;/*Max number of base and additive features in a license*/
        public const uint VLScg_MAX_NUM_SUBNETS = 7;   /*Max number of subnet server lock in a license*/
        public const uint VLScg_MAX_SUBNET_INFO_LEN = 40;/*Max length of a subnet (32 bytes of info + checksum amd NULL)*/
        public const uint VLScg_MAX_NUM_SECRETS = 7;/*Max number of soft secret per feature in a license*/
        public const uint VLScg_MAX_SECRET_LEN = 16;/*Length of each soft secret*/
        /// <summary>
        /// The limit is one less than the buffer because the first byte holds a tamper byte.
        /// </summary>
        public const uint VLScg_MAX_VENINFOLEN = 511;/*Max length of the private vendor info present in the license(-1 because of the tamper byte in beginning of buffer*/
        public const uint VLScg_MAX_VENDORBLOBLEN = 1024;/*Max length of the vendor defined info present in the license*/
        public const uint VLScg_MAX_VENDOR_BLOB_V2_LEN = 4096;/*Max length of the vendor defined (version 2) info present in the license*/
        public const uint VLScg_MAX_EID_LEN = 46; /*Max length of Entitlement ID present in the license*/
        public const uint VLScg_MAX_AID_LEN = 9; /*Max length of Admin ID present in the license*/
        /// <summary>
        /// These three values choose how a license is displayed and apply only to that choice.
        /// </summary>
        public const uint VLScg_ENCRYPTED = 0; /* 	Display license as is (encrypted) */
        public const uint VLScg_EXPANDED_READABLE = 1; /* 	Display expanded readable license*/
        public const uint VLScg_CONCISE_READABLE = 2; /* 	Display concise  readable license*/
        public const uint VLScg_NO_CHECK_TAMPER = 0; /*Do not check for tampering the license*/
        public const uint VLScg_CHECK_TAMPER = 1; /*Check for tampering the license*/
        public const uint VLScg_SINGLE_KEY = 0; /*Generate or validate a single key license */
        public const uint VLScg_MULTI_KEY = 1; /*Generate or validate a multi key license */
        public const uint VLScg_NON_REDUNDANT_CODE = 0;/*Do not validate the license redundant code (applicable for all servers licenses)*/
        public const uint VLScg_REDUNDANT_CODE = 1;/*Validate the license redundant code (applicable for all servers licenses)*/
        public const uint VLScg_MAJORITY_RULE_NOT_FOLLOWS = 0;/*Do not validate License Server's Majority Rule (applicable for all servers licenses)*/
        public const uint VLScg_MAJORITY_RULE_FOLLOWS = 1;/*Validate License Server's Majority Rule (applicable for all servers licenses)*/
        public const uint VLScg_CAPACITY_NONE = 0;/*No capacity to verify*/
        public const uint VLScg_CAPACITY_NON_POOLED = 1;/*Capacity to be verified should be non pooled*/
        public const uint VLScg_CAPACITY_POOLED = 2;/*Capacity to be verified should be pooled*/
        public const uint VLScg_NO_GRACE_PERIOD = 0;
        public const uint VLScg_STANDARD_GRACE_PERIOD = 1;
        /// <summary>
        /// The plain limit is 5200; the custom-license limit is exactly twice that, 10400, because
        /// that buffer holds key/value pairs.
        /// </summary>
        public const uint VLS_MAX_LICENSE_SIZE = 5200; ///* Max size of the buffer containing the encrypted license */
        public const uint VLS_MAX_CUSTOM_LICENSE_SIZE = 10400;//* Max size of the buffer containing the key value pair in custom license */
        #endregion

        #region Vendor Library API specific codes
        /// <summary>
        /// FAIL is 1 and LS_SUCCESS is 0; these belong to the vendor library API, not to the VLScg
        /// error table, where 1 has no entry.
        /// </summary>
        public const uint FAIL = 1;
        public const uint LS_SUCCESS = 0;
        public const uint VLScg_VM_ALLOWED = 0;
        public const uint VLScg_VM_DISALLOWED = 1;
        /// <summary>
        /// These strings are the decimal text of VLScg_VM_ALLOWED and VLScg_VM_DISALLOWED and have
        /// to change together with them.
        /// </summary>
        public const String VLScg_VM_ALLOWED_STRING = "0";
        public const String VLScg_VM_DISALLOWED_STRING = "1";
        /// <summary>
        /// These are single-bit flags (0x1000 and 0x2000), so they can be combined with bitwise OR.
        /// </summary>
        public const uint VLScg_LOCK_CPU_INFO = 0x1000;
        public const uint VLScg_LOCK_UUID = 0x2000;
        #endregion

        #region Vendor Library Codegen
        /// <summary>
        /// The old private vendor info limit equals the public and redundant limits at 395; the
        /// newer private buffer is 2116 bytes, of which only 2000 may be used.
        /// </summary>
        public const uint VLScg_MAX_PRIVATE_VENINFOLEN_OLD = 395;
        public const uint VLScg_MAX_PUBLIC_VENINFOLEN = 395;
        public const uint VLScg_MAX_REDUNDANT_VENINFOLEN = 395;
        public const uint VLScg_MAX_PRIVATE_VENINFO_BUFFER_LEN = 2116;
        public const uint VLScg_MAX_PRIVATE_VENINFO_ALLOWED_LEN = 2000;
        #endregion

        #region RTU Specific
        #region RTU Constants
        /* This is 16 byte truncated hash*/
        public const uint VLS_MAX_LICENSE_HASH_LEN = 17;
        /// <summary>
        /// The hash is 16 bytes after truncation, so the 17 counts one more byte than the hash
        /// itself.
        /// </summary>
        public const uint VLS_TRANSACTION_ID_LENGTH = 8;
        #endregion

        #region Revocation Specific Constants and APIs
        /// <summary>
        /// The operation codes are single ASCII bytes ('A', 'R', 'P'), held as Byte so they compare
        /// directly with the raw ticket data.
        /// </summary>
        public const Byte VLScg_REHOST_OPERATION_ADD = (Byte)'A';
        public const Byte VLScg_REHOST_OPERATION_REVOKE_FULL = (Byte)'R';
        public const Byte VLScg_REHOST_OPERATION_REVOKE_PARTIAL = (Byte)'P';
        #endregion
        #endregion

        #region Advanced Revocation Specific
        public const uint MAX_REDUNDANT_SERVERS_IN_PT = 11;
        #endregion

        #region vmDetectionFlagT enum

        /// <summary>
        /// Each enum value is cast from the uint constants, so the two stay in step;
        /// disable_vm_detection is the "VM allowed" value, 0.
        /// </summary>
        public enum vmDetectionFlagT
        {
            disable_vm_detection = (int)VLScg_VM_ALLOWED,
            enable_vm_detection = (int)VLScg_VM_DISALLOWED
        }
        #endregion vmDetectionFlagT enum
    }
}
