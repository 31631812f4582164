/*
 * Wraps a native license-decoding library behind methods that turn each nonzero status code into
 * an RMSLicenseDecodeException. The native error text is fetched through the same handle, and the
 * exception message names every wrapper it passed through. A caller first obtains a handle from
 * VLScgInitialize, then passes it to VLScgReset, VLScgDecodeLicenseExt and VLScgGetErrorMessage,
 * and finally hands it back to VLScgCleanup. The code-structure methods ask the library for its
 * file version and pick a matching CodeT823 to CodeT910 layout for the native call. They then copy
 * that layout field by field into the caller's CodeT. The revocation-ticket methods need no handle
 * and report failures with only the method name as text.
 */
namespace SentinelRMSDecode {
    using System;
    using System.Diagnostics;
    using System.Text;
    using SentinelRMSDecode.Structs;
    using SentinelRMSDecode.Interface;
    using SentinelRMSDecode.RMSException;

    /// <summary>
    /// Holds no fields, so instances carry no state between calls. Everything that persists, such
    /// as the handle and the decoded code structure, lives in the caller's variables and is passed
    /// in on each call. Every public method follows the same pattern: call LSDecodeAPI, throw on a
    /// nonzero status, and rewrap any exception with its own name appended.
    /// </summary>
    public class RMSDKDecode {

        /// <summary>
        /// Asks the native library for a new handle and writes it into iHandle. That handle is the
        /// one the other handle-taking methods expect. On success it returns 0. On failure it
        /// throws instead of returning the status, so callers never see a nonzero return value from
        /// it.
        /// </summary>
        public uint VLScgInitialize(ref int iHandle) {
            uint status = 0;

            try {
                // The native call fills iHandle through the ref parameter. The value it leaves
                // there is also the handle used below to look up the error text when the status is
                // nonzero.
                status = LSDecodeAPI.VLScgInitialize(ref iHandle);

                if (status != 0) {
                    // The message text comes from GetErrorMsgString on the same handle. If that
                    // lookup fails too, its own exception carries the lookup's code instead, and
                    // this throw is never reached.
                    throw new RMSLicenseDecodeException(status, GetErrorMsgString(iHandle));
                }

            } catch (RMSLicenseDecodeException ex) {
                // Keeps the error code and appends this method's name. A failed native call
                // therefore surfaces as the library's message followed by ":VLScgInitialize". A
                // failed message lookup surfaces as ":VLScgGetErrorMessage:VLScgInitialize".
                throw new RMSLicenseDecodeException(ex.getErrorCode(), ex.getErrorMessage() + ":VLScgInitialize");
            } catch (Exception ex) {
                // Any other exception, such as one raised while loading or marshaling the native
                // call, lands here. A status already received from the library is preserved. If no
                // nonzero status was seen, code 501 is used with the exception's full ToString
                // text.
                if (status != 0) {
                    throw new RMSLicenseDecodeException(status, ex.ToString() + ":VLScgInitialize");
                } else {
                    throw new RMSLicenseDecodeException(501u, ex.ToString() + ":VLScgInitialize");
                }
            }

            // Only reached when status is 0, so this always returns 0.
            return status;
        }

        /// <summary>
        /// Resets the code structure through the native library and delivers the result in codep.
        /// The library's file version decides which struct layout is marshaled. The native call
        /// always receives a freshly constructed layout, except when no listed version matches;
        /// then the caller's own codep is passed straight through.
        /// </summary>
        public uint VLScgReset(int iHandle, ref CodeT codep) {
            bool RMSV1 = false;
            bool RMSV2 = false;
            bool RMSV3 = false;
            bool RMSV4 = false;
            bool RMSV5 = false;
            bool RMSV6 = false;

            // Runs before the try block. Anything GetLibVersion throws therefore reaches the
            // caller as-is, without the method-name suffix or the 501 code.
            FileVersionInfo fvi = LSDecodeAPI.GetLibVersion();

            // Only the major, minor and build parts are tested, and at most one flag ends up true.
            // For example, 8.1 selects the CodeT823 layout, 8.3 selects CodeT830, and 8.5.0 falls
            // into the next branch and selects CodeT840.
            if (fvi.FileMajorPart == 8 && fvi.FileMinorPart < 3) {
                RMSV1 = true;
            } else if (fvi.FileMajorPart == 8 && fvi.FileMinorPart == 3) {
                RMSV2 = true;
            } else if (fvi.FileMajorPart == 8 && fvi.FileMinorPart > 3) {
                // Build 2 of 8.6 is singled out for the CodeT862 layout. Any other 8.x with a
                // minor part above 3 uses CodeT840: 8.6.1 gives CodeT840, while 8.6.2 gives
                // CodeT862.
                if (fvi.FileMinorPart == 6 && fvi.FileBuildPart == 2) {
                    RMSV4 = true;
                } else {
                    RMSV3 = true;
                }
            } else if (fvi.FileMajorPart == 9 && fvi.FileMinorPart == 0) {
                RMSV5 = true;
            } else if (fvi.FileMajorPart == 9 && fvi.FileMinorPart == 1) {
                RMSV6 = true;
            }


            // Declared outside the try so the general catch can tell whether the native call had
            // already reported a nonzero status before some other exception was thrown.
            uint status = 0;
            try {
                if (RMSV1) {
                    // A new default struct is sent to the library, so whatever the caller put in
                    // codep is not seen by the native reset on this path.
                    CodeT823 codeT = new CodeT823();
                    status = LSDecodeAPI.VLScgReset(iHandle, ref codeT);
                    // The copy runs before the status check. codep therefore receives the
                    // library's output even when the status is nonzero and an exception follows.
                    // CodeT fields that this layout does not have keep their earlier values.
                    CopyCodeT(ref codep, codeT);
                } else if (RMSV2) {
                    CodeT830 codeT = new CodeT830();
                    status = LSDecodeAPI.VLScgReset(iHandle, ref codeT);
                    CopyCodeT(ref codep, codeT);
                } else if (RMSV3) {
                    CodeT840 codeT = new CodeT840();
                    status = LSDecodeAPI.VLScgReset(iHandle, ref codeT);
                    CopyCodeT(ref codep, codeT);
                } else if (RMSV4) {
                    CodeT862 codeT = new CodeT862();
                    status = LSDecodeAPI.VLScgReset(iHandle, ref codeT);
                    CopyCodeT(ref codep, codeT);
                } else if (RMSV5) {
                    CodeT900 codeT = new CodeT900();
                    status = LSDecodeAPI.VLScgReset(iHandle, ref codeT);
                    CopyCodeT(ref codep, codeT);
                } else if (RMSV6) {
                    CodeT910 codeT = new CodeT910();
                    status = LSDecodeAPI.VLScgReset(iHandle, ref codeT);
                    CopyCodeT(ref codep, codeT);
                } else {
                    // No version-specific layout matched, so the caller's CodeT itself is
                    // marshaled to the native call and updated in place.
                    status = LSDecodeAPI.VLScgReset(iHandle, ref codep);
                }

                // Same rule as the other wrappers: a nonzero status becomes an exception whose
                // text comes from the library for this handle.
                if (status != 0) {
                    throw new RMSLicenseDecodeException(status, GetErrorMsgString(iHandle));
                }
            } catch (RMSLicenseDecodeException ex) {
                // A failed reset therefore reads as the library's message followed by
                // ":VLScgReset".
                throw new RMSLicenseDecodeException(ex.getErrorCode(), ex.getErrorMessage() + ":VLScgReset");
            } catch (Exception ex) {
                if (status != 0) {
                    throw new RMSLicenseDecodeException(status, ex.ToString() + ":VLScgReset");
                } else {
                    // 501 is the fallback code when no status had been received from the library.
                    throw new RMSLicenseDecodeException(501u, ex.ToString() + ":VLScgReset");
                }
            }

            return status;
        }

