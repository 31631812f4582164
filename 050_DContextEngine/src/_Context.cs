/*
 * Declares the main COM interface of the context engine, with a fixed Guid. It exposes
 * configuration properties, and create/add pairs for search fields, table search fields, address
 * matching and document split fields. It also declares reloading and checking of trained fields,
 * completion of page and document results, peeking at fields and areas, extraction of search
 * fields, creditor, date and address, and field training calls. Most operations come in pairs: one
 * with object parameters for late binding and one with typed interop parameters, each with its own
 * DispId.
 */
using System.Runtime.InteropServices;
using SuperDoc = Zendelor.DCore.Interop.SuperDoc;
using RID = Zendelor.DRID.Interop.RID;
using IField = Zendelor.DRID.Interop.IField;
using IRect = Zendelor.DRID.Interop.IRect;
using ERegionType = Zendelor.DCID.Interop.ERegionType;
using IPages = Zendelor.DRecoResult.Interop.IPages;

namespace DContextEngine
{
    [Guid("4A3C7748-7897-4788-9C5E-15021B1A46DD")]
    public interface _Context
    {
        /// <summary>
        /// Get-only, unlike most settings below.
        /// </summary>
        [DispId(1)]
        string Version { get; }

        [DispId(2)]
        int DebugMask { get; set; }

        [DispId(3)]
        string ClassifierPrefix { get; set; }

        [DispId(4)]
        bool Initialized { get; set; }

        /// <summary>
        /// FieldMapping and DatabaseMapping are get-only, so callers change settings through the
        /// returned objects rather than replacing them.
        /// </summary>
        [DispId(5)]
        CFieldMapping FieldMapping { get; }

        [DispId(6)]
        CDatabaseMapping DatabaseMapping { get; }

        [DispId(7)]
        int CreditorSearchMode { get; set; }

        [DispId(8)]
        int AddressSearchMode { get; set; }

        [DispId(9)]
        int TableSearchMode { get; set; }

        [DispId(10)]
        int FooterSearchMode { get; set; }

        [DispId(11)]
        int DocSplitMode { get; set; }

        [DispId(12)]
        double ArithmeticTolerance { get; set; }

        [DispId(13)]
        string DefaultCountryCode { get; set; }

        [DispId(14)]
        string DefaultCurrency { get; set; }

        [DispId(15)]
        int PosPriceOutputMode { get; set; }

        [DispId(16)]
        string UserPropScanDate { get; set; }

        /// <summary>
        /// Readable and writable, unlike the set-only function properties of CMatchParams and
        /// CSearchField.
        /// </summary>
        [DispId(17)]
        object TrainingIDFunc { get; set; }

        [DispId(18)]
        bool CreditorVariableBankAccountLength { get; set; }

        [DispId(19)]
        bool EnablePUTen { get; set; }

        [DispId(20)]
        int FingerprintTrainingMode { get; set; }

        /// <summary>
        /// String indexer keyed by Name; both reading and assigning go through DispId 21.
        /// </summary>
        [DispId(21)]
        string this[string Name] { get; set; }

        [DispId(22)]
        void Connect(object AppObject);

        [DispId(23)]
        void Reset();

        /// <summary>
        /// Create returns a new CSearchField; the Add overloads below accept it either as object or
        /// as its concrete type.
        /// </summary>
        [DispId(24)]
        CSearchField CreateSearchField();

        [DispId(25)]
        void AddSearchField(object sf);

        [DispId(26)]
        void AddSearchField(CSearchField sf);

        [DispId(27)]
        void AddTableSearchField(object sf);

        [DispId(28)]
        void AddTableSearchField(CSearchField sf);

        [DispId(29)]
        CAddressMatching CreateAddressMatching();

        [DispId(30)]
        void AddAddressMatching(object am);

        [DispId(31)]
        void AddAddressMatching(CAddressMatching am);

        [DispId(32)]
        CDocSplitField CreateDocSplitField();

        [DispId(33)]
        void AddDocSplitField(object sf);

        [DispId(34)]
        void AddDocSplitField(CDocSplitField sf);

        /// <summary>
        /// The only reset for one of the Add groups; search fields and address matchings have none
        /// here.
        /// </summary>
        [DispId(35)]
        void ResetDocSplitFields();

        /// <summary>
        /// The Ext variants return a string, while ReloadTrainedFields returns bool. The object
        /// overloads take ReloadMode as int, and the typed ones take Context.ETrainingReloadMode.
        /// </summary>
        [DispId(36)]
        string ReloadTrainedFieldsExt(object superdoc, object Result, int ReloadMode);

        [DispId(37)]
        string ReloadTrainedFieldsExt(SuperDoc SuperDoc, RID result, Context.ETrainingReloadMode ReloadMode);

        [DispId(38)]
        bool ReloadTrainedFields(object superdoc, object Result, int ReloadMode);

        [DispId(39)]
        bool ReloadTrainedFields(SuperDoc SuperDoc, RID result, Context.ETrainingReloadMode ReloadMode);

        /// <summary>
        /// Follows the same Ext pattern: string result for the Ext form, bool for the plain form.
        /// </summary>
        [DispId(40)]
        string CheckIfReloadFieldsAvailableExt(object superdoc, object Result, int ReloadMode);

