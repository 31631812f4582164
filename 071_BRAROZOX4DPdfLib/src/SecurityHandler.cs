/*
 * Decides how an encrypted PDF is unlocked. SecurityHandler.make reads the encryption dictionary's
 * Filter and builds a StandardSecurityHandler only for the name Standard; any other value logs an
 * error and yields null. The standard handler's constructor reads and checks V, R, Length, O, U,
 * OE, UE, P and the trailer ID once, and sets ok only for supported combinations. checkEncryption
 * then calls authorize with the supplied passwords, or with none, and afterwards with passwords
 * from getAuthData. A successful authorize lets Decrypt.makeFileKey fill the shared fileKey buffer
 * and ownerPasswordOk, which the getters then expose.
 */
namespace BRAROZO.X4D.PdfLib
{
    using System.Globalization;
    using System.Security.Cryptography;

    // The client owns the authorization data returned by this class.
    // Call freeAuthData to free it.
    internal abstract class SecurityHandler
    {
        /// <summary>
        /// Document this handler belongs to; getAuthData asks it for a password.
        /// </summary>
        protected PDFDoc doc;

        public abstract object makeAuthData(string ownerPassword, string userPassword);

        public abstract object getAuthData();

        public abstract void freeAuthData(object authData);

        public abstract bool authorize(object authData);

        public abstract int getPermissionFlags();
        public abstract bool getOwnerPasswordOk();
        public abstract byte[] getFileKey();
        public abstract int getFileKeyLength();

        public abstract int getEncVersion();
        public abstract MyStream.CryptAlgorithm getEncAlgorithm();
        /// <summary>
        /// Returns null, after logging, when Filter is missing, is not a name, or names a handler
        /// other than Standard.
        /// </summary>
        internal static SecurityHandler make(PDFDoc docA, PdfObject /*const Dict*/ encryptDictA)
        {
            PdfObject filterObj = new PdfObject();
            encryptDictA.dictLookup("Filter", filterObj);

            SecurityHandler secHdlr;
            if (filterObj.isName("Standard"))
            {
                secHdlr = new StandardSecurityHandler(docA, encryptDictA);
            }
            else if (filterObj.isName())
            {
                Error.error(Error.ErrorCategory.errCommandLine, -1,
                             string.Format(CultureInfo.InvariantCulture,
                                             "Couldn't find the '{0}' security handler", filterObj.getName()));
                secHdlr = null;
            }
            else
            {
                Error.error(Error.ErrorCategory.errSyntaxError, -1, "Missing or invalid 'Filter' entry in encryption dictionary");
                secHdlr = null;
            }
            // The looked-up Filter object is freed on every path before returning.
            filterObj.Free();
            return secHdlr;
        }
        public SecurityHandler(PDFDoc docA)
        {
            doc = docA;
        }

        /// <summary>
        /// Base handlers report encrypted; the standard handler overrides this to report the
        /// Identity crypt filter case.
        /// </summary>
        public virtual bool isUnencrypted()
        {
            return false;
        }

        // Called by PDFDoc when the owner or user password is known.  If
        // <ownerPassword> and <userPassword> are both NULL, this function checks
        // empty passwords.  This calls authorize (below) to check the
        // passwords.  Returns true if the document's encryption information
        // has been successfully matched against the given passwords (or the
        // default empty passwords).
        public bool checkEncryption(string ownerPassword, string userPassword)
        {
            object authData;
            bool ret;
            int i;

            // try the owner password
            if (ownerPassword != null || userPassword != null)
            {
                // The first attempt passes both caller passwords together, even when only one of
                // them is set.
                authData = makeAuthData(ownerPassword, userPassword);
            }
            else
            {
                authData = null;
            }
            ret = authorize(authData);
            if (authData != null)
            {
                freeAuthData(authData);
            }

            // allow three tries for each password (SecurityHandler can provide a
            // new password for each try)
            for (i = 0; !ret && i < 3; ++i)
            {
                // Each retry takes a fresh password from getAuthData; a null means none is on
                // offer and ends the retries, so at most three more attempts follow the first.
                if ((authData = getAuthData()) == null)
                {
                    break;
                }
                ret = authorize(authData);
                if (authData != null)
                {
                    freeAuthData(authData);
                }
            }

            // Reached after every attempt failed; the error is logged once, not once per attempt.
            if (!ret)
            {
                Error.error(Error.ErrorCategory.errCommandLine, -1, "Incorrect password");
            }
            return ret;
        }
    }

    //------------------------------------------------------------------------
    // StandardSecurityHandler
    //------------------------------------------------------------------------
    internal class StandardSecurityHandler : SecurityHandler
    {
        /// <summary>
        /// Raw P value from the dictionary, returned unchanged by getPermissionFlags.
        /// </summary>
        private int permFlags;
        private bool ownerPasswordOk;