        /// <summary>
        /// Releases the handle through the native library. iHandle is passed by reference, so the
        /// library can rewrite the caller's variable.
        /// </summary>
        public uint VLScgCleanup(ref int iHandle) {
            uint status = 0;

            try {
                // Whatever value the native call leaves in iHandle is the one used for the error
                // lookup below and the one the caller keeps.
                status = LSDecodeAPI.VLScgCleanup(ref iHandle);
                if (status != 0) {
                    // The error text is requested with the handle as it stands after the cleanup
                    // call.
                    throw new RMSLicenseDecodeException(status, GetErrorMsgString(iHandle));
                }
            } catch (RMSLicenseDecodeException ex) {
                // The code is kept and ":VLScgCleanup" is appended to the message.
                throw new RMSLicenseDecodeException(ex.getErrorCode(), ex.getErrorMessage() + ":VLScgCleanup");
            } catch (Exception ex) {
                if (status != 0) {
                    throw new RMSLicenseDecodeException(status, ex.ToString() + ":VLScgCleanup");
                } else {
                    throw new RMSLicenseDecodeException(501u, ex.ToString() + ":VLScgCleanup");
                }
            }

            return status;
        }

        /// <summary>
        /// Decodes a license string into a code structure and also fills lic_string through the
        /// library, with lic_string_length passed by reference. The layout choice and the copy into
        /// codep work exactly as in VLScgReset. Both argument checks run before the try block, so
        /// their exceptions reach the caller unchanged, with the method name already in the text.
        /// </summary>
        public uint VLScgDecodeLicenseExt(int iHandle, string AnyLicenseString, System.Text.StringBuilder lic_string, ref int lic_string_length, ref CodeT codep) {
            bool RMSV1 = false;
            bool RMSV2 = false;
            bool RMSV3 = false;
            bool RMSV4 = false;
            bool RMSV5 = false;
            bool RMSV6 = false;

            // The version is read before the arguments are checked, so a version lookup failure
            // wins over a bad argument.
            FileVersionInfo fvi = LSDecodeAPI.GetLibVersion();

            if (fvi.FileMajorPart == 8 && fvi.FileMinorPart < 3) {
                RMSV1 = true;
            } else if (fvi.FileMajorPart == 8 && fvi.FileMinorPart == 3) {
                RMSV2 = true;
            } else if (fvi.FileMajorPart == 8 && fvi.FileMinorPart > 3) {
                if (fvi.FileMinorPart == 6 && fvi.FileBuildPart == 2) {
                    RMSV4 = true;
                } else {
                    RMSV3 = true;
                }
            } else if (fvi.FileMajorPart == 9 && fvi.FileMinorPart == 0) {
                RMSV5 = true;
            } else if (fvi.FileMajorPart == 9 && fvi.FileMinorPart == 1) {
                RMSV6 = true;
            }

            // A null builder is rejected with code 500 before any native call is made.
            if (lic_string == null)
                throw new RMSLicenseDecodeException(500u,
                    "Error[500]: API called with null value for parameter license_string:VLScgDecodeLicenseExt");
            // Only negative lengths are rejected. A length of 0 passes through to the native call.
            if (lic_string_length < 0)
                throw new RMSLicenseDecodeException(500u,
                    "Error[500]: API called with null value for parameter lic_string_length:VLScgDecodeLicenseExt");

            uint status = 0;
            try {
                if (RMSV1) {
                    CodeT823 codeT = new CodeT823();
                    // AnyLicenseString and lic_string go to the native call unchanged, while the
                    // decoded structure comes back in the new CodeT823 and is copied into codep on
                    // the next line.
                    status = LSDecodeAPI.VLScgDecodeLicenseExt(iHandle, AnyLicenseString, lic_string, ref lic_string_length, ref codeT);
                    // As in VLScgReset, codep is filled before the status is checked, so it holds
                    // the library's output even when the decode fails.
                    CopyCodeT(ref codep, codeT);
                } else if (RMSV2) {
                    CodeT830 codeT = new CodeT830();
                    status = LSDecodeAPI.VLScgDecodeLicenseExt(iHandle, AnyLicenseString, lic_string, ref lic_string_length, ref codeT);
                    CopyCodeT(ref codep, codeT);
                } else if (RMSV3) {
                    CodeT840 codeT = new CodeT840();
                    status = LSDecodeAPI.VLScgDecodeLicenseExt(iHandle, AnyLicenseString, lic_string, ref lic_string_length, ref codeT);
                    CopyCodeT(ref codep, codeT);
                } else if (RMSV4) {
                    CodeT862 codeT = new CodeT862();
                    status = LSDecodeAPI.VLScgDecodeLicenseExt(iHandle, AnyLicenseString, lic_string, ref lic_string_length, ref codeT);
                    CopyCodeT(ref codep, codeT);
                } else if (RMSV5) {
                    CodeT900 codeT = new CodeT900();
                    status = LSDecodeAPI.VLScgDecodeLicenseExt(iHandle, AnyLicenseString, lic_string, ref lic_string_length, ref codeT);
                    CopyCodeT(ref codep, codeT);
                } else if (RMSV6) {
                    // The 9.1 layout is the only one that carries the two activation time fields
                    // into codep.
                    CodeT910 codeT = new CodeT910();
                    status = LSDecodeAPI.VLScgDecodeLicenseExt(iHandle, AnyLicenseString, lic_string, ref lic_string_length, ref codeT);
                    CopyCodeT(ref codep, codeT);
                } else {
                    // Fallback for versions no branch matched: the caller's CodeT is marshaled
                    // directly and updated in place.
                    status = LSDecodeAPI.VLScgDecodeLicenseExt(iHandle, AnyLicenseString, lic_string, ref lic_string_length, ref codep);
                }

                if (status != 0) {
                    // The error text is looked up on iHandle, so the handle must still be valid
                    // for the message to be fetched.
                    throw new RMSLicenseDecodeException(status, GetErrorMsgString(iHandle));
                }
            } catch (RMSLicenseDecodeException ex) {
                // A decode failure reads as the library's message followed by
                // ":VLScgDecodeLicenseExt".
                throw new RMSLicenseDecodeException(ex.getErrorCode(), ex.getErrorMessage() + ":VLScgDecodeLicenseExt");
            } catch (Exception ex) {
                if (status != 0) {
                    throw new RMSLicenseDecodeException(status, ex.ToString() + ":VLScgDecodeLicenseExt");
                } else {
                    // Non-library exceptions with no prior nonzero status get code 501.
                    throw new RMSLicenseDecodeException(501u, ex.ToString() + ":VLScgDecodeLicenseExt");
                }
            }

            return status;
        }

