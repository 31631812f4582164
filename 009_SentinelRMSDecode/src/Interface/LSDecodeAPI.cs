using System;
using System.Diagnostics;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;
using SentinelRMSDecode.Constants;
using SentinelRMSDecode.Structs;

namespace SentinelRMSDecode.Interface
{
    /// <summary>
    /// Static P/Invoke bindings over the native decoding library. Overloads share a native entry
    /// point and differ only in the CodeT struct passed by ref, which has to match the license
    /// version.
    /// </summary>
    public class LSDecodeAPI
    {
        /// <summary>
        /// Used only by GetLibVersion; the DllImport attributes repeat the DLL name as a literal,
        /// because attribute arguments are compile-time constants.
        /// </summary>
        private const string LibraryName = "lsdcod32.dll";
        #region API Prototypes
        /// <summary>
        /// This entry point lives in a separate wrapper DLL, not lsdcod32.dll, and takes the buffer
        /// length by value rather than by ref as the Ext form does.
        /// </summary>
        [DllImport("WrapDotNet.dll", CharSet = CharSet.Ansi, EntryPoint = "VLScgDecodeLicenseB")]

        public static extern uint VLScgDecodeLicenseB(int iHandle,
                               string AnyLicenseString,
                               StringBuilder lic_string,
                               int lic_string_length,
                               ref CodeT codep);

        /// <summary>
        /// The handle written here is passed to every later call and is released by VLScgCleanup.
        /// </summary>
        [DllImport("lsdcod32.dll", CharSet = CharSet.Ansi, EntryPoint = "VLScgInitialize")]

        public static extern uint VLScgInitialize(ref int iHandle);

        /// <summary>
        /// Every VLScgReset overload maps to the same export; the native side receives only a
        /// pointer, so the struct type chosen by the caller decides how the memory is laid out.
        /// </summary>
        [DllImport("lsdcod32.dll", CharSet = CharSet.Ansi, EntryPoint = "VLScgReset")]

        public static extern uint VLScgReset(int iHandle,
                            ref CodeT codep);
        [DllImport("lsdcod32.dll", CharSet = CharSet.Ansi, EntryPoint = "VLScgReset")]

        public static extern uint VLScgReset(int iHandle,
                           ref CodeT823 codep);

        [DllImport("lsdcod32.dll", CharSet = CharSet.Ansi, EntryPoint = "VLScgReset")]

        public static extern uint VLScgReset(int iHandle,
                           ref CodeT830 codep);

        [DllImport("lsdcod32.dll", CharSet = CharSet.Ansi, EntryPoint = "VLScgReset")]

        public static extern uint VLScgReset(int iHandle,
                           ref CodeT840 codep);

        [DllImport("lsdcod32.dll", CharSet = CharSet.Ansi, EntryPoint = "VLScgReset")]

        public static extern uint VLScgReset(int iHandle,
                          ref CodeT862 codep);


        [DllImport("lsdcod32.dll", CharSet = CharSet.Ansi, EntryPoint = "VLScgReset")]

        public static extern uint VLScgReset(int iHandle,
                          ref CodeT900 codep);

        [DllImport("lsdcod32.dll", CharSet = CharSet.Ansi, EntryPoint = "VLScgReset")]

        public static extern uint VLScgReset(int iHandle,
                          ref CodeT910 codep);


        /// <summary>
        /// The handle is passed by ref, so the native side can update the caller's variable.
        /// </summary>
        [DllImport("lsdcod32.dll", CharSet = CharSet.Ansi, EntryPoint = "VLScgCleanup")]

        public static extern uint VLScgCleanup(ref int iHandle);

        /// <summary>
        /// The length is passed by ref; it goes in as the capacity of the StringBuilder and the
        /// native side can write back to it. The StringBuilder needs at least that capacity before
        /// the call.
        /// </summary>
        [DllImport("lsdcod32.dll", CharSet = CharSet.Ansi, EntryPoint = "VLScgDecodeLicenseExt")]

