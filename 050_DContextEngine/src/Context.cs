/*
 * Completes invoice extraction results for a COM host. A caller first runs Connect and configures
 * field and database mappings, search fields, address matchings and document-split fields, then
 * calls CompleteDocResult, CompletePageResult or one of the single Extract methods. Most settings
 * sit in static holders such as ContextGlobals, Training and the finder classes, so they are
 * shared process-wide and Reset puts them back to defaults. Init runs once after each Reset and
 * adds derived configuration. ProcessResult then runs the creditor, address, date, custom field,
 * table and footer searches in that order on one result, and page-level calls wrap a page in an
 * artificial document result and copy the fields back. The Peek methods read free text at a point
 * or in an area for interactive verification.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Runtime.InteropServices;
using Zendelor.DCore.Interop;
using Zendelor.DCID.Interop;
using Zendelor.DRID.Interop;
using Zendelor.LibDGraph2.Interop;
using Zendelor.DRecoResult.Interop;
using DContextEngine.SolutionSupport.Invoices;
using BRAROZO.X4D.Context.Internal;
using ERegionType = Zendelor.DCID.Interop.ERegionType;
using IRect = Zendelor.DRID.Interop.IRect;
using ITable = Zendelor.DRID.Interop.ITable;
using IPages = Zendelor.DRecoResult.Interop.IPages;

namespace DContextEngine
{
    /// <summary>
    /// COM-creatable engine class. Connect wires in the host application and ends with Reset, which
    /// sets every default. The configuration and extraction methods below then work on the shared
    /// globals that Reset created.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    [Guid("AD978C1D-0D8C-41dd-AD4B-DB2B255D11D5")]
    [ComDefaultInterface(typeof(_Context))]
    [ProgId("DContextEngine.Context")]
    public class Context : ContextBase, _Context
    {
        /// <summary>
        /// ClassId repeats the value of the Guid attribute on the class; the other two constants
        /// are further fixed identifiers kept next to it as text.
        /// </summary>
        public const string ClassId = "AD978C1D-0D8C-41dd-AD4B-DB2B255D11D5";
        public const string InterfaceId = "4A3C7748-7897-4788-9C5E-15021B1A46DD";
        public const string EventsId = "4A8E39C5-E367-47a9-91F2-49EB2EB28660";

        /// <summary>
        /// Every constructor call overwrites this, so it always points to the most recently created
        /// Context. Being static, it is one slot shared by the whole process, not one per instance.
        /// </summary>
        internal static Context LastCreatedInstance = null;

        /// <summary>
        /// Reload modes handed to Training. The COM wrappers cast their raw integer straight to
        /// this enum without a range check, so a value such as 7 reaches Training unchanged.
        /// </summary>
        [Guid("a699452d-80cb-3e6a-8095-1540e890b16e")]
        public enum ETrainingReloadMode
        {
            All = 0,
            Today = 1,
            SinceBatchCreation = 2,
            SinceLastVerify = 3,
        }

        #region Logging

        /// <summary>
        /// Writes a verbose execution log entry with source "Context", the calling function name
        /// and the version text that the constructor builds.
        /// </summary>
        private void LogMessage(string FunctionName)
        {
            Externals.LogMessage(ELogMsgSource.Execution, ELogMsgCategory.Verbose, "Context", FunctionName, csCtxVersion, null);
        }

        /// <summary>
        /// Same as the one-argument overload, but appends the action after the version with a
        /// comma, e.g. "Context V3.1.20 Revision 7, Search Total".
        /// </summary>
        private void LogMessage(string FunctionName, string CurrentAction)
        {
            Externals.LogMessage(ELogMsgSource.Execution, ELogMsgCategory.Verbose, "Context", FunctionName, csCtxVersion + ", " + CurrentAction, null);
        }
        #endregion

        #region Training id

        /// <summary>
        /// Forwards subscribe and unsubscribe straight to Training.GetTrainingIdEvent. No handler
        /// is stored here, so subscribing through this class changes the shared Training state for
        /// all instances.
        /// </summary>
        public static event GetTrainingIdEventHandler GetTrainingIdEvent
        {
            add { Training.GetTrainingIdEvent += value; }
            remove { Training.GetTrainingIdEvent -= value; }
        }

        /// <summary>
        /// Hidden from COM. It asks Training for the training id of the document, which is the same
        /// lookup ProcessResult uses to decide whether date and footer fields count as trained.
        /// </summary>
        [ComVisible(false)]
        public string GetTrainingID(SuperDoc superdoc, RID Result)
        {
            return Training.GetTrainingId(superdoc, Result);
        }
        #endregion

        #region Accessors

        /// <summary>
        /// Returns the version text built in the constructor, e.g. "Context V3.1.20 Revision 7";
        /// before any Context is constructed the static field is null.
        /// </summary>
        public string Version => csCtxVersion;

        /// <summary>
        /// Internal static alias of the same version text, readable without an instance.
        /// </summary>
        internal static string Build => csCtxVersion;

        /// <summary>
        /// Reads and writes the process-wide debug mask. The constructor starts it from the machine
        /// registry. Bit 16 makes ProcessResult rerun the creditor, date, custom field and footer
        /// searches even when their target fields already hold text.
        /// </summary>
        public int DebugMask
        {
            get => modDebug.gDebug;
            set => modDebug.gDebug = value;
        }

        /// <summary>
        /// Global classifier prefix. The creditor and address configs name their classifier from
        /// it, the peek methods use it for their free text, and it is the fallback prefix when no
        /// region-specific prefix is found.
        /// </summary>
        public string ClassifierPrefix
        {
            get => ContextGlobals.gClassifierPrefix;
            set => ContextGlobals.gClassifierPrefix = value;
        }

        /// <summary>
        /// Instance flag that only Reset clears and only this setter changes. Init is guarded by
        /// the separate static m_bInit, not by this flag.
        /// </summary>
        public bool Initialized
        {
            get => m_bInitialized;
            set => m_bInitialized = value;
        }
        /// <summary>
        /// Reset replaces gFieldMapping with a new object, so a mapping reference a caller obtained
        /// before Reset no longer affects extraction. Fetch it again after each Reset or Connect.
        /// </summary>
        public CFieldMapping FieldMapping => gFieldMapping;

        /// <summary>
        /// Like FieldMapping, this is replaced on every Reset; configure the returned object only
        /// after the last Reset.
        /// </summary>
        public CDatabaseMapping DatabaseMapping => ContextGlobals.gDatabaseMapping;

        /// <summary>
        /// -1 turns off the creditor search in ProcessResult and the creditor database checks. 0
        /// and 1 enable it, and with 1 FindCreditor may also choose among several candidates by a
        /// unique sales tax id. Any other value, e.g. 2, throws and keeps the old mode.
        /// </summary>
        public int CreditorSearchMode
        {
            get => m_CreditorSearchMode;
            set
            {
                if (value < -1 || value > 1)
                    throw new ApplicationException("Illegal CreditorSearchMode. Only -1, 0 or 1 are supported!");

                m_CreditorSearchMode = value;
            }
        }

        /// <summary>
        /// -1 (the Reset default) turns the generic address search off; 0 runs FindAddress in
        /// ProcessResult outside page mode.
        /// </summary>
        public int AddressSearchMode
        {
            get => m_AddressSearchMode;
            set
            {
                if (value < -1 || value > 0)
                    throw new ApplicationException("Illegal AddressSearchMode. Only -1 or 0 are supported!");

                m_AddressSearchMode = value;
            }
        }

        /// <summary>
        /// Accepts -1 to 4. ProcessResult uses it to pick the table finder: -1 and 3 get
        /// DisabledTableFinder, 0 and 4 InvoiceTableFinder, 1 TableFinderXT, 2 TableFinderAT. A
        /// value of 5 or -2 throws.
        /// </summary>
        public int TableSearchMode
        {
            get => m_TableSearchMode;
            set
            {
                if ((value < -1 || value > 4) && value != 4)
                    throw new ApplicationException("Illegal TableSearchMode. Only modes -1 between 4 are supported!");

                m_TableSearchMode = value;
            }
        }
        
        /// <summary>
        /// Finder created by the most recent ProcessResult call; it is null until ProcessResult has
        /// run on this instance.
        /// </summary>
        internal DContextEngine.Finders.ITableFinder TableFinder => pTablefinder;

        /// <summary>
        /// Stored in the static footer finder. -1 disables the footer search, the currency search
        /// field that Init adds and the footer database checks, and it also makes the table finder
        /// strip footer lines with its simple method.
        /// </summary>
        public int FooterSearchMode
        {
            get => Finders.Footer.SearchMode;
            set => Finders.Footer.SearchMode = value;
        }

        /// <summary>
        /// -1 (the Reset default) disables document splitting in CompletePageResult; 0 makes it
        /// write a document id into the DocSplitId field of every page.
        /// </summary>
        public int DocSplitMode
        {
            get => m_DocSplitMode;
            set
            {
                if (value < -1 || value > 0)
                {
                    throw new ApplicationException("Illegal DocSplitMode. Only -1 or 0 are supported!");
                }
                m_DocSplitMode = value;
            }
        }

        /// <summary>
        /// Tolerance for footer arithmetic, 0.02 after Reset. SetFooterTaxRate compares against it,
        /// and Footer_GetConfig passes it to the footer process as TOLERANCE.
        /// </summary>
        public double ArithmeticTolerance
        {
            get => ContextGlobals.gArithmeticTolerance;
            set => ContextGlobals.gArithmeticTolerance = value;
        }

        /// <summary>
        /// Country code used when no creditor is known or the creditor lookup finds no row; Reset
        /// sets "DE".
        /// </summary>
        public string DefaultCountryCode
        {
            get => ContextGlobals.gDefaultCountryCode;
            set => ContextGlobals.gDefaultCountryCode = value;
        }

        /// <summary>
        /// Becomes the default value of the currency search field that Init builds. Init runs only
        /// once per Reset, so a change made after the first extraction does not reach that field
        /// until the next Reset.
        /// </summary>
        public string DefaultCurrency
        {
            get => ContextGlobals.gDefaultCurrency;
            set => ContextGlobals.gDefaultCurrency = value;
        }

        /// <summary>
        /// 2 makes the table search output raw prices, and 0 formats single prices when decimal
        /// support is active. Reset picks 0 with decimal support and 1 without.
        /// </summary>
        public int PosPriceOutputMode
        {
            get => ContextGlobals.gPosPriceOutputMode;
            set => ContextGlobals.gPosPriceOutputMode = value;
        }

        /// <summary>
        /// Global scan-date setting; Reset clears it to an empty string, and CompleteDocResult
        /// reads the scan date through ContextGlobals.InitializeScanDate.
        /// </summary>
        public string UserPropScanDate
        {
            get => ContextGlobals.gUserPropScanDate;
            set => ContextGlobals.gUserPropScanDate = value;
        }

        /// <summary>
        /// The getter returns the holder object Training.gTrainingIDFunc, while the setter writes
        /// its ExtFunc member. Reading the property back therefore does not return the value that
        /// was assigned.
        /// </summary>
        public object TrainingIDFunc
        {
            get => Training.gTrainingIDFunc;
            set => Training.gTrainingIDFunc.ExtFunc = value;
        }

        /// <summary>
        /// Sent as VARIABLEBLZLENGTH "1" or "0" in the creditor config. That config is cached in
        /// m_CatCF_cfg and rebuilt only when the cache is empty or filter columns exist, and Reset
        /// does not clear the cache.
        /// </summary>
        public bool CreditorVariableBankAccountLength
        {
            get => m_bCreditorVariableBankAccountLength;
            set => m_bCreditorVariableBankAccountLength = value;
        }

        /// <summary>
        /// Global switch; Reset sets it to false.
        /// </summary>
        public bool EnablePUTen
        {
            get => ContextGlobals.gEnablePUTen;
            set => ContextGlobals.gEnablePUTen = value;
        }

        /// <summary>
        /// Passed straight through to the fingerprint mode of Training.
        /// </summary>
        public int FingerprintTrainingMode
        {
            get => Training.FingerprintMode;
            set => Training.FingerprintMode = value;
        }

        /// <summary>
        /// Clamps the stored value to 0..2 after writing it, e.g. 5 is stored as 2 and -3 as 0.
        /// </summary>
        public int TextEnhanceMode
        {
            get => ContextGlobals.gTextEnhanceMode;
            set
            {
                ContextGlobals.gTextEnhanceMode = value;
                if (ContextGlobals.gTextEnhanceMode < 0)
                    ContextGlobals.gTextEnhanceMode = 0;
                if (ContextGlobals.gTextEnhanceMode > 2)
                    ContextGlobals.gTextEnhanceMode = 2;
            }
        }

        /// <summary>
        /// Passed straight through to Training.AcceptLeadingZeros.
        /// </summary>
        public bool CreditorAcceptLeadingZeros
        {
            get => Training.AcceptLeadingZeros;
            set => Training.AcceptLeadingZeros = value;
        }

        /**
         * Setter und Getter für benannte Einstellungen, die keine eigene Property
         * am Context-COM-Interface haben. Unbekannte Namen liefern einen Leerstring
         * bzw. werden beim Setzen ignoriert.
         */
        public string this[string Name]
        {
            // The getter compares the name with each known setting in turn and converts the
            // current value to text. Numbers and booleans use ToString, so booleans read back as
            // "True" or "False".
            get
            {
                try
                {
                    // Maps the reference line quality to a word: Reset leaves 0.6, which reads
                    // "Optimistic", and any value above 0.6 reads "Pessimistic".
                    if (Name == "GeometricLineMatching")
                    {
                        if (m_MatchRefLineQuality > 0.6)
                            return "Pessimistic";
                        return "Optimistic";
                    }

                    // Direction codes are 0 = "Left+Right", 1 = "Right", and anything else reads
                    // "Left". After Reset the code is 1.
                    if (Name == "PosQuantityUnitSearchDirection")
                    {
                        if (ContextGlobals.gPosQuantityUnitSearchDirection == 0)
                            return "Left+Right";

                        if (ContextGlobals.gPosQuantityUnitSearchDirection == 1)
                            return "Right";

                        return "Left";
                    }

                    if (Name == "ForceType4TableSearch")
                        return Finders.TableFinder.ForceType;

                    if (Name == "PosQuantityUnitDefault")
                        return InvoiceTableFinder.DefaultQuantityUnit;

                    if (Name == "TimeOutSeconds")
                        return Finders.Footer.TimeOutSeconds.ToString();

                    if (Name == "AmountsMinimalDecimal")
                        return Finders.Amounts.MinDecimal.ToString();

                    if (Name == "AmountsMaximalDecimal")
                        return Finders.Amounts.MaxDecimal.ToString();

                    if (Name == "DecimalSeparator")
                        return Finders.Amounts.DecimalSeparator;

                    if (Name == "MergeAmounts")
                        return Finders.Amounts.MergeValues.ToString();

                    if (Name == "MaxAmountGapSize")
                        return Finders.Amounts.MaxGapSize.ToString();

                    if (Name == "ForceCompleteCheck")
                        return TableForceCompleteCheck.ToString();

                    if (Name == "UseDefaultCheckRules")
                        return InvoiceTableFinder.UseDefaultCheckRules.ToString();

                    return "";
                }
                catch (Exception ex)
                {
                    var tmp = ex.StackTrace;
                    throw;
                }
            }
            // The setter checks the name against each known setting. Unparsable numbers and
            // booleans keep the old value, except UseDefaultCheckRules, which falls back to true.
            set
            {
                try
                {
                    if (Name == "GeometricLineMatching")
                    {
                        // Only the exact text "Optimistic" gives 0.6; any other text, including a
                        // misspelling, gives 0.7, which then reads back as "Pessimistic".
                        if (value == "Optimistic")
                            m_MatchRefLineQuality = 0.6;
                        else
                            m_MatchRefLineQuality = 0.7;

                        return;
                    }

                    if (Name == "PosQuantityUnitSearchDirection")
                    {
                        // Unknown text sets code 1, the same "Right" direction that Reset chooses.
                        if (value == "Left+Right")
                            ContextGlobals.gPosQuantityUnitSearchDirection = 0;
                        else if (value == "Right")
                            ContextGlobals.gPosQuantityUnitSearchDirection = 1;
                        else if (value == "Left")
                            ContextGlobals.gPosQuantityUnitSearchDirection = 2;
                        else
                            ContextGlobals.gPosQuantityUnitSearchDirection = 1;

                        return;
                    }

                    if (Name == "ForceType4TableSearch")
                    {
                        Finders.TableFinder.ForceType = value;
                        return;
                    }

                    if (Name == "PosQuantityUnitDefault")
                    {
                        InvoiceTableFinder.DefaultQuantityUnit = value;
                        return;
                    }

                    if (Name == "TimeOutSeconds")
                    {
                        // A non-numeric text such as "abc" leaves the footer timeout unchanged;
                        // "30" sets 30 seconds.
                        if (int.TryParse(value, out var seconds))
                            Finders.Footer.TimeOutSeconds = seconds;

                        return;
                    }

                    if (Name == "ForceCompleteCheck")
                    {
                        // bool.TryParse ignores case, so "true" and "TRUE" both work. The value is
                        // copied into each table finder that ProcessResult creates, and Reset does
                        // not change it.
                        if (bool.TryParse(value, out var check))
                            TableForceCompleteCheck = check;
                    }

                    if (Name == "AmountsMinimalDecimal")
                    {
                        var tmp = 0;
                        // Parsed as int; a failed parse keeps the previous minimum.
                        if (int.TryParse(value, out tmp))
                            Finders.Amounts.MinDecimal = tmp;

                        return;
                    }

                    if (Name == "AmountsMaximalDecimal")
                    {
                        var tmp = 0;
                        if (int.TryParse(value, out tmp))
                            Finders.Amounts.MaxDecimal = tmp;

                        return;
                    }

                    // Stored as given, without validation.
                    if (Name == "DecimalSeparator")
                        Finders.Amounts.DecimalSeparator = value;

                    if (Name == "MergeAmounts")
                    {
                        var tmp = false;
                        // Only a text that parses as a boolean changes the merge setting.
                        if (bool.TryParse(value, out tmp))
                            Finders.Amounts.MergeValues = tmp;
                    }

                    if (Name == "MaxAmountGapSize")
                    {
                        var tmp = 0;
                        // Only a text that parses as an int changes the gap size.
                        if (int.TryParse(value, out tmp))
                            Finders.Amounts.MaxGapSize = tmp;
                    }

                    if (Name == "UseDefaultCheckRules")
                    {
                        var tmp = true;
                        // Unlike the other boolean settings, an unparsable text does not keep the
                        // old value here but switches the default check rules back on.
                        if (bool.TryParse(value, out tmp))
                            InvoiceTableFinder.UseDefaultCheckRules = tmp;
                        else
                            InvoiceTableFinder.UseDefaultCheckRules = true;

                        return;
                    }
                }
                catch (Exception ex)
                {
                    var tmp = ex.StackTrace;
                    throw;
                }
            }
        }

        /// <summary>
        /// Hidden from COM; the constructor sets it to false.
        /// </summary>
        [ComVisible(false)]
        public bool VSTAControlled
        {
            get => gVSTAControlled;
            set => gVSTAControlled = value;
        }

        /// <summary>
        /// Hidden from COM; the constructor sets pUseSigns to false and Reset leaves it as it is.
        /// </summary>
        [ComVisible(false)]
        public bool UseSignsInAmounts
        {
            get => pUseSigns;
            set => pUseSigns = value;
        }
        #endregion

        #region private members

        /// <summary>
        /// Static, so all instances share it. Init sets it at its end and Reset clears it, so
        /// Init's derived configuration, such as the currency search field, is added once per Reset
        /// across the process.
        /// </summary>
        internal static bool m_bInit;
        private bool m_bInitialized;
        private int m_CreditorSearchMode;
        private bool m_bCreditorVariableBankAccountLength;
        private int m_AddressSearchMode;
        private int m_TableSearchMode;
        /// <summary>
        /// Static, rewritten by every constructor call with the file version of the executing
        /// assembly.
        /// </summary>
        private static string csCtxVersion;
        /// <summary>
        /// True only while CompletePageResult runs CompleteDocResult. It lets CompleteDocResult
        /// accept a page-level superdoc and makes ProcessResult skip the superdoc level climb, the
        /// address searches, the table and footer work, the table custom search and the final
        /// training reload.
        /// </summary>
        private bool m_PageMode;
        /// <summary>
        /// Only -1 or 0 get through the property; Reset sets -1.
        /// </summary>
        private int m_DocSplitMode;
        /// <summary>
        /// Split fields plus the values remembered between page calls. Entries occupy indices
        /// DocSplitFieldl..DocSplitFieldu, and DocSplitFieldu is -1 when there are none.
        /// </summary>
        private CDocSplitValues m_DocSplitValues;
        /// <summary>
        /// Cached creditor config. Only AddCreditorFilterColumn sets it back to null, and Reset
        /// does not.
        /// </summary>
        private DGraph m_CatCF_cfg;
        /// <summary>
        /// Cached address config. It is built once and never cleared in this class, so a prefix
        /// change after the first address search does not reach it.
        /// </summary>
        private DGraph m_CatAF_cfg;
        /// <summary>
        /// Passed to every table finder. GeometricLineMatching sets it to 0.6 or 0.7, and Reset
        /// sets it to 0.6.
        /// </summary>
        private double m_MatchRefLineQuality;
        private IInvoiceTableFinder pTablefinder;

        /// <summary>
        /// Scratch result for temporary fields: "tmp" for PeekField, PeekArea and
        /// ExtractDateFields, and "cxtTempSearch" for address matching. Each use removes and
        /// recreates its region, so a field returned by an earlier call is replaced by the next
        /// one.
        /// </summary>
        private RID GeneratorRID = new RID();
        /// <summary>
        /// Not touched by Reset; only the indexer entry ForceCompleteCheck changes it.
        /// </summary>
        private bool TableForceCompleteCheck = false;
        #endregion

        #region Constructor

        public Context()
        {
            try
            {
                // Recorded first, so the static slot points at this instance even if a later step
                // throws.
                LastCreatedInstance = this;
                modDebug.gDebug = 0;
                pUseSigns = false;

                #region XConText registry debug settings
                // Reads DebugMask from a machine-wide registry key. A missing key leaves the mask
                // at 0, and the int cast expects a DWORD value, so a string value throws out of
                // the constructor.
                Microsoft.Win32.RegistryKey rk = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(@"SOFTWARE\Zendelor\Jalnevo\Context\DContextEngine");

                if (rk != null)
                {
                    modDebug.gDebug = (int)rk.GetValue("DebugMask", 0);
                }
                #endregion

                System.Diagnostics.FileVersionInfo versionInfo = System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location);
                csCtxVersion = "Context V" + versionInfo.FileMajorPart + "." + versionInfo.FileMinorPart + "." + versionInfo.FileBuildPart + " Revision " + versionInfo.FilePrivatePart;

                gVSTAControlled = false;
            }
            catch (Exception ex)
            {
                var tmp = ex.StackTrace;
                throw;
            }
        }
        #endregion

        #region Destructor
        ~Context()
        {
            try
            {
            }
            catch (Exception ex)
            {
                var tmp = ex.StackTrace;
                throw;
            }
        }
        #endregion

        #region public methods

        /// <summary>
        /// Connects to the host, prepares the globals and ends with Reset, so any configuration
        /// made before Connect is discarded. Call it before configuring mappings and search fields.
        /// </summary>
        public void Connect(object AppObject)
        {
            try
            {
                // A null host object returns at once, before anything is reset or connected, so
                // the previous state stays.
                if (AppObject == null)
                    return;

                // External access must exist first: the version, license and property checks below
                // all go through Externals, and the search field helper needs the host controller.
                Externals.Connect(AppObject);
                BRAROZO.X4D.Context.Internal.SearchField.Init((Controller)AppObject);

                // Field weights start disabled on every Connect. The finders only test and add
                // weights when AreUsed is true.
                FieldWeights.AreUsed = false;
                // Outside API mode the training anchor is reset here under a fixed name, and Reset
                // below resets it again with the creditor field of the fresh mapping.
                if (!Externals.APIMode)
                    Training.Reset("CreditorId");

                // Cleared before the checks below, which may set it again. It has to be settled
                // before Reset because Reset picks PosPriceOutputMode from it.
                gDecimalActive = false;

                if (!Externals.APIMode)
                    RegBase.InitNonAPIMode();

                RegBase.Init();

                if (!Externals.APIMode)
                {
                    // Non-API hosts need interface version 10 or higher and the sheet-level
                    // document property FFreeText; otherwise Connect throws before Reset. Decimal
                    // support is switched on only above version 10 and when the host reports the
                    // decimal feature.
                    if ((short)Externals.ExtendedProperty("InterfaceVersion") < 10)
                        throw new ApplicationException("This context version requires at least a X4D version 2.2!");

                    Externals.ResetLicense();
                    if (!Externals.DocPropertyExists(0, "FFreeText"))
                        throw new ApplicationException("This context version requires the property FFreeText on sheet level in the document model!");

                    if ((short)Externals.ExtendedProperty("InterfaceVersion") > 10)
                    {
                        if (Externals.SupportsFeature(ECoreFeature.cftDecimal))
                        {
                            gDecimalActive = true;
                        }
                    }
                }

                // Connects the enhanced text environment and then applies all defaults.
                ContextEnvironment.EnhancedText.Connect();
                Reset();
            }
            catch (Exception ex)
            {
                var tmp = ex.StackTrace;
                throw;
            }

            // The logger is connected in a separate block after Reset, so a logger failure is
            // thrown only after the configuration has already been reset.
            try
            {
                Logger.Connect((Controller)AppObject);
            }
            catch (Exception ex)
            {
                var tmp = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Restores every setting and collection to its default and clears m_bInit, so the next
        /// extraction runs Init again with the new mappings.
        /// </summary>
        public void Reset()
        {
            try
            {
                // Outside API mode a license failure throws here, before any setting changes.
                if (!Externals.APIMode)
                    Externals.CheckForValidLicense();

                // Clearing both flags makes Init rebuild its derived configuration on the next
                // extraction call.
                m_bInit = false;
                m_bInitialized = false;
                gFieldMapping = new CFieldMapping();
                ContextGlobals.gDatabaseMapping = new CDatabaseMapping();
                // Defaults: creditor search on (0), no variable bank account length, address
                // search off (-1), table search with InvoiceTableFinder (0) and footer search on
                // (0).
                m_CreditorSearchMode = 0;
                m_bCreditorVariableBankAccountLength = false;
                m_AddressSearchMode = -1;
                m_TableSearchMode = 0;
                Finders.Footer.SearchMode = 0;

                // Page mode off and document splitting off (-1); a new container drops all split
                // fields and their remembered page name, values and document id.
                m_PageMode = false;
                m_DocSplitMode = -1;
                m_DocSplitValues = new CDocSplitValues();

                // Decimal-capable hosts get output mode 0 and others get 1. This relies on
                // gDecimalActive, which Connect sets before calling Reset.
                if (gDecimalActive)
                {
                    ContextGlobals.gPosPriceOutputMode = 0;
                }
                else
                {
                    ContextGlobals.gPosPriceOutputMode = 1;
                }

                ContextGlobals.gEnablePUTen = false;

                // Default tolerance 0.02, country "DE", currency "EUR", and an empty scan date
                // setting with DateTime.MinValue as the scan date.
                ContextGlobals.gArithmeticTolerance = 0.02;
                ContextGlobals.gDefaultCountryCode = "DE";
                ContextGlobals.gDefaultCurrency = "EUR";
                ContextGlobals.gUserPropScanDate = "";
                ContextGlobals.g_ScanDate = DateTime.MinValue;
                ContextGlobals.gPreProcPageWOMId = "This is no WOM-ID";

                // The search fields, table search fields, address matchings and creditor filter
                // columns are replaced by empty collections, so everything added earlier is
                // dropped.
                RegBase.Reset();
                ContextGlobals.gcSearchFields = new CDictionary<string, CSearchField>();
                ContextGlobals.gcTableSearchFields = new CDictionary<string, CSearchField>();
                ContextGlobals.gAddressMatching = new CDictionary<string, CAddressMatching>();
                ContextGlobals.gCreditorFilterColumns = new CDictionary<string, string>();
                // Uses the creditor field name of the CFieldMapping created a few lines above,
                // that is, its default name, not one the caller set before Reset.
                Training.Reset(gFieldMapping.CreditorId);

                // Line matching 0.6 reads as "Optimistic", and direction 1 reads as "Right" in the
                // indexer.
                m_MatchRefLineQuality = 0.6;
                ContextGlobals.gPosQuantityUnitSearchDirection = 1;

                // Logs the start of execution with the version text.
                Externals.LogMessage(ELogMsgSource.Execution, ELogMsgCategory.LogExecStart, "Context", "XConText", Version, null);
            }
            catch (Exception ex)
            {
                var tmp = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Runs once until the next Reset; later calls return at once. Most extraction entry points
        /// call it before doing any work.
        /// </summary>
        private void Init(RID Result)
        {
            try
            {
                if (m_bInit)
                    return;

                // When any table search is enabled, the position table must be mapped or Init
                // throws. Because m_bInit stays false after such a throw, the next call runs Init
                // again.
                if (m_TableSearchMode > -1)
                {
                    if (gFieldMapping.TableOfPositionData.Length == 0)
                    {
                        throw new ApplicationException("No field mapping for table of position data defined!");
                    }

                    // Each empty position column mapping gets a fixed name starting with ZZZZZ,
                    // e.g. an empty PosQuantity becomes "ZZZZZPosQuantity", so the column checks
                    // and finders always work with a non-empty name.
                    if (gFieldMapping.PosQuantity.Length == 0)
                        gFieldMapping.PosQuantity = "ZZZZZPosQuantity";

                    if (gFieldMapping.PosQuantityUnit.Length == 0)
                        gFieldMapping.PosQuantityUnit = "ZZZZZPosQuantityUnit";

                    if (gFieldMapping.PosSinglePrice.Length == 0)
                        gFieldMapping.PosSinglePrice = "ZZZZZPosSinglePrice";

                    if (gFieldMapping.PosDiscount.Length == 0)
                        gFieldMapping.PosDiscount = "ZZZZZPosDiscount";

                    if (gFieldMapping.PosDiscountRate.Length == 0)
                        gFieldMapping.PosDiscountRate = "ZZZZZPosDiscountRate";

                    if (gFieldMapping.PosExtraCharge.Length == 0)
                        gFieldMapping.PosExtraCharge = "ZZZZZPosExtraCharge";

                    if (gFieldMapping.PosPricingUnit.Length == 0)
                        gFieldMapping.PosPricingUnit = "ZZZZZPosPricingUnit";

                    if (gFieldMapping.PosTotalNetAmount.Length == 0)
                        gFieldMapping.PosTotalNetAmount = "ZZZZZPosTotalNetAmount";
                }

                // With footer search enabled and a Currency1 mapping, a currency field is added to
                // the ordinary search fields, so ProcessResult's custom field loop runs it. It is
                // a unique key-only search over the whole page height against the Currencies
                // table, with the configured default currency.
                if (Finders.Footer.SearchMode > -1 && gFieldMapping.Currency1.Length > 0)
                {
                    var sf = CreateSearchField();
                    sf.TargetField = gFieldMapping.Currency1;
                    sf.bKeySearchOnly = true;
                    sf.KeySearchMode = CSearchField.EKeySearchMode.Unique;
                    sf.VerticalSearchAreaStart = 0;
                    sf.VerticalSearchAreaEnd = 1;
                    sf.DocSearchMode = CSearchField.EDocSearchMode.All;
                    sf.KeyMatchParams.Table = ContextGlobals.gDatabaseMapping.Currencies.Name;
                    sf.KeyMatchParams.Column = ContextGlobals.gDatabaseMapping.Currencies.ColumnKey;
                    sf.KeyMatchParams.ColumnNList = ContextGlobals.gDatabaseMapping.Currencies.ColumnNList;
                    sf.KeyMatchParams.ResultColumn = ContextGlobals.gDatabaseMapping.Currencies.ColumnValue;
                    // Match parameters for the currency lookup: merge length 2, no merge
                    // character, match mode 3, and the listed punctuation trimmed from candidate
                    // words.
                    sf.KeyMatchParams.MergeLength = 2;
                    sf.KeyMatchParams.MergeChar = "";
                    sf.KeyMatchParams.MatchMode = 3;
                    sf.KeyMatchParams.TrimChars = @".,;:-/*#&§%'""!|()[]";
                    sf.DefaultValue = ContextGlobals.gDefaultCurrency;
                    AddSearchField(sf);
                }
                // Set only after every step succeeded.
                m_bInit = true;
            }
            catch (Exception ex)
            {
                var tmp = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Outside API mode it checks the license first. The new field is not registered until it
        /// is passed to AddSearchField.
        /// </summary>
        public CSearchField CreateSearchField()
        {
            try
            {
                if (!Externals.APIMode)
                    Externals.CheckForValidLicense();

                return new CSearchField();
            }
            catch (Exception ex)
            {
                var tmp = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// COM entry point; a value that is not a CSearchField throws InvalidCastException.
        /// </summary>
        public void AddSearchField(object sf)
        {
            try
            {
                AddSearchField((CSearchField)sf);
            }
            catch (Exception ex)
            {
                var tmp = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Registers a field for ProcessResult's custom search loop, keyed by TargetField, so
        /// TargetField must be set before adding. The license is checked here in API mode too,
        /// unlike in CreateSearchField.
        /// </summary>
        public void AddSearchField(CSearchField sf)
        {
            try
            {
                Externals.CheckForValidLicense();
                CheckNormalMode();

                ContextGlobals.gcSearchFields.Add(sf.TargetField, sf);
            }
            catch (Exception ex)
            {
                var tmp = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// COM entry point; the argument must be a CSearchField.
        /// </summary>
        public void AddTableSearchField(object sf)
        {
            try
            {
                AddTableSearchField((CSearchField)sf);
            }
            catch (Exception ex)
            {
                var tmp = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Registers a field for the custom search inside the position table. The key is
        /// TargetField, which ProcessResult looks up as a column name of that table.
        /// </summary>
        public void AddTableSearchField(CSearchField sf)
        {
            try
            {
                Externals.CheckForValidLicense();
                CheckNormalMode();

                ContextGlobals.gcTableSearchFields.Add(sf.TargetField, sf);
            }
            catch (Exception ex)
            {
                var tmp = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Always checks the license, API mode or not. The matching is not registered until
        /// AddAddressMatching.
        /// </summary>
        public CAddressMatching CreateAddressMatching()
        {
            try
            {
                Externals.CheckForValidLicense();

                return new CAddressMatching();
            }
            catch (Exception ex)
            {
                var tmp = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// COM entry point; the argument must be a CAddressMatching.
        /// </summary>
        public void AddAddressMatching(object am)
        {
            try
            {
                AddAddressMatching((CAddressMatching)am);
            }
            catch (Exception ex)
            {
                var tmp = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// The key is the current count as text, e.g. "0", then "1", so entries run in insertion
        /// order. ProcessResult validates each with CheckAddressMatching, which throws on invalid
        /// settings.
        /// </summary>
        public void AddAddressMatching(CAddressMatching am)
        {
            try
            {
                Externals.CheckForValidLicense();

                ContextGlobals.gAddressMatching.Add(ContextGlobals.gAddressMatching.Count.ToString(), am);
            }
            catch (Exception ex)
            {
                var tmp = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Checks license and mode, then returns an unregistered split field.
        /// </summary>
        public CDocSplitField CreateDocSplitField()
        {
            try
            {
                Externals.CheckForValidLicense();
                CheckNormalMode();

                return new CDocSplitField();
            }
            catch (Exception ex)
            {
                var tmp = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// COM entry point; the argument must be a CDocSplitField.
        /// </summary>
        public void AddDocSplitField(object sf)
        {
            try
            {
                AddDocSplitField((CDocSplitField)sf);
            }
            catch (Exception ex)
            {
                var tmp = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Appends after the current upper bound, e.g. with fields at 0 and 1 (DocSplitFieldu = 1)
        /// the new field goes to index 2.
        /// </summary>
        public void AddDocSplitField(CDocSplitField sf)
        {
            try
            {
                Externals.CheckForValidLicense();
                CheckNormalMode();

                m_DocSplitValues[m_DocSplitValues.DocSplitFieldu + 1] = sf;
            }
            catch (Exception ex)
            {
                var tmp = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Drops all split fields together with the remembered page name, last values and document
        /// id, so the next split decision starts fresh.
        /// </summary>
        public void ResetDocSplitFields()
        {
            try
            {
                Externals.CheckForValidLicense();
                CheckNormalMode();

                m_DocSplitValues = new CDocSplitValues();
            }
            catch (Exception ex)
            {
                var tmp = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// COM entry point; casts the arguments, including the raw integer mode, and forwards to
        /// the typed overload.
        /// </summary>
        public string ReloadTrainedFieldsExt(object superdoc, object Result, int ReloadMode)
        {
            try
            {
                return ReloadTrainedFieldsExt((SuperDoc)superdoc, (RID)Result, (ETrainingReloadMode)ReloadMode);
            }
            catch (Exception ex)
            {
                var tmp = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Reloads trained fields into the result and returns Training's text; an empty text means
        /// nothing was reloaded. It has no wrapper of its own, so exceptions reach the caller
        /// directly.
        /// </summary>
        public string ReloadTrainedFieldsExt(SuperDoc SuperDoc, RID result, ETrainingReloadMode ReloadMode)
        {
            CheckNormalMode();

            Externals.LogMessage(ELogMsgSource.Execution, ELogMsgCategory.Verbose, "Context", "ReloadTrainedFieldsExt", Version, null);
            
            Init(result);
            
            ContextEnvironment.Init(result, SuperDoc);
            // The merge width is set to 0 before the trained fields are evaluated.
            ContextEnvironment.EnhancedText.InitSegmentMergeWidth(0);
            
            bool bNeed2Process = false;
            // The dictionary maps field names to a flag, and one true flag is enough to run
            // ProcessResult in reload mode.
            var trainedFields = Training.BuildReloadFieldList(SuperDoc, result, ReloadMode);

            foreach (string fieldName in trainedFields.Keys)
            {
                if (!trainedFields[fieldName])
                    continue;

                bNeed2Process = true;
                break;
            }

            // Reload mode skips all searches except the table part and then reloads trainings; the
            // mode-specific reload below runs after that in every case.
            if (bNeed2Process)
                ProcessResult(SuperDoc, result, true);

            return Training.ReloadTrainings(SuperDoc, result, gFieldMapping.CreditorId, ReloadMode);
        }

        public bool ReloadTrainedFields(object superdoc, object Result, int ReloadMode)
        {
            try
            {
                return ReloadTrainedFields((SuperDoc)superdoc, (RID)Result, (ETrainingReloadMode)ReloadMode);
            }
            catch (Exception ex)
            {
                var tmp = ex.StackTrace;
                throw;
            }
        }
        
        /// <summary>
        /// Maps the text result of the Ext overload to a boolean: an empty text gives false, any
        /// other text true.
        /// </summary>
        public bool ReloadTrainedFields(SuperDoc SuperDoc, RID result, ETrainingReloadMode ReloadMode)
        {
            try
            {
                CheckNormalMode();

                if (ReloadTrainedFieldsExt(SuperDoc, result, ReloadMode).Length == 0)
                {
                    return false;
                }

                return true;
            }
            catch (Exception ex)
            {
                var tmp = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// COM entry point forwarding to the typed overload.
        /// </summary>
        public string CheckIfReloadFieldsAvailableExt(object superdoc, object Result, int ReloadMode)
        {
            try
            {
                return CheckIfReloadFieldsAvailableExt((SuperDoc)superdoc, (RID)Result, (ETrainingReloadMode)ReloadMode);
            }
            catch (Exception ex)
            {
                var tmp = ex.StackTrace;
                throw;
            }
        }


        /// <summary>
        /// Prepares mappings and the environment the same way ReloadTrainedFieldsExt does, but only
        /// asks Training whether reloadable fields exist and changes no result fields.
        /// </summary>
        public string CheckIfReloadFieldsAvailableExt(SuperDoc SuperDoc, RID result, ETrainingReloadMode ReloadMode)
        {
            Externals.LogMessage(ELogMsgSource.Execution, ELogMsgCategory.Verbose, "Context", "CheckIfReloadFieldsAvailableExt", Version, null);

            CheckNormalMode();
            Init(result);
            ContextEnvironment.Init(result, SuperDoc);

            return Training.CheckIfReloadFieldsAvailableExt(SuperDoc, result, ReloadMode);
        }

        /// <summary>
        /// COM entry point forwarding to the typed overload.
        /// </summary>
        public bool CheckIfReloadFieldsAvailable(object superdoc, object Result, int ReloadMode)
        {
            try
            {
                return CheckIfReloadFieldsAvailable((SuperDoc)superdoc, (RID)Result, (ETrainingReloadMode)ReloadMode);
            }
            catch (Exception ex)
            {
                var tmp = ex.StackTrace;
                throw;
            }
        }
        
        /// <summary>
        /// An empty text from the Ext overload means no reloadable fields, which gives false.
        /// </summary>
        public bool CheckIfReloadFieldsAvailable(SuperDoc SuperDoc, RID result, ETrainingReloadMode ReloadMode)
        {
            try
            {
                CheckNormalMode();

                if (CheckIfReloadFieldsAvailableExt(SuperDoc, result, ReloadMode).Length == 0)
                {
                    return false;
                }

                return true;
            }
            catch (Exception ex)
            {
                var tmp = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// COM entry point forwarding to the typed overload.
        /// </summary>
        public bool CompletePageResult(object superdoc, object PageResult)
        {
            try
            {
                return CompletePageResult((SuperDoc)superdoc, (RID)PageResult);
            }
            catch (Exception ex)
            {
                var tmp = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Completes one page result. It wraps the page in an artificial document result, runs the
        /// reduced page-mode extraction with only the search fields that are split targets, copies
        /// the fields back and, when splitting is on, writes a document id that changes wherever a
        /// new document starts.
        /// </summary>
        public bool CompletePageResult(SuperDoc superdoc, RID PageResult)
        {
            try
            {
                RID DocResult;
                IField Field;
                CDocSplitField DocSplitField;
                CDocSplitField CreditorSplitField;

                LogMessage("CompletePageResult");

                bool rslt = false;

                Externals.CheckForValidLicense();
                CheckNormalMode();
                // Init runs before the argument checks, so a missing table mapping throws even for
                // an invalid call.
                Init(PageResult);

                if (superdoc == null)
                {
                    throw new ApplicationException("Context requires a valid superdoc parameter");
                }

                // Only page-level superdocs (level 0) are accepted here; CompleteDocResult takes
                // level 1.
                if (superdoc.Level != 0)
                {
                    throw new ApplicationException("Function can only be performed on page level!");
                }

                if (PageResult == null)
                {
                    throw new ApplicationException("Context requires a valid page result parameter");
                }

                // Without a classifier for the page's document definition, the call logs a warning
                // and returns false without touching the result.
                string DocDefName = GetDocDefNameForPageSuperDoc(superdoc);

                if (!ContextGlobals.ExistsClassifierForDocument(DocDefName))
                {
                    modDebug.log_debug2("CompleteDocResult", "Warning: No freetext settings available for this page. Context aborted");
                    return rslt;
                }

                // If no artificial document result can be built, the call returns false.
                DocResult = ContextGlobals.CreateArtificialResultForPage(PageResult);
                if (DocResult == null)
                    return rslt;

                ContextEnvironment.Init(DocResult, superdoc);
                RegBase.ReInitializeDateRE();
                // The creditor field must exist in the artificial result; otherwise an error is
                // logged and false returned.
                var DocSplitResultField = modBase.tResult_GetField(DocResult, gFieldMapping.CreditorId);
                if (DocSplitResultField == null)
                {
                    modDebug.log_error("CompletePageResult", "Error: Creditor Field " + gFieldMapping.CreditorId + " not found in Result structure");
                    return rslt;
                }

                CreditorSplitField = null;
                // Looks for a split field that already targets the creditor field.
                for (int i = m_DocSplitValues.DocSplitFieldl; i <= m_DocSplitValues.DocSplitFieldu; i++)
                {
                    DocSplitField = m_DocSplitValues[i];
                    if (DocSplitField.TargetField == DocSplitResultField.Name)
                    {
                        CreditorSplitField = DocSplitField;
                        break;
                    }
                }
                // Without one, an optimistic (mode 1), value-compare (type 0) split field on the
                // creditor is appended. It stays in m_DocSplitValues for the following pages until
                // ResetDocSplitFields or Reset.
                if (CreditorSplitField == null)
                {
                    CreditorSplitField = new CDocSplitField { TargetField = DocSplitResultField.Name, DocSplitMode = 1, DocSplitType = 0 };
                    AddDocSplitField(CreditorSplitField);
                    modDebug.log_debug("CompletePageResult", "Creditor added to DocSplitFields");
                }

                // An empty creditor triggers the creditor search. If it is still empty afterwards,
                // Training tries to confirm the anchor by fingerprint with the creditor value
                // remembered from the previous page.
                if (DocSplitResultField.Value.Text.Length == 0)
                    EHFindCreditor(superdoc, DocResult);

                if (DocSplitResultField.Value.Text.Length == 0)
                    Training.ConfirmTrainingAnchorByFingerPrint(CreditorSplitField.LastValue, DocResult, superdoc);

                // The full search field set is copied aside, so that the page run can use a
                // reduced set and the full set can be restored afterwards.
                var tmpSFs = new CDictionary<string, CSearchField>();
                foreach (string key in ContextGlobals.gcSearchFields.Keys)
                {
                    CSearchField sfTmp = ContextGlobals.gcSearchFields[key];
                    tmpSFs.Add(sfTmp.TargetField, sfTmp);
                }

                ContextGlobals.gcSearchFields.Clear();

                // Rebuilds the active set in split-field order with only the search fields that
                // are also split targets. For example, search fields A, B, C with split fields on
                // C and A leave C and A active.
                for (int i = m_DocSplitValues.DocSplitFieldl; i <= m_DocSplitValues.DocSplitFieldu; i++)
                {
                    DocSplitField = m_DocSplitValues[i];
                    foreach (string key in tmpSFs.Keys)
                    {
                        if (DocSplitField.TargetField == key)
                        {
                            if (ContextGlobals.gcSearchFields.ContainsKey(key))
                            {
                                // ein Feld kann mehrfach vorkommen, dann behalten wir erst mal das erste
                                break;
                            }
                            ContextGlobals.gcSearchFields.Add(key, tmpSFs[key]);
                            break;
                        }
                    }
                }

                // Page mode lets CompleteDocResult accept the level 0 superdoc and limits
                // ProcessResult. It is reset after the run and again in the outer catch.
                m_PageMode = true;
                try
                {
                    CompleteDocResult(superdoc, DocResult);
                    m_PageMode = false;

                    // Sheet 0's front is set to null before the fields are copied into the page
                    // result.
                    DocResult.Sheets[0].Front = null;
                    ContextGlobals.CopyFieldsToPageResult(DocResult, PageResult);
                }
                finally
                {
                    // Runs even if CompleteDocResult throws, so the full search field set is
                    // always restored.
                    ContextGlobals.gcSearchFields.Clear();
                    foreach (string key in tmpSFs.Keys)
                    {
                        ContextGlobals.gcSearchFields.Add(key, tmpSFs[key]);
                    }
                    tmpSFs.Clear();
                }

                // Splitting needs a mapped DocSplitId, that region designed for the page, and at
                // least one split field; otherwise an error is logged and false returned after
                // extraction has already run.
                if (m_DocSplitMode != -1)
                {
                    if (gFieldMapping.DocSplitId.Length == 0)
                    {
                        modDebug.log_error("CompletePageResult", "Error: No DocSplit region defined! Document splitting skipped");
                        return rslt;
                    }

                    if (!RegionIsDesigned(DocResult, gFieldMapping.DocSplitId))
                    {
                        modDebug.log_error("CompletePageResult", "Error: DocSplit region " + gFieldMapping.DocSplitId + " not designed in " + PageResult.Name + "! Document splitting skipped");
                        return rslt;
                    }

                    if (m_DocSplitValues.DocSplitFieldu == -1)
                    {
                        modDebug.log_error("CompletePageResult", "Error: No DocSplitFields defined! Document splitting skipped");
                        return rslt;
                    }

                    // A result name different from the one stored on the previous call always
                    // flips DocID, marking a new document.
                    if (m_DocSplitValues.PageName != PageResult.Name)
                    {
                        modDebug.log_debug("CompletePageResult", "Document splitted: Page name " + PageResult.Name + " <> " + m_DocSplitValues.PageName);
                        m_DocSplitValues.DocID = !m_DocSplitValues.DocID;
                    }
                    else
                    {
                        // The first split field that signals a change flips DocID and ends the
                        // loop. An illegal mode or type logs an error and returns false without
                        // writing a document id.
                        for (int i = m_DocSplitValues.DocSplitFieldl; i <= m_DocSplitValues.DocSplitFieldu; i++)
                        {
                            DocSplitField = m_DocSplitValues[i];
                            Field = modBase.tResult_GetField(PageResult, DocSplitField.TargetField);
                            // Pessimistic mode 0: a missing field, or any change, starts a new
                            // document.
                            if (DocSplitField.DocSplitMode == 0)
                            {
                                if (Field == null)
                                {
                                    modDebug.log_debug("CompletePageResult", "Document splitted: Split field " + DocSplitField.TargetField + " missing, mode pessimistic");
                                    m_DocSplitValues.DocID = !m_DocSplitValues.DocID;
                                    break;
                                }
                                // Type 0 compares texts exactly, e.g. "A12" after "A12" keeps the
                                // document and "A13" splits.
                                if (DocSplitField.DocSplitType == 0)
                                {
                                    if (DocSplitField.LastValue != Field.Value.Text)
                                    {
                                        modDebug.log_debug("CompletePageResult", "Document splitted: Value " + Field.Value.Text + " of split field " + DocSplitField.TargetField + " <> " + DocSplitField.LastValue + ", mode pessimistic");
                                        m_DocSplitValues.DocID = !m_DocSplitValues.DocID;
                                        break;
                                    }
                                }
                                else if (DocSplitField.DocSplitType == 1)
                                {
                                    // Type 1 expects consecutive numbers: last value 41 needs 42
                                    // to continue, so 44 or a non-numeric text splits.
                                    if (!Matching.Numeric(DocSplitField.LastValue) || !Matching.Numeric(Field.Value.Text))
                                    {
                                        modDebug.log_debug("CompletePageResult", "Document splitted: Last Value " + DocSplitField.LastValue + " of split field " + DocSplitField.TargetField + " is not numeric, mode pessimistic");
                                        m_DocSplitValues.DocID = !m_DocSplitValues.DocID;
                                        break;
                                    }
                                    else if (modBase.tDblVal(DocSplitField.LastValue) + 1 != modBase.tDblVal(Field.Value.Text))
                                    {
                                        modDebug.log_debug("CompletePageResult", "Document splitted: Value " + Field.Value.Text + " of split field " + DocSplitField.TargetField + " <> " + DocSplitField.LastValue + " + 1, mode pessimistic");
                                        m_DocSplitValues.DocID = !m_DocSplitValues.DocID;
                                        break;
                                    }
                                }
                                else
                                {
                                    modDebug.log_error("CompletePageResult", "Error: Illegal DocSplitType " + DocSplitField.DocSplitType + " for field " + DocSplitField.TargetField + " ! Document splitting skipped");
                                    return rslt;
                                }
                            }
                            else if (DocSplitField.DocSplitMode == 1)
                            {
                                if (Field == null)
                                {
                                    continue;
                                }
                                else if (DocSplitField.DocSplitType == 0)
                                {
                                    if (DocSplitField.LastValue != Field.Value.Text && Field.Value.Text.Length != 0 && DocSplitField.LastValue.Length != 0)
                                    {
                                        modDebug.log_debug("CompletePageResult", "Document splitted: Value " + Field.Value.Text + " of split field " + DocSplitField.TargetField + " <> " + DocSplitField.LastValue + ", mode optimistic");
                                        m_DocSplitValues.DocID = !m_DocSplitValues.DocID;
                                        break;
                                    }
                                }
                                else if (DocSplitField.DocSplitType == 1)
                                {
                                    // A non-empty, non-numeric value splits; a numeric value
                                    // splits only when both sides have text and it is not the last
                                    // value plus 1.
                                    if (!Matching.Numeric(Field.Value.Text) && Field.Value.Text.Length != 0)
                                    {
                                        modDebug.log_debug("CompletePageResult", "Document splitted: Value " + Field.Value.Text + " of split field " + DocSplitField.TargetField + " is not numeric, mode optimistic");
                                        m_DocSplitValues.DocID = !m_DocSplitValues.DocID;
                                        break;
                                    }
                                    else if (Field.Value.Text.Length > 0 && DocSplitField.LastValue.Length > 0)
                                    {
                                        if (modBase.tDblVal(DocSplitField.LastValue) + 1 != modBase.tDblVal(Field.Value.Text))
                                        {
                                            m_DocSplitValues.DocID = !m_DocSplitValues.DocID;
                                            modDebug.log_debug("CompletePageResult", "Document splitted: Value " + Field.Value.Text + " of split field " + DocSplitField.TargetField + " <> " + DocSplitField.LastValue + " + 1, mode optimistic");
                                            break;
                                        }
                                    }
                                }
                                else
                                {
                                    modDebug.log_error("CompletePageResult", "Error: Illegal DocSplitType " + DocSplitField.DocSplitType + " for Field " + DocSplitField.TargetField + " ! Document splitting skipped");
                                    return rslt;
                                }
                            }
                            else
                            {
                                modDebug.log_error("CompletePageResult", "Error: Illegal DocSplitMode " + DocSplitField.DocSplitMode + " for Field " + DocSplitField.TargetField + " ! Document splitting skipped");
                                return rslt;
                            }
                        }
                    }

                    // Remembers values for the next page. Non-empty values are always stored.
                    // Optimistic fields also store empty text and reset to "" when the field is
                    // missing, while pessimistic fields keep their previous value in those cases.
                    for (int i = m_DocSplitValues.DocSplitFieldl; i <= m_DocSplitValues.DocSplitFieldu; i++)
                    {
                        DocSplitField = m_DocSplitValues[i];
                        Field = modBase.tResult_GetField(PageResult, DocSplitField.TargetField);
                        if (Field != null)
                        {
                            if (Field.Value.Text.Length > 0 || DocSplitField.DocSplitMode == 1)
                            {
                                DocSplitField.LastValue = Field.Value.Text;
                            }
                        }
                        else if (DocSplitField.DocSplitMode == 1)
                        {
                            DocSplitField.LastValue = "";
                        }
                    }
                    // The stored page name drives the name comparison on the next call.
                    m_DocSplitValues.PageName = PageResult.Name;

                    // Writes DocID as text ("True" or "False") into the DocSplitId field, creating
                    // the field if needed. Consecutive pages with the same text belong to one
                    // document.
                    Field = modBase.tResult_GetField(PageResult, gFieldMapping.DocSplitId);
                    if (Field == null)
                    {
                        Field = (IField)(PageResult.Regions.Create(gFieldMapping.DocSplitId, Zendelor.DRID.Interop.ERegionType.rtField));
                    }
                    Field.Value.Text = m_DocSplitValues.DocID.ToString();
                }

                rslt = true;
                return rslt;
            }
            catch (Exception ex)
            {
                m_PageMode = false;
                var tmp = ex.StackTrace;
                throw;
            }
        }
        
        /// <summary>
        /// COM entry point forwarding to the typed overload.
        /// </summary>
        public bool CompleteDocResult(object superdoc, object Result)
        {
            try
            {
                return CompleteDocResult((SuperDoc)superdoc, (RID)Result);
            }
            catch (Exception ex)
            {
                var tmp = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Completes a document result: it checks arguments and the classifier, initialises the
        /// environment, date patterns and scan date, checks the mappings, then runs ProcessResult.
        /// It returns false only when no classifier exists.
        /// </summary>
        public bool CompleteDocResult(SuperDoc superdoc, RID Result)
        {
            try
            {
                LogMessage("CompleteDocResult");

                Externals.CheckForValidLicense();
                CheckNormalMode();
                Init(Result);

                if (superdoc == null)
                    throw new ApplicationException("Context requires a valid superdoc parameter");

                // Document level (1) is required unless CompletePageResult has set page mode.
                if (superdoc.Level != 1 && !m_PageMode)
                    throw new ApplicationException("Function can only be performed on document level!");

                if (Result == null)
                    throw new ApplicationException("Context requires a valid result parameter");

                // The classifier check uses the result's name; without one the call logs a warning
                // and returns false.
                if (!ContextGlobals.ExistsClassifierForDocument(Result.Name))
                {
                    modDebug.log_debug2("CompleteDocResult", "Warning: No freetext settings available for this document. Context aborted");
                    return false;
                }

                ContextEnvironment.Init(Result, superdoc);
                RegBase.ReInitializeDateRE();
                ContextGlobals.InitializeScanDate(superdoc);

                modDebug.log_debug("CompleteDocResult", "Batch reference date: " + ContextGlobals.g_ScanDate.ToString());
                // The field and database mapping checks run before ProcessResult, so they happen
                // before any search writes to the result.
                CheckFieldMapping(Result);
                CheckDatabaseMapping();
                ProcessResult(superdoc, Result, false);

                modDebug.log_debug("CompleteDocResult", "Context extraction completed");
                return true;
            }
            catch (Exception ex)
            {
                var tmp = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// COM entry point; casts the field type and forwards.
        /// </summary>
        public IField PeekField(object SuperDoc, int SheetIndex, int x, int y, object FieldType)
        {
            try
            {
                return PeekField((SuperDoc)SuperDoc, SheetIndex, x, y, (ERegionType)FieldType);
            }
            catch (Exception ex)
            {
                var tmp = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Returns the shared "tmp" field of GeneratorRID holding the segment at (x, y), or null
        /// when no segment is there. Float precision is fixed at 2.
        /// </summary>
        public IField PeekField(SuperDoc SuperDoc, int SheetIndex, int x, int y, ERegionType FieldType)
        {
            try
            {
                CheckNormalMode();
                LogMessage("PeekField");
                Externals.CheckForValidLicense();

                IField PeekField = null;
                wPeekField(SuperDoc, SheetIndex, x, y, FieldType, ref PeekField, 2);

                modDebug.log_debug("PeekField", "Done successful");

                return PeekField;
            }
            catch (Exception ex)
            {
                var tmp = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Tries to find all fields to the single field name. Useful if the designed fields are just anchors for searchfields that are defined in code.
        /// </summary>
        /// <param name="Ft"></param>
        /// <param name="PageSD"></param>
        /// <param name="x"></param>
        /// <param name="y"></param>
        /// <param name="FieldName"></param>
        /// <param name="Result"></param>
        /// <returns></returns>
        private List<Finders.IRecoItem> PeekField(Finders.CFreeText Ft, SuperDoc PageSD, int x, int y, string FieldName, RID Result)
        {
            // A CID region template must exist for the field name; otherwise null.
            var regionTemplate = Externals.CIDRegionTemplate(FieldName);
            if (regionTemplate == null)
                return null;

            Finders.RecoItems r = null;

            // SingleRegionFinder searches the designed region of that field in the page free text.
            Finders.SingleRegionFinder rf = new Finders.SingleRegionFinder(Result, Ft);
            r = rf.FindRegion(FieldName, PageSD, Ft);

            if (r == null)
                return null;

            var rslt = new List<Finders.IRecoItem>();

            // Returns a one-item list with the first found item whose box contains the point, or
            // null. An empty list is never returned.
            foreach (Finders.IRecoItem ri in r)
            {
                if (!ri.BoundingBox.Contains(x, y))
                    continue;

                rslt.Add(ri);
                return rslt;
            }

            return null;
        }

        /// <summary>
        /// Tries to find a single RecoItem in the current FreeText by looking up the underlying RegionTemplate
        /// </summary>
        /// <param name="Ft"></param>
        /// <param name="x"></param>
        /// <param name="y"></param>
        /// <param name="FieldName">Name of the RegionTemplate in CIDContext to find the FreeText classifier</param>
        /// <returns></returns>
        private List<Finders.IRecoItem> PeekField(Finders.CFreeText Ft, string Prefix, int Page, int x, int y, string FieldName)
        {
            // Returns the first free text segment at (x, y) as a one-item list. It picks a
            // classifier prefix, switches the free text to that reco alias, falls back to the
            // other aliases of page 0 and restores the original alias before returning.
            var rslt = new List<Finders.IRecoItem>();

            var regionTemplate = Externals.CIDRegionTemplate(FieldName);

            // An explicit Prefix wins; otherwise the global ClassifierPrefix applies unless the
            // region yields its own prefix below.
            var _prefix = string.IsNullOrEmpty(Prefix) ? ClassifierPrefix : Prefix;
            string regionClassifierPrefix = null;

            // Regions handled by the search field helper take that helper's prefix; amount and
            // float regions take the amount finder's prefix, and date regions take the date
            // finder's prefix.
            if (regionTemplate != null && BRAROZO.X4D.Context.Internal.SearchField.IsSearched(regionTemplate))
            {
                regionClassifierPrefix = BRAROZO.X4D.Context.Internal.SearchField.GetClassifierPrefix(regionTemplate);
            }
            else if (regionTemplate != null)
            {
                switch (regionTemplate.RegionType)
                {
                    case ERegionType.rtAmount:
                    case ERegionType.rtFloat:
                        regionClassifierPrefix = Finders.Amounts.RecoPrefix;
                        break;
                    case ERegionType.rtDate:
                        regionClassifierPrefix = Finders.Dates.RecoPrefix;
                        break;
                    case ERegionType.rtField:
                        regionClassifierPrefix = BRAROZO.X4D.Context.Internal.SearchField.GetClassifierPrefix(FieldName);                        
                        // Only when no prefix is set at all is the catalog configuration of the
                        // field consulted, and then the prefix of its first conjunction is used.
                        if(string.IsNullOrEmpty(_prefix))
                        {
                            string FreeTextID;
                            string FieldTrainID;
                            System.Collections.Generic.List<Conjunctions> Conjunctions = new System.Collections.Generic.List<Conjunctions>();
                            System.Collections.Generic.List<string> AdditionalPrefixes = new System.Collections.Generic.List<string>();
                            if (Finders.DBValues.GetCATConfig(FieldName, out FreeTextID, out FieldTrainID, Conjunctions, AdditionalPrefixes))
                                if (Conjunctions != null)
                                    if (Conjunctions.Count > 0)
                                        regionClassifierPrefix = Conjunctions[0].ClassifierPrefix;
                        }
                        break;
                    default:
                        break;
                }
            }

            // The region-derived prefix replaces the global one only when the caller gave no
            // explicit prefix.
            if (!string.IsNullOrEmpty(regionClassifierPrefix) && string.IsNullOrEmpty(Prefix))
                _prefix = regionClassifierPrefix;

            // The alias active before any switch is kept, so the free text can be put back
            // exactly.
            string currentPrefix = Ft.CurrentRecoAlias;
            if (currentPrefix != _prefix)
                Ft.SetRecoFromPrefix(_prefix);

            // Segment lookup uses page index 0 of this free text, which the callers build from one
            // page superdoc.
            var availableSegments = Ft.GetSegments(0, x, y);

            // Nothing under the chosen alias: every other alias of page 0 except the original one
            // is tried until one yields a segment.
            if (availableSegments.Count == 0)
            {
                foreach (string prefix in Ft.Pages[0].GetRecoAliases())
                {
                    if (prefix == currentPrefix)
                        continue;

                    Ft.SetRecoFromPrefix(prefix);

                    availableSegments = Ft.GetSegments(0, x, y);

                    if (availableSegments.Count > 0)
                    {
                        break;
                    }
                }
            }

            // Restores the original alias before returning null, so the caller's free text is left
            // as it was.
            if (availableSegments.Count == 0)
            {
                if (Ft.CurrentRecoAlias != currentPrefix)
                    Ft.SetRecoFromPrefix(currentPrefix);

                return null;
            }
            else
            {
                // Only the first segment is used. Its text fills value, raw and clean text, and
                // line and index are -1.
                var r = availableSegments[0].Value;
                var rect = availableSegments[0].BoundingBox;
                Finders.IRecoItem itm = new Finders.RecoItemClass(r, "", r, Page, -1, -1, true, true, rect, -1, -1);

                rslt.Add(itm);

                if (Ft.CurrentRecoAlias != currentPrefix)
                    Ft.SetRecoFromPrefix(currentPrefix);

                return rslt;
            }
        }

        /// <summary>
        /// Peeks the value at the given position into the active field of the verification.
        /// Designed alternatives are tried first, then the field's region search and at last the plain text of the page.
        /// </summary>
        /// <param name="x"></param>
        /// <param name="y"></param>
        /// <returns></returns>
        public Finders.IRecoItem PeekField(int x, int y)
        {
            // Writes into the active verification field by default.
            return PeekField(x, y, true);
        }

        /// <summary>
        /// Peeks in verification. It uses designed alternatives containing the point, then the
        /// field's region search, then the plain page text. With WriteResult the found value and
        /// box go into the active field.
        /// </summary>
        public Finders.IRecoItem PeekField(int x, int y, bool WriteResult)
        {
            var PageSD = Externals.VerifyCore.CurrentVerifyPageSuperDoc;
            var DocResult = Externals.VerifyCore.CurrentVerifyDocResult;
            var Field = Externals.VerifyCore.CurrentVerifyField;
            
            // With no active field, a cell with a single space is created; if that fails, or there
            // is still no field, the call returns null.
            if (Field == null)
                if (!Externals.VerifyCore.CreateActiveCell(" "))
                    return null;

            Field = Externals.VerifyCore.CurrentVerifyField;
            if (Field == null)
                return null;

            var FTBase = Externals.FreeText.FromSD(PageSD, ContextGlobals.gClassifierPrefix);
            var Ft = new Finders.CFreeText(FTBase);

            // The value is cleared first, so a miss leaves the field empty when writing.
            if (WriteResult)
            {
                Field.Value.Clear();
            }
            
            List<Finders.IRecoItem> Items;

            // The first designed alternative whose box contains the point wins. It is assigned
            // with its sheet reference, and line number and index in line come from the free text.
            if (Field.Alternatives.Count > 0)
            {
                foreach (IValue v in Field.Alternatives)
                {
                    var R = new Rectangle(v.BoundingBox.Left, v.BoundingBox.Top, v.BoundingBox.Width(), v.BoundingBox.Height());
                    if (!R.Contains(x, y))
                        continue;

                    if (WriteResult)
                    {
                        Field.Value.Assign(v);
                        Field.Value.SetSheetRef(v.SheetIndex, (ESheetSide)v.SheetSide);
                        Externals.VerifyCore.UpdateAll();
                    }

                    var LineNr = Ft.LineNumber(v.SheetIndex, R);
                    var IndexInLine = Ft.IndexInLine(v.SheetIndex, LineNr, R);
                    bool Found = true;
                    bool ExactMatch = true;
                    var a = new Finders.RecoItemClass(v.Text, v.Text, v.Text, v.SheetIndex, LineNr, IndexInLine, Found, ExactMatch, R, -1, 0);
                    return a;
                }
            }

            if (PageSD == null)
                return null;

            // Alternatives are cleared only after none of them contained the point, just before
            // the region and text searches.
            if (WriteResult)
                Field.Alternatives.Clear();

            // An empty list is treated like null, so the text search also runs when the region
            // search found nothing.
            Items = PeekField(Ft, PageSD, x, y, Field.Name, DocResult);
            if (Items != null)
                if (Items.Count == 0)
                    Items = null;

            // Wenn hier nichts kommt, wird direkt im Text der Seite gesucht
            if (Items == null)
                Items = PeekField(Ft, null, PageSD.Index, x, y, Field.Name);

            if (Items == null)
                return null;

            if (Items != null)
            {
                // The first item containing the point is written with its box and the sheet of the
                // page superdoc, and the verification view updates that region.
                foreach (var Item in Items)
                {
                    if (!Item.BoundingBox.Contains(x, y))
                        continue;

                    if (WriteResult)
                    {
                        Field.Value.Text = Item.Value;
                        Field.BoundingBox.Top = Item.BoundingBox.Top;
                        Field.BoundingBox.Left = Item.BoundingBox.Left;
                        Field.BoundingBox.Right = Item.BoundingBox.Right;
                        Field.BoundingBox.Bottom = Item.BoundingBox.Bottom;
                        Field.SetSheetRef(PageSD.Index, ESheetSide.ssFront);
                        Externals.VerifyCore.UpdateRegion((Zendelor.DRID.Interop.IRegion)Field);
                    }

                    return Item;
                }
            }

            return null;
        }

        /// <summary>
        /// Text-only peek with the default prefix, writing into the active field.
        /// </summary>
        public Finders.IRecoItem PeekFieldText(int x, int y)
        {
            return PeekFieldText(x, y, true);
        }
        
        /// <summary>
        /// Same as the other overload but lets the caller choose whether the active field is
        /// written.
        /// </summary>
        public Finders.IRecoItem PeekFieldText(int x, int y, bool WriteResult)
        {
            return PeekFieldText(null, x, y, WriteResult);
        }

        /// <summary>
        /// The alternative new simple 'text based' alternative for position. Useful for scenarios where simply a text peek is desired, which disregards trainings, modifications to the FreeText etc.. pp.
        /// Main purpose of the method is to provide fast text based re-peaks during the verification process.
        /// </summary>
        /// <param name="ClassifierPrefix">One of the prefixes (used in the classifierlist), which is active in this document.</param>
        /// <param name="X">Current X position.</param>
        /// <param name="Y">Current Y position.</param>
        /// <param name="WriteResult">States if the Result should be updated. (If there are no designed IValues AND this is true, the designed value will be overwritten). Wont work if the underlying ContextField is trained.</param>
        /// <returns>The reco item at this position or null if nothing is found.</returns>
        public Finders.IRecoItem PeekFieldText(string ClassifierPrefix, int x, int y)
        {
            // Writes into the active field by default.
            return PeekFieldText(ClassifierPrefix, x, y, true);
        }

        /// <summary>
        /// Faster text-only peek: it skips designed alternatives and the region search and goes
        /// straight to the prefix-aware segment lookup.
        /// </summary>
        public Finders.IRecoItem PeekFieldText(string ClassifierPrefix, int x, int y, bool WriteResult)
        {
            var PageSD = Externals.VerifyCore.CurrentVerifyPageSuperDoc;
            var DocResult = Externals.VerifyCore.CurrentVerifyDocResult;
            var Field = Externals.VerifyCore.CurrentVerifyField;

            if (Field == null)
                if (!Externals.VerifyCore.CreateActiveCell(" "))
                    return null;

            Field = Externals.VerifyCore.CurrentVerifyField;
            if (Field == null)
                return null;

            // The value and the alternatives are cleared before the search only when WriteResult
            // is true.
            if (WriteResult)
            {
                // When writing, value and alternatives are cleared even when the page superdoc is
                // missing and the call then returns null.
                Field.Value.Clear();            
                Field.Alternatives.Clear();
            }

            if (PageSD == null)
                return null;

            var FTBase = Externals.FreeText.FromSD(PageSD, ContextGlobals.gClassifierPrefix);
            var Ft = new Finders.CFreeText(FTBase);
            List<Finders.IRecoItem> Items = PeekField(Ft, ClassifierPrefix, PageSD.Index, x, y, Field.Name);

            if (Items == null)
                return null;

            if (Items.Count == 0)
                return null;

            foreach (var Item in Items)
            {
                if (!Item.BoundingBox.Contains(x, y))
                    continue;

                if (WriteResult)
                {
                    Field.Value.Text = Item.Value;
                    Field.BoundingBox.Top = Item.BoundingBox.Top;
                    Field.BoundingBox.Left = Item.BoundingBox.Left;
                    Field.BoundingBox.Right = Item.BoundingBox.Right;
                    Field.BoundingBox.Bottom = Item.BoundingBox.Bottom;
                    // The sheet reference comes from the item's page, which is the page superdoc
                    // index passed in above.
                    Field.SetSheetRef(Item.Page, ESheetSide.ssFront);
                    Externals.VerifyCore.UpdateRegion((Zendelor.DRID.Interop.IRegion)Field);
                }

                return Item;
            }

            return null;
        }

        /// <summary>
        /// COM entry point; casts rectangle and field type and forwards.
        /// </summary>
        public IField PeekArea(object SuperDoc, int SheetIndex, object rect, double coverage, object FieldType, int Precision = 2)
        {
            try
            {
                return PeekArea((SuperDoc)SuperDoc, SheetIndex, (IRect)rect, coverage, (ERegionType)FieldType, Precision);
            }
            catch (Exception ex)
            {
                var tmp = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Collects every segment whose coverage with the rectangle reaches the given threshold
        /// into the shared "tmp" field.
        /// </summary>
        public IField PeekArea(SuperDoc SuperDoc, int SheetIndex, IRect rect, double coverage, ERegionType FieldType, int Precision = 2)
        {
            try
            {
                CheckNormalMode();

                IField PeekField = null;
                wPeekArea(SuperDoc, SheetIndex, rect, coverage, ref PeekField, FieldType, Precision);

                modDebug.log_debug("PeekArea", "Done successful");

                return PeekField;
            }
            catch (Exception ex)
            {
                var tmp = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// COM entry point; casts the reco result, result and search field.
        /// </summary>
        public bool ExtractSearchFieldFromFreetext(object RecoResult, string FreetextID, string Classifier, bool OptimzeReco, object Result, object sf)
        {
            try
            {
                return ExtractSearchFieldFromFreetext((IPages)RecoResult, FreetextID, Classifier, OptimzeReco, (RID)Result, (CSearchField)sf);
            }
            catch (Exception ex)
            {
                var tmp = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// API-mode search on a raw reco result without a superdoc: the pages are converted to free
        /// text, the environment is initialised with the free text id and classifier, and one field
        /// search runs with a null superdoc.
        /// </summary>
        public bool ExtractSearchFieldFromFreetext(IPages RecoResult, string FreetextID, string Classifier, bool OptimzeReco, RID Result, CSearchField sf)
        {
            try
            {
                LogMessage("ExtractSearchField", "Search " + sf.TargetField);
                CheckAPIMode();

                if (RecoResult == null)
                {
                    throw new ApplicationException("Context requires a valid reco result parameter");
                }
                if (Result == null)
                {
                    throw new ApplicationException("Context requires a valid result parameter");
                }
                if (sf == null)
                {
                    throw new ApplicationException("Context requires a valid search field parameter");
                }

                var Ft = new Finders.CFreeText(ConvertTo.FreeText(RecoResult));
                ContextEnvironment.Init(FreetextID, Ft, Result, Classifier);

                var FSearch = new Finders.FieldFinder(ContextEnvironment.EnhancedText);
                // The search writes into the field named by sf.TargetField in Result, and its
                // boolean is returned unchanged.
                var rslt = FSearch.SearchField(null, Result, sf, null, true);

                return rslt;
            }
            catch (Exception ex)
            {
                var tmp = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// COM entry point forwarding to the typed overload.
        /// </summary>
        public bool ExtractSearchField(object superdoc, object Result, object sf)
        {
            try
            {
                return ExtractSearchField((SuperDoc)superdoc, (RID)Result, (CSearchField)sf);
            }
            catch (Exception ex)
            {
                var tmp = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Runs one search field on a document or page result without needing Init or registering
        /// the field. A page result (rtRID) is wrapped in an artificial document result and copied
        /// back afterwards.
        /// </summary>
        public bool ExtractSearchField(SuperDoc superdoc, RID Result, CSearchField sf)
        {
            try
            {
                LogMessage("ExtractSearchField", "Search " + sf.TargetField);

                RID DocResult;
                bool rslt = false;

                Externals.CheckForValidLicense();

                if (superdoc == null)
                    throw new ApplicationException("Context requires a valid superdoc parameter");

                if (Result == null)
                    throw new ApplicationException("Context requires a valid result parameter");

                if (sf == null)
                    throw new ApplicationException("Context requires a valid search field parameter");

                if (Result.RegionType == Zendelor.DRID.Interop.ERegionType.rtRID)
                {
                    // Returns false when no artificial document can be built.
                    DocResult = ContextGlobals.CreateArtificialResultForPage(Result);
                    if (DocResult == null)
                        return rslt;
                }
                else
                    DocResult = Result;

                ContextEnvironment.Init(DocResult, superdoc);
                RegBase.ReInitializeDateRE();
                
                DContextEngine.Finders.FieldFinder FSearch = new DContextEngine.Finders.FieldFinder(ContextEnvironment.EnhancedText);
                rslt = FSearch.SearchField(superdoc, DocResult, sf, null, true);

                // Sheet 0's front is set to null before the page result receives the fields, as in
                // CompletePageResult.
                if (Result.RegionType == Zendelor.DRID.Interop.ERegionType.rtRID)
                {
                    DocResult.Sheets[0].Front = null;
                    ContextGlobals.CopyFieldsToPageResult(DocResult, Result);
                }

                return rslt;
            }
            catch (Exception ex)
            {
                var tmp = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// COM entry point forwarding to the typed overload.
        /// </summary>
        public bool ExtractCreditor(object superdoc, object Result)
        {
            try
            {
                return ExtractCreditor((SuperDoc)superdoc, (RID)Result);
            }
            catch (Exception ex)
            {
                var tmp = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Runs only the creditor search on a document or page result. An exception inside
        /// FindCreditor is logged and gives false instead of propagating.
        /// </summary>
        public bool ExtractCreditor(SuperDoc superdoc, RID Result)
        {
            try
            {
                LogMessage("ExtractCreditor");

                Externals.CheckForValidLicense();
                Init(Result);

                if (superdoc == null)
                    throw new ApplicationException("Context requires a valid superdoc parameter");

                if (Result == null)
                    throw new ApplicationException("Context requires a valid result parameter");

                RID DocResult;

                if (Result.RegionType == Zendelor.DRID.Interop.ERegionType.rtRID)
                {
                    DocResult = ContextGlobals.CreateArtificialResultForPage(Result);
                    if (DocResult == null)
                        return false;
                }
                else
                    DocResult = Result;

                // The date patterns are re-initialised and the mappings checked before the search,
                // as in CompleteDocResult.
                RegBase.ReInitializeDateRE();
                ContextEnvironment.Init(DocResult, superdoc);
                CheckFieldMapping(DocResult);
                CheckDatabaseMapping();
                bool rslt = false;
                try
                {
                    rslt = FindCreditor(superdoc, DocResult);
                }
                catch (Exception Ex)
                {
                    modDebug.log_error("FindCreditor", "Error " + Ex.ToString() + "\r\n" + Ex.StackTrace);
                }

                if (Result.RegionType == Zendelor.DRID.Interop.ERegionType.rtRID)
                {
                    DocResult.Sheets[0].Front = null;
                    ContextGlobals.CopyFieldsToPageResult(DocResult, Result);
                }

                return rslt;
            }
            catch (Exception ex)
            {
                var tmp = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Adds a creditor filter: the named database column must equal the text of the given
        /// result field. The filter is used in the creditor config, the own sales tax id check and
        /// the country lookups, and each of them throws when the field is missing from the result.
        /// </summary>
        public void AddCreditorFilterColumn(string ColumnName, string FieldName)
        {
            try
            {
                Externals.CheckForValidLicense();
                ContextGlobals.gCreditorFilterColumns.Add(ColumnName, FieldName);
                // The cached creditor config is dropped, so the next creditor search rebuilds it
                // with the new filter.
                m_CatCF_cfg = null;
            }
            catch (Exception ex)
            {
                var tmp = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// COM entry point; SheetIndex is passed by reference and unchanged.
        /// </summary>
        public IField ExtractDateFields(object superdoc, object Result, ref int SheetIndex)
        {
            try
            {
                return ExtractDateFields((SuperDoc)superdoc, (RID)Result, ref SheetIndex);
            }
            catch (Exception ex)
            {
                var tmp = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Returns the shared "tmp" field with one alternative per date found in the chosen sheets;
        /// the field value stays empty. SheetIndex -1 covers all sheets of a document result.
        /// </summary>
        public IField ExtractDateFields(SuperDoc superdoc, RID Result, ref int SheetIndex)
        {
            try
            {
                LogMessage("ExtractDateFields");

                Externals.CheckForValidLicense();
                if (superdoc == null)
                    throw new ApplicationException("Context requires a valid superdoc parameter");

                if (Result == null)
                    throw new ApplicationException("Context requires a valid result parameter");

                ContextEnvironment.Init(Result, superdoc);
                IField fDisplay = null;

                // When the weight budget is exhausted, a fresh "tmp" field with the text "#L#" and
                // no alternatives is returned and no weight is added.
                if (FieldWeights.AreUsed)
                {
                    if (superdoc.GetFieldWeights() + FieldWeights.ComplexFinder > FieldWeights.Max)
                    {
                        modDebug.log_debug("ExtractDateFields", "Can't execute date search. Remaining field weight is " + (FieldWeights.Max - superdoc.GetFieldWeights()) + ", needed: " + FieldWeights.ComplexFinder);
                        if (GeneratorRID.Regions.get_ItemExists("tmp"))
                        {
                            GeneratorRID.Regions.Remove("tmp");
                            Externals.ClearGCDummy();
                        }
                        fDisplay = (IField)(GeneratorRID.Regions.Create("tmp", Zendelor.DRID.Interop.ERegionType.rtField));
                        fDisplay.Value.Text = "#L#";

                        return fDisplay;
                    }
                }

                var Dates = new Finders.Dates(ContextEnvironment.EnhancedText.FreeText, Result, RegBase.MonthMapping);
                int sh_begin = 0;
                int sh_end = 0;
                // For a document result the range is all sheets, or just SheetIndex; for any other
                // result it stays 0..0, so only dates on page 0 count.
                if (Result.RegionType == Zendelor.DRID.Interop.ERegionType.rtDocument)
                {
                    sh_end = Result.Sheets.Count - 1;
                    if (SheetIndex != -1) // Add to rows = 1
                    {
                        // A SheetIndex past the last sheet returns null, because the field has not
                        // been created yet.
                        if (SheetIndex > Result.Sheets.Count - 1)
                            return fDisplay;

                        sh_begin = SheetIndex;
                        sh_end = SheetIndex;
                    }
                }

                if (GeneratorRID.Regions.get_ItemExists("tmp"))
                {
                    GeneratorRID.Regions.Remove("tmp");
                    Externals.ClearGCDummy();
                }
                fDisplay = (IField)(GeneratorRID.Regions.Create("tmp", Zendelor.DRID.Interop.ERegionType.rtField));

                int i = 0;
                while (i <= Dates.Count - 1)
                {
                    int Page = Dates[i].Page;
                    if (Page < sh_begin)
                    {
                        i++;
                        continue;
                    }
                    if (Page > sh_end)
                    {
                        i++;
                        continue;
                    }

                    // Each date inside the range becomes an alternative carrying its box and a
                    // front-side sheet reference.
                    var v = fDisplay.Alternatives.Create(-1);
                    v.Text = Dates[i].Value;
                    v.BoundingBox.Bottom = Dates[i].Bottom;
                    v.BoundingBox.Left = Dates[i].Left;
                    v.BoundingBox.Right = Dates[i].Right;
                    v.BoundingBox.Top = Dates[i].Top;
                    v.SetSheetRef(Page, ESheetSide.ssFront);

                    i++;
                }

                // The complex-finder weight is added even when no date was found.
                if (FieldWeights.AreUsed)
                {
                    superdoc.AddFieldWeight(FieldWeights.ComplexFinder);
                    modDebug.log_debug("ExtractDateFields", "Field weight increased to: " + superdoc.GetFieldWeights());
                }

                return fDisplay;
            }
            catch (Exception ex)
            {
                var tmp = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// COM entry point forwarding to the typed overload.
        /// </summary>
        public bool ExtractAddress(object superdoc, object Result)
        {
            try
            {
                return ExtractAddress((SuperDoc)superdoc, (RID)Result);
            }
            catch (Exception ex)
            {
                var tmp = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Runs only the generic address search on a document or page result, wrapping page results
        /// like ExtractSearchField. Unlike ExtractCreditor it lets exceptions reach the caller.
        /// </summary>
        public bool ExtractAddress(SuperDoc superdoc, RID Result)
        {
            try
            {
                LogMessage("ExtractAddress", "Search german addresses");

                Externals.CheckForValidLicense();
                if (superdoc == null)
                    throw new ApplicationException("Context requires a valid superdoc parameter");

                if (Result == null)
                    throw new ApplicationException("Context requires a valid result parameter");

                RID DocResult;
                if (Result.RegionType == Zendelor.DRID.Interop.ERegionType.rtRID)
                {
                    DocResult = ContextGlobals.CreateArtificialResultForPage(Result);
                    if (DocResult == null)
                        return false;
                }
                else
                    DocResult = Result;

                ContextEnvironment.Init(DocResult, superdoc);
                RegBase.ReInitializeDateRE();
                bool rslt = FindAddress(superdoc, DocResult);

                if (Result.RegionType == Zendelor.DRID.Interop.ERegionType.rtRID)
                {
                    DocResult.Sheets[0].Front = null;
                    ContextGlobals.CopyFieldsToPageResult(DocResult, Result);
                }

                return rslt;
            }
            catch (Exception ex)
            {
                var tmp = ex.StackTrace;
                throw;
            }
        }
        
        /// <summary>
        /// COM entry point; no sheet superdoc is passed on.
        /// </summary>
        public string TrainField(object field, bool bregexp, string RelativeField)
        {
            try
            {
                return TrainField((IField)field, bregexp, RelativeField);
            }
            catch (Exception ex)
            {
                var tmp = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Trains a field against the creditor anchor with right alignment. A discount field is
        /// always trained relative to the discount rate field, whatever RelativeField the caller
        /// gave.
        /// </summary>
        public string TrainField(IField field, bool bregexp, string RelativeField, SuperDoc SheetSuperDoc = null)
        {
            Training.Anchor = gFieldMapping.CreditorId;

            if (field.Name == gFieldMapping.PosDiscount)
                RelativeField = gFieldMapping.PosDiscountRate;

            return Training.TrainField(field, bregexp, RelativeField, SheetSuperDoc, Alignments.Right);
        }
        
        /// <summary>
        /// COM entry point; the cast needs an IField.
        /// </summary>
        public void DeleteFieldTraining(object field)
        {
            try
            {
                DeleteFieldTraining((IField)field);
            }
            catch (Exception ex)
            {
                var tmp = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Delegates to Training without setting the anchor first.
        /// </summary>
        public void DeleteFieldTraining(IField field, SuperDoc SheetSuperDoc = null)
        {
            Training.DeleteFieldTraining(field, SheetSuperDoc);
        }
        
        /// <summary>
        /// COM entry point; the cast needs an IField.
        /// </summary>
        public void DeleteFieldTrainings(object field)
        {
            try
            {
                DeleteFieldTrainings((IField)field);
            }
            catch (Exception ex)
            {
                var tmp = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Delegates to Training, which removes the field's trainings.
        /// </summary>
        public void DeleteFieldTrainings(IField field)
        {
            Training.DeleteFieldTrainings(field);
        }

        /// <summary>
        /// COM entry point; strict1 defaults to false.
        /// </summary>
        public string IsFieldTrained(object field, bool strict1 = false)
        {
            try
            {
                return IsFieldTrained((IField)field, strict1);
            }
            catch (Exception ex)
            {
                var tmp = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Sets the anchor to the creditor field and returns Training's text; ProcessResult treats
        /// a non-empty text as trained.
        /// </summary>
        public string IsFieldTrained(IField field, bool strict1 = false, SuperDoc SheetSuperDoc = null)
        {
            Training.Anchor = gFieldMapping.CreditorId;
            return Training.IsFieldTrained(field, strict1, SheetSuperDoc);
        }

        /// <summary>
        /// Non-strict check by field name and creditor id.
        /// </summary>
        public bool ExistsFieldTrainingForCreditor(string fieldName, string CreditorId)
        {
            return ExistsFieldTrainingForCreditor(fieldName, CreditorId, false);
        }

        /// <summary>
        /// Unlike IsFieldTrained this does not set Training.Anchor first.
        /// </summary>
        public bool ExistsFieldTrainingForCreditor(string fieldName, string CreditorId, bool strict1)
        {
            return Training.IsFieldTrained(fieldName, CreditorId, strict1);
        }
        #endregion

        #region private methods
        /// <summary>
        /// Runs the searches on one result. Without ReloadTraining it does creditor, address,
        /// matching, date and custom fields first. It always builds a table finder, then, outside
        /// reload, footer and table custom search, and outside page mode it ends with the training
        /// reload. It always returns true.
        /// </summary>
        private bool ProcessResult(SuperDoc SuperDoc, RID Result, bool ReloadTraining)
        {
            if (!ReloadTraining)
            {
                // In document mode, parent superdocs are followed until level 1 or higher, so the
                // searches see the document superdoc; page mode keeps the page superdoc.
                if (!m_PageMode)
                    while (SuperDoc.Level < 1)
                        SuperDoc = SuperDoc.Parent;

                ContextEnvironment.Init(Result, SuperDoc);
                string fld = null;
                modDebug.log_debug("ProcessResult", "Start Context module");
                // Cleared here and decided again in the table block below.
                ContextGlobals.gSuperTableInResult = false;

                // The creditor search runs when the creditor output exists and is empty and not
                // designed, or when debug bit 16 is set.
                if (m_CreditorSearchMode > -1)
                {
                    IField RCreditor = (IField)modBase.GetOutputRegion(Result, gFieldMapping.CreditorId);
                    if (RCreditor != null)
                    {
                        if (RCreditor.Value.Text.Length == 0 && !RegionIsDesigned(Result, RCreditor.Name) || (modDebug.gDebug & 16) == 16) // Feld RID vorhanden aber nicht designed?
                        {
                            modDebug.log_debug("ProcessResult", "### Starting creditor search ###");
                            EHFindCreditor(SuperDoc, Result);
                        }
                        else
                        {
                            modDebug.log_debug("ProcessResult", "Creditor field filled ==> Creditor search skipped");
                        }
                    }
                }

                // The generic address search and the mapping-based address matching run only
                // outside page mode.
                if (m_AddressSearchMode > -1 && !m_PageMode) // neue Suche nach Adressen auf Basis des neuen IDHUB-Adress-Template
                {
                    modDebug.log_debug("ProcessResult", "### Starting generic german address search ###");
                    EHFindAddress(SuperDoc, Result);
                }
                if (ContextGlobals.gAddressMatching.Count > 0 && !m_PageMode) // alte Suche nach Adressen auf Basis der OutputTABLE / Liste aus Mappingdatei
                {
                    foreach (string amKey in ContextGlobals.gAddressMatching.Keys)
                    {
                        CAddressMatching am = ContextGlobals.gAddressMatching[amKey];
                        // CheckAddressMatching is called outside the exception-logging wrappers,
                        // so an invalid matching throws out of ProcessResult and stops the
                        // remaining searches.
                        if (CheckAddressMatching(am))
                        {
                            EHAddressMatching(SuperDoc, Result, am);
                        }
                    }
                }

                // The date search is skipped when training is active and a date training exists
                // for the document's training id; otherwise it runs on an empty, undesigned date
                // field or under debug bit 16.
                IField RDate = (IField)modBase.GetOutputRegion(Result, gFieldMapping.DocumentDate);
                if (RDate != null)
                {
                    bool bTrained = false;

                    IField RCreditor = (IField)modBase.GetOutputRegion(Result, gFieldMapping.CreditorId);
                    if (RCreditor != null)
                    {
                        if (Training.IsActive)
                        {
                            fld = Training.GetTrainingId(SuperDoc, Result);
                            if (fld.Length > 0)
                            {
                                bTrained = ExistsFieldTrainingForCreditor(gFieldMapping.DocumentDate, fld);
                            }
                        }
                    }

                    if (!bTrained)
                    {
                        modDebug.log_debug("ProcessResult", "### Starting date search ###");
                        if ((RDate.Value.Text.Length == 0 && !RegionIsDesigned(Result, RDate.Name)) || (modDebug.gDebug & 16) == 16)
                        {
                            EHGenerateDate(SuperDoc, Result);
                        }
                        else
                        {
                            modDebug.log_debug("ProcessResult", "Date field filled ==> Date search skipped");
                        }
                    }
                }

                // Designed fields are always skipped, even under bit 16. An empty field, or bit
                // 16, runs the search, and a missing target region only logs an error.
                if (ContextGlobals.gcSearchFields.Count > 0)
                {
                    modDebug.log_debug("ProcessResult", "### Starting field search ###");

                    foreach (string sfKey in ContextGlobals.gcSearchFields.Keys)
                    {
                        CSearchField sf = ContextGlobals.gcSearchFields[sfKey];

                        if (Result.Regions.get_ItemExists(sf.TargetField))
                        {
                            IField F = (IField)Result.Regions.get_Item(sf.TargetField);
                            if (RegionIsDesigned(Result, F.Name))
                            {
                                modDebug.log_debug("ProcessResult", "Field " + F.Name + " designed ==> Custom search skipped");
                            }
                            else if (F.Value.Text.Length == 0 || (modDebug.gDebug & 16) == 16)
                            {
                                EHSearchField(SuperDoc, Result, sf);
                            }
                            else
                            {
                                modDebug.log_debug("ProcessResult", "Field " + F.Name + " filled ==> Custom search skipped");
                            }
                        }
                        else
                        {
                            modDebug.log_error("ProcessResult", "Error: CustomSearch-Region " + sf.TargetField + " does not exist!");
                        }
                    }
                }
            }

            // Marks the table finder as licensed before one is created.
            Finders.TableFinder.LicensedInternaly = true;

            // With the property limited to -1..4, every reachable mode creates a finder here.
            switch (m_TableSearchMode)
            {
                case -1:
                    pTablefinder = new DContextEngine.SolutionSupport.Invoices.DisabledTableFinder();
                    break;
                case 0:
                case 4:
                    pTablefinder = new DContextEngine.SolutionSupport.Invoices.InvoiceTableFinder(SuperDoc, Result, ContextEnvironment.EnhancedText, m_MatchRefLineQuality, gFieldMapping, m_TableSearchMode);
                    break;
                case 1:
                    pTablefinder = new DContextEngine.SolutionSupport.Invoices.TableFinderXT(SuperDoc, Result, ContextEnvironment.EnhancedText, m_MatchRefLineQuality, gFieldMapping);
                    break;
                // Advanced train mode
                case 2:
                    pTablefinder = new DContextEngine.SolutionSupport.Invoices.TableFinderAT(SuperDoc, Result, ContextEnvironment.EnhancedText, m_MatchRefLineQuality, gFieldMapping);
                    break;
                // POs from footer finder
                case 3:
                    pTablefinder = new DContextEngine.SolutionSupport.Invoices.DisabledTableFinder();
                    break;
                default:
                    pTablefinder = null;
                    break;
            }

            // The stored ForceCompleteCheck setting is copied into each new finder.
            pTablefinder.ForceCompleteCheck = TableForceCompleteCheck;

            bool bDoTableSearch = false;
            // The table work runs only when table search is enabled and not in page mode.
            if (m_TableSearchMode > -1 && !m_PageMode)
            {
                // A reload clears the rows unless the table is designed, so reload mode always
                // goes on to a fresh search below.
                if (ReloadTraining)
                    if (!RegionIsDesigned(Result, gFieldMapping.TableOfPositionData))
                        pTablefinder.ClearRows();
                
                // A non-empty, undesigned table outside reload and mode 2 is kept as it is: it is
                // flagged as super table and not searched again. Mode 2 and reload never count as
                // already filled.
                if (!pTablefinder.IsEmpty && !RegionIsDesigned(Result, gFieldMapping.TableOfPositionData) && !ReloadTraining && m_TableSearchMode != 2) // SinglePageFix
                {
                    // Container table existiert, bereits ausgewertet, kommt aus Einzelseite, wird jetzt page-weise verarbeitet
                    ContextGlobals.gSuperTableInResult = true;
                    bDoTableSearch = false;
                }
                else
                {
                    ContextGlobals.gSuperTableInResult = false; // Nix Container-table, page-wise Verfahren ist auf jeden Fall richtig
                    if (RegionIsDesigned(Result, gFieldMapping.TableOfPositionData))
                    {
                        bDoTableSearch = false;
                        modDebug.log_debug("ProcessResult", "Table designed ==> Table search skipped");
                    }
                    else if (!pTablefinder.IsEmpty && !ReloadTraining && m_TableSearchMode != 2)
                    {
                        bDoTableSearch = false;
                        modDebug.log_debug("ProcessResult", "Table filled ==> Table search skipped");
                    }
                    else // Alles was vorher stand, geloescht, Table-search on the top
                    {
                        bDoTableSearch = true;

                        // Mode 2 keeps its existing rows; every other mode clears them before the
                        // search.
                        if(m_TableSearchMode != 2)
                            pTablefinder.ClearRows();

                        modDebug.log_debug("ProcessResult", "### Starting table search ###");
                        // Search pipeline: find rows, drop invalid lines, strip footer lines the
                        // simple way when footer search is off, compute price units, remove
                        // overlapping lines, format prices per output mode, then write the rows to
                        // the result.
                        pTablefinder.DoSearch();
                        pTablefinder.RemoveInvalidLinesFromTable(m_TableSearchMode);

                        if (Finders.Footer.SearchMode == -1)
                            (pTablefinder).RemoveFooterLinesFromTable_Simple();

                        pTablefinder.CalculatePosPriceUnit();
                        pTablefinder.RemoveOverlappingLinesFromTable(m_TableSearchMode, gFieldMapping.PosPricingUnit);

                        if (ContextGlobals.gPosPriceOutputMode == 2) // Raw
                        {
                            pTablefinder.RawFormatPrices();
                        }
                        else if (ContextGlobals.gPosPriceOutputMode == 0 && gDecimalActive)
                        {
                            pTablefinder.FormatSinglePrices();
                        }
                        pTablefinder.AddRowsToTarget(m_TableSearchMode);
                    }
                }
            }
            // Footer search, like the table custom search, is skipped in reload mode.
            if (!ReloadTraining)
            {
                if (Finders.Footer.SearchMode > -1 && !m_PageMode)
                {
                    string[] FooterFields = { gFieldMapping.NetAmount1, gFieldMapping.TaxAmount1, gFieldMapping.NetAmount2, gFieldMapping.TaxAmount2, gFieldMapping.NetAmount3, gFieldMapping.TaxAmount3, gFieldMapping.GrossAmount, gFieldMapping.ValueOfGoods, gFieldMapping.Discount, gFieldMapping.ExtraCharges1, gFieldMapping.ExtraCharges2, gFieldMapping.ExtraCharges3 };

                    bool FooterAlreadyFilled = false;
                    bool RemoveFooterRows = false;
                    
                    bool bFooterFieldTrained = false;
                    // The first footer field with text or a design sets FooterAlreadyFilled,
                    // unless bit 16 is set. An empty undesigned field that is trained for the
                    // training id sets both flags, and the footer is then left alone entirely.
                    foreach (string ffd in FooterFields)
                    {
                        if (Result.Regions.get_ItemExists(ffd))
                        {
                            if ((((IField)Result.Regions.get_Item(ffd)).Value.Text.Length > 0 || RegionIsDesigned(Result, ffd)) && (modDebug.gDebug & 16) != 16)
                            {
                                FooterAlreadyFilled = true;
                                break;
                            }
                            else
                            {
                                var CreditorId = Training.GetTrainingId(SuperDoc, Result);
                                if(Training.IsFieldTrained(ffd, CreditorId))
                                {
                                    FooterAlreadyFilled = true;
                                    bFooterFieldTrained = true;
                                    break;
                                }
                            }
                        }
                    }

                    if (!bFooterFieldTrained)
                    {
                        if (!FooterAlreadyFilled || (modDebug.gDebug & 16) == 16)
                        {
                            modDebug.log_debug("ProcessResult", "### Starting footer search ###");
                            EHFindFooter(SuperDoc, Result);
                        }
                        else
                            modDebug.log_debug("ProcessResult", "Footer fields filled ==> Footer search skipped");

                        // Footer lines are removed from the table only when the table search ran
                        // in this call and no super table is present.
                        if (m_TableSearchMode > -1 && !m_PageMode && !ContextGlobals.gSuperTableInResult && bDoTableSearch)  // Nur wenn ich im Lauf Positionen gefunden habe
                            RemoveFooterRows = pTablefinder.RemoveFooterLinesFromTable();

                        // If rows were removed and the footer was not prefilled, all footer fields
                        // are emptied and the footer search runs a second time.
                        if ((!FooterAlreadyFilled || (modDebug.gDebug & 16) == 16) && RemoveFooterRows)
                        {
                            foreach (string ffd in FooterFields)
                            {
                                if (Result.Regions.get_ItemExists(ffd))
                                {
                                    ((IField)Result.Regions.get_Item(ffd)).Value.Text = "";
                                }
                            }
                            modDebug.log_debug("ProcessResult", "### Starting footer search ###");
                            EHFindFooter(SuperDoc, Result);
                        }
                    }
                }


                // Without a line-item license all rows are cleared, after the footer search has
                // already run.
                if (!Externals.LicensedLineItems)
                {
                    modDebug.log_debug("ProcessResult", "Lineitems are not licensed -> deleting all table rows");
                    pTablefinder.ClearRows();
                }

                // The table custom search skips a column that is designed, absent, in a table
                // without rows, or trained in its first row; otherwise it clears the column and
                // searches it.
                if (ContextGlobals.gcTableSearchFields.Count > 0 && !m_PageMode && !ContextGlobals.gSuperTableInResult)
                {
                    ITable TOfPD = (ITable)modBase.GetOutputRegion(Result, gFieldMapping.TableOfPositionData);
                    if (pTablefinder.HasTable)
                    {
                        modDebug.log_debug("ProcessResult", "### Starting custom search in table ###");
                        foreach (string sfKey in ContextGlobals.gcTableSearchFields.Keys)
                        {
                            CSearchField sf = ContextGlobals.gcTableSearchFields[sfKey];

                            if (TableRegionIsDesigned(Result, gFieldMapping.TableOfPositionData, sf.TargetField))
                            {
                                modDebug.log_debug("ProcessResult", "Table field " + sf.TargetField + " designed ==> Custom search skipped");
                            }
                            else if (!TOfPD.Columns.get_ItemExists(sfKey))
                            {
                                modDebug.log_debug("ProcessResult", "Table field " + sf.TargetField + " does not exist ==> Custom search skipped");
                            }
                            else if (TOfPD.Rows.Count < 1)
                            {
                                modDebug.log_debug("ProcessResult", "Table " + TOfPD.Name + " contains not rows ==> Custom search skipped");
                            }
                            else if (Training.IsFieldTrained((IField)TOfPD.Rows[0].Regions.get_Item(sf.TargetField), false, SuperDoc).Length > 0)
                            {
                                modDebug.log_debug("ProcessResult", "Table field " + sf.TargetField + " is trained ==> Custom search skipped");
                            }
                            else
                            {
                                pTablefinder.ClearColumn(sf.TargetField);
                                EHSearchFieldinTable(SuperDoc, Result, sf);
                            }
                        }
                    }
                }
            }

            // Outside page mode the trainings of the creditor anchor are reloaded last, so they
            // come after all search results.
            if (!m_PageMode)
            {
                Training.ReloadTrainings(SuperDoc, Result, gFieldMapping.CreditorId);
            }

            modDebug.log_debug("ProcessResult", "End of context module");

            return true;
        }

        /// <summary>
        /// Each EH wrapper below logs an exception with its stack trace and returns normally, so
        /// one failing search does not stop the later steps of ProcessResult.
        /// </summary>
        private void EHFindCreditor(SuperDoc SuperDoc, RID Result)
        {
            try
            {
                FindCreditor(SuperDoc, Result);
            }
            catch (Exception Ex)
            {
                modDebug.log_error("FindCreditor", "Error " + Ex.ToString() + "\r\n" + Ex.StackTrace);
            }
        }

        /// <summary>
        /// Logging wrapper for FindAddress; the boolean result is dropped.
        /// </summary>
        private void EHFindAddress(SuperDoc SuperDoc, RID Result)
        {
            try
            {
                FindAddress(SuperDoc, Result);
            }
            catch (Exception Ex)
            {
                modDebug.log_error("FindAddress", "Error " + Ex.ToString() + "\r\n" + Ex.StackTrace);
            }
        }

        /// <summary>
        /// Logging wrapper for one address matching.
        /// </summary>
        private void EHAddressMatching(SuperDoc SuperDoc, RID Result, CAddressMatching am)
        {
            try
            {
                AddressMatching(SuperDoc, Result, am);
            }
            catch (Exception Ex)
            {
                modDebug.log_error("AdressMatching", "Error " + Ex.ToString() + "\r\n" + Ex.StackTrace);
            }
        }
        
        /// <summary>
        /// Runs the date finder on the environment's free text with the month mapping, logging
        /// failures.
        /// </summary>
        private void EHGenerateDate(SuperDoc SuperDoc, RID Result)
        {
            try
            {
                Finders.DateFinder.GenerateDate(SuperDoc, ContextEnvironment.EnhancedText.FreeText, Result, RegBase.MonthMapping);
            }
            catch (Exception Ex)
            {
                modDebug.log_error("modDateExtraction.GenerateDate", "Error " + Ex.ToString() + "\r\n" + Ex.StackTrace);
            }
        }

        /// <summary>
        /// Runs one search field with a new FieldFinder over the enhanced text, logging failures.
        /// </summary>
        private void EHSearchField(SuperDoc SuperDoc, RID Result, CSearchField sf)
        {
            try
            {
                DContextEngine.Finders.FieldFinder FSearch = new DContextEngine.Finders.FieldFinder(ContextEnvironment.EnhancedText);
                FSearch.SearchField(SuperDoc, Result, sf, null, true);
            }
            catch (Exception Ex)
            {
                modDebug.log_error("SearchField", "Error " + Ex.ToString() + "\r\n" + Ex.StackTrace);
            }
        }

        /// <summary>
        /// Runs one search field inside the position table, logging failures.
        /// </summary>
        private void EHSearchFieldinTable(SuperDoc SuperDoc, RID Result, CSearchField sf)
        {
            try
            {
                DContextEngine.Finders.FieldFinder FSearch = new DContextEngine.Finders.FieldFinder(ContextEnvironment.EnhancedText);
                FSearch.SearchFieldInTable(SuperDoc, Result, sf);
            }
            catch (Exception Ex)
            {
                modDebug.log_error("SearchFieldInTable", "Error " + Ex.ToString() + "\r\n" + Ex.StackTrace);
            }
        }

        /// <summary>
        /// Logging wrapper for FindFooter.
        /// </summary>
        private void EHFindFooter(SuperDoc SuperDoc, RID Result)
        {
            try
            {
                FindFooter(SuperDoc, Result);
            }
            catch (Exception Ex)
            {
                modDebug.log_error("FindFooter", "Error " + Ex.ToString() 
                    + "\r\n" + Ex.StackTrace);
            }
        }

        /// <summary>
        /// Builds the config graph for the creditor process and caches it. With filter columns it
        /// is rebuilt on every call because the filter values come from the current document;
        /// otherwise the cached graph only gets the current company code.
        /// </summary>
        private DGraph Creditor_GetConfig(RID result)
        {
            try
            {
                DGraph cfg = null;

                if (m_CatCF_cfg == null || ContextGlobals.gCreditorFilterColumns.Count > 0)
                {
                    cfg = new DGraph();
                    DNode n;

                    // CompanyCode takes the text of the mapped company code field when it is
                    // non-empty, otherwise an empty string.
                    n = cfg.CreateDescendant("/CompanyCode");
                    n.SetValueString("");
                    IField RCompanyCode = null;

                    if (result.Regions.get_ItemExists(gFieldMapping.CompanyCode))
                        RCompanyCode = (IField)result.Regions.get_Item(gFieldMapping.CompanyCode);

                    if (RCompanyCode != null)
                        if (RCompanyCode.Value != null)
                        {
                            var v = RCompanyCode.Value.Text;
                            if (v != null)
                                if (v.Length > 0)
                                    n.SetValueString(v);
                        }

                    // Classifier name and alias come from the global prefix; MAXTRAILINGZEROS is
                    // fixed at "0".
                    n = cfg.CreateDescendant("/RECONAME");
                    n.SetValueString(Externals.GetClassifierFromPrefix(ContextGlobals.gClassifierPrefix));

                    n = cfg.CreateDescendant("/RECOALIAS");
                    n.SetValueString(ContextGlobals.gClassifierPrefix);

                    n = cfg.CreateDescendant("/MAXTRAILINGZEROS");
                    n.SetValueString("0");

                    n = cfg.CreateDescendant("/VARIABLEBLZLENGTH");
                    if (m_bCreditorVariableBankAccountLength)
                    {
                        n.SetValueString("1");
                    }
                    else
                    {
                        n.SetValueString("0");
                    }

                    // The bank section maps the creditor table, id, bank number, account number,
                    // country and company code columns.
                    n = cfg.CreateDescendant("/TABLES/BANK/TAB_NAME");
                    n.SetValueString(ContextGlobals.gDatabaseMapping.CreditorData.Name);

                    n = cfg.CreateDescendant("/TABLES/BANK/COL_LIEFID");
                    n.SetValueString(ContextGlobals.gDatabaseMapping.CreditorData.ColumnId);

                    n = cfg.CreateDescendant("/TABLES/BANK/COL_BLZ");
                    n.SetValueString(ContextGlobals.gDatabaseMapping.CreditorData.ColumnBankNumber);

                    n = cfg.CreateDescendant("/TABLES/BANK/COL_KTO");
                    n.SetValueString(ContextGlobals.gDatabaseMapping.CreditorData.ColumnAccountNumber);

                    n = cfg.CreateDescendant("TABLES/BANK/COL_COUNTRYCODE");
                    n.SetValueString(ContextGlobals.gDatabaseMapping.CreditorData.ColumnCountryCode);

                    n = cfg.CreateDescendant("TABLES/BANK/COL_COMPANYCODE");
                    n.SetValueString(ContextGlobals.gDatabaseMapping.CreditorData.ColumnCompanyCode);

                    // The IBAN, sales tax id and tax number sections get real names only when the
                    // column is mapped and exists in the database; otherwise their entries are
                    // empty strings.
                    if (ContextGlobals.gDatabaseMapping.CreditorData.ColumnIBAN.Length > 0 && Finders.CatDB4Context.ColumnExists(ContextGlobals.gDatabaseMapping.CreditorData.Name, ContextGlobals.gDatabaseMapping.CreditorData.ColumnIBAN))
                    {
                        n = cfg.CreateDescendant("/TABLES/IBAN/TAB_NAME");
                        n.SetValueString(ContextGlobals.gDatabaseMapping.CreditorData.Name);

                        n = cfg.CreateDescendant("/TABLES/IBAN/COL_LIEFID");
                        n.SetValueString(ContextGlobals.gDatabaseMapping.CreditorData.ColumnId);

                        n = cfg.CreateDescendant("/TABLES/IBAN/COL_IBAN");
                        n.SetValueString(ContextGlobals.gDatabaseMapping.CreditorData.ColumnIBAN);
                    }
                    else
                    {
                        n = cfg.CreateDescendant("/TABLES/IBAN/TAB_NAME");
                        n.SetValueString("");

                        n = cfg.CreateDescendant("/TABLES/IBAN/COL_LIEFID");
                        n.SetValueString("");

                        n = cfg.CreateDescendant("/TABLES/IBAN/COL_IBAN");
                        n.SetValueString("");
                    }

                    if (ContextGlobals.gDatabaseMapping.CreditorData.ColumnSalesTaxId.Length > 0 && Finders.CatDB4Context.ColumnExists(ContextGlobals.gDatabaseMapping.CreditorData.Name, ContextGlobals.gDatabaseMapping.CreditorData.ColumnSalesTaxId))
                    {
                        n = cfg.CreateDescendant("/TABLES/USTID/TAB_NAME");
                        n.SetValueString(ContextGlobals.gDatabaseMapping.CreditorData.Name);

                        n = cfg.CreateDescendant("/TABLES/USTID/COL_LIEFID");
                        n.SetValueString(ContextGlobals.gDatabaseMapping.CreditorData.ColumnId);

                        n = cfg.CreateDescendant("/TABLES/USTID/COL_USTID");
                        n.SetValueString(ContextGlobals.gDatabaseMapping.CreditorData.ColumnSalesTaxId);
                    }
                    else
                    {
                        n = cfg.CreateDescendant("/TABLES/USTID/TAB_NAME");
                        n.SetValueString("");

                        n = cfg.CreateDescendant("/TABLES/USTID/COL_LIEFID");
                        n.SetValueString("");

                        n = cfg.CreateDescendant("/TABLES/USTID/COL_USTID");
                        n.SetValueString("");
                    }

                    if (ContextGlobals.gDatabaseMapping.CreditorData.ColumnTaxId.Length > 0 && Finders.CatDB4Context.ColumnExists(ContextGlobals.gDatabaseMapping.CreditorData.Name, ContextGlobals.gDatabaseMapping.CreditorData.ColumnTaxId))
                    {
                        n = cfg.CreateDescendant("/TABLES/STNR/TAB_NAME");
                        n.SetValueString(ContextGlobals.gDatabaseMapping.CreditorData.Name);

                        n = cfg.CreateDescendant("/TABLES/STNR/COL_LIEFID");
                        n.SetValueString(ContextGlobals.gDatabaseMapping.CreditorData.ColumnId);

                        n = cfg.CreateDescendant("/TABLES/STNR/COL_STNR");
                        n.SetValueString(ContextGlobals.gDatabaseMapping.CreditorData.ColumnTaxId);
                    }
                    else
                    {
                        n = cfg.CreateDescendant("/TABLES/STNR/TAB_NAME");
                        n.SetValueString("");

                        n = cfg.CreateDescendant("/TABLES/STNR/COL_LIEFID");
                        n.SetValueString("");

                        n = cfg.CreateDescendant("/TABLES/STNR/COL_STNR");
                        n.SetValueString("");
                    }

                    // Each filter column adds a FILTERCOLUMN node with the column name and the
                    // current field text. A missing field throws and aborts the creditor search.
                    foreach (string ck in ContextGlobals.gCreditorFilterColumns.Keys)
                    {
                        n = cfg.CreateDescendant("/TABLES/BANK/FILTERCOLUMN");
                        var n2 = n.CreateDescendant("COLUMN");
                        n2.SetValueString(ck);
                        n2 = n.CreateDescendant("VALUE");

                        if (!result.Regions.get_ItemExists(ContextGlobals.gCreditorFilterColumns[ck]))
                        {
                            throw new ApplicationException("Creditor filter field " + ContextGlobals.gCreditorFilterColumns[ck] + " does not exist!");
                        }
                        else
                        {
                            var f = (IField)result.Regions.get_Item(ContextGlobals.gCreditorFilterColumns[ck]);
                            var s = f.Value.Text;
                            n2.SetValueString(s);
                        }
                    }
                    // The new graph becomes the cache.
                    m_CatCF_cfg = cfg;
                }
                else
                {
                    // In the cached path the company code is written only when the field has text,
                    // so an empty field leaves the previous document's code in place.
                    IField RCompanyCode = null;
                    if (result.Regions.get_ItemExists(gFieldMapping.CompanyCode))
                        RCompanyCode = (IField)result.Regions.get_Item(gFieldMapping.CompanyCode);
                    if (RCompanyCode != null)
                        if (RCompanyCode.Value != null)
                        {
                            var v = RCompanyCode.Value.Text;
                            if (v != null)
                                if (v.Length > 0)
                                {
                                    var n = m_CatCF_cfg.GetDescendant("CompanyCode");
                                    n.SetValueString(v);
                                }
                        }
                }
                return m_CatCF_cfg;
            }
            catch (Exception ex)
            {
                var tmp = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Finds creditor candidates through the external creditor process. It merges rows that
        /// share a raw id, drops candidates whose tax id is one of the own ids, and picks a
        /// creditor. It then writes alternatives and values to the creditor and evidence fields.
        /// </summary>
        private bool FindCreditor(SuperDoc SuperDoc, RID Result)
        {
            try
            {
                // When the weight budget is exhausted, the creditor field is cleared and set to
                // "#L#", and false is returned.
                if (FieldWeights.AreUsed)
                {
                    if (SuperDoc.GetFieldWeights() + FieldWeights.ComplexFinder > FieldWeights.Max)
                    {
                        modDebug.log_debug("wFindCreditor", "Can't execute creditor search. Remaining field weight is " + (FieldWeights.Max - SuperDoc.GetFieldWeights()) + ", needed: " + FieldWeights.ComplexFinder);
                        IField rcred = (IField)modBase.GetOutputRegion(Result, gFieldMapping.CreditorId);
                        rcred.Clear();
                        rcred.Value.Text = "#L#";
                        return false;
                    }
                }

                var FreetextCfg = Creditor_GetConfig(Result);
                if (FreetextCfg == null)
                {
                    modDebug.log_error("wFindCreditor", "Could not create creditor configuration");
                    return false;
                }

                // The external process returns a result whose CREDITOR table holds one row per
                // piece of evidence.
                var creditors = Externals.Process.Creditor(Result, FreetextCfg, ContextEnvironment.EnhancedText.FreeText);
                if (creditors == null)
                {
                    modDebug.log_error("wFindCreditor", "DContext.Creditor.ProcessFreetext did not return results");
                    return false;
                }

                // Each row lists one evidence type: the raw id field first, then its value fields.
                string[][] Fields = new[]{
                    new[]{"BANK_RAWID", "BANK_BLZ", "BANK_KTO"},
                    new[]{"IBAN_RAWID", "IBAN_IBAN"},
                    new[]{"USTID_RAWID", "USTID_USTID"},
                    new[]{"STNR_RAWID", "STNR_STNR"}
                };

                // Gives the candidate array slot for each value field, e.g. BANK_BLZ goes to slot
                // 2 and BANK_KTO to slot 3.
                int[][] ColMapCreditors = new[]{
                    // creditor, BANK_BLZ, BANK_KTO
                    new[]{2, 3},
                    // creditor, IBAN
                    new[]{4},
                    // creditor, USTID
                    new[]{5},
                    // creditor, STNR
                    new[]{6}
                };

                // Output field for candidate slots 2 to 6, aligned with the log names below.
                string[] FieldMap = new[]{
                    gFieldMapping.CreditorBankNumber, gFieldMapping.CreditorAccountNumber, gFieldMapping.CreditorIBAN, gFieldMapping.CreditorSalesTaxId, gFieldMapping.CreditorTaxId
                };

                string[] FieldNames = new[]{ "BLZ", "KTO", "IBAN", "UID", "STNR" };

                ContextEnvironment.EnhancedText.InitSegmentMergeWidth(0);

                if(!creditors.Regions.get_ItemExists("CREDITOR"))
                {
                    modDebug.log_error("wFindCreditor", "DContext.Creditor.ProcessFreetext returned an empty result (w/o table)");
                    return false;
                }

                var Candidates = new CDictionary<string, object[]>();
                var RCandidates = (ITable)(creditors.Regions.get_Item("CREDITOR"));
                if (RCandidates.Rows.Count == 0)
                    return false;

                // Rows with a non-numeric or non-positive SCORE are skipped.
                foreach (IRow r1 in RCandidates.Rows)
                {
                    var sScore = ((IField)r1.Regions.get_Item("SCORE")).Value.Text;
                    int Score = 0;

                    if (Matching.Numeric(sScore))
                        Score = Convert.ToInt32(sScore);

                    if (Score <= 0)
                        continue;

                    // Each evidence type with a non-empty raw id feeds the candidate keyed by that
                    // raw id text. The creditor id is selected from the creditor table using the
                    // raw id as an integer row id.
                    for (int i = 0; i <= Fields.GetUpperBound(0); i++)
                    {
                        if (r1.Regions.get_ItemExists(Fields[i][0]))
                        {
                            var i0 = (IField)r1.Regions.get_Item(Fields[i][0]);
                            string FieldValue = i0.Value.Text;

                            if (FieldValue.Length == 0)
                                continue;

                            var Creditor = Finders.CatDB4Context.Select(ContextGlobals.gDatabaseMapping.CreditorData.Name, ContextGlobals.gDatabaseMapping.CreditorData.ColumnId, Convert.ToInt32(i0.Value.Text));
                            if (!Candidates.ContainsKey(FieldValue))
                            {
                                // Struktur
                                // Creditor, INOT(Score), BLZ, KTO, IBAN, UID, STNR
                                object[] tmp = new object[7];
                                tmp[0] = Creditor;
                                tmp[1] = Score;
                                for (int j = 1; j <= Fields[i].GetUpperBound(0); j++)
                                    tmp[ColMapCreditors[i][j - 1]] = r1.Regions.get_Item(Fields[i][j]);

                                // New key: slot 0 holds the creditor id, slot 1 the score and the
                                // mapped slots the value fields.
                                Candidates.Add(FieldValue, tmp);
                            }
                            else
                            {
                                // Known key: each empty slot is filled and adds 20 to the score,
                                // e.g. score 50 with bank data plus an IBAN row becomes 70.
                                var g1 = Candidates[FieldValue];

                                for (int j = 1; j <= Fields[i].GetUpperBound(0); j++)
                                    if (g1[ColMapCreditors[i][j - 1]] == null)
                                    {
                                        g1[ColMapCreditors[i][j - 1]] = r1.Regions.get_Item(Fields[i][j]);
                                        g1[1] = (int)g1[1] + 20;
                                    }
                            }
                        }
                    }
                }

                // A candidate whose sales tax id matches exactly one row of the own tax id table,
                // under the same creditor filters, is removed; several matches only log an error.
                foreach (string Key in Candidates.Keys)
                {
                    var Candidate = Candidates[Key];

                    // Check if candidate is in our sales tax ids
                    if (Candidate[5] != null)
                    {
                        var TaxId = ((IField)Candidate[5]).Value.Text;
                        var fldNames = new object[]{ ContextGlobals.gDatabaseMapping.OwnSalesTaxIdData.ColumnSalesTaxId };
                        var values = new object[] { TaxId };
                        var operators = new object[] { 3 };

                        foreach (string k2 in ContextGlobals.gCreditorFilterColumns.Keys)
                        {
                            Array.Resize(ref fldNames, fldNames.Length + 1);
                            fldNames[fldNames.Length - 1] = k2;

                            Array.Resize(ref values, values.Length + 1);
                            if (!Result.Regions.get_ItemExists(ContextGlobals.gCreditorFilterColumns[k2]))
                            {
                                throw new ApplicationException("Creditor filter field " + ContextGlobals.gCreditorFilterColumns[k2] + " does not exist!");
                            }
                            else
                            {
                                var f = (IField)Result.Regions.get_Item(ContextGlobals.gCreditorFilterColumns[k2]);
                                values[values.Length - 1] = f.Value.Text;
                            }

                            Array.Resize(ref operators, operators.Length + 1);
                            operators[operators.Length - 1] = 3;
                        }

                        int[] matches = ConvertTo.IntArray(Finders.CatDB4Context.FullMatch(ContextGlobals.gDatabaseMapping.OwnSalesTaxIdData.Name, fldNames, values, operators, 100));
                        if (matches.Count() == 1)
                        {
                            modDebug.log_debug("wFindCreditor", "UID " + TaxId + " found in own sales tax ids, remove candidate with id " + Candidate[0].ToString());
                            Candidates.Remove(Key);
                        }
                        else if (matches.Count() > 0)
                        {
                            modDebug.log_error("wFindCreditor", "Multiple match for UID " + TaxId);
                        }
                    }
                }

                if (Candidates.Count == 0)
                    return false;

                string creditor = "";

                // A single candidate is selected directly.
                if (Candidates.Count == 1)
                {
                    var Keys = Candidates.Keys;
                    creditor = Keys[0];

                }
                else if (m_CreditorSearchMode == 1)
                {
                    var BLZ = "";
                    var KTO = "";
                    var IBAN = "";
                    var STNR = "";
                    var UID = "";
                    var UIDCreditor = "";
                    var initial = true;
                    var notEqual = false;

                    foreach (string Key in Candidates.Keys)
                    {
                        var Candidate = Candidates[Key];
                        var s_KTO = "";
                        var s_BLZ = "";
                        var s_IBAN = "";
                        var s_STNR = "";
                        var s_UID = "";

                        if (Candidate[2] != null && Candidate[3] != null)
                        {
                            s_KTO = ((IField)Candidate[2]).Value.Text;
                            s_BLZ = ((IField)Candidate[3]).Value.Text;
                        }
                        if (Candidate[4] != null)
                            s_IBAN = ((IField)Candidate[4]).Value.Text;

                        if (Candidate[5] != null)
                            s_UID = ((IField)Candidate[5]).Value.Text;

                        if (Candidate[6] != null)
                            s_STNR = ((IField)Candidate[6]).Value.Text;

                        if (initial)
                        {
                            initial = false;
                            BLZ = s_BLZ;
                            KTO = s_KTO;
                            IBAN = s_IBAN;
                            STNR = s_STNR;
                            UID = s_UID;
                            if (s_UID.Length > 0)
                                UIDCreditor = Key;
                        }
                        else if (BLZ != s_BLZ || KTO != s_KTO || IBAN != s_IBAN)
                        {
                            notEqual = true;
                            break;
                        }
                        else if (STNR != s_STNR)
                        {
                            notEqual = true;
                            break;
                        }
                        else if (UID.Length == 0)
                        {
                            if (s_UID.Length > 0)
                            {
                                UIDCreditor = Key;
                                UID = s_UID;
                            }
                        }
                        else
                        {
                            if (s_UID.Length > 0 && UIDCreditor != Key)
                            {
                                notEqual = true;
                                break;
                            }
                        }
                    }
                    if (!notEqual && UID.Length > 0)
                    {
                        creditor = UIDCreditor;
                        modDebug.log_debug("wFindCreditor", "Select candidate with id " + UIDCreditor + " because of unique UST-ID");
                    }
                }

                // Collects the distinct creditor ids, used below when nothing was selected.
                var knownCreditors = new System.Collections.Generic.HashSet<string>();

                foreach (string Key in Candidates.Keys)
                {
                    var Candidate = Candidates[Key];
                    var Creditor = (IField)modBase.GetOutputRegion(Result, gFieldMapping.CreditorId);
                    // The tag is "AlternativeRow" plus the creditor's alternative count before
                    // adding, e.g. "AlternativeRow0" for the first candidate. It links the
                    // creditor and evidence alternatives to the raw id.
                    string rt = "AlternativeRow" + Creditor.Alternatives.Count.ToString();
                    Creditor.Attributes[rt] = Key;
                    string s = "";

                    for (int i = 0; i <= FieldMap.GetUpperBound(0); i++)
                    {
                        if (FieldMap[i].Length == 0)
                            continue;

                        if (Candidate[i + 2] != null)
                        {
                            s = s + " " + FieldNames[i] + "=";
                            var Dest = (IField)Result.Regions.get_Item(FieldMap[i]);
                            Dest.Attributes[rt] = Key;
                            var Alternative = (IValue)Dest.Alternatives.Create(-1);
                            ContextGlobals.AssignValues(Alternative, ((IField)Candidate[i + 2]).Value);
                            Alternative.SetSheetRef(((IField)Candidate[i + 2]).Value.SheetIndex, (ESheetSide)((IField)Candidate[i + 2]).Value.SheetSide);

                            // Only the selected candidate's evidence values are copied into the
                            // field values as well.
                            if (Key == creditor)
                            {
                                ContextGlobals.AssignValues(Dest.Value, Alternative);
                                Dest.Value.SetSheetRef(Alternative.SheetIndex, (ESheetSide)Alternative.SheetSide);
                            }
                            s = s + Alternative.Text;
                        }
                    }

                    // The creditor alternative takes the box of the first filled evidence slot.
                    // For bank data it is widened to include the account number when both are on
                    // the same sheet.
                    var Alt = (IValue)Creditor.Alternatives.Create(-1);

                    for (int i = 0; i <= FieldMap.GetUpperBound(0); i++)
                    {
                        if (Candidate[i + 2] == null)
                            continue;

                        var F = (IField)Candidate[i + 2];
                        ContextGlobals.AssignValues(Alt, F.Value);
                        Alt.SetSheetRef(F.Value.SheetIndex, (ESheetSide)F.Value.SheetSide);
                        if (i == 0)
                        {
                            var R2 = (IField)Candidate[3];
                            if (F.SheetIndex == R2.SheetIndex)
                            {
                                Alt.BoundingBox.Top = System.Math.Min(Alt.BoundingBox.Top, R2.BoundingBox.Top);
                                Alt.BoundingBox.Bottom = System.Math.Max(Alt.BoundingBox.Bottom, R2.BoundingBox.Bottom);
                                Alt.BoundingBox.Left = System.Math.Min(Alt.BoundingBox.Left, R2.BoundingBox.Left);
                                Alt.BoundingBox.Right = System.Math.Max(Alt.BoundingBox.Right, R2.BoundingBox.Right);
                            }
                        }
                        break;
                    }

                    // The alternative text is the creditor id from the database.
                    Alt.Text = Candidates[Key][0].ToString();
                    knownCreditors.Add(Candidates[Key][0].ToString());
                    if (Key == creditor)
                    {
                        ContextGlobals.AssignValues(Creditor.Value, Alt);
                        Creditor.Value.SetSheetRef(Alt.SheetIndex, (ESheetSide)Alt.SheetSide);
                        Creditor.Attributes["Row"] = Key;
                        s = "Selected creditor " + Key + ":" + s;
                    }
                    else
                    {
                        s = "Creditor candidate " + Candidates[Key][0].ToString() + ":" + s;
                    }
                    modDebug.log_debug("wFindCreditor", s);
                }

                // When nothing was selected but all candidates lead to one creditor id, the first
                // alternative becomes the value. For example, a bank row and an IBAN row of
                // creditor 4711 give the set {4711}.
                var resultCreditor = (IField)modBase.GetOutputRegion(Result, gFieldMapping.CreditorId);
                if (String.IsNullOrEmpty(resultCreditor.Value.Text))
                    if (knownCreditors.Count == 1)
                    {
                        var buff = resultCreditor.Alternatives[0];
                        resultCreditor.Value.Text = buff.Text;
                        resultCreditor.SetSheetRef(buff.SheetIndex, ESheetSide.ssFront);
                        resultCreditor.BoundingBox.SetCoordinates(buff.BoundingBox.Left, buff.BoundingBox.Top, buff.BoundingBox.Right, buff.BoundingBox.Bottom);
                    }
                
                // The weight is added after a completed search.
                if (FieldWeights.AreUsed)
                {
                    SuperDoc.AddFieldWeight(FieldWeights.ComplexFinder);
                    modDebug.log_debug("wFindCreditor", "Field weight increased to: " + SuperDoc.GetFieldWeights());
                }

                return true;
            }
            catch (Exception ex)
            {
                var tmp = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Builds the address process config once, with classifier name, alias and page bounds "0",
        /// and reuses it on every later call.
        /// </summary>
        private DGraph Address_GetConfig()
        {
            DGraph cfg = null;

            try
            {
                if (m_CatAF_cfg == null)
                {
                    cfg = new DGraph();
                    DNode n;

                    n = cfg.CreateDescendant("/RECONAME");
                    n.SetValueString(Externals.GetClassifierFromPrefix(ContextGlobals.gClassifierPrefix));

                    n = cfg.CreateDescendant("/RECOALIAS");
                    n.SetValueString(ContextGlobals.gClassifierPrefix);

                    n = cfg.CreateDescendant("/STARTPAGE");
                    n.SetValueString("0");

                    n = cfg.CreateDescendant("/ENDPAGE");
                    n.SetValueString("0");
                    m_CatAF_cfg = cfg;
                }
                return m_CatAF_cfg;
            }
            catch (Exception ex)
            {
                var tmp = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Runs the external address process on a free text built from the superdoc. Every found
        /// address becomes a row of "cxdAddressTable" on the front of sheet 0, with the 11 source
        /// fields copied by position.
        /// </summary>
        private bool FindAddress(SuperDoc SuperDoc, RID Result)
        {
            try
            {
                string[] Fields = { "CITY", "COMPANY", "COMPANY2", "TITLE", "NAME", "NAME2", "POBOX", "POBOXTEXT", "STREETHNR", "ZIPCODE", "DOUBT" };
                string[] FieldDests = { "cxdAddressCity", "cxdAddressCompany", "cxdAddressCompany2", "cxdAddressTitle", "cxdAddressName", "cxdAddressName2", "cxdAddressPOBox", "cxdAddressPOBoxText", "cxdAddressStreet", "cxdAddressZipCode", "cxdAddressDoubt" };

                // A result without sheets logs an error and gives false.
                if (Result.Sheets.Count == 0)
                {
                    modDebug.log_error("FindAddress", "Result has no sheets!");
                    return false;
                }

                var FrontPage = Result.Sheets[0].Front;
                ContextEnvironment.EnhancedText.InitSegmentMergeWidth(0);

                ITable Dest;
                // An existing output table is emptied; a new one gets one field column per
                // destination name.
                if (FrontPage.Regions.get_ItemExists("cxdAddressTable"))
                {
                    Dest = (ITable)FrontPage.Regions.get_Item("cxdAddressTable");
                    Dest.Rows.Clear();
                }
                else
                {
                    Dest = (ITable)FrontPage.Regions.Create("cxdAddressTable", Zendelor.DRID.Interop.ERegionType.rtTable);

                    for (int i = 0; i <= FieldDests.GetUpperBound(0); i++)
                    {
                        Dest.Columns.Create(FieldDests[i], Zendelor.DRID.Interop.ERegionType.rtField);
                    }
                }

                // When the weight budget is exhausted, one row with "#L#" in every column is
                // written and false returned.
                if (FieldWeights.AreUsed)
                {
                    if (SuperDoc.GetFieldWeights() + FieldWeights.ComplexFinder > FieldWeights.Max)
                    {
                        modDebug.log_debug("FindAddress", "Can't execute address search. Remaining field weight is " + (FieldWeights.Max - SuperDoc.GetFieldWeights()) + ", needed: " + FieldWeights.ComplexFinder);
                        IRow drow = Dest.Rows.Create(-1);

                        for (int i = 0; i <= FieldDests.GetUpperBound(0); i++)
                        {
                            IField fdest = (IField)drow.Regions.get_Item(FieldDests[i]);
                            fdest.Value.Text = "#L#";
                        }

                        return false;
                    }
                }

                var FreetextCfg = Address_GetConfig();
                if (FreetextCfg == null)
                {
                    modDebug.log_error("FindAddress", "Could not create address configuration");
                    return false;
                }

                // Uses a free text freshly built from the superdoc, not the environment's enhanced
                // text.
                RID address = Externals.Process.Address(Result, FreetextCfg, new DContextEngine.Finders.CFreeText(Externals.FreeText.FromSD(SuperDoc)));
                if (address == null)
                {
                    modDebug.log_error("FindAddress", "DContext.Address.ProcessFreetext did not return results");
                    return false;
                }

                ITable RAddress = (ITable)(address.Regions.get_Item("ADDRESS"));

                // Fields are copied by position, e.g. Fields[8] STREETHNR goes to
                // cxdAddressStreet.
                foreach (IRow r1 in RAddress.Rows)
                {
                    IRow Row = Dest.Rows.Create(-1);

                    string s = "";

                    for (int i = 0; i <= Fields.GetUpperBound(0); i++)
                    {
                        var Field = (IField)(r1.Regions.get_Item(Fields[i]));
                        var Dest2 = (IField)(Row.Regions.get_Item(FieldDests[i]));

                        Dest2.Assign(Field);
                        Dest2.SetSheetRef(Field.SheetIndex, (ESheetSide)Field.SheetSide);

                        s = s + Fields[i] + "=" + Field.Value.Text + ", ";
                    }

                    modDebug.log_debug("FindAddress", s);
                }

                if (FieldWeights.AreUsed)
                {
                    SuperDoc.AddFieldWeight(FieldWeights.ComplexFinder);
                    modDebug.log_debug("FindAddress", "Field weight increased to: " + SuperDoc.GetFieldWeights());
                }

                return true;
            }
            catch (Exception ex)
            {
                var tmp = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Fills the output table of one address matching. Mode 1 matches addresses found in the
        /// free text against a database table. Mode 2 searches the table's id values as keys in the
        /// text; search mode 0 writes a single matched record, and other search modes write one row
        /// per alternative.
        /// </summary>
        private bool AddressMatching(SuperDoc SuperDoc, RID Result, CAddressMatching am)
        {
            bool rslt = false;
            DGraph cfg = null;
            IField frm = null;

            try
            {
                string[] Fields = { "CITY", "COMPANY", "COMPANY2", "NAME", "NAME2", "POBOX", "POBOXTEXT", "STREETHNR", "ZIPCODE", "DOUBT" };
                string[] FieldDests = { "cxdAddressCity", "cxdAddressCompany", "cxdAddressCompany2", "cxdAddressName", "cxdAddressName2", "cxdAddressPOBox", "cxdAddressPOBoxText", "cxdAddressStreet", "cxdAddressZipCode", "cxdAddressDoubt" };

                RID FrontPage;
                FrontPage = Result.Sheets[0].Front;

                ITable Dest;
                // The output table is emptied, or created with the 10 address columns plus the id
                // column.
                if (FrontPage.Regions.get_ItemExists(am.AddressMatchOutputTable))
                {
                    Dest = (ITable)FrontPage.Regions.get_Item(am.AddressMatchOutputTable);
                    Dest.Rows.Clear();
                }
                else
                {
                    Dest = (ITable)FrontPage.Regions.Create(am.AddressMatchOutputTable, Zendelor.DRID.Interop.ERegionType.rtTable);
                    for (int i = 0; i <= FieldDests.GetUpperBound(0); i++)
                    {
                        Dest.Columns.Create(FieldDests[i], Zendelor.DRID.Interop.ERegionType.rtField);
                    }
                    Dest.Columns.Create(am.AddressMatchID, Zendelor.DRID.Interop.ERegionType.rtField);
                }

                rslt = false;
                // When the weight budget is exhausted, one row of "#L#" is written to the address
                // columns and false returned.
                if (FieldWeights.AreUsed)
                {
                    if (SuperDoc.GetFieldWeights() + FieldWeights.ComplexFinder > FieldWeights.Max)
                    {
                        modDebug.log_debug("AddressMatching", "Can't execute address search. Remaining field weight is " + (FieldWeights.Max - SuperDoc.GetFieldWeights()) + ", needed: " + FieldWeights.ComplexFinder);
                        IRow drow = Dest.Rows.Create(-1);

                        for (int i = 0; i <= FieldDests.GetUpperBound(0); i++)
                        {
                            frm = (IField)drow.Regions.get_Item(FieldDests[i]);
                            frm.Value.Text = "#L#";
                        }

                        return rslt;
                    }
                }

                // Mode 1 builds a client-table config from the matching's column names, with the
                // PO box columns left empty.
                if (am.AddressMatchMode == 1)
                {
                    cfg = new DGraph();
                    if (cfg == null)
                    {
                        modDebug.log_error("AddressMatching", "Could not create address configuration");
                        return rslt;
                    }

                    DNode n;

                    n = cfg.CreateDescendant("/RECONAME");
                    n.SetValueString(Externals.GetClassifierFromPrefix(ContextGlobals.gClassifierPrefix));

                    n = cfg.CreateDescendant("/STARTPAGE");
                    n.SetValueString("0");

                    n = cfg.CreateDescendant("/ENDPAGE");
                    n.SetValueString("0");

                    n = cfg.CreateDescendant("/TABLES/CLIENT/TAB_NAME");
                    n.SetValueString(am.AddressMatchTable);

                    n = cfg.CreateDescendant("/TABLES/CLIENT/COL_NAME");
                    n.SetValueString(am.AddressMatchCompany);

                    n = cfg.CreateDescendant("/TABLES/CLIENT/COL_ZIPCODE");
                    n.SetValueString(am.AddressMatchZipCode);

                    n = cfg.CreateDescendant("/TABLES/CLIENT/COL_ZIPPOBOX");
                    n.SetValueString("");

                    n = cfg.CreateDescendant("/TABLES/CLIENT/COL_CITY");
                    n.SetValueString(am.AddressMatchCity);

                    n = cfg.CreateDescendant("/TABLES/CLIENT/COL_STREET");
                    n.SetValueString(am.AddressMatchStreet);

                    n = cfg.CreateDescendant("/TABLES/CLIENT/COL_POBOX");
                    n.SetValueString("");
                    
                    RID address = Externals.Process.Address(Result, cfg, ContextEnvironment.EnhancedText.FreeText);
                    if (address == null)
                    {
                        modDebug.log_error("AddressMatching", "DContext.Address.ProcessFreetext did not return results");
                        return rslt;
                    }

                    // Die ADDRESS-Tabelle enthält die im Freitext gefundenen Adressen
                    ITable RAddress = (ITable)(address.Regions.get_Item("ADDRESS"));

                    // Von der ADDRESS-Liste in die AddressMatch-Tabelle, .am.AddressMatchTable

                    var ZipCode_City_Street_Name = new string[2];

                    // Match columns are zip code and city, then street if mapped, then company if
                    // mapped. For example, with no street but a company the columns are [zip,
                    // city, company].
                    ZipCode_City_Street_Name[0] = am.AddressMatchZipCode;
                    ZipCode_City_Street_Name[1] = am.AddressMatchCity;
                    if (am.AddressMatchStreet.Length > 0)
                    {
                        Array.Resize(ref ZipCode_City_Street_Name, ZipCode_City_Street_Name.GetUpperBound(0) + 2);
                        ZipCode_City_Street_Name[ZipCode_City_Street_Name.GetUpperBound(0)] = am.AddressMatchStreet;
                    }
                    if (am.AddressMatchCompany.Length > 0)
                    {
                        Array.Resize(ref ZipCode_City_Street_Name, ZipCode_City_Street_Name.GetUpperBound(0) + 2);
                        ZipCode_City_Street_Name[ZipCode_City_Street_Name.GetUpperBound(0)] = am.AddressMatchCompany;
                    }

                    // Every match column uses operator code 3.
                    var Ops = new object[ZipCode_City_Street_Name.GetUpperBound(0) + 1];
                    for (int i = 0; i <= Ops.GetUpperBound(0); i++)
                    {
                        Ops[i] = 3;
                    }

                    var Values = new object[ZipCode_City_Street_Name.GetUpperBound(0) + 1];

                    FrontPage = Result.Sheets[0].Front;

                    if (FrontPage.Regions.get_ItemExists(am.AddressMatchOutputTable))
                    {
                        Dest = (ITable)FrontPage.Regions.get_Item(am.AddressMatchOutputTable);
                        Dest.Rows.Clear();
                    }
                    else
                    {
                        Dest = (ITable)FrontPage.Regions.Create(am.AddressMatchOutputTable, Zendelor.DRID.Interop.ERegionType.rtTable);
                        for (int i = 0; i <= FieldDests.GetUpperBound(0); i++)
                        {
                            Dest.Columns.Create(FieldDests[i], Zendelor.DRID.Interop.ERegionType.rtField);
                        }
                        Dest.Columns.Create(am.AddressMatchID, Zendelor.DRID.Interop.ERegionType.rtField);
                    }

                    foreach (IRow r1 in RAddress.Rows) // Loop through each row in the search table
                    {
                        bool bCreate = false;
                        Values[0] = ((IField)(r1.Regions.get_Item("ZIPCODE"))).Value.Text;
                        Values[1] = ((IField)(r1.Regions.get_Item("CITY"))).Value.Text;
                        // A third match column takes STREETHNR when it is the street column and
                        // otherwise NAME; a fourth one always takes NAME.
                        if (ZipCode_City_Street_Name.GetUpperBound(0) > 1) // If there are more anchors to the field than city and zip, get them
                        {
                            if (ZipCode_City_Street_Name[2] == am.AddressMatchStreet)
                            {
                                Values[2] = ((IField)(r1.Regions.get_Item("STREETHNR"))).Value.Text;
                            }
                            else
                            {
                                Values[2] = ((IField)(r1.Regions.get_Item("NAME"))).Value.Text;
                            }
                        }
                        if (ZipCode_City_Street_Name.GetUpperBound(0) > 2)
                        {
                            Values[3] = ((IField)(r1.Regions.get_Item("NAME"))).Value.Text;
                        }

                        // At most 10 ids are returned, and an upper bound of 0 means exactly one
                        // database row matched; only then is a row written.
                        int[] MatchIds = ConvertTo.IntArray(Finders.CatDB4Context.FullMatch(am.AddressMatchTable, ZipCode_City_Street_Name, Values, Ops, 10));
                        if (MatchIds.GetUpperBound(0) == 0) // Does this address match anything in the mapping table?
                        {
                            bCreate = true;
                        }

                        if (bCreate) // If it does, create a new row in the output and fill it with the mapping data
                        {
                            var Row = Dest.Rows.Create(-1);
                            string s = "";

                            for (int i = 0; i <= Fields.GetUpperBound(0); i++)
                            {
                                frm = (IField)r1.Regions.get_Item(Fields[i]);
                                var rslt2 = (IField)Row.Regions.get_Item(FieldDests[i]);

                                ContextGlobals.AssignFields(rslt2, frm);
                                rslt2.SetSheetRef(frm.SheetIndex, (ESheetSide)frm.SheetSide);

                                s = s + Fields[i] + "=" + frm.Value.Text + ", ";
                            }
                            var rslt_am_ID = (IField)(Row.Regions.get_Item(am.AddressMatchID));
                            // The id cell gets the matched row's id column and the sheet reference
                            // of the last copied source field.
                            rslt_am_ID.Value.Text = Finders.CatDB4Context.Select(am.AddressMatchTable, am.AddressMatchID, MatchIds[0]);

                            rslt_am_ID.SetSheetRef(frm.SheetIndex, (ESheetSide)frm.SheetSide);
                            s = s + am.AddressMatchID + "=" + rslt_am_ID.Value.Text;

                            modDebug.log_debug("AddressMatching", s);
                        }
                    }
                }
                else if (am.AddressMatchMode == 2)
                {
                    // Mode 2 searches the text for values of the id column, with merge length 4,
                    // trimming on both sides and match mode 3.
                    IField rAdr;

                    if (GeneratorRID.Regions.get_ItemExists("cxtTempSearch"))
                    {
                        GeneratorRID.Regions.Remove("cxtTempSearch");
                        Externals.ClearGCDummy();
                    }
                    rAdr = (IField)(GeneratorRID.Regions.Create("cxtTempSearch", Zendelor.DRID.Interop.ERegionType.rtField));

                    CSearchField sf = new CSearchField();

                    sf.TargetField = "";

                    sf.VerticalSearchAreaStart = 0;
                    sf.VerticalSearchAreaEnd = 1;
                    sf.KeyMatchParams.Table = am.AddressMatchTable;
                    sf.KeyMatchParams.Column = am.AddressMatchID;
                    sf.KeyMatchParams.ColumnNList = "";
                    sf.KeyMatchParams.ResultColumn = am.AddressMatchID;
                    sf.KeyMatchParams.MergeLength = 4;
                    sf.KeyMatchParams.TrimChars = RegBase.TrimChars;
                    sf.KeyMatchParams.bTrimLeft = true;
                    sf.KeyMatchParams.bTrimRight = true;

                    // The matching's search mode is used directly as the key search mode.
                    sf.KeySearchMode = (CSearchField.EKeySearchMode)am.AddressMatchSearchMode;
                    sf.KeyMatchParams.MatchMode = 3;
                    sf.bKeySearchOnly = true;

                    DContextEngine.Finders.FieldFinder FSearch = new DContextEngine.Finders.FieldFinder(ContextEnvironment.EnhancedText);
                    FSearch.SearchField(SuperDoc, Result, sf, rAdr, false);
 
                    // Search mode 0 uses the single found value. It must match exactly one row,
                    // whose zip, street, city and name are then read from the table, while the
                    // other columns stay empty.
                    if (am.AddressMatchSearchMode == 0)
                    {
                        if (rAdr.Value.Text.Length > 0)
                        {
                            int[] MatchIds = ConvertTo.IntArray(Finders.CatDB4Context.FullMatch(am.AddressMatchTable, new object[] { am.AddressMatchID }, new object[] { rAdr.Value.Text }, new object[] { 3 }, 10));
                            if (MatchIds.GetUpperBound(0) == 0) // Wir haben nur 1 valides Ergebnis aus der Datenbank
                            {
                                FrontPage = Result.Sheets[0].Front;
                                if (FrontPage.Regions.get_ItemExists(am.AddressMatchOutputTable))
                                {
                                    Dest = (ITable)FrontPage.Regions.get_Item(am.AddressMatchOutputTable);
                                    Dest.Rows.Clear();
                                }
                                else
                                {
                                    Dest = (ITable)FrontPage.Regions.Create(am.AddressMatchOutputTable, Zendelor.DRID.Interop.ERegionType.rtTable);
                                    for (int i = 0; i <= FieldDests.GetUpperBound(0); i++)
                                    {
                                        Dest.Columns.Create(FieldDests[i], Zendelor.DRID.Interop.ERegionType.rtField);
                                    }
                                    Dest.Columns.Create(am.AddressMatchID, Zendelor.DRID.Interop.ERegionType.rtField);
                                }

                                IRow Row = Dest.Rows.Create(-1);

                                for (int i = 0; i <= FieldDests.GetUpperBound(0); i++)
                                {
                                    switch (FieldDests[i])
                                    {
                                        case "cxdAddressZipCode":
                                            ((IField)(Row.Regions.get_Item(FieldDests[i]))).Value.Text = Finders.CatDB4Context.Select(am.AddressMatchTable, am.AddressMatchZipCode, MatchIds[0]);
                                            break;
                                        case "cxdAddressStreet":
                                            ((IField)(Row.Regions.get_Item(FieldDests[i]))).Value.Text = Finders.CatDB4Context.Select(am.AddressMatchTable, am.AddressMatchStreet, MatchIds[0]);
                                            break;
                                        case "cxdAddressCity":
                                            if (am.AddressMatchCity.Length > 0)
                                            {
                                                ((IField)(Row.Regions.get_Item(FieldDests[i]))).Value.Text = Finders.CatDB4Context.Select(am.AddressMatchTable, am.AddressMatchCity, MatchIds[0]);
                                            }
                                            else
                                            {
                                                ((IField)(Row.Regions.get_Item(FieldDests[i]))).Value.Text = "";
                                            }
                                            break;
                                        case "cxdAddressName":
                                            if (am.AddressMatchCompany.Length > 0)
                                            {
                                                ((IField)(Row.Regions.get_Item(FieldDests[i]))).Value.Text = Finders.CatDB4Context.Select(am.AddressMatchTable, am.AddressMatchCompany, MatchIds[0]);
                                            }
                                            else
                                            {
                                                ((IField)(Row.Regions.get_Item(FieldDests[i]))).Value.Text = "";
                                            }
                                            break;
                                        default:
                                            ((IField)(Row.Regions.get_Item(FieldDests[i]))).Value.Text = "";
                                            break;
                                    }

                                }

                                ((IField)(Row.Regions.get_Item(am.AddressMatchID))).Assign(rAdr);
                                Row.Regions.get_Item(am.AddressMatchID).SetSheetRef(rAdr.SheetIndex, (ESheetSide)rAdr.SheetSide);
                            }
                        }
                    }
                    else // Create a record for each match
                    {
                        if (rAdr.Alternatives.Count > 0)
                        {
                            FrontPage = Result.Sheets[0].Front;
                            if (FrontPage.Regions.get_ItemExists(am.AddressMatchOutputTable))
                            {
                                Dest = (ITable)FrontPage.Regions.get_Item(am.AddressMatchOutputTable);
                                Dest.Rows.Clear();
                            }
                            else
                            {
                                Dest = (ITable)FrontPage.Regions.Create(am.AddressMatchOutputTable, Zendelor.DRID.Interop.ERegionType.rtTable);
                                for (int k = 0; k <= FieldDests.GetUpperBound(0); k++)
                                {
                                    Dest.Columns.Create(FieldDests[k], Zendelor.DRID.Interop.ERegionType.rtField);
                                }
                                Dest.Columns.Create(am.AddressMatchID, Zendelor.DRID.Interop.ERegionType.rtField);
                            }

                            foreach (IValue RA in rAdr.Alternatives)
                            {
                                int[] MatchIds = ConvertTo.IntArray(Finders.CatDB4Context.FullMatch(am.AddressMatchTable, new object[] { am.AddressMatchID }, new object[] { RA.Text }, new object[] { 3 }, 10));
                                if (MatchIds.GetUpperBound(0) == 0) // Wir haben nur 1 valides Ergebnis aus der Datenbank
                                {
                                    IRow Row = Dest.Rows.Create(-1);

                                    for (int k = 0; k <= FieldDests.GetUpperBound(0); k++)
                                    {
                                        switch (FieldDests[k])
                                        {
                                            case "cxdAddressZipCode":
                                                ((IField)(Row.Regions.get_Item(FieldDests[k]))).Value.Text = Finders.CatDB4Context.Select(am.AddressMatchTable, am.AddressMatchZipCode, MatchIds[0]);
                                                break;
                                            case "cxdAddressStreet":
                                                ((IField)(Row.Regions.get_Item(FieldDests[k]))).Value.Text = Finders.CatDB4Context.Select(am.AddressMatchTable, am.AddressMatchStreet, MatchIds[0]);
                                                break;
                                            case "cxdAddressCity":
                                                if (am.AddressMatchCity.Length > 0)
                                                {
                                                    ((IField)(Row.Regions.get_Item(FieldDests[k]))).Value.Text = Finders.CatDB4Context.Select(am.AddressMatchTable, am.AddressMatchCity, MatchIds[0]);
                                                }
                                                else
                                                {
                                                    ((IField)(Row.Regions.get_Item(FieldDests[k]))).Value.Text = "";
                                                }
                                                break;
                                            case "cxdAddressName":
                                                if (am.AddressMatchCompany.Length > 0)
                                                {
                                                    ((IField)(Row.Regions.get_Item(FieldDests[k]))).Value.Text = Finders.CatDB4Context.Select(am.AddressMatchTable, am.AddressMatchCompany, MatchIds[0]);
                                                }
                                                else
                                                {
                                                    ((IField)(Row.Regions.get_Item(FieldDests[k]))).Value.Text = "";
                                                }
                                                break;
                                            default:
                                                ((IField)(Row.Regions.get_Item(FieldDests[k]))).Value.Text = "";
                                                break;
                                        }

                                    }

                                    ((IField)(Row.Regions.get_Item(am.AddressMatchID))).Value.Text = RA.Text;
                                    ((IField)(Row.Regions.get_Item(am.AddressMatchID))).Value.BoundingBox.Assign(RA.BoundingBox);
                                    Row.Regions.get_Item(am.AddressMatchID).SetSheetRef(RA.SheetIndex, (ESheetSide)RA.SheetSide);
                                }
                            }
                        }
                    }
                }
                else
                {
                    // Any mode other than 1 or 2 throws.
                    throw new ApplicationException("Illegal AddressMatchMode. Only 1 or 2 supported!");
                }

                rslt = true;

                // The weight is added after a completed matching.
                if (FieldWeights.AreUsed)
                {
                    SuperDoc.AddFieldWeight(FieldWeights.ComplexFinder);
                    modDebug.log_debug("AddressMatching", "Field weight increased to: " + SuperDoc.GetFieldWeights());
                }

                return rslt;
            }
            catch (Exception ex)
            {
                var tmp = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Builds the footer process config. It takes the country from the creditor's database row,
        /// or the default country, reads the tax rates for that country and adds one MWST node per
        /// rate together with classifier, table and tolerance settings. It returns null when no
        /// rate could be added.
        /// </summary>
        private DGraph Footer_GetConfig(RID Result)
        {
            string CountryCode, TaxIds;
            int i;
            // Aufgrund der Berechnungs-Regeln wird zum mindestens eine 0 als Steuersatz-Nummer in der Konfiguration benötigt
            string[] TaxRates = new string[4];
            bool ok, lastzero;
            int[] matches;
            DGraph cfg = null;

            try
            {
                DNode n;

                // Without a creditor field or with an empty creditor, the default country is used.
                IField Creditor = (IField)modBase.GetOutputRegion(Result, gFieldMapping.CreditorId);
                if (Creditor == null)
                {
                    CountryCode = ContextGlobals.gDefaultCountryCode;
                }
                else
                {
                    TaxIds = Creditor.Value.Text;
                    if (TaxIds.Length == 0)
                    {
                        CountryCode = ContextGlobals.gDefaultCountryCode;
                    }
                    else
                    {
                        // The creditor row is matched by id plus every creditor filter column; a
                        // missing filter field throws.
                        var fldNames = new object[1]{ ContextGlobals.gDatabaseMapping.CreditorData.ColumnId };
                        var values = new object[1]{ TaxIds };
                        var operators = new object[1]{ 3 };

                        foreach (string key in ContextGlobals.gCreditorFilterColumns.Keys)
                        {
                            Array.Resize(ref fldNames, fldNames.Length + 1);
                            fldNames[fldNames.Length - 1] = key;

                            Array.Resize(ref values, values.Length + 1);
                            if (!Result.Regions.get_ItemExists(ContextGlobals.gCreditorFilterColumns[key]))
                            {
                                throw new ApplicationException("Creditor filter field " + ContextGlobals.gCreditorFilterColumns[key] + " does not exist!");
                            }
                            else
                            {
                                var f = (IField)Result.Regions.get_Item(ContextGlobals.gCreditorFilterColumns[key]);
                                values[values.Length - 1] = f.Value.Text;
                            }

                            Array.Resize(ref operators, operators.Length + 1);
                            operators[operators.Length - 1] = 3;
                        }

                        matches = ConvertTo.IntArray(Finders.CatDB4Context.FullMatch(ContextGlobals.gDatabaseMapping.CreditorData.Name, fldNames, values, operators, 100));
                        // The first matching row supplies the country code; no match logs an error
                        // and falls back to the default.
                        if (matches.GetUpperBound(0) >= 0)
                        {
                            CountryCode = Finders.CatDB4Context.Select(ContextGlobals.gDatabaseMapping.CreditorData.Name,
                                                                        ContextGlobals.gDatabaseMapping.CreditorData.ColumnCountryCode,
                                                                        matches[0]);
                        }
                        else
                        {
                            CountryCode = ContextGlobals.gDefaultCountryCode;
                            modDebug.log_error("Footer_GetConfig", "Empty country code for creditor " + TaxIds + " use default " + CountryCode);
                        }
                    }
                }

                // Rates used when the tax table has no row for the country.
                TaxRates[0] = "19.00";
                TaxRates[1] = "16.00";
                TaxRates[2] = "7.00";
                TaxRates[3] = "0.00";

                // Get tax rates for the creditor's country
                matches = ConvertTo.IntArray(Finders.CatDB4Context.FullMatch(ContextGlobals.gDatabaseMapping.TaxData.Name, new object[] { ContextGlobals.gDatabaseMapping.TaxData.ColumnCountryCode }, new object[] { CountryCode }, new object[] { 3 }, 100));
                if (matches.GetUpperBound(0) >= 0)
                {
                    TaxRates[0] = Finders.CatDB4Context.Select(ContextGlobals.gDatabaseMapping.TaxData.Name, ContextGlobals.gDatabaseMapping.TaxData.ColumnTax1, matches[0]);
                    TaxRates[1] = Finders.CatDB4Context.Select(ContextGlobals.gDatabaseMapping.TaxData.Name, ContextGlobals.gDatabaseMapping.TaxData.ColumnTax2, matches[0]);
                    TaxRates[2] = Finders.CatDB4Context.Select(ContextGlobals.gDatabaseMapping.TaxData.Name, ContextGlobals.gDatabaseMapping.TaxData.ColumnTax3, matches[0]);
                    
                    // ColumnTax4 is optional in older tax data tables
                    if (Finders.CatDB4Context.ColumnExists(ContextGlobals.gDatabaseMapping.TaxData.Name, ContextGlobals.gDatabaseMapping.TaxData.ColumnTax4))
                    {
                        TaxRates[3] = Finders.CatDB4Context.Select(ContextGlobals.gDatabaseMapping.TaxData.Name, ContextGlobals.gDatabaseMapping.TaxData.ColumnTax4, matches[0]);
                    }
                    
                    var firstColumn = ContextGlobals.gDatabaseMapping.TaxData.ColumnTax1;
                    var lastColumn = ContextGlobals.gDatabaseMapping.TaxData.ColumnTax4;
                    // Both column names lose their last character. For example, columns Rate1 and
                    // Rate4 both give "Rate", and then columns Rate5 to Rate19 are probed and each
                    // non-empty one is appended.
                    firstColumn = firstColumn.Substring(0, firstColumn.Length - 1); // Strip numerical characters from the name (column name convention: name1,
                    lastColumn = lastColumn.Substring(0, lastColumn.Length - 1);    // name2, name3 ... nameN

                    if (firstColumn == lastColumn)
                    {
                        // Iterate through the further numbered columns in the database
                        for (int ci = 5; ci < 20; ci++)
                        {
                            string sColumn = firstColumn + ci;
                            if (Finders.CatDB4Context.ColumnExists(ContextGlobals.gDatabaseMapping.TaxData.Name, sColumn))
                            {
                                string coTmp = Finders.CatDB4Context.Select(ContextGlobals.gDatabaseMapping.TaxData.Name, sColumn, matches[0]);
                                if (!String.IsNullOrEmpty(coTmp))
                                {
                                    Array.Resize(ref TaxRates, TaxRates.Length + 1);
                                    TaxRates[TaxRates.Length - 1] = coTmp;
                                }
                            }
                        }
                    }
                }


                // Only the first four rates are logged.
                modDebug.log_debug("Footer_GetConfig", "Tax for country '" + CountryCode + "': " + TaxRates[0] + " " + TaxRates[1] + " " + TaxRates[2] + " " + TaxRates[3]);

                #region Edits the configuration of the footer search
                lastzero = false;
                ok = false;
                cfg = new DGraph();
                i = 0;
                // Every non-empty rate becomes an MWST node, but after the first zero rate further
                // zeros are skipped. For example, 19, 7, 0, 0 gives nodes 19, 7 and 0.
                for (; i < TaxRates.Length; i++)
                {
                    if (TaxRates[i].Length > 0)
                    {
                        if (!lastzero || modBase.tDblVal(TaxRates[i]) != 0)
                        {
                            n = cfg.CreateChild("MWST", null);
                            n.SetValueDouble(modBase.tDblVal(TaxRates[i]));
                            ok = true;
                            if (modBase.tDblVal(TaxRates[i]) == 0)
                            {
                                lastzero = true;
                            }
                        }
                    }
                }
                // The classifier prefix is taken from the "Amounts" context config attribute, then
                // the global prefix, then the free text's current alias.
                var oAmountConfig = Externals.CIDContextConfig("Amounts");
                string rslt = null;
                if (oAmountConfig != null)
                    rslt = oAmountConfig.get_Attribute("ClassifierPrefix");
                
                if (string.IsNullOrEmpty(rslt))
                    rslt = ContextGlobals.gClassifierPrefix;

                if (string.IsNullOrEmpty(rslt))
                    rslt = ContextEnvironment.EnhancedText.FreeText.CurrentRecoAlias;

                string recoName = Externals.GetClassifierFromPrefix(rslt);
                n = cfg.CreateChild("RECONAME", null);
                n.SetValueString(recoName);
                n = cfg.CreateChild("RECOALIAS", null);
                n.SetValueString(rslt);
                // The footer process gets the position table and its net amount column, a minimum
                // of 1 and the arithmetic tolerance.
                n = cfg.CreateChild("POSTABLENAME", null);
                n.SetValueString(gFieldMapping.TableOfPositionData);
                n = cfg.CreateChild("POSVALUENAME", null);
                n.SetValueString(gFieldMapping.PosTotalNetAmount);
                n = cfg.CreateChild("MINTOTALFOUND", null);
                n.SetValueInt(1);
                n = cfg.CreateChild("TOLERANCE", null);
                n.SetValueDouble(ContextGlobals.gArithmeticTolerance);

                Logger.Log("Tolerance value: " + ContextGlobals.gArithmeticTolerance);
                // Without any MWST node an error is logged and null is returned, which makes
                // FindFooter stop.
                if (ok)
                {
                    return cfg;
                }
                modDebug.log_error("Footer_GetConfig", "No valid MWST-Satz in footer configuration!");
                return null;
                #endregion
            }
            catch (Exception ex)
            {
                var tmp = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Writes RateStr into FieldName when net times rate matches the tax amount within the
        /// tolerance. The difference is rounded to as many decimals as the tolerance has.
        /// </summary>
        private bool SetFooterTaxRate(RID Result, string FieldName, IField ReferenceField, string RateStr, double NetAmount, double VatAmount)
        {
            if (RateStr.Length == 0)
                return false;

            double ar;
            double t = modBase.tDblVal(RateStr);
            double calc = NetAmount * t / 100;

            double p;
            string s;
            // For example, tolerance 0.02 formats as ".02", so p becomes 2 and then 100. A
            // tolerance of 1 has no dot, so p becomes 1 and the difference is rounded to whole
            // units.
            s = ContextGlobals.gArithmeticTolerance.ToString("###.#####", System.Globalization.CultureInfo.InvariantCulture);
            p = s.IndexOf('.');
            if (p < 0)
                p = 0;
            else
                p = s.Length - p - 1;
            p = Math.Pow(10, p);

            // For example, net 100 at 19 gives 19.0, and a tax of 19.01 differs by 0.01, which is
            // within 0.02, so the rate is written.
            ar = Math.Round(Math.Abs(calc - VatAmount) * p, MidpointRounding.AwayFromZero) / p;
            if (ar > ContextGlobals.gArithmeticTolerance)
                return false;

            var Field = (IField)(modBase.GetOutputRegion(Result, FieldName));
            Field.Clear();
            // The field is cleared and gets the rate formatted as an amount, with the sheet
            // reference of the reference field, which the callers pass as the tax amount field.
            Field.Value.Text = Externals.AmountFromVariant((decimal)t);
            Field.SetSheetRef(ReferenceField.SheetIndex, (ESheetSide)ReferenceField.SheetSide);
            return true;
        }

        /// <summary>
        /// Runs the external footer process and maps its fields onto the result. It derives the
        /// value of goods when needed, and then fills tax rate fields whose net and tax amounts
        /// match a rate of the creditor's country.
        /// </summary>
        private bool FindFooter(SuperDoc SuperDoc, RID Result)
        {
            bool rslt = false;
            double[] FooterValues = new double[12];

            try
            {
                // When the weight budget is exhausted, the gross amount field is set to "#L#" and
                // false returned.
                if (FieldWeights.AreUsed)
                {
                    if (SuperDoc.GetFieldWeights() + FieldWeights.ComplexFinder > FieldWeights.Max)
                    {
                        modDebug.log_debug("FindFooter", "Can't execute footer search. Remaining field weight is " + (FieldWeights.Max - SuperDoc.GetFieldWeights()) + ", needed: " + FieldWeights.ComplexFinder);
                        IField dtmp = (IField)modBase.GetOutputRegion(Result, gFieldMapping.GrossAmount);
                        dtmp.Clear();
                        dtmp.Value.Text = "#L#";
                        return rslt;
                    }
                }

                var FreetextCfg = Footer_GetConfig(Result);
                if (FreetextCfg == null)
                {
                    modDebug.log_error("FindFooter", "could not create footer configuration");
                    return rslt;
                }

                RID completeFooter = Externals.Process.Footer(Result, FreetextCfg, ContextEnvironment.EnhancedText.FreeText);
                if (completeFooter == null)
                {
                    modDebug.log_error("FindFooter", "DContext.Footer.ProcessFreetext did not return results");
                    return rslt;
                }

                // Fold the found Footer fields into the result structure
                string[] FooterSourceFields = { "TOTAL", "NEBENKOSTEN1", "NEBENKOSTEN2", "NEBENKOSTEN3", "RABATT", "NETTO1", "MWST1", "NETTO2", "MWST2", "NETTO3", "MWST3", "NETTO4", "MWST4", "WARENWERT" };
                // FooterValues[i] receives the parsed amount of tmp_Fields2[i].
                string[] tmp_Fields2 = { "NETTO1", "NETTO2", "NETTO3", "NETTO4", "NEBENKOSTEN1", "NEBENKOSTEN2", "NEBENKOSTEN3", "RABATT", "WARENWERT" };
                string[] FooterDest = { gFieldMapping.GrossAmount, gFieldMapping.ExtraCharges1, gFieldMapping.ExtraCharges2, gFieldMapping.ExtraCharges3, gFieldMapping.Discount, gFieldMapping.NetAmount1, gFieldMapping.TaxAmount1, gFieldMapping.NetAmount2, gFieldMapping.TaxAmount2, gFieldMapping.NetAmount3, gFieldMapping.TaxAmount3, gFieldMapping.NetAmount4, gFieldMapping.TaxAmount4, gFieldMapping.ValueOfGoods };

                ContextEnvironment.EnhancedText.InitSegmentMergeWidth(0);

                // Holds the tmp_Fields2 index of the first matching footer field in source order.
                var total = -1;
                for (int row = 0; row < FooterSourceFields.Length; row++)
                {
                    string wFieldName = FooterSourceFields[row];
                    var wFieldDest = FooterDest[row];

                    if (!completeFooter.Regions.get_ItemExists(wFieldName))
                        continue;

                    var compFoot = (IField)completeFooter.Regions.get_Item(wFieldName);
                    for (int i = 0; i < tmp_Fields2.Length; i++)
                    {
                        if (wFieldName == tmp_Fields2[i])
                        {
                            object tmp = Externals.VariantFromAmount(compFoot.Value.Text);
                            FooterValues[i] = Convert.ToDouble(tmp);
                            if (total == -1)
                            {
                                total = i;
                                break;
                            }
                        }
                    }

                    // Found fields are copied into existing mapped targets with their sheet
                    // reference, and their alternatives are cleared; rslt becomes true after the
                    // first assignment.
                    if (wFieldDest.Length > 0)
                    {
                        if (Result.Regions.get_ItemExists(wFieldDest))
                        {
                            modDebug.log_debug("FindFooter", "Assign field " + FooterSourceFields[row] + "=" + compFoot.Value.Text + " to " + wFieldDest);
                            var tmp2 = (IField)Result.Regions.get_Item(wFieldDest);
                            ContextGlobals.AssignFields(tmp2, compFoot);
                            tmp2.SetSheetRef(compFoot.SheetIndex, (ESheetSide)compFoot.SheetSide);
                            tmp2.Alternatives.Clear();
                            rslt = true;
                        }
                        else
                            modDebug.log_debug("FindFooter", "Field " + FooterSourceFields[row] + "=" + compFoot.Value.Text + " could not be assigned, target field " + wFieldDest + " is missing");
                    }
                    else
                        modDebug.log_debug("FindFooter", "Field " + FooterSourceFields[row] + "=" + compFoot.Value.Text + " could not be assigned");
                }
                // The value of goods is handled only when it is mapped.
                if (gFieldMapping.ValueOfGoods.Length > 0)
                {
                    var val = (IField)modBase.GetOutputRegion(Result, gFieldMapping.ValueOfGoods);
                    if (val.Value.Text.Length > 0)
                    {
                        if (FooterValues[8] > 0 && (FooterValues[9] > 0 || FooterValues[10] > 0 || FooterValues[11] > 0))
                        {
                            string t = (FooterValues[8] + FooterValues[9] + FooterValues[10] + FooterValues[11]).ToString();
                            val.Value.Text = Externals.AmountFromVariant(Convert.ToDecimal(t));
                        }
                    }
                    else if (total > -1)
                    {
                        var compFoot = (IField)completeFooter.Regions.get_Item(tmp_Fields2[total]);
                        if (compFoot.Value.Text.Length > 0)
                        {
                            val.SetSheetRef(compFoot.SheetIndex, (ESheetSide)compFoot.SheetSide);
                        }

                        // Computed as the net amounts minus the extra charges plus the discount.
                        // For example, NETTO1 100, NEBENKOSTEN1 5 and RABATT 2 give 97. The found
                        // footer field is copied only when it equals this sum.
                        string t = (FooterValues[0] + FooterValues[1] + FooterValues[2] + FooterValues[3] - FooterValues[4] - FooterValues[5] - FooterValues[6] + FooterValues[7]).ToString();
                        if (modBase.tDblVal(t) == FooterValues[total] && compFoot.Value.Text.Length > 0)
                        {
                            ContextGlobals.AssignFields(val, compFoot);
                            val.Alternatives.Clear();
                        }
                        else
                        {
                            val.Value.Text = Externals.AmountFromVariant(Convert.ToDecimal(t));
                        }
                    }
                }

                // Repeats the country and tax rate lookup of Footer_GetConfig, without the error
                // log, so the correction uses the same rates as the footer config.
                string[] TaxRates = new string[4];
                IField Creditor = (IField)modBase.GetOutputRegion(Result, gFieldMapping.CreditorId);
                string CountryCode;
                if (Creditor == null)
                {
                    CountryCode = ContextGlobals.gDefaultCountryCode;
                }
                else
                {
                    string TaxIds = Creditor.Value.Text;
                    if (TaxIds.Length == 0)
                    {
                        CountryCode = ContextGlobals.gDefaultCountryCode;
                    }
                    else
                    {
                        var fldNames = new object[1] { ContextGlobals.gDatabaseMapping.CreditorData.ColumnId };
                        var values = new object[1] { TaxIds };
                        var operators = new object[1] { 3 };

                        foreach (string key in ContextGlobals.gCreditorFilterColumns.Keys)
                        {
                            Array.Resize(ref fldNames, fldNames.Length + 1);
                            fldNames[fldNames.Length - 1] = key;

                            Array.Resize(ref values, values.Length + 1);
                            if (!Result.Regions.get_ItemExists(ContextGlobals.gCreditorFilterColumns[key]))
                            {
                                throw new ApplicationException("Creditor filter field " + ContextGlobals.gCreditorFilterColumns[key] + " does not exist!");
                            }
                            else
                            {
                                var f = (IField)Result.Regions.get_Item(ContextGlobals.gCreditorFilterColumns[key]);
                                values[values.Length - 1] = f.Value.Text;
                            }

                            Array.Resize(ref operators, operators.Length + 1);
                            operators[operators.Length - 1] = 3;
                        }

                        int[] matches = ConvertTo.IntArray(Finders.CatDB4Context.FullMatch(ContextGlobals.gDatabaseMapping.CreditorData.Name, fldNames, values, operators, 100));
                        if (matches.GetUpperBound(0) >= 0)
                        {
                            CountryCode = Finders.CatDB4Context.Select(ContextGlobals.gDatabaseMapping.CreditorData.Name, ContextGlobals.gDatabaseMapping.CreditorData.ColumnCountryCode, matches[0]);
                        }
                        else
                        {
                            CountryCode = ContextGlobals.gDefaultCountryCode;
                        }
                    }
                }

                TaxRates[0] = "19.00";
                TaxRates[1] = "16.00";
                TaxRates[2] = "7.00";
                TaxRates[3] = "0.00";
                var matches2 = ConvertTo.IntArray(Finders.CatDB4Context.FullMatch(ContextGlobals.gDatabaseMapping.TaxData.Name, new object[] { ContextGlobals.gDatabaseMapping.TaxData.ColumnCountryCode }, new object[] { CountryCode }, new object[] { 3 }, 100));
                if (matches2.GetUpperBound(0) >= 0)
                {
                    TaxRates[0] = Finders.CatDB4Context.Select(ContextGlobals.gDatabaseMapping.TaxData.Name, ContextGlobals.gDatabaseMapping.TaxData.ColumnTax1, matches2[0]);
                    TaxRates[1] = Finders.CatDB4Context.Select(ContextGlobals.gDatabaseMapping.TaxData.Name, ContextGlobals.gDatabaseMapping.TaxData.ColumnTax2, matches2[0]);
                    TaxRates[2] = Finders.CatDB4Context.Select(ContextGlobals.gDatabaseMapping.TaxData.Name, ContextGlobals.gDatabaseMapping.TaxData.ColumnTax3, matches2[0]);

                    if (Finders.CatDB4Context.ColumnExists(ContextGlobals.gDatabaseMapping.TaxData.Name, ContextGlobals.gDatabaseMapping.TaxData.ColumnTax4))
                    {
                        TaxRates[3] = Finders.CatDB4Context.Select(ContextGlobals.gDatabaseMapping.TaxData.Name, ContextGlobals.gDatabaseMapping.TaxData.ColumnTax4, matches2[0]);
                    }
                }

#region Correct MWST's


                // With net, tax and rate fields mapped and a positive net amount, rate 1 stops at
                // the first matching rate; for example net 100 with tax 7 and rates 19, 16, 7, 0
                // writes 7.
                if (gFieldMapping.NetAmount1.Length > 0 && gFieldMapping.TaxAmount1.Length > 0 && gFieldMapping.TaxRate1.Length > 0)
                {
                    var Field = (IField)modBase.GetOutputRegion(Result, gFieldMapping.NetAmount1);
                    double NetAmount = modBase.tDblVal(Field.Value.Text);
                    Field = (IField)modBase.GetOutputRegion(Result, gFieldMapping.TaxAmount1);
                    double VatAmount = modBase.tDblVal(Field.Value.Text);
                    if (NetAmount > 0)
                    {
                        foreach (string tr in TaxRates)
                            if (SetFooterTaxRate(Result, gFieldMapping.TaxRate1, Field, tr, NetAmount, VatAmount))
                                break;
                    }
                }

                if (gFieldMapping.NetAmount2.Length > 0 && gFieldMapping.TaxAmount2.Length > 0 && gFieldMapping.TaxRate2.Length > 0)
                {
                    var Field = (IField)modBase.GetOutputRegion(Result, gFieldMapping.NetAmount2);
                    double NetAmount = modBase.tDblVal(Field.Value.Text);
                    Field = (IField)modBase.GetOutputRegion(Result, gFieldMapping.TaxAmount2);
                    double VatAmount = modBase.tDblVal(Field.Value.Text);
                    if (NetAmount > 0)
                    {
                        // For rates 2 to 4 every rate is tried without stopping, so each match
                        // rewrites the field and the last matching rate in the list remains.
                        foreach (string tr in TaxRates)
                            SetFooterTaxRate(Result, gFieldMapping.TaxRate2, Field, tr, NetAmount, VatAmount);
                    }
                }



                if (gFieldMapping.NetAmount3.Length > 0 && gFieldMapping.TaxAmount3.Length > 0 && gFieldMapping.TaxRate3.Length > 0)
                {
                    var Field = (IField)modBase.GetOutputRegion(Result, gFieldMapping.NetAmount3);
                    double NetAmount = modBase.tDblVal(Field.Value.Text);
                    Field = (IField)modBase.GetOutputRegion(Result, gFieldMapping.TaxAmount3);
                    double VatAmount = modBase.tDblVal(Field.Value.Text);
                    if (NetAmount > 0)
                    {
                        foreach (string tr in TaxRates)
                            SetFooterTaxRate(Result, gFieldMapping.TaxRate3, Field, tr, NetAmount, VatAmount);
                    }
                }

                if (gFieldMapping.NetAmount4.Length > 0 && gFieldMapping.TaxAmount4.Length > 0 && gFieldMapping.TaxRate4.Length > 0)
                {
                    var Field = (IField)modBase.GetOutputRegion(Result, gFieldMapping.NetAmount4);
                    double NetAmount = modBase.tDblVal(Field.Value.Text);
                    Field = (IField)modBase.GetOutputRegion(Result, gFieldMapping.TaxAmount4);
                    double VatAmount = modBase.tDblVal(Field.Value.Text);
                    if (NetAmount > 0)
                    {
                        foreach (string tr in TaxRates)
                            SetFooterTaxRate(Result, gFieldMapping.TaxRate4, Field, tr, NetAmount, VatAmount);
                    }
                }
                #endregion

                // The weight is added after a completed footer search.
                if (FieldWeights.AreUsed)
                {
                    SuperDoc.AddFieldWeight(FieldWeights.ComplexFinder);
                    modDebug.log_debug("FindFooter", "Field weight increased to: " + SuperDoc.GetFieldWeights());
                }

                return rslt;
            }
            catch (Exception ex)
            {
                var tmp = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Checks that every mapped header, creditor and footer field exists in the result, and
        /// that every position column mapping exists in the position table when that table is
        /// mapped.
        /// </summary>
        private void CheckFieldMapping(RID Result)
        {
            try
            {
                modBase.CheckIfFieldExists(Result, gFieldMapping.CreditorId);
                modBase.CheckIfFieldExists(Result, gFieldMapping.CreditorBankNumber);
                modBase.CheckIfFieldExists(Result, gFieldMapping.CreditorAccountNumber);
                modBase.CheckIfFieldExists(Result, gFieldMapping.CreditorIBAN);
                modBase.CheckIfFieldExists(Result, gFieldMapping.CreditorSalesTaxId);
                modBase.CheckIfFieldExists(Result, gFieldMapping.CreditorTaxId);
                modBase.CheckIfFieldExists(Result, gFieldMapping.DocumentDate);
                modBase.CheckIfFieldExists(Result, gFieldMapping.Currency1);
                modBase.CheckIfFieldExists(Result, gFieldMapping.NetAmount1);
                modBase.CheckIfFieldExists(Result, gFieldMapping.TaxAmount1);
                modBase.CheckIfFieldExists(Result, gFieldMapping.NetAmount2);
                modBase.CheckIfFieldExists(Result, gFieldMapping.TaxAmount2);
                modBase.CheckIfFieldExists(Result, gFieldMapping.NetAmount3);
                modBase.CheckIfFieldExists(Result, gFieldMapping.TaxAmount3);
                modBase.CheckIfFieldExists(Result, gFieldMapping.GrossAmount);
                modBase.CheckIfFieldExists(Result, gFieldMapping.ValueOfGoods);
                modBase.CheckIfFieldExists(Result, gFieldMapping.Discount);
                modBase.CheckIfFieldExists(Result, gFieldMapping.ExtraCharges1);
                modBase.CheckIfFieldExists(Result, gFieldMapping.ExtraCharges2);
                modBase.CheckIfFieldExists(Result, gFieldMapping.ExtraCharges3);
                modBase.CheckIfFieldExists(Result, gFieldMapping.TableOfPositionData);
                if (gFieldMapping.TableOfPositionData.Length > 0)
                {
                    ITable RPosData = (ITable)Result.Regions.get_Item(gFieldMapping.TableOfPositionData);
                    modBase.CheckIfColumnExists(RPosData, gFieldMapping.PosQuantity);
                    modBase.CheckIfColumnExists(RPosData, gFieldMapping.PosQuantityUnit);
                    modBase.CheckIfColumnExists(RPosData, gFieldMapping.PosSinglePrice);
                    modBase.CheckIfColumnExists(RPosData, gFieldMapping.PosDiscount);
                    modBase.CheckIfColumnExists(RPosData, gFieldMapping.PosDiscountRate);
                    modBase.CheckIfColumnExists(RPosData, gFieldMapping.PosExtraCharge);
                    modBase.CheckIfColumnExists(RPosData, gFieldMapping.PosPricingUnit);
                    modBase.CheckIfColumnExists(RPosData, gFieldMapping.PosTotalNetAmount);
                    modBase.CheckIfColumnExists(RPosData, gFieldMapping.PosArticleNumber);
                    modBase.CheckIfColumnExists(RPosData, gFieldMapping.PosArticleText);
                }
            }
            catch (Exception ex)
            {
                var tmp = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Checks only the database columns of enabled searches: creditor columns for creditor
        /// search, the quantity table for table search, and the creditor, tax, own tax id and
        /// currency columns for footer search.
        /// </summary>
        private void CheckDatabaseMapping()
        {
            try
            {
                if (m_CreditorSearchMode > -1)
                {
                    var DbCreditor = ContextGlobals.gDatabaseMapping.CreditorData;
                    modBase.CheckIfDatabaseColumnExists(DbCreditor.Name, DbCreditor.ColumnId);
                    modBase.CheckIfDatabaseColumnExists(DbCreditor.Name, DbCreditor.ColumnBankNumber);
                    modBase.CheckIfDatabaseColumnExists(DbCreditor.Name, DbCreditor.ColumnAccountNumber);
                    modBase.CheckIfDatabaseColumnExists(DbCreditor.Name, DbCreditor.ColumnIBAN, true);
                    modBase.CheckIfDatabaseColumnExists(DbCreditor.Name, DbCreditor.ColumnSalesTaxId, true);
                    modBase.CheckIfDatabaseColumnExists(DbCreditor.Name, DbCreditor.ColumnTaxId, true);
                }
                if (m_TableSearchMode > -1)
                {
                    var DbQuantity = ContextGlobals.gDatabaseMapping.Quantities;
                    modBase.CheckIfDatabaseColumnExists(DbQuantity.Name, DbQuantity.ColumnKey);
                    modBase.CheckIfDatabaseColumnExists(DbQuantity.Name, DbQuantity.ColumnValue);
                }

                if (Finders.Footer.SearchMode > -1)
                {
                    var DbCreditor = ContextGlobals.gDatabaseMapping.CreditorData;
                    modBase.CheckIfDatabaseColumnExists(DbCreditor.Name, DbCreditor.ColumnId);
                    modBase.CheckIfDatabaseColumnExists(DbCreditor.Name, DbCreditor.ColumnCountryCode);

                    var DbTax = ContextGlobals.gDatabaseMapping.TaxData;
                    modBase.CheckIfDatabaseColumnExists(DbTax.Name, DbTax.ColumnCountryCode);
                    modBase.CheckIfDatabaseColumnExists(DbTax.Name, DbTax.ColumnTax1);
                    modBase.CheckIfDatabaseColumnExists(DbTax.Name, DbTax.ColumnTax2);
                    modBase.CheckIfDatabaseColumnExists(DbTax.Name, DbTax.ColumnTax3);

                    var DbOwnSalesTaxId = ContextGlobals.gDatabaseMapping.OwnSalesTaxIdData;
                    modBase.CheckIfDatabaseColumnExists(DbOwnSalesTaxId.Name, DbOwnSalesTaxId.ColumnSalesTaxId, true);

                    var DbCurrencies = ContextGlobals.gDatabaseMapping.Currencies;
                    modBase.CheckIfDatabaseColumnExists(DbCurrencies.Name, DbCurrencies.ColumnKey, true);
                    modBase.CheckIfDatabaseColumnExists(DbCurrencies.Name, DbCurrencies.ColumnValue, true);
                    modBase.CheckIfDatabaseColumnExists(DbCurrencies.Name, DbCurrencies.ColumnNList, true);
                }
            }
            catch (Exception ex)
            {
                var tmp = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Validates one address matching before use. It needs an output table name and existing
        /// columns for street, zip code and id, plus company and city when those are mapped, mode 1
        /// or 2, and search mode 1 or 5; otherwise it throws.
        /// </summary>
        private bool CheckAddressMatching(CAddressMatching am)
        {
            try
            {
                if (am.AddressMatchOutputTable.Length == 0)
                {
                    throw new ApplicationException("CheckAddressMatching: No AddressMatchOutputTable defined");
                }
                if (am.AddressMatchCompany.Length > 0)
                {
                    modBase.CheckIfDatabaseColumnExists(am.AddressMatchTable, am.AddressMatchCompany);
                }
                modBase.CheckIfDatabaseColumnExists(am.AddressMatchTable, am.AddressMatchStreet);
                if (am.AddressMatchCity.Length > 0)
                {
                    modBase.CheckIfDatabaseColumnExists(am.AddressMatchTable, am.AddressMatchCity);
                }
                modBase.CheckIfDatabaseColumnExists(am.AddressMatchTable, am.AddressMatchZipCode);
                modBase.CheckIfDatabaseColumnExists(am.AddressMatchTable, am.AddressMatchID);
                if (am.AddressMatchMode != 1 && am.AddressMatchMode != 2)
                {
                    throw new ApplicationException("Illegal AddressMatchMode = " + am.AddressMatchMode);
                }
                if (am.AddressMatchSearchMode != 1 && am.AddressMatchSearchMode != 5)
                {
                    throw new ApplicationException("Illegal AddressMatchSearchMode = " + am.AddressMatchSearchMode);
                }
                return true;
            }
            catch (Exception ex)
            {
                var tmp = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Fills the shared "tmp" field with the first segment containing (x, y) on the given
        /// sheet, formatted for the field type. f is set to null when no free text or no segment is
        /// found.
        /// </summary>
        private void wPeekField(SuperDoc SuperDoc, int SheetIndex, int x, int y, ERegionType FieldType, ref IField f, int Precision)
        {
            try
            {
                if (SuperDoc == null)
                    throw new ApplicationException("PeekField: Context requires a valid superdoc parameter");

                GeneratorRID.Name = "GeneratorRID";
                // GeneratorRID serves as the environment result, so the free text comes from the
                // superdoc given here.
                ContextEnvironment.Init(GeneratorRID, SuperDoc);
                bool Found;
                string R;
                int S, I;
                string SDocDefName;

                // A page superdoc (level 0) is used directly, and a document (level 1) must have
                // SheetIndex as a valid child. Attachment pages and other levels throw.
                if (SuperDoc.Level == 0)
                {
                    if (SuperDoc.Kind == EDocKind.dkAttachment)
                        throw new ApplicationException("PeekField: Peeking in the freetext not possible on attachment page!");

                    SDocDefName = ContextBase.GetDocDefNameForPageSuperDoc(SuperDoc);
                }
                else if (SuperDoc.Level == 1)
                {
                    if (!(SheetIndex < SuperDoc.Children.Count))
                        throw new ApplicationException("PeekField: Page " + SheetIndex + " is not available");

                    if (SuperDoc.Children[SheetIndex].Kind == EDocKind.dkAttachment)
                        throw new ApplicationException("PeekField: Peeking in the freetext not possible on attachment page!");

                    SDocDefName = ContextBase.GetDocDefNameForPageSuperDoc(SuperDoc.Children[SheetIndex]);
                }
                else
                    throw new ApplicationException("PeekField: Invalid SuperDoc level");

                RegBase.ReInitializeDateRE();

                f = null;
                if (GeneratorRID.Regions.get_ItemExists("tmp"))
                {
                    GeneratorRID.Regions.Remove("tmp");
                    Externals.ClearGCDummy();
                }
                f = (IField)(GeneratorRID.Regions.Create("tmp", Zendelor.DRID.Interop.ERegionType.rtField));


                Found = false;
                string name = Externals.GetClassifierFromPrefix(ContextGlobals.gClassifierPrefix);

                // A sheet beyond the free text's pages logs a warning and returns null.
                if (SheetIndex >= ContextEnvironment.EnhancedText.FreeText.Pages.Count)
                {
                    modDebug.log_debug2("PeekField", "Warning: No FreeText on sheet " + SheetIndex);
                    f = null;
                    return;
                }

                var P = ContextEnvironment.EnhancedText.FreeText.Pages[SheetIndex];
                // The point must lie in a line box and then in one of its segments; a line that
                // contains the point but none of whose segments do is passed over.
                for (I = 0; I < P.Lines.Count; I++)
                {
                    var L = P.Lines[I];
                    if (L.BoundingBox.Contains(x, y))
                    {
                        for (S = 0; S < L.Segments.Count; S++)
                        {
                            var BoundBox = L.Segments[S].BoundingBox;
                            if (BoundBox.Contains(x, y))
                            {
                                Found = true;
                                f.Value.Text = L.Segments[S].Value;
                                f.BoundingBox.SetCoordinates(BoundBox.Left, BoundBox.Top, BoundBox.Right, BoundBox.Bottom);
                                f.SetSheetRef(SheetIndex, ESheetSide.ssFront);
                                break;
                            }
                        }
                        if (Found)
                        {
                            break;
                        }


                    }
                }

                if (!Found)
                {
                    f = null;
                    return;
                }

                // Amounts lose spaces before trimming, e.g. "1 234,50" becomes "1234,50", and are
                // then formatted. Dates are formatted from the trimmed date, floats are formatted
                // with the precision only when decimal support is active, and other types keep the
                // raw text.
                if (FieldType == ERegionType.rtAmount)
                {
                    f.Value.Text = f.Value.Text.Replace(" ", "");
                    R = Trim.Amount(f.Value.Text.ToString());
                    if (R != null)
                        f.Value.Text = Externals.FormatField(ERegionType.rtAmount, R, EFormatFieldFlag.ffFormatField, 0);
                }
                else if (FieldType == ERegionType.rtDate)
                {
                    R = Trim.Date(f.Value.Text.ToString());
                    if (R != null)
                        f.Value.Text = RegBase.FormatDateFieldEx(R);
                }
                else if (gDecimalActive)
                {
                    if (FieldType == ERegionType.rtFloat)
                    {
                        f.Value.Text = f.Value.Text.Replace(" ", "");
                        R = Trim.Amount(f.Value.Text.ToString());
                        if (R != null)
                            f.Value.Text = Externals.FormatField(ERegionType.rtFloat, R, EFormatFieldFlag.ffFormatField, Precision);
                    }
                }
            }
            catch (Exception ex)
            {
                var tmp = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Collects every segment whose coverage with the rectangle reaches the threshold. The
        /// first sets the value, and later ones are appended to the text and widen the value box,
        /// with each segment also added as an alternative. Unlike wPeekField, a miss leaves f as
        /// the empty "tmp" field instead of null.
        /// </summary>
        private void wPeekArea(SuperDoc SuperDoc, int SheetIndex, IRect rect, double coverage, ref IField f, ERegionType FieldType, int Precision)
        {
            try
            {
                if (SuperDoc == null)
                    throw new ApplicationException("PeekArea: Context requires a valid superdoc parameter");

                GeneratorRID.Name = "GeneratorRID";
                ContextEnvironment.Init(GeneratorRID, SuperDoc);
                string R;
                bool Found;
                int S, I;
                string DocDefName = "";

                if (SuperDoc.Level == 0)
                {
                    if (SuperDoc.Kind == EDocKind.dkAttachment)
                        throw new ApplicationException("PeekArea: Peeking in the freetext not possible on attachment page!");

                    DocDefName = ContextBase.GetDocDefNameForPageSuperDoc(SuperDoc);
                }
                else if (SuperDoc.Level == 1)
                {
                    if (!(SheetIndex < SuperDoc.Children.Count))
                        throw new ApplicationException("PeekArea: Page " + SheetIndex + " is not available");

                    if (SuperDoc.Children[SheetIndex].Kind == EDocKind.dkAttachment)
                        throw new ApplicationException("PeekArea: Peeking in the freetext not possible on attachment page!");

                    DocDefName = ContextBase.GetDocDefNameForPageSuperDoc(SuperDoc.Children[SheetIndex]);
                }
                else
                    throw new ApplicationException("PeekArea: Invalid SuperDoc level");

                if (GeneratorRID.Regions.get_ItemExists("tmp"))
                {
                    GeneratorRID.Regions.Remove("tmp");
                    Externals.ClearGCDummy();
                }
                f = (IField)(GeneratorRID.Regions.Create("tmp", Zendelor.DRID.Interop.ERegionType.rtField));

                Found = false;
                if (SheetIndex >= ContextEnvironment.EnhancedText.FreeText.Pages.Count)
                {
                    modDebug.log_debug2("PeekArea", "Warning: No FreeText on sheet " + SheetIndex + " for superdoc " + SuperDoc.Id + " level " + SuperDoc.Level);
                    f = null;
                    return;
                }

                var P = ContextEnvironment.EnhancedText.FreeText.Pages[SheetIndex];
                for (I = 0; I < P.Lines.Count; I++)
                {
                    var L = P.Lines[I];
                    for (S = 0; S < L.Segments.Count; S++)
                    {
                        string tmpValue;
                        IValue Alternative;
                        var segment = L.Segments[S];
                        var BoundBox = segment.BoundingBox;
                        

                        // The coverage returned by tGetRectPercentageCoverage is compared with the
                        // caller's threshold as given.
                        if (modBase.tGetRectPercentageCoverage(rect.Left, rect.Top, rect.Right, rect.Bottom, BoundBox.Left, BoundBox.Top, BoundBox.Right, BoundBox.Bottom) >= coverage)
                        {
                            Found = true;

                            // The first matching segment sets value, box and sheet reference.
                            if (f.Value.BoundingBox.IsEmpty)
                            {
                                tmpValue = segment.Value;
                                f.Value.Text = tmpValue;
                                f.BoundingBox.SetCoordinates(BoundBox.Left, BoundBox.Top, BoundBox.Right, BoundBox.Bottom);
                                f.SetSheetRef(SheetIndex, ESheetSide.ssFront);

                                Alternative = f.Alternatives.Create(-1);
                                Alternative.Text = tmpValue;
                                Alternative.SetSheetRef(SheetIndex, ESheetSide.ssFront);
                                Alternative.BoundingBox.SetCoordinates(BoundBox.Left, BoundBox.Top, BoundBox.Right, BoundBox.Bottom);
                            }
                            else 
                            {
                                tmpValue = segment.Value;
                                // Amount and date segments are joined without a space; float
                                // segments also are when decimal support is active; all other
                                // segments are joined with one space.
                                if (FieldType == ERegionType.rtAmount || FieldType == ERegionType.rtDate)
                                {
                                    f.Value.Text = f.Value.Text + tmpValue;
                                }
                                else if (gDecimalActive)
                                {
                                    if (FieldType == ERegionType.rtFloat)
                                    {
                                        f.Value.Text = f.Value.Text + tmpValue;
                                    }
                                    else
                                    {
                                        f.Value.Text = f.Value.Text + " " + tmpValue;
                                    }
                                }
                                else
                                {
                                    f.Value.Text = f.Value.Text + " " + tmpValue;
                                }

                                // The value box grows to cover every collected segment.
                                f.Value.BoundingBox.SetCoordinates(Math.Min(f.Value.BoundingBox.Left, BoundBox.Left),
                                                                   Math.Min(f.Value.BoundingBox.Top, BoundBox.Top),
                                                                   Math.Max(f.Value.BoundingBox.Right, BoundBox.Right),
                                                                   Math.Max(f.Value.BoundingBox.Bottom, BoundBox.Bottom));

                                Alternative = f.Alternatives.Create(-1);
                                Alternative.Text = tmpValue;
                                Alternative.SetSheetRef(SheetIndex, ESheetSide.ssFront);
                                Alternative.BoundingBox.SetCoordinates(BoundBox.Left, BoundBox.Top, BoundBox.Right, BoundBox.Bottom);
                            }
                        }
                    }
                }

                if (!Found)
                    return;

                // The joined text is formatted like in wPeekField; only here are the date patterns
                // re-initialised right before trimming the date.
                if (FieldType == ERegionType.rtAmount)
                {
                    f.Value.Text = f.Value.Text.Replace(" ", "");
                    R = Trim.Amount(f.Value.Text.ToString());
                    if (R != null)
                        f.Value.Text = Externals.FormatField(ERegionType.rtAmount, (R), EFormatFieldFlag.ffFormatField, 0);
                }
                else if (FieldType == ERegionType.rtDate)
                {
                    RegBase.ReInitializeDateRE();
                    R = Trim.Date(f.Value.Text.ToString());
                    if (R != null)
                        f.Value.Text = RegBase.FormatDateFieldEx(R);
                }
                else if (gDecimalActive)
                {
                    if (FieldType == ERegionType.rtFloat)
                    {
                        f.Value.Text = f.Value.Text.Replace(" ", "");
                        R = Trim.Amount(f.Value.Text.ToString());
                        if (R != null)
                            f.Value.Text = Externals.FormatField(ERegionType.rtFloat, (R), EFormatFieldFlag.ffFormatField, Precision);
                    }

                }
            }
            catch (Exception ex)
            {
                var tmp = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// A region counts as designed when the CID document named like the result has it in its
        /// template and holds it either as a document-level region or on any page. Unknown
        /// documents give false.
        /// </summary>
        public bool RegionIsDesigned(RID result, string Name)
        {
            try
            {
                if (Externals.CIDDocuments.get_ItemExists(result.Name))
                {
                    var CIDDocument = Externals.CIDDocuments.get_Item(result.Name);
                    var CIDDocumentTemplate = CIDDocument.Template;
                    if (!CIDDocumentTemplate.Regions.get_ItemExists(Name))
                        return false;

                    var CIDRegionTemplateLink = CIDDocumentTemplate.Regions.get_Item(Name);
                    if (CIDRegionTemplateLink.IsDocumentRegion)
                        if (CIDDocument.Regions.get_ItemExists(Name))
                            return true;


                    foreach (Zendelor.DCID.Interop.IPage CIDPage in CIDDocument.Pages)
                        if (CIDPage.Regions.get_ItemExists(Name))
                                return true;
                }

                return false;
            }
            catch (Exception ex)
            {
                var tmp = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// A table column counts as designed only when both the table and the column name are
        /// designed regions of the document.
        /// </summary>
        public bool TableRegionIsDesigned(RID result, string tableName, string Name)
        {
            try
            {
                if (!RegionIsDesigned(result, tableName))
                {
                    return false;
                }
                if (!RegionIsDesigned(result, Name))
                {
                    return false;
                }
                return true;
            }
            catch (Exception ex)
            {
                var tmp = ex.StackTrace;
                throw;
            }
        }

        #endregion
    }
}