        /// <summary>
        /// Copies a CodeT823 result into the caller's CodeT field by field. The CodeT830 overload
        /// assigns exactly the same set of fields. CodeT fields not assigned here keep whatever
        /// codeP held before the call.
        /// </summary>
        private void CopyCodeT(ref CodeT codeP, CodeT823 code823) {
            codeP.additive = code823.additive;
            codeP.birth_day = code823.birth_day;
            codeP.birth_month = code823.birth_month;
            codeP.birth_year = code823.birth_year;
            codeP.capacity = code823.capacity;
            codeP.capacity_flag = code823.capacity_flag;
            codeP.capacity_units = code823.capacity_units;
            codeP.client_locking_crit = code823.client_locking_crit;
            codeP.client_server_lock_mode = code823.client_server_lock_mode;
            codeP.clock_tamper_flag = code823.clock_tamper_flag;
            codeP.code_type = code823.code_type;
            codeP.commuter_max_checkout_days = code823.commuter_max_checkout_days;
            codeP.conversion_time = code823.conversion_time;
            codeP.death_day = code823.death_day;
            codeP.death_month = code823.death_month;
            codeP.death_year = code823.death_year;
            codeP.elan_key_flag = code823.elan_key_flag;
            codeP.feature_name = code823.feature_name;
            codeP.feature_version = code823.feature_version;
            codeP.grace_period_calendar_days = code823.grace_period_calendar_days;
            codeP.grace_period_elapsed_hours = code823.grace_period_elapsed_hours;
            codeP.grace_period_flag = code823.grace_period_flag;
            codeP.holding_crit = code823.holding_crit;
            codeP.isCommuter = code823.isCommuter;
            codeP.isRedundant = code823.isRedundant;
            codeP.key_hold_units = code823.key_hold_units;
            codeP.key_holdtime = code823.key_holdtime;
            codeP.key_life_units = code823.key_life_units;
            codeP.key_lifetime = code823.key_lifetime;
            codeP.key_type = code823.key_type;
            codeP.keys_per_node = code823.keys_per_node;
            codeP.licensing_crit = code823.licensing_crit;
            codeP.licType = code823.licType;
            codeP.local_request_lockcrit_flag = code823.local_request_lockcrit_flag;
            codeP.local_request_lockcrit_float = code823.local_request_lockcrit_float;
            codeP.local_request_lockcrit_min_num = code823.local_request_lockcrit_min_num;
            codeP.local_request_lockcrit_required = code823.local_request_lockcrit_required;
            codeP.log_encrypt_level = code823.log_encrypt_level;
            codeP.majority_rule = code823.majority_rule;
            codeP.meter_value = code823.meter_value;
            codeP.nl_client_lock_info = code823.nl_client_lock_info;
            codeP.num_features = code823.num_features;
            codeP.num_keys = code823.num_keys;
            codeP.num_nl_clients = code823.num_nl_clients;
            codeP.num_secrets = code823.num_secrets;
            codeP.num_servers = code823.num_servers;
            codeP.num_subnets = code823.num_subnets;
            codeP.numeric_type = code823.numeric_type;
            codeP.out_lic_type = code823.out_lic_type;
            codeP.overdraft_flag = code823.overdraft_flag;
            codeP.overdraft_hours = code823.overdraft_hours;
            codeP.overdraft_users = code823.overdraft_users;
            codeP.overdraft_users_isPercent = code823.overdraft_users_isPercent;
            codeP.plain_vendor_info = code823.plain_vendor_info;
            codeP.secrets = code823.secrets;
            codeP.server_lock_info1 = code823.server_lock_info1;
            codeP.server_lock_info2 = code823.server_lock_info2;
            codeP.server_locking_crit1 = code823.server_locking_crit1;
            codeP.server_locking_crit2 = code823.server_locking_crit2;
            codeP.share_limit = code823.share_limit;
            codeP.sharing_crit = code823.sharing_crit;
            // site_lic_info is rebuilt as a new String4 array of the same length, and each
            // element's value is assigned one by one. When the source array is null,
            // codeP.site_lic_info is left untouched rather than set to null.
            if (code823.site_lic_info != null) {
                codeP.site_lic_info = new String4[code823.site_lic_info.Length];
                for (var i = 0; i < code823.site_lic_info.Length; i++) {
                    codeP.site_lic_info[i].value = code823.site_lic_info[i].value;
                }
            }
            codeP.soft_limit = code823.soft_limit;
            codeP.standalone_flag = code823.standalone_flag;
            codeP.trial_elapsed_hours = code823.trial_elapsed_hours;
            codeP.trial_execution_count = code823.trial_execution_count;
            codeP.trialDaysCount = code823.trialDaysCount;
            codeP.use_auth_code = code823.use_auth_code;
            codeP.vendor_code = code823.vendor_code;
            codeP.vendor_info = code823.vendor_info;
            // version_num is the last field copied, and nothing is returned.
            codeP.version_num = code823.version_num;
        }