        /// <summary>
        /// Output buffer for Decrypt.makeFileKey; 32 bytes covers both key length caps, 16 for
        /// revisions 2 and 3 and 32 for revision 5.
        /// </summary>
        private byte[] fileKey = new byte[32];
        /// <summary>
        /// Key length in bytes, not bits; it is set from Length/8 or from a crypt filter's Length
        /// and clamped in the constructor.
        /// </summary>
        private int fileKeyLength;
        /// <summary>
        /// Together with encRevision, -1/-1 marks the Identity crypt filter, meaning no encryption.
        /// </summary>
        private int encVersion;
        private int encRevision;
        private MyStream.CryptAlgorithm encAlgorithm;
        private bool encryptMetadata;

        // owner password (32 bytes)
        private byte[] ownerKey;

        // user password (32 bytes)
        private byte[] userKey;

        // owner encryption key (32 bytes)
        private byte[] ownerEnc;

        // user encryption key (32 bytes)
        private byte[] userEnc;

        // file identifier
        private byte[] fileID;

        /// <summary>
        /// True only when the constructor accepted the dictionary; authorize refuses every password
        /// while it is false.
        /// </summary>
        private bool ok;

        public StandardSecurityHandler(PDFDoc docA, PdfObject /*const Dict*/ encryptDictA)
            : base(docA)
        {
            // Every object filled by a lookup below is freed, either at the end of the constructor
            // or inside its own branch.
            PdfObject versionObj = new PdfObject();
            PdfObject revisionObj = new PdfObject();
            PdfObject lengthObj = new PdfObject();
            PdfObject ownerKeyObj = new PdfObject();
            PdfObject userKeyObj = new PdfObject();
            PdfObject ownerEncObj = new PdfObject();
            PdfObject userEncObj = new PdfObject();
            PdfObject permObj = new PdfObject();
            PdfObject fileIDsObj = new PdfObject();
            PdfObject fileIDObj = new PdfObject();
            PdfObject cryptDictObj = new PdfObject();
            PdfObject stmCryptFilterObj = new PdfObject();
            PdfObject strCryptFilterObj = new PdfObject();
            PdfObject cryptFilterObj = new PdfObject();
            PdfObject cryptFilterMethodObj = new PdfObject();
            PdfObject lengthObj2 = new PdfObject();
            PdfObject encryptMetadataObj = new PdfObject();

            // Starts in the failed state; only the supported version branches further down set ok.
            ok = false;
            fileID = null;
            ownerKey = null;
            userKey = null;
            ownerEnc = null;
            userEnc = null;
            fileKeyLength = 0;

            encryptDictA.dictLookup("V", versionObj);
            encryptDictA.dictLookup("R", revisionObj);
            encryptDictA.dictLookup("Length", lengthObj);
            encryptDictA.dictLookup("O", ownerKeyObj);
            encryptDictA.dictLookup("U", userKeyObj);
            encryptDictA.dictLookup("OE", ownerEncObj);
            encryptDictA.dictLookup("UE", userEncObj);
            encryptDictA.dictLookup("P", permObj);
            // The file ID comes from the trailer's ID array, not from the encryption dictionary.
            doc.getXRef().getTrailerDict().dictLookup("ID", fileIDsObj);
            if (versionObj.isInt() && revisionObj.isInt() &&
                permObj.isInt() && ownerKeyObj.isString() &&
                userKeyObj.isString())
            {
                encVersion = versionObj.getInt();
                encRevision = revisionObj.getInt();
                // Revisions up to 4 need 32-byte O and U strings; revision 5 needs O and U of at
                // least 48 bytes plus 32-byte OE and UE strings. Anything else is rejected as an
                // invalid key length.
                if ((encRevision <= 4 &&
                    ownerKeyObj.getString().Length == 32 &&
                    userKeyObj.getString().Length == 32) ||
                    (encRevision == 5 &&
                    ownerKeyObj.getString().Length >= 48 &&
                    userKeyObj.getString().Length >= 48 &&
                    ownerEncObj.isString() &&
                    ownerEncObj.getString().Length == 32 &&
                    userEncObj.isString() &&
                    userEncObj.getString().Length == 32))
                {
                    encAlgorithm = MyStream.CryptAlgorithm.cryptRC4;
                    // Length is in bits, so a Length of 128 gives 16 key bytes; revision 2 always
                    // uses 5 bytes, whatever Length says.
                    if (encRevision == 2 || !lengthObj.isInt())
                    {
                        // default length is 40 bits for encRevision 2 and 3
                        fileKeyLength = 5;
                    }
                    else
                    {
                        fileKeyLength = lengthObj.getInt() / 8;
                    }
                    // Metadata counts as encrypted unless a version 4 or 5 dictionary says
                    // EncryptMetadata false.
                    encryptMetadata = true;

                    // get info from the crypt filter dictionary for
                    // encryption method revision 4 (Acrobat 7)
                    // encryption method revision 5 (Acrobat 9)
                    if (encVersion == 4 || encVersion == 5)
                    {
                        if (encRevision == 4 || encRevision == 5)
                        {
                            encryptDictA.dictLookup("CF", cryptDictObj);
                            encryptDictA.dictLookup("StmF", stmCryptFilterObj);
                            encryptDictA.dictLookup("StrF", strCryptFilterObj);
                            // Used only when StmF and StrF are names of the same filter. Otherwise
                            // version and revision stay as read: version 4 then ends in the
                            // unsupported-version error, while version 5 revision 5 is still
                            // accepted.
                            if (cryptDictObj.isDict() && stmCryptFilterObj.isName() &&
                                strCryptFilterObj.isName() &&
                                stmCryptFilterObj.getName() == strCryptFilterObj.getName())
                            {
                                if (stmCryptFilterObj.getName() == "Identity")
                                {
                                    // no encryption
                                    encVersion = encRevision = -1;
                                }
                                else
                                {
                                    // The crypt filter's CFM picks the cipher and rewrites version
                                    // and revision, so the checks below treat V2 and AESV2 as the
                                    // version 2 path and AESV3 as the revision 5 path; an unknown
                                    // CFM leaves them unchanged.
                                    if (cryptDictObj.dictLookup(stmCryptFilterObj.getName(), cryptFilterObj).isDict())
                                    {
                                        cryptFilterObj.dictLookup("CFM", cryptFilterMethodObj);
                                        if (cryptFilterMethodObj.isName("V2"))
                                        {
                                            // Note: this isn't quite correct -- the PDF spec allows
                                            // one crypt filter to be used for strings and a different
                                            // one for streams.  OpenOffice seems to generate files with
                                            // only a StmF entry, so we'll assume V2/RC4
                                            encVersion = 2;
                                            encRevision = 3;
                                            if (cryptFilterObj.dictLookup("Length", lengthObj2).isInt())
                                            {
                                                fileKeyLength = lengthObj2.getInt();
                                            }
                                            lengthObj2.Free();
                                        }
                                        else if (cryptFilterMethodObj.isName("AESV2"))
                                        {
                                            // AES-128 shares version 2, revision 3 with RC4 and
                                            // differs only in encAlgorithm.
                                            encVersion = 2;
                                            encRevision = 3;
                                            encAlgorithm = MyStream.CryptAlgorithm.cryptAES;
                                            if (cryptFilterObj.dictLookup("Length", lengthObj2).isInt())
                                            {
                                                fileKeyLength = lengthObj2.getInt();
                                            }
                                            lengthObj2.Free();
                                        }
                                        else if (cryptFilterMethodObj.isName("AESV3"))
                                        {
                                            // AES-256 is handled as version 5, revision 5.
                                            encVersion = 5;
                                            encRevision = 5;
                                            encAlgorithm = MyStream.CryptAlgorithm.cryptAES256;
                                            if (cryptFilterObj.dictLookup("Length", lengthObj2).isInt())
                                            {
                                                fileKeyLength = lengthObj2.getInt();
                                            }
                                            lengthObj2.Free();
                                        }
                                        cryptFilterMethodObj.Free();
                                    }
                                    cryptFilterObj.Free();
                                }
                            }
                            strCryptFilterObj.Free();
                            stmCryptFilterObj.Free();
                            cryptDictObj.Free();
                            // Only a boolean EncryptMetadata entry changes the default of true.
                            if (encryptDictA.dictLookup("EncryptMetadata", encryptMetadataObj).isBool())
                            {
                                encryptMetadata = encryptMetadataObj.getBool();
                            }
                            encryptMetadataObj.Free();
                        }
                    }
                    // P, O and U are stored for every accepted length check; what follows only
                    // decides fileID, the key length cap and ok.
                    permFlags = permObj.getInt();
                    ownerKey = ownerKeyObj.getString();
                    userKey = userKeyObj.getString();
                    if (encVersion >= 1 && encVersion <= 2 &&
                        encRevision >= 2 && encRevision <= 3)
                    {
                        // Only the first element of ID is used; a missing ID array or a first
                        // element that is not a string gives an empty file ID.
                        if (fileIDsObj.isArray())
                        {
                            if (fileIDsObj.arrayGet(0, fileIDObj).isString())
                            {
                                fileID = fileIDObj.getString();
                            }
                            else
                            {
                                fileID = new byte[0];
                            }
                            fileIDObj.Free();
                        }
                        else
                        {
                            fileID = new byte[0];
                        }
                        // Out-of-range lengths fall back to 16 bytes: Length 256 gives 32, which
                        // becomes 16.
                        if (fileKeyLength > 16 || fileKeyLength < 0)
                        {
                            fileKeyLength = 16;
                        }
                        ok = true;
                    }
                    else if (encVersion == 5 && encRevision == 5)
                    {
                        // Here the file ID is set empty and the OE and UE strings are kept; key
                        // lengths above 32 or below zero fall back to 32.
                        fileID = new byte[0];
                        this.ownerEnc = ownerEncObj.getString();
                        this.userEnc = userEncObj.getString();
                        if (fileKeyLength > 32 || fileKeyLength < 0)
                        {
                            fileKeyLength = 32;
                        }
                        ok = true;
                    }
                    else if (!(encVersion == -1 && encRevision == -1))
                    {
                        // The Identity filter's -1/-1 skips this branch and leaves ok false with
                        // no error; any other combination is reported as unsupported.
                        Error.error(Error.ErrorCategory.errSyntaxError, -1,
                                    string.Format(CultureInfo.InvariantCulture,
                                                  "Unsupported version/revision ({0:d}/{1:d}) of Standard security handler", encVersion, encRevision));
                    }
                }
                else
                {
                    Error.error(Error.ErrorCategory.errSyntaxError, -1, "Invalid encryption key length");
                }
            }
            else
            {
                Error.error(Error.ErrorCategory.errSyntaxError, -1, "Weird encryption info");
            }
            fileIDsObj.Free();
            permObj.Free();
            userEncObj.Free();
            ownerEncObj.Free();
            userKeyObj.Free();
            ownerKeyObj.Free();
            lengthObj.Free();
            revisionObj.Free();
            versionObj.Free();
        }