        public static extern uint VLScgDecodeLicenseExt(int iHandle,
                                   string AnyLicenseString,
                                   StringBuilder lic_string,
                                   ref int lic_string_length,
                                   ref CodeT codep);

        [DllImport("lsdcod32.dll", CharSet = CharSet.Ansi, EntryPoint = "VLScgDecodeLicenseExt")]

        public static extern uint VLScgDecodeLicenseExt(int iHandle,
                                 string AnyLicenseString,
                                 StringBuilder lic_string,
                                 ref int lic_string_length,
                                 ref CodeT823 codep);

        [DllImport("lsdcod32.dll", CharSet = CharSet.Ansi, EntryPoint = "VLScgDecodeLicenseExt")]

        public static extern uint VLScgDecodeLicenseExt(int iHandle,
                                 string AnyLicenseString,
                                 StringBuilder lic_string,
                                 ref int lic_string_length,
                                 ref CodeT830 codep);

        [DllImport("lsdcod32.dll", CharSet = CharSet.Ansi, EntryPoint = "VLScgDecodeLicenseExt")]

        public static extern uint VLScgDecodeLicenseExt(int iHandle,
                               string AnyLicenseString,
                               StringBuilder lic_string,
                               ref int lic_string_length,
                               ref CodeT840 codep);

        [DllImport("lsdcod32.dll", CharSet = CharSet.Ansi, EntryPoint = "VLScgDecodeLicenseExt")]

        public static extern uint VLScgDecodeLicenseExt(int iHandle,
                                  string AnyLicenseString,
                                  StringBuilder lic_string,
                                  ref int lic_string_length,
                                  ref CodeT862 codep);

        [DllImport("lsdcod32.dll", CharSet = CharSet.Ansi, EntryPoint = "VLScgDecodeLicenseExt")]

        public static extern uint VLScgDecodeLicenseExt(int iHandle,
                                  string AnyLicenseString,
                                  StringBuilder lic_string,
                                  ref int lic_string_length,
                                  ref CodeT900 codep);

        [DllImport("lsdcod32.dll", CharSet = CharSet.Ansi, EntryPoint = "VLScgDecodeLicenseExt")]

        public static extern uint VLScgDecodeLicenseExt(int iHandle,
                                  string AnyLicenseString,
                                  StringBuilder lic_string,
                                  ref int lic_string_length,
                                  ref CodeT910 codep);


        /// <summary>
        /// MsgBuffer needs at least size characters of capacity, or the native side may write past
        /// the managed buffer.
        /// </summary>
        [DllImport("lsdcod32.dll", CharSet = CharSet.Ansi, EntryPoint = "VLScgGetErrorMessage")]

        public static extern uint VLScgGetErrorMessage(int iHandle,
                                  StringBuilder MsgBuffer,
                                  int size);
        /*! \details ###Function Details
@n The <c>VLScgDecodeLicenseRevocationTicket()</c> API verifies the version tag and time stamp in the revocation ticket and obtains the lock string from the tag 32 in the
@n revocation ticket. This API should be used by the rehost receiver to verify and process the revocation ticket.
@n
@n Client-server transactions will be asynchronous in the case of the license rehost operation. The transaction ID tag, time stamp tag, and LOCK_CODE tag mismatch errors are designed to prevent fraud, replay attacks, and to create a log trail for an auditor to verify the correct functioning of the rehosting operation.
@page page_decode Get License Revocation Ticket Data
@brief This API verifies the version tag and time stamp in the revocation ticket and obtains the lock string from the tag 32 in the revocation ticket.

@dot
digraph example {
    node [shape=record, fontname=Helvetica, fontsize=10];
    "VLScgDecodeLicenseRevocationTicket()"  [ URL="\ref VLScgDecodeLicenseRevocationTicket"];
    "VLScgValidateLicense()" [ URL="\ref VLScgValidateLicense"];
}
@enddot
@param [in] license_revocation_ticket_buffer: License revocation ticket buffer.
@param [in] license_revocation_ticket_buffer_size: Size of License revocation ticket buffer.
@param [in] secret_key: Secret key 
@param [in] secret_key_length: Secret key length.
@param [out] revocation_ticket: The license revocation ticket Info structure.
@returns Refer to the error code table \ref errorcode_table for possible return values of this API

@endcond
@attention If the validation fails, the server cannot be sure. Check the validation result code to determine the course of action.*/