        /// <summary>
        /// Same field set as the CodeT823 overload, including the site_lic_info handling. structSz
        /// and vm_detection, which the 8.4 and later copies assign, are not part of it.
        /// </summary>
        private void CopyCodeT(ref CodeT codeP, CodeT830 codeT) {
            codeP.additive = codeT.additive;
            codeP.birth_day = codeT.birth_day;
            codeP.birth_month = codeT.birth_month;
            codeP.birth_year = codeT.birth_year;
            codeP.capacity = codeT.capacity;
            codeP.capacity_flag = codeT.capacity_flag;
            codeP.capacity_units = codeT.capacity_units;
            codeP.client_locking_crit = codeT.client_locking_crit;
            codeP.client_server_lock_mode = codeT.client_server_lock_mode;
            codeP.clock_tamper_flag = codeT.clock_tamper_flag;
            codeP.code_type = codeT.code_type;
            codeP.commuter_max_checkout_days = codeT.commuter_max_checkout_days;
            codeP.conversion_time = codeT.conversion_time;
            codeP.death_day = codeT.death_day;
            codeP.death_month = codeT.death_month;
            codeP.death_year = codeT.death_year;
            codeP.elan_key_flag = codeT.elan_key_flag;
            codeP.feature_name = codeT.feature_name;
            codeP.feature_version = codeT.feature_version;
            codeP.grace_period_calendar_days = codeT.grace_period_calendar_days;
            codeP.grace_period_elapsed_hours = codeT.grace_period_elapsed_hours;
            codeP.grace_period_flag = codeT.grace_period_flag;
            codeP.holding_crit = codeT.holding_crit;
            codeP.isCommuter = codeT.isCommuter;
            codeP.isRedundant = codeT.isRedundant;
            codeP.key_hold_units = codeT.key_hold_units;
            codeP.key_holdtime = codeT.key_holdtime;
            codeP.key_life_units = codeT.key_life_units;
            codeP.key_lifetime = codeT.key_lifetime;
            codeP.key_type = codeT.key_type;
            codeP.keys_per_node = codeT.keys_per_node;
            codeP.licensing_crit = codeT.licensing_crit;
            codeP.licType = codeT.licType;
            codeP.local_request_lockcrit_flag = codeT.local_request_lockcrit_flag;
            codeP.local_request_lockcrit_float = codeT.local_request_lockcrit_float;
            codeP.local_request_lockcrit_min_num = codeT.local_request_lockcrit_min_num;
            codeP.local_request_lockcrit_required = codeT.local_request_lockcrit_required;
            codeP.log_encrypt_level = codeT.log_encrypt_level;
            codeP.majority_rule = codeT.majority_rule;
            codeP.meter_value = codeT.meter_value;
            codeP.nl_client_lock_info = codeT.nl_client_lock_info;
            codeP.num_features = codeT.num_features;
            codeP.num_keys = codeT.num_keys;
            codeP.num_nl_clients = codeT.num_nl_clients;
            codeP.num_secrets = codeT.num_secrets;
            codeP.num_servers = codeT.num_servers;
            codeP.num_subnets = codeT.num_subnets;
            codeP.numeric_type = codeT.numeric_type;
            codeP.out_lic_type = codeT.out_lic_type;
            codeP.overdraft_flag = codeT.overdraft_flag;
            codeP.overdraft_hours = codeT.overdraft_hours;
            codeP.overdraft_users = codeT.overdraft_users;
            codeP.overdraft_users_isPercent = codeT.overdraft_users_isPercent;
            codeP.plain_vendor_info = codeT.plain_vendor_info;
            codeP.secrets = codeT.secrets;
            codeP.server_lock_info1 = codeT.server_lock_info1;
            codeP.server_lock_info2 = codeT.server_lock_info2;
            codeP.server_locking_crit1 = codeT.server_locking_crit1;
            codeP.server_locking_crit2 = codeT.server_locking_crit2;
            codeP.share_limit = codeT.share_limit;
            codeP.sharing_crit = codeT.sharing_crit;
            // A null source array leaves codeP.site_lic_info as it was; otherwise a new array of
            // equal length receives each element's value.
            if (codeT.site_lic_info != null) {
                codeP.site_lic_info = new String4[codeT.site_lic_info.Length];
                for (var i = 0; i < codeT.site_lic_info.Length; i++) {
                    codeP.site_lic_info[i].value = codeT.site_lic_info[i].value;
                }
            }
            codeP.soft_limit = codeT.soft_limit;
            codeP.standalone_flag = codeT.standalone_flag;
            codeP.trial_elapsed_hours = codeT.trial_elapsed_hours;
            codeP.trial_execution_count = codeT.trial_execution_count;
            codeP.trialDaysCount = codeT.trialDaysCount;
            codeP.use_auth_code = codeT.use_auth_code;
            codeP.vendor_code = codeT.vendor_code;
            codeP.vendor_info = codeT.vendor_info;
            codeP.version_num = codeT.version_num;
        }

        /// <summary>
        /// Copies a CodeT840 result, used for 8.x versions above 8.3 other than 8.6.2. It assigns
        /// the CodeT823 field set plus structSz and vm_detection.
        /// </summary>
        private void CopyCodeT(ref CodeT codeP, CodeT840 codeT) {
            codeP.additive = codeT.additive;
            codeP.birth_day = codeT.birth_day;
            codeP.birth_month = codeT.birth_month;
            codeP.birth_year = codeT.birth_year;
            codeP.capacity = codeT.capacity;
            codeP.capacity_flag = codeT.capacity_flag;
            codeP.capacity_units = codeT.capacity_units;
            codeP.client_locking_crit = codeT.client_locking_crit;
            codeP.client_server_lock_mode = codeT.client_server_lock_mode;
            codeP.clock_tamper_flag = codeT.clock_tamper_flag;
            codeP.code_type = codeT.code_type;
            codeP.commuter_max_checkout_days = codeT.commuter_max_checkout_days;
            codeP.conversion_time = codeT.conversion_time;
            codeP.death_day = codeT.death_day;
            codeP.death_month = codeT.death_month;
            codeP.death_year = codeT.death_year;
            codeP.elan_key_flag = codeT.elan_key_flag;
            codeP.feature_name = codeT.feature_name;
            codeP.feature_version = codeT.feature_version;
            codeP.grace_period_calendar_days = codeT.grace_period_calendar_days;
            codeP.grace_period_elapsed_hours = codeT.grace_period_elapsed_hours;
            codeP.grace_period_flag = codeT.grace_period_flag;
            codeP.holding_crit = codeT.holding_crit;
            codeP.isCommuter = codeT.isCommuter;
            codeP.isRedundant = codeT.isRedundant;
            codeP.key_hold_units = codeT.key_hold_units;
            codeP.key_holdtime = codeT.key_holdtime;
            codeP.key_life_units = codeT.key_life_units;
            codeP.key_lifetime = codeT.key_lifetime;
            codeP.key_type = codeT.key_type;
            codeP.keys_per_node = codeT.keys_per_node;
            codeP.licensing_crit = codeT.licensing_crit;
            codeP.licType = codeT.licType;
            codeP.local_request_lockcrit_flag = codeT.local_request_lockcrit_flag;
            codeP.local_request_lockcrit_float = codeT.local_request_lockcrit_float;
            codeP.local_request_lockcrit_min_num = codeT.local_request_lockcrit_min_num;
            codeP.local_request_lockcrit_required = codeT.local_request_lockcrit_required;
            codeP.log_encrypt_level = codeT.log_encrypt_level;
            codeP.majority_rule = codeT.majority_rule;
            codeP.meter_value = codeT.meter_value;
            codeP.nl_client_lock_info = codeT.nl_client_lock_info;
            codeP.num_features = codeT.num_features;
            codeP.num_keys = codeT.num_keys;
            codeP.num_nl_clients = codeT.num_nl_clients;
            codeP.num_secrets = codeT.num_secrets;
            codeP.num_servers = codeT.num_servers;
            codeP.num_subnets = codeT.num_subnets;
            codeP.numeric_type = codeT.numeric_type;
            codeP.out_lic_type = codeT.out_lic_type;
            codeP.overdraft_flag = codeT.overdraft_flag;
            codeP.overdraft_hours = codeT.overdraft_hours;
            codeP.overdraft_users = codeT.overdraft_users;
            codeP.overdraft_users_isPercent = codeT.overdraft_users_isPercent;
            codeP.plain_vendor_info = codeT.plain_vendor_info;
            codeP.secrets = codeT.secrets;
            codeP.server_lock_info1 = codeT.server_lock_info1;
            codeP.server_lock_info2 = codeT.server_lock_info2;
            codeP.server_locking_crit1 = codeT.server_locking_crit1;
            codeP.server_locking_crit2 = codeT.server_locking_crit2;
            codeP.share_limit = codeT.share_limit;
            codeP.sharing_crit = codeT.sharing_crit;
            // Same array rebuild as the other overloads: the destination gets its own array, sized
            // from the source.
            if (codeT.site_lic_info != null) {
                codeP.site_lic_info = new String4[codeT.site_lic_info.Length];
                for (var i = 0; i < codeT.site_lic_info.Length; i++) {
                    codeP.site_lic_info[i].value = codeT.site_lic_info[i].value;
                }
            }
            codeP.soft_limit = codeT.soft_limit;
            codeP.standalone_flag = codeT.standalone_flag;
            // structSz is taken from the layout the library filled in, not recomputed for CodeT.
            codeP.structSz = codeT.structSz;
            codeP.trial_elapsed_hours = codeT.trial_elapsed_hours;
            codeP.trial_execution_count = codeT.trial_execution_count;
            codeP.trialDaysCount = codeT.trialDaysCount;
            codeP.use_auth_code = codeT.use_auth_code;
            codeP.vendor_code = codeT.vendor_code;
            codeP.vendor_info = codeT.vendor_info;
            codeP.version_num = codeT.version_num;
            // vm_detection is one of the two fields added in this overload compared with the 8.2
            // and 8.3 copies.
            codeP.vm_detection = codeT.vm_detection;
        }