        /// <summary>
        /// True only after the constructor met an Identity crypt filter.
        /// </summary>
        public override bool isUnencrypted()
        {
            return encVersion == -1 && encRevision == -1;
        }

        /// <summary>
        /// The conditionals pass each password through unchanged, nulls included.
        /// </summary>
        public override object makeAuthData(string ownerPassword, string userPassword)
        {
            return new StandardAuthData(ownerPassword != null ? ownerPassword : null, userPassword != null ? userPassword : null);
        }

        /// <summary>
        /// Supplies the retry password for checkEncryption and uses one password as both owner and
        /// user. It returns null when the document has no core or the core has no password, which
        /// ends the retry loop.
        /// </summary>
        public override object getAuthData()
        {
            PDFCore core;
            string password;

            if ((core = doc.getCore()) == null || (password = core.getPassword()) == null)
            {
                return null;
            }
            return new StandardAuthData(password, password);
        }

        /// <summary>
        /// Auth data holds only two strings, so nothing is released here.
        /// </summary>
        public override void freeAuthData(object authData)
        {
        }

        /// <summary>
        /// Fails at once if the constructor rejected the dictionary. Otherwise it passes every
        /// stored encryption field, the supplied passwords (null when authData is null) and the
        /// fileKey buffer to Decrypt.makeFileKey. That call also sets ownerPasswordOk by reference,
        /// and its result is returned as is.
        /// </summary>
        public override bool authorize(object authData)
        {
            if (!ok)
            {
                return false;
            }

            string ownerPassword, userPassword;
            if (authData != null)
            {
                ownerPassword = ((StandardAuthData)authData).ownerPassword;
                userPassword = ((StandardAuthData)authData).userPassword;
            }
            else
            {
                ownerPassword = null;
                userPassword = null;
            }
            if (!Decrypt.makeFileKey(encVersion, encRevision, fileKeyLength, ownerKey, userKey, ownerEnc, userEnc, permFlags, fileID, ownerPassword, userPassword, fileKey, encryptMetadata, ref this.ownerPasswordOk))
            {
                return false;
            }
            return true;
        }

        public override int getPermissionFlags()
        {
            return permFlags;
        }

        public override bool getOwnerPasswordOk()
        {
            return ownerPasswordOk;
        }

        /// <summary>
        /// Returns the internal 32-byte buffer, not a copy, so callers share it with later
        /// authorize calls.
        /// </summary>
        public override byte[] getFileKey()
        {
            return fileKey;
        }

        public override int getFileKeyLength()
        {
            return fileKeyLength;
        }

        public override int getEncVersion()
        {
            // Reflects any rewrite made from the crypt filter: an AESV2 file reports 2 even if V
            // was 4.
            return encVersion;
        }

        public override MyStream.CryptAlgorithm getEncAlgorithm()
        {
            return encAlgorithm;
        }
    }

    /// <summary>
    /// Password pair built by makeAuthData and getAuthData and read by authorize.
    /// </summary>
    internal class StandardAuthData
    {
        public string ownerPassword;
        public string userPassword;

        public StandardAuthData(string ownerPasswordA, string userPasswordA)
        {
            ownerPassword = ownerPasswordA;
            userPassword = userPasswordA;
        }
    }
}