        [DllImport("lsdcod32.dll", CharSet = CharSet.Ansi, EntryPoint = "VLScgDecodeLicenseRevocationTicket")]

        public static extern uint VLScgDecodeLicenseRevocationTicket(String license_revocation_ticket_buffer,
                                               int license_revocation_ticket_buffer_size,
                                               String secret_key,
                                               int secret_key_length,
                                               ref VLSrevocationTicketInfoT revocation_ticket);

        /*! \details ###Function Details
@n The <c>VLScgDecodeLicenseRevocationTicket()</c> API verifies the version tag and time stamp in the license revocation ticket and obtain the lock string from the tag 32 in the license revocation ticket.
@n This API should be used by Rehost Receiver to verify and process the license revocation ticket.
@n
@n Client server transaction will be asynchronous in the case of the license Rehost operation. Transaction ID tag, time stamp tag and Lock Code tag mismatch errors are designed to prevent fraud, replay attack and to create a log trail for an auditor to verify the correct functioning of the rehosting operation.
@page page_decode Get Revocation Ticket Data
@brief This API verifies the version tag and time stamp in the license revocation ticket and obtains the lock string from the tag 32 in the license revocation ticket.

@dot
digraph example {
    node [shape=record, fontname=Helvetica, fontsize=10];
    "VLScgDecodeLicenseRevocationTicket()"  [ URL="\ref VLScgDecodeLicenseRevocationTicket"];
    "VLScgValidateLicense()" [ URL="\ref VLScgValidateLicense"];
}
@enddot
@param [in] license_revocation_ticket_buffer_old: Old revocation ticket buffer.
@param [in] license_revocation_ticket_buffer_old_size: Size of old Revocation ticket buffer.
@param [out] revocation_ticket_buffer: Revocation ticket buffer.
@param [in] revocation_ticket_buffer_size: Size of Revocation ticket buffer.
@param [in] secret_key: Secret key
@param [in] secret_key_length: Secret key length.
@param [out] license_revocation_ticket_old: This structure contains the license revocation ticket information. See Below.
@param [out] revocation_ticket: This structure contains the revocation ticket information. See Below.
@param [out] pulRevocation_ticket_size: Pointer to the revocation ticket buffer size. Revocation ticket buffer size has to be a minimum of 1024 bytes.
@param [out] unused: This options field must be set to NULL for the current version of CodeGen
@returns Refer to the error code table \ref errorcode_table for possible return values of this API
@endcond
@attention If the validation fails, the server cannot be sure. Check the validation results code to determine the course of action.*/

        [DllImport("lsdcod32.dll", CharSet = CharSet.Ansi, EntryPoint = "VLScgDecodeLicenseRevocationTicketExt")]

        public static extern uint VLScgDecodeLicenseRevocationTicketExt(String license_revocation_ticket_buffer_old,
                                                  int license_revocation_ticket_buffer_old_size,
                                                  byte[] revocation_ticket_buffer,
                                                  uint revocation_ticket_buffer_size,
                                                  String secret_key,
                                                  int secret_key_length,
                                                  ref VLSrevocationTicketInfoT license_revocation_ticket_old,
                                                  ref VRT_REVOKE_TICKET_INFO revocation_ticket,
                                                  ref uint pulRevocation_ticket_size,
                                                  ref uint unused);

        #endregion API Prototypes

        /// <summary>
        /// Reads the file version resource of lsdcod32.dll through a path relative to the working
        /// directory, not the loaded module, so a DLL that is missing there throws
        /// FileNotFoundException.
        /// </summary>
        public static FileVersionInfo GetLibVersion()
        {
            FileVersionInfo fvinf = FileVersionInfo.GetVersionInfo(LibraryName);
            return fvinf;
        }
    }
}