        /// <summary>
        /// Used only for library version 8.6 build 2. It assigns the same fields as the CodeT840
        /// overload.
        /// </summary>
        private void CopyCodeT(ref CodeT codeP, CodeT862 codeT) {
            codeP.additive = codeT.additive;
            codeP.birth_day = codeT.birth_day;
            codeP.birth_month = codeT.birth_month;
            codeP.birth_year = codeT.birth_year;
            codeP.capacity = codeT.capacity;
            codeP.capacity_flag = codeT.capacity_flag;
            codeP.capacity_units = codeT.capacity_units;
            codeP.client_locking_crit = codeT.client_locking_crit;
            codeP.client_server_lock_mode = codeT.client_server_lock_mode;
            codeP.clock_tamper_flag = codeT.clock_tamper_flag;
            codeP.code_type = codeT.code_type;
            codeP.commuter_max_checkout_days = codeT.commuter_max_checkout_days;
            codeP.conversion_time = codeT.conversion_time;
            codeP.death_day = codeT.death_day;
            codeP.death_month = codeT.death_month;
            codeP.death_year = codeT.death_year;
            codeP.elan_key_flag = codeT.elan_key_flag;
            codeP.feature_name = codeT.feature_name;
            codeP.feature_version = codeT.feature_version;
            codeP.grace_period_calendar_days = codeT.grace_period_calendar_days;
            codeP.grace_period_elapsed_hours = codeT.grace_period_elapsed_hours;
            codeP.grace_period_flag = codeT.grace_period_flag;
            codeP.holding_crit = codeT.holding_crit;
            codeP.isCommuter = codeT.isCommuter;
            codeP.isRedundant = codeT.isRedundant;
            codeP.key_hold_units = codeT.key_hold_units;
            codeP.key_holdtime = codeT.key_holdtime;
            codeP.key_life_units = codeT.key_life_units;
            codeP.key_lifetime = codeT.key_lifetime;
            codeP.key_type = codeT.key_type;
            codeP.keys_per_node = codeT.keys_per_node;
            codeP.licensing_crit = codeT.licensing_crit;
            codeP.licType = codeT.licType;
            codeP.local_request_lockcrit_flag = codeT.local_request_lockcrit_flag;
            codeP.local_request_lockcrit_float = codeT.local_request_lockcrit_float;
            codeP.local_request_lockcrit_min_num = codeT.local_request_lockcrit_min_num;
            codeP.local_request_lockcrit_required = codeT.local_request_lockcrit_required;
            codeP.log_encrypt_level = codeT.log_encrypt_level;
            codeP.majority_rule = codeT.majority_rule;
            codeP.meter_value = codeT.meter_value;
            codeP.nl_client_lock_info = codeT.nl_client_lock_info;
            codeP.num_features = codeT.num_features;
            codeP.num_keys = codeT.num_keys;
            codeP.num_nl_clients = codeT.num_nl_clients;
            codeP.num_secrets = codeT.num_secrets;
            codeP.num_servers = codeT.num_servers;
            codeP.num_subnets = codeT.num_subnets;
            codeP.numeric_type = codeT.numeric_type;
            codeP.out_lic_type = codeT.out_lic_type;
            codeP.overdraft_flag = codeT.overdraft_flag;
            codeP.overdraft_hours = codeT.overdraft_hours;
            codeP.overdraft_users = codeT.overdraft_users;
            codeP.overdraft_users_isPercent = codeT.overdraft_users_isPercent;
            codeP.plain_vendor_info = codeT.plain_vendor_info;
            codeP.secrets = codeT.secrets;
            codeP.server_lock_info1 = codeT.server_lock_info1;
            codeP.server_lock_info2 = codeT.server_lock_info2;
            codeP.server_locking_crit1 = codeT.server_locking_crit1;
            codeP.server_locking_crit2 = codeT.server_locking_crit2;
            codeP.share_limit = codeT.share_limit;
            codeP.sharing_crit = codeT.sharing_crit;
            // A null source leaves the destination array as it was.
            if (codeT.site_lic_info != null) {
                codeP.site_lic_info = new String4[codeT.site_lic_info.Length];
                for (var i = 0; i < codeT.site_lic_info.Length; i++) {
                    codeP.site_lic_info[i].value = codeT.site_lic_info[i].value;
                }
            }
            codeP.soft_limit = codeT.soft_limit;
            codeP.standalone_flag = codeT.standalone_flag;
            codeP.structSz = codeT.structSz;
            codeP.trial_elapsed_hours = codeT.trial_elapsed_hours;
            codeP.trial_execution_count = codeT.trial_execution_count;
            codeP.trialDaysCount = codeT.trialDaysCount;
            codeP.use_auth_code = codeT.use_auth_code;
            codeP.vendor_code = codeT.vendor_code;
            codeP.vendor_info = codeT.vendor_info;
            codeP.version_num = codeT.version_num;
            // vm_detection and structSz are both carried over, matching the CodeT840 overload.
            codeP.vm_detection = codeT.vm_detection;
        }