        [DispId(41)]
        string CheckIfReloadFieldsAvailableExt(SuperDoc SuperDoc, RID result, Context.ETrainingReloadMode ReloadMode);

        [DispId(42)]
        bool CheckIfReloadFieldsAvailable(object superdoc, object Result, int ReloadMode);

        [DispId(43)]
        bool CheckIfReloadFieldsAvailable(SuperDoc SuperDoc, RID result, Context.ETrainingReloadMode ReloadMode);

        [DispId(44)]
        bool CompletePageResult(object superdoc, object PageResult);

        [DispId(45)]
        bool CompletePageResult(SuperDoc superdoc, RID PageResult);

        [DispId(46)]
        bool CompleteDocResult(object superdoc, object Result);

        [DispId(47)]
        bool CompleteDocResult(SuperDoc superdoc, RID Result);

        /// <summary>
        /// Addresses one point, x and y, on the sheet selected by SheetIndex; FieldType is object
        /// in this overload and ERegionType in the typed one.
        /// </summary>
        [DispId(48)]
        IField PeekField(object SuperDoc, int SheetIndex, int x, int y, object FieldType);

        [DispId(49)]
        IField PeekField(SuperDoc SuperDoc, int SheetIndex, int x, int y, ERegionType FieldType);

        /// <summary>
        /// Both overloads default Precision to 2, and both take a coverage double with the
        /// rectangle.
        /// </summary>
        [DispId(50)]
        IField PeekArea(object SuperDoc, int SheetIndex, object rect, double coverage, object FieldType, int Precision = 2);

        [DispId(51)]
        IField PeekArea(SuperDoc SuperDoc, int SheetIndex, IRect rect, double coverage, ERegionType FieldType, int Precision = 2);

        /// <summary>
        /// Works on a recognition result plus a FreetextID and Classifier instead of a SuperDoc;
        /// the typed form uses IPages.
        /// </summary>
        [DispId(52)]
        bool ExtractSearchFieldFromFreetext(object RecoResult, string FreetextID, string Classifier, bool OptimzeReco, object Result, object sf);

        [DispId(53)]
        bool ExtractSearchFieldFromFreetext(IPages RecoResult, string FreetextID, string Classifier, bool OptimzeReco, RID Result, CSearchField sf);

        [DispId(54)]
        bool ExtractSearchField(object superdoc, object Result, object sf);

        [DispId(55)]
        bool ExtractSearchField(SuperDoc superdoc, RID Result, CSearchField sf);

        [DispId(56)]
        bool ExtractCreditor(object superdoc, object Result);

        [DispId(57)]
        bool ExtractCreditor(SuperDoc superdoc, RID Result);

        /// <summary>
        /// Offered only with plain string parameters, so no object overload is needed for late
        /// binding.
        /// </summary>
        [DispId(58)]
        void AddCreditorFilterColumn(string ColumnName, string FieldName);

        /// <summary>
        /// SheetIndex is passed by ref, so the caller's variable can be read and changed by the
        /// call.
        /// </summary>
        [DispId(59)]
        IField ExtractDateFields(object superdoc, object Result, ref int SheetIndex);

        [DispId(60)]
        IField ExtractDateFields(SuperDoc superdoc, RID Result, ref int SheetIndex);

        [DispId(61)]
        bool ExtractAddress(object superdoc, object Result);

        [DispId(62)]
        bool ExtractAddress(SuperDoc superdoc, RID Result);

        /// <summary>
        /// Only the typed overload adds the optional SheetSuperDoc, which defaults to null.
        /// </summary>
        [DispId(63)]
        string TrainField(object @field, bool bregexp, string RelativeField);

        [DispId(64)]
        string TrainField(IField @field, bool bregexp, string RelativeField, SuperDoc SheetSuperDoc = null);

        [DispId(65)]
        void DeleteFieldTraining(object @field);

        [DispId(66)]
        void DeleteFieldTraining(IField @field, SuperDoc SheetSuperDoc = null);

        /// <summary>
        /// Neither overload of the plural form takes a SheetSuperDoc.
        /// </summary>
        [DispId(67)]
        void DeleteFieldTrainings(object @field);

        [DispId(68)]
        void DeleteFieldTrainings(IField @field);

        /// <summary>
        /// strict1 defaults to false; the typed form also accepts an optional SheetSuperDoc.
        /// </summary>
        [DispId(69)]
        string IsFieldTrained(object @field, bool strict1 = false);

        [DispId(70)]
        string IsFieldTrained(IField @field, bool strict1 = false, SuperDoc SheetSuperDoc = null);

        /// <summary>
        /// The two-argument overload has DispId 72 and the three-argument one 71; late-bound
        /// callers rely on these numbers, not on declaration order.
        /// </summary>
        [DispId(72)]
        bool ExistsFieldTrainingForCreditor(string fieldName, string CreditorId);

        [DispId(71)]
        bool ExistsFieldTrainingForCreditor(string fieldName, string CreditorId, bool strict1);

        /// <summary>
        /// Two more settings, declared after the methods, continue the numbering at 73 and 74.
        /// </summary>
        [DispId(73)]
        int TextEnhanceMode { get; set; }

        [DispId(74)]
        bool CreditorAcceptLeadingZeros { get; set; }
    }
}