        /// <summary>
        /// Copies a CodeT900 result for 9.0 libraries. On top of the CodeT862 field set it assigns
        /// aid, the birth and death hour and minute fields, cloud_usage_flag, eid, fid, lic_source,
        /// pid and vendor_secret_blob.
        /// </summary>
        private void CopyCodeT(ref CodeT codeP, CodeT900 codeT) {
            codeP.additive = codeT.additive;
            codeP.aid = codeT.aid;
            codeP.birth_day = codeT.birth_day;
            // Start and end times gain hour and minute parts in this layout. Copies from 8.x
            // layouts leave these CodeT fields at their earlier values.
            codeP.birth_hours = codeT.birth_hours;
            codeP.birth_minutes = codeT.birth_minutes;
            codeP.birth_month = codeT.birth_month;
            codeP.birth_year = codeT.birth_year;
            codeP.capacity = codeT.capacity;
            codeP.capacity_flag = codeT.capacity_flag;
            codeP.capacity_units = codeT.capacity_units;
            codeP.client_locking_crit = codeT.client_locking_crit;
            codeP.client_server_lock_mode = codeT.client_server_lock_mode;
            codeP.clock_tamper_flag = codeT.clock_tamper_flag;
            codeP.cloud_usage_flag = codeT.cloud_usage_flag;
            codeP.code_type = codeT.code_type;
            codeP.commuter_max_checkout_days = codeT.commuter_max_checkout_days;
            codeP.conversion_time = codeT.conversion_time;
            codeP.death_day = codeT.death_day;
            codeP.death_hours = codeT.death_hours;
            codeP.death_minutes = codeT.death_minutes;
            codeP.death_month = codeT.death_month;
            codeP.death_year = codeT.death_year;
            codeP.eid = codeT.eid;
            codeP.elan_key_flag = codeT.elan_key_flag;
            codeP.feature_name = codeT.feature_name;
            codeP.feature_version = codeT.feature_version;
            codeP.fid = codeT.fid;
            codeP.grace_period_calendar_days = codeT.grace_period_calendar_days;
            codeP.grace_period_elapsed_hours = codeT.grace_period_elapsed_hours;
            codeP.grace_period_flag = codeT.grace_period_flag;
            codeP.holding_crit = codeT.holding_crit;
            codeP.isCommuter = codeT.isCommuter;
            codeP.isRedundant = codeT.isRedundant;
            codeP.key_hold_units = codeT.key_hold_units;
            codeP.key_holdtime = codeT.key_holdtime;
            codeP.key_life_units = codeT.key_life_units;
            codeP.key_lifetime = codeT.key_lifetime;
            codeP.key_type = codeT.key_type;
            codeP.keys_per_node = codeT.keys_per_node;
            // lic_source is present only in the 9.x layouts, so 8.x copies do not change it.
            codeP.lic_source = codeT.lic_source;
            codeP.licensing_crit = codeT.licensing_crit;
            codeP.licType = codeT.licType;
            codeP.local_request_lockcrit_flag = codeT.local_request_lockcrit_flag;
            codeP.local_request_lockcrit_float = codeT.local_request_lockcrit_float;
            codeP.local_request_lockcrit_min_num = codeT.local_request_lockcrit_min_num;
            codeP.local_request_lockcrit_required = codeT.local_request_lockcrit_required;
            codeP.log_encrypt_level = codeT.log_encrypt_level;
            codeP.majority_rule = codeT.majority_rule;
            codeP.meter_value = codeT.meter_value;
            codeP.nl_client_lock_info = codeT.nl_client_lock_info;
            codeP.num_features = codeT.num_features;
            codeP.num_keys = codeT.num_keys;
            codeP.num_nl_clients = codeT.num_nl_clients;
            codeP.num_secrets = codeT.num_secrets;
            codeP.num_servers = codeT.num_servers;
            codeP.num_subnets = codeT.num_subnets;
            codeP.numeric_type = codeT.numeric_type;
            codeP.out_lic_type = codeT.out_lic_type;
            codeP.overdraft_flag = codeT.overdraft_flag;
            codeP.overdraft_hours = codeT.overdraft_hours;
            codeP.overdraft_users = codeT.overdraft_users;
            codeP.overdraft_users_isPercent = codeT.overdraft_users_isPercent;
            codeP.pid = codeT.pid;
            codeP.plain_vendor_info = codeT.plain_vendor_info;
            codeP.secrets = codeT.secrets;
            codeP.server_lock_info1 = codeT.server_lock_info1;
            codeP.server_lock_info2 = codeT.server_lock_info2;
            codeP.server_locking_crit1 = codeT.server_locking_crit1;
            codeP.server_locking_crit2 = codeT.server_locking_crit2;
            codeP.share_limit = codeT.share_limit;
            codeP.sharing_crit = codeT.sharing_crit;
            // Same null-tolerant array rebuild as the other overloads.
            if (codeT.site_lic_info != null) {
                codeP.site_lic_info = new String4[codeT.site_lic_info.Length];
                for (var i = 0; i < codeT.site_lic_info.Length; i++) {
                    codeP.site_lic_info[i].value = codeT.site_lic_info[i].value;
                }
            }
            codeP.soft_limit = codeT.soft_limit;
            codeP.standalone_flag = codeT.standalone_flag;
            codeP.structSz = codeT.structSz;
            codeP.trial_elapsed_hours = codeT.trial_elapsed_hours;
            codeP.trial_execution_count = codeT.trial_execution_count;
            codeP.trialDaysCount = codeT.trialDaysCount;
            codeP.use_auth_code = codeT.use_auth_code;
            codeP.vendor_code = codeT.vendor_code;
            codeP.vendor_info = codeT.vendor_info;
            // vendor_secret_blob is assigned directly like the scalar fields.
            codeP.vendor_secret_blob = codeT.vendor_secret_blob;
            codeP.version_num = codeT.version_num;
            codeP.vm_detection = codeT.vm_detection;
        }

        /// <summary>
        /// Copies a CodeT910 result for 9.1 libraries. It assigns every field the CodeT900 overload
        /// does, plus activation_birth_time and activation_expiry_time.
        /// </summary>
        private void CopyCodeT(ref CodeT codeP, CodeT910 codeT) {
            // The two activation time fields exist only in this layout. For any other library
            // version these CodeT fields are not written by the copy.
            codeP.activation_birth_time = codeT.activation_birth_time;
            codeP.activation_expiry_time = codeT.activation_expiry_time;
            codeP.additive = codeT.additive;
            codeP.aid = codeT.aid;
            codeP.birth_day = codeT.birth_day;
            codeP.birth_hours = codeT.birth_hours;
            codeP.birth_minutes = codeT.birth_minutes;
            codeP.birth_month = codeT.birth_month;
            codeP.birth_year = codeT.birth_year;
            codeP.capacity = codeT.capacity;
            codeP.capacity_flag = codeT.capacity_flag;
            codeP.capacity_units = codeT.capacity_units;
            codeP.client_locking_crit = codeT.client_locking_crit;
            codeP.client_server_lock_mode = codeT.client_server_lock_mode;
            codeP.clock_tamper_flag = codeT.clock_tamper_flag;
            codeP.cloud_usage_flag = codeT.cloud_usage_flag;
            codeP.code_type = codeT.code_type;
            codeP.commuter_max_checkout_days = codeT.commuter_max_checkout_days;
            codeP.conversion_time = codeT.conversion_time;
            codeP.death_day = codeT.death_day;
            codeP.death_hours = codeT.death_hours;
            codeP.death_minutes = codeT.death_minutes;
            codeP.death_month = codeT.death_month;
            codeP.death_year = codeT.death_year;
            codeP.eid = codeT.eid;
            codeP.elan_key_flag = codeT.elan_key_flag;
            codeP.feature_name = codeT.feature_name;
            codeP.feature_version = codeT.feature_version;
            codeP.fid = codeT.fid;
            codeP.grace_period_calendar_days = codeT.grace_period_calendar_days;
            codeP.grace_period_elapsed_hours = codeT.grace_period_elapsed_hours;
            codeP.grace_period_flag = codeT.grace_period_flag;
            codeP.holding_crit = codeT.holding_crit;
            codeP.isCommuter = codeT.isCommuter;
            codeP.isRedundant = codeT.isRedundant;
            codeP.key_hold_units = codeT.key_hold_units;
            codeP.key_holdtime = codeT.key_holdtime;
            codeP.key_life_units = codeT.key_life_units;
            codeP.key_lifetime = codeT.key_lifetime;
            codeP.key_type = codeT.key_type;
            codeP.keys_per_node = codeT.keys_per_node;
            codeP.lic_source = codeT.lic_source;
            codeP.licensing_crit = codeT.licensing_crit;
            codeP.licType = codeT.licType;
            codeP.local_request_lockcrit_flag = codeT.local_request_lockcrit_flag;
            codeP.local_request_lockcrit_float = codeT.local_request_lockcrit_float;
            codeP.local_request_lockcrit_min_num = codeT.local_request_lockcrit_min_num;
            codeP.local_request_lockcrit_required = codeT.local_request_lockcrit_required;
            codeP.log_encrypt_level = codeT.log_encrypt_level;
            codeP.majority_rule = codeT.majority_rule;
            codeP.meter_value = codeT.meter_value;
            codeP.nl_client_lock_info = codeT.nl_client_lock_info;
            codeP.num_features = codeT.num_features;
            codeP.num_keys = codeT.num_keys;
            codeP.num_nl_clients = codeT.num_nl_clients;
            codeP.num_secrets = codeT.num_secrets;
            codeP.num_servers = codeT.num_servers;
            codeP.num_subnets = codeT.num_subnets;
            codeP.numeric_type = codeT.numeric_type;
            codeP.out_lic_type = codeT.out_lic_type;
            codeP.overdraft_flag = codeT.overdraft_flag;
            codeP.overdraft_hours = codeT.overdraft_hours;
            codeP.overdraft_users = codeT.overdraft_users;
            codeP.overdraft_users_isPercent = codeT.overdraft_users_isPercent;
            codeP.pid = codeT.pid;
            codeP.plain_vendor_info = codeT.plain_vendor_info;
            codeP.secrets = codeT.secrets;
            codeP.server_lock_info1 = codeT.server_lock_info1;
            codeP.server_lock_info2 = codeT.server_lock_info2;
            codeP.server_locking_crit1 = codeT.server_locking_crit1;
            codeP.server_locking_crit2 = codeT.server_locking_crit2;
            codeP.share_limit = codeT.share_limit;
            codeP.sharing_crit = codeT.sharing_crit;
            // A null source leaves codeP.site_lic_info unchanged; otherwise each element's value
            // goes into a fresh array of matching length.
            if (codeT.site_lic_info != null) {
                codeP.site_lic_info = new String4[codeT.site_lic_info.Length];
                for (var i = 0; i < codeT.site_lic_info.Length; i++) {
                    codeP.site_lic_info[i].value = codeT.site_lic_info[i].value;
                }
            }
            codeP.soft_limit = codeT.soft_limit;
            codeP.standalone_flag = codeT.standalone_flag;
            codeP.structSz = codeT.structSz;
            codeP.trial_elapsed_hours = codeT.trial_elapsed_hours;
            codeP.trial_execution_count = codeT.trial_execution_count;
            codeP.trialDaysCount = codeT.trialDaysCount;
            codeP.use_auth_code = codeT.use_auth_code;
            codeP.vendor_code = codeT.vendor_code;
            codeP.vendor_info = codeT.vendor_info;
            codeP.vendor_secret_blob = codeT.vendor_secret_blob;
            codeP.version_num = codeT.version_num;
            codeP.vm_detection = codeT.vm_detection;
        }


        /// <summary>
        /// Asks the native library for the current error text on a handle and writes it into
        /// MsgBuffer. size is forwarded unchanged, so it is up to the caller to keep it in line
        /// with the builder's capacity.
        /// </summary>
        public uint VLScgGetErrorMessage(int iHandle, System.Text.StringBuilder MsgBuffer, int size) {
            // Checked before the try, so this code-500 exception reaches the caller without a
            // second suffix.
            if (MsgBuffer == null)
                throw new RMSLicenseDecodeException(500u,
                    "Error[500]: API called with null value for parameter buffer:VLScgGetErrorMessage");

            uint status = 0;
            try {
                // The library writes the message text into MsgBuffer; the returned status only
                // reports whether that lookup succeeded.
                status = LSDecodeAPI.VLScgGetErrorMessage(iHandle, MsgBuffer, size);
                if (status != 0) {
                    // Fails with an empty message, because asking the library for text about its
                    // own failed lookup would recurse. The caller sees only
                    // ":VLScgGetErrorMessage" plus any outer suffixes.
                    throw new RMSLicenseDecodeException(status, "");
                }

            } catch (RMSLicenseDecodeException ex) {
                throw new RMSLicenseDecodeException(ex.getErrorCode(), ex.getErrorMessage() + ":VLScgGetErrorMessage");
            } catch (Exception ex) {
                if (status != 0) {
                    throw new RMSLicenseDecodeException(status, ex.ToString() + ":VLScgGetErrorMessage");
                } else {
                    // Non-library exceptions without a nonzero status become code 501, matching
                    // the other wrappers.
                    throw new RMSLicenseDecodeException(501u, ex.ToString() + ":VLScgGetErrorMessage");
                }
            }

            return status;
        }

        /// <summary>
        /// Builds the error text used by the handle-based wrappers when a native call returns
        /// nonzero. Its exception passes up to that wrapper's own catch, which appends the
        /// wrapper's name, so a failed lookup still reports the lookup's error code.
        /// </summary>
        private string GetErrorMsgString(int handle) {
            // The builder capacity and the size argument on the next line are both 1024, so the
            // size the library is told matches the space the builder was created with.
            System.Text.StringBuilder sb = new System.Text.StringBuilder(1024);

            try {
                // The returned status is not needed: VLScgGetErrorMessage either returns 0 or
                // throws.
                VLScgGetErrorMessage(handle, sb, 1024);
            } catch (RMSLicenseDecodeException ex) {
                // Rethrows unchanged, so the calling wrapper's RMSLicenseDecodeException catch
                // appends its own method name.
                throw ex;
            }

            // On success this is whatever text the library wrote, which may be empty.
            return sb.ToString();
        }

        /// <summary>
        /// Decodes a revocation ticket string with a secret key into RevocationTicket. No handle is
        /// involved, so on failure the exception carries only the status code and the method-name
        /// suffix, with no library message.
        /// </summary>
        public uint VLScgDecodeLicenseRevocationTicket(string RevocationTicketBuffer,
            int RevocationTicketBufferSz, string SecretKey, int SecretKeyLength, ref VLSrevocationTicketInfoT RevocationTicket) {
            uint status = 0;
            try {
                // All arguments go to the native call unchanged; the decoded ticket comes back
                // through the ref struct.
                status = LSDecodeAPI.VLScgDecodeLicenseRevocationTicket(RevocationTicketBuffer, RevocationTicketBufferSz, SecretKey, SecretKeyLength, ref RevocationTicket);
                if (status != 0) {
                    // No handle exists to look up text with, so the message starts empty and ends
                    // up as ":VLScgDecodeLicenseRevocationTicket".
                    throw new RMSLicenseDecodeException(status, "");
                }

            } catch (RMSLicenseDecodeException ex) {
                throw new RMSLicenseDecodeException(ex.getErrorCode(), ex.getErrorMessage() + ":VLScgDecodeLicenseRevocationTicket");
            } catch (Exception ex) {
                if (status != 0) {
                    throw new RMSLicenseDecodeException(status, ex.ToString() + ":VLScgDecodeLicenseRevocationTicket");
                } else {
                    // As elsewhere, 501 marks a non-library failure that arrived before any
                    // nonzero status.
                    throw new RMSLicenseDecodeException(501u, ex.ToString() + ":VLScgDecodeLicenseRevocationTicket");
                }
            }

            return status;
        }

        /// <summary>
        /// Decodes revocation tickets in the older string form and the newer byte-buffer form in
        /// one call. Results come back in license_revocation_ticket_old and revocation_ticket. Two
        /// out values from the native call, Error and value_required, stay local and are never
        /// returned to the caller.
        /// </summary>
        public uint VLScgDecodeLicenseRevocationTicketExt(string license_revocation_ticket_buffer_old, int license_revocation_ticket_buffer_old_size, byte[] revocation_ticket_buffer, uint revocation_ticket_buffer_size, string secret_key, int secret_key_length, ref VLSrevocationTicketInfoT license_revocation_ticket_old, ref VRT_REVOKE_TICKET_INFO revocation_ticket) {
            uint status = 0;
            try {
                // Both start at 0 on every call and are written by the native call through ref.
                // Error is the one read back afterwards.
                uint value_required = 0;
                uint Error = 0;
                if (revocation_ticket_buffer == null) {
                    // With no byte buffer, a single native call is made and its status is the one
                    // checked.
                    status = LSDecodeAPI.VLScgDecodeLicenseRevocationTicketExt(license_revocation_ticket_buffer_old, license_revocation_ticket_buffer_old_size, revocation_ticket_buffer, revocation_ticket_buffer_size, secret_key, secret_key_length, ref license_revocation_ticket_old, ref revocation_ticket, ref Error, ref value_required);
                } else {
                    // First of two calls when a byte buffer is present. Its status is overwritten
                    // by the second call, so only the second result decides success.
                    status = LSDecodeAPI.VLScgDecodeLicenseRevocationTicketExt(license_revocation_ticket_buffer_old, license_revocation_ticket_buffer_old_size, revocation_ticket_buffer, revocation_ticket_buffer_size, secret_key, secret_key_length, ref license_revocation_ticket_old, ref revocation_ticket, ref Error, ref value_required);
                    // The value the first call wrote into Error is stored as the ticket struct's
                    // struct_size before the buffer is decoded again.
                    revocation_ticket.struct_size = Error;
                    // Second call with the updated struct_size. Its status is the one tested below
                    // and returned.
                    status = LSDecodeAPI.VLScgDecodeLicenseRevocationTicketExt(license_revocation_ticket_buffer_old, license_revocation_ticket_buffer_old_size, revocation_ticket_buffer, revocation_ticket_buffer_size, secret_key, secret_key_length, ref license_revocation_ticket_old, ref revocation_ticket, ref Error, ref value_required);
                }

                if (status != 0) {
                    // The failure text is empty, as in the other revocation method, so the caller
                    // sees the status code and ":VLScgDecodeLicenseRevocationTicketExt".
                    throw new RMSLicenseDecodeException(status, "");
                }

            } catch (RMSLicenseDecodeException ex) {
                throw new RMSLicenseDecodeException(ex.getErrorCode(), ex.getErrorMessage() + ":VLScgDecodeLicenseRevocationTicketExt");
            } catch (Exception ex) {
                if (status != 0) {
                    throw new RMSLicenseDecodeException(status, ex.ToString() + ":VLScgDecodeLicenseRevocationTicketExt");
                } else {
                    throw new RMSLicenseDecodeException(501u, ex.ToString() + ":VLScgDecodeLicenseRevocationTicketExt");
                }
            }

            // Only reached with status 0; every failure path throws before this point.
            return status;
        }
    }
}
