// Stand-in for the capture engine's DCore runtime interop (Zendelor.DCore.Interop): Validator, DocHandler and Utilities.
using System;
using System.Globalization;
using System.Linq;
using System.Text;
using Zendelor.DRID.Interop;

namespace Zendelor.DCore.Interop
{
    /// <summary>
    /// Evaluates results by the field rules of the CID (the validation scheme of the document class's region, else of its region
    /// template: AllowEmpty, MinLength, MaxLength, Format, a string format's name or a regular expression) and raises document states.
    /// A field that passes is approved (riApproved, which navigation skips), one that fails is validated with its error.
    /// </summary>
    public partial class _Validator
    {
        internal _Controller owner;
        public bool FieldsChanged { get; private set; }
        private RID result;
        public void SetResult(object Result) { result = (RID)Result; FieldsChanged = false; }
        public bool EvaluateRegion(object Region, bool CompleteEvaluation = true)
        {
            var r = Region as IRegion;
            if (r == null) return false;
            if (Convert.ToInt32(r.State) >= (int)EState.STATE_INCOMPLETE) return Convert.ToInt32(r.ErrorState) == 0;
            bool ok = true;
            if (r is IField) ok = Check((IField)r);
            else if (r.Children != null)
            {
                foreach (IRegion c in r.Children) ok &= EvaluateRegion(c, CompleteEvaluation);
                r.ErrorState = ok ? EError.riNoError : EError.riDescendantsFaulty;
            }
            r.State = ok ? EState.riApproved : EState.riValidated;
            return ok;
        }

        private bool Check(IField f)
        {
            var scheme = Scheme(f.Name);
            string text = f.Value.Text ?? "", error = null;
            EError code = EError.riNoError;
            if (scheme != null)
            {
                if (text.Length == 0) { if (!scheme.AllowEmpty) { code = EError.riIsEmpty; error = "The field " + f.Name + " must not be empty"; } }
                else if (text.Length < scheme.MinLength || (scheme.MaxLength > 0 && text.Length > scheme.MaxLength)) { code = EError.riFormatFailed; error = "The length of field " + f.Name + " is out of range"; }
                else if (!string.IsNullOrEmpty(scheme.Format) && !System.Text.RegularExpressions.Regex.IsMatch(text, "^(?:" + Pattern(scheme.Format) + ")$"))
                { code = EError.riFormatFailed; error = "The field " + f.Name + " does not match the format " + scheme.Format; }
            }
            f.ErrorState = code;
            f.ErrorDescription = error ?? "";
            return code == EError.riNoError;
        }

        /// <summary>The rule of a field of the current document class: its region's own scheme where it overrides, else its template's.</summary>
        private Zendelor.DCID.Interop.IValidationScheme Scheme(string field)
        {
            var cid = owner == null || !owner.IsAttached ? null : owner.Config.CID;
            if (cid == null) return null;
            var doc = result == null || string.IsNullOrEmpty(result.Name) ? null : cid.Documents[result.Name];
            var region = doc == null ? null : doc.Regions[field];
            if (region != null && region.OverrideValidationScheme) return region.ValidationScheme;
            var template = region != null && region.Template != null ? region.Template : cid.RegionTemplates[field];
            return template == null ? null : template.ValidationScheme;
        }

        /// <summary>The regular expression of a string format of that name in the CID, else the text itself.</summary>
        private string Pattern(string format)
        {
            var formats = owner.Config.CID.BaseConfiguration.Formats;
            foreach (var p in typeof(Zendelor.DCID.Interop.IFormats).GetProperties())
            {
                var set = p.GetValue(formats) as Zendelor.DCID.Interop.IStringFormats;
                var f = set == null ? null : set[format];
                if (f != null && !string.IsNullOrEmpty(f.RegularExpression)) return f.RegularExpression;
            }
            return format;
        }

        public bool EvaluateResult(bool CompleteEvaluation = true) { return result != null && EvaluateRegion(result, CompleteEvaluation); }
        public bool RevalidateRegion(object Region) { FieldsChanged = true; var r = Region as IRegion; if (r != null && Convert.ToInt32(r.State) < (int)EState.STATE_INCOMPLETE) r.State = EState.riNone; return EvaluateRegion(Region); }
        public bool RevalidateRegions(object Regions) { bool ok = true; foreach (object r in (System.Collections.IEnumerable)Regions) ok &= RevalidateRegion(r); return ok; }
        public bool NotifyTableContentDeleted(object Table) { FieldsChanged = true; return true; }
        public bool NotifyTableRowAdded(object Table) { FieldsChanged = true; return true; }
        public bool NotifyTableRowDeleted(object Table) { FieldsChanged = true; return true; }
        /// <summary>A document tree passes when no document in it carries an error state.</summary>
        public bool EvaluateDocTree(SuperDoc SuperDoc) { return SuperDoc.ErrorState == EErrorState.crNoError && SuperDoc.children.All(c => EvaluateDocTree(c)); }
        public bool EvaluateAscendingTree(SuperDoc SuperDoc) { for (_SuperDoc d = SuperDoc; d != null; d = d.Parent) if (d.ErrorState != EErrorState.crNoError) return false; return true; }
        /// <summary>Puts the document at the given state, below or above its own (a restored or re-split document goes back to neutral).</summary>
        public void PromoteDocState(SuperDoc SuperDoc, EDocState MaxState, EErrorState ErrorState, string ErrorDescription)
        {
            SuperDoc.State = MaxState;
            SuperDoc.ErrorState = ErrorState;
            SuperDoc.ErrorDescription = ErrorDescription;
        }
    }

    /// <summary>Builds and reshapes document results (RIDs): one sheet per page pair, kept in the RID's sheet list.</summary>
    public partial class _DocHandler
    {
        public RID CreatePageResult(string PageType) { var r = new RIDClass(); r.Name = PageType; return r; }
        public bool CreateDocResult(object DocRes, string DocType) { if (DocRes == null) return false; ((RID)DocRes).Name = DocType; return true; }
        public bool ClearDocResult(object DocRes) { if (DocRes == null) return false; ((RID)DocRes).ClearResult(); return true; }
        public RID ModifyPageType(object PageRes, string NewPageType) { if (PageRes == null) return null; ((RID)PageRes).Name = NewPageType; return (RID)PageRes; }
        public bool ModifyDocType(object DocRes, string NewDocType, bool AssignFirst) { if (DocRes == null) return false; ((RID)DocRes).Name = NewDocType; return true; }
        public bool AppendSheet(object DocRes, object FrontRes, object BackRes) { throw Missing("AppendSheet"); }
        public bool ModifySheet(object Sheet, string NewPageType, int Side) { throw Missing("ModifySheet"); }
        public bool MoveSheetData(object DocRes, int SheetIndex, int SheetIndexBefore) { throw Missing("MoveSheetData"); }
        public bool SaveSheetResults(object DocRes, int SheetIndex) { throw Missing("SaveSheetResults"); }
        public bool TransferSheetData(object DocResSource, int SheetIndex, object DocResDest, int Index) { throw Missing("TransferSheetData"); }
        public bool SwapSheet(object DocRes, int SheetIndex) { throw Missing("SwapSheet"); }
        public bool CheckDocStructure(string DocType, ref string[] FrontTypes, ref string[] BackTypes, ref string[] GuessedFrontTypes, ref string[] GuessedBackTypes, ref EErrorState[] SheetErrors) { throw Missing("CheckDocStructure"); }
        internal _Controller owner;
        /// <summary>Gives the document result the regions its document class defines in the CID, taken over from the sheets' page results where they hold them.</summary>
        public bool BuildDocumentResult(object DocRes)
        {
            var rid = DocRes as RID;
            if (rid == null) return false;
            var doc = owner == null ? null : owner.Config.CID.Documents[rid.Name];
            if (doc == null) return true;
            foreach (Zendelor.DCID.Interop.IRegion def in doc.Regions)
            {
                if (rid.Regions.get_ItemExists(def.Name)) continue;
                int t = (int)def.RegionType;
                var made = rid.Regions.Create(def.Name, t == (int)Zendelor.DCID.Interop.ERegionType.ciTable || t == (int)Zendelor.DCID.Interop.ERegionType.ciSuperTable ? ERegionType.riTable : ERegionType.riField);
                foreach (ISheet sh in rid.Sheets)
                    foreach (var page in new[] { sh.Front, sh.Back })
                        if (page != null && page.Regions.get_ItemExists(def.Name) && made is IField && page.Regions[def.Name] is IField) { ((IField)made).Assign((IField)page.Regions[def.Name]); goto next; }
                next:;
            }
            return true;
        }
        public bool RebuildSingleRegions(object DocRes) { throw Missing("RebuildSingleRegions"); }
        /// <summary>Carries the result's state over to the document: an erroneous result marks the document as failed validation.</summary>
        public bool TranslateResultState(object DocRes, SuperDoc SuperDoc)
        {
            var r = DocRes as IRegion;
            if (r == null || SuperDoc == null) return false;
            if (Convert.ToInt32(r.ErrorState) != 0) { SuperDoc.ErrorState = EErrorState.crResultValidationFailed; SuperDoc.ErrorDescription = r.ErrorDescription; }
            return true;
        }
        public bool CompleteDocumentResult(SuperDoc SuperDoc, object DocRes) { if (SuperDoc == null || DocRes == null) return false; ((_Document)SuperDoc.ClassData).Result = (RID)DocRes; return true; }
        private static Exception Missing(string what) { return new NotSupportedException(what + ": sheet restructuring of results needs the capture engine, which is not part of this runtime"); }
    }

    /// <summary>Date, amount and text helpers of the runtime.</summary>
    public partial class _Utilities
    {
        internal _Controller owner;
        private Zendelor.DCat.Interop.Interp interp;
        private Zendelor.DCat.Interop.Database catDb;
        /// <summary>The CAT interpreter and the master-data database (Db/Database.xml below the root) of this controller.</summary>
        public Zendelor.DCat.Interop.Interp CATInterpreter { get { return interp ?? (interp = new Zendelor.DCat.Interop.InterpClass()); } }
        public Zendelor.DCat.Interop.Database CATDatabase
        {
            get
            {
                if (catDb == null)
                {
                    // hosts with the feature x4dv5 hand out the newer database object (BRAROZO.X4D.CAT.DCat2.Database)
                    catDb = owner.Config.IsFeatureSupported("x4dv5") ? (Zendelor.DCat.Interop.Database)Microsoft.VisualBasic.Interaction.CreateObject("BRAROZO.X4D.CAT.DCat2.Database") : new Zendelor.DCat.Interop.DatabaseClass();
                    string f = System.IO.Path.Combine(Store.Dir(System.IO.Path.Combine(owner.profile.Root, "Db")), "Database.xml");
                    if (System.IO.File.Exists(f)) catDb.Init(f);
                    catDb.Bind(CATInterpreter);
                }
                return catDb;
            }
        }
        public int GetTimerTick() { return Environment.TickCount; }
        public int TimerTickDiff(int Tick1, int Tick2) { return unchecked(Tick2 - Tick1); }
        public void Sleep(int Milliseconds) { System.Threading.Thread.Sleep(Milliseconds); }
        public object StringToUTF8(string Value) { return Encoding.UTF8.GetBytes(Value ?? ""); }
        public string UTF8ToString(object Utf8Buffer) { return Encoding.UTF8.GetString((byte[])Utf8Buffer); }
        public object DateFromComponents(int Year, int Month, int Day) { return new DateTime(Year, Month, Day); }
        /// <summary>The runtime's date string (yyyy-MM-dd) of the given parts.</summary>
        public string DateFromComponents(string Year, string Month, string Day)
        {
            return new DateTime(int.Parse(Year, CultureInfo.InvariantCulture), int.Parse(Month, CultureInfo.InvariantCulture), int.Parse(Day, CultureInfo.InvariantCulture)).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture);
        }
        /// <summary>The runtime's date string (yyyy-MM-dd) of a date value.</summary>
        public string DateFromVariant(object Value) { return Convert.ToDateTime(Value, CultureInfo.InvariantCulture).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture); }
        public object VariantFromDate(object Value) { DateTime d; if (!ReadDate(Value, out d)) throw new FormatException("String was not recognized as a valid DateTime."); return d; }
        public int DayFromDate(object Value) { return Convert.ToDateTime(Value).Day; }
        public int MonthFromDate(object Value) { return Convert.ToDateTime(Value).Month; }
        public int YearFromDate(object Value) { return Convert.ToDateTime(Value).Year; }
        public int DayInYear(object Value) { return Convert.ToDateTime(Value).DayOfYear; }
        public int WeekDay(object Value) { return (int)Convert.ToDateTime(Value).DayOfWeek; }
        public int WeekInYear(object Value) { return CultureInfo.InvariantCulture.Calendar.GetWeekOfYear(Convert.ToDateTime(Value), CalendarWeekRule.FirstFourDayWeek, DayOfWeek.Monday); }
        /// <summary>The date forms the fields hold, whatever the process culture: year-month-day and day.month.year, with one or two digits for day and month.</summary>
        static bool ReadDate(object Value, out DateTime d)
        {
            if (Value is DateTime) { d = (DateTime)Value; return true; }
            return DateTime.TryParseExact(Convert.ToString(Value, CultureInfo.InvariantCulture), new[] { "yyyy-M-d", "d.M.yyyy" }, CultureInfo.InvariantCulture, DateTimeStyles.AllowWhiteSpaces, out d);
        }
        public bool SplitDate(object Value, ref object Year, ref object Month, ref object Day)
        {
            // a value that is no date gives no parts (false), which the callers take as an empty date
            DateTime d; if (!ReadDate(Value, out d)) return false;
            // the parts as the runtime's date strings give them: four-digit year, two-digit month and day
            Year = d.ToString("yyyy", CultureInfo.InvariantCulture); Month = d.ToString("MM", CultureInfo.InvariantCulture); Day = d.ToString("dd", CultureInfo.InvariantCulture); return true;
        }
        public string AmountFromComponents(string IntPart, string FractPart) { return decimal.Parse((IntPart ?? "0") + "." + (string.IsNullOrEmpty(FractPart) ? "0" : FractPart), CultureInfo.InvariantCulture).ToString("0.00", CultureInfo.InvariantCulture); }
        public string AmountFromVariant(decimal Value) { return Math.Round(Value, 2).ToString("0.00", CultureInfo.InvariantCulture); }
        public object VariantFromAmount(object Value) { return Convert.ToDecimal(Value, CultureInfo.InvariantCulture); }
        public bool SplitAmount(object Value, ref object IntPart, ref object FractPart) { return SplitDecimal(Convert.ToString(Convert.ToDecimal(Value, CultureInfo.InvariantCulture).ToString("0.00", CultureInfo.InvariantCulture)), ref IntPart, ref FractPart); }
        public bool SplitDecimal(string Value, ref object IntPart, ref object FractPart)
        {
            decimal d;
            if (!decimal.TryParse(Value, NumberStyles.Number, CultureInfo.InvariantCulture, out d)) return false;
            string[] p = d.ToString(CultureInfo.InvariantCulture).Split('.');
            IntPart = p[0]; FractPart = p.Length > 1 ? p[1] : "";
            return true;
        }
        public string DecimalFromComponents(string IntPart, string FractPart, ref object Precision)
        {
            string f = FractPart ?? "";
            Precision = f.Length;
            return f.Length == 0 ? IntPart : IntPart + "." + f;
        }
        public string DecimalFromComponents(string IntPart, string FractPart, ref int Precision) { object p = Precision; string r = DecimalFromComponents(IntPart, FractPart, ref p); Precision = (int)p; return r; }
        public string DecimalFromVariant(object Value, ref int Precision) { object p = Precision; string r = DecimalFromVariant(Value, ref p); Precision = (int)p; return r; }
        public double DoubleFromString(string Value, ref double DefaultValue, ref int ExpectedPrecision, ref bool IgnoreNoise)
        {
            object d = DefaultValue, p = ExpectedPrecision, n = IgnoreNoise;
            return DoubleFromString(Value, ref d, ref p, ref n);
        }
        public string DecimalFromVariant(object Value, ref object Precision)
        {
            string s = Convert.ToDecimal(Value, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture);
            Precision = s.Contains(".") ? s.Length - s.IndexOf('.') - 1 : 0;
            return s;
        }
        public object VariantFromDecimal(string Value) { return double.Parse(Value, CultureInfo.InvariantCulture); }
        /// <summary>Reads a number written with "," or "." as decimal sign; noise characters are dropped when IgnoreNoise is set.</summary>
        public double DoubleFromString(string Value, ref object DefaultValue, ref object ExpectedPrecision, ref object IgnoreNoise)
        {
            string s = (Value ?? "").Trim();
            if (IgnoreNoise != null && Convert.ToBoolean(IgnoreNoise)) s = new string(s.Where(c => char.IsDigit(c) || c == ',' || c == '.' || c == '-').ToArray());
            int lastSep = Math.Max(s.LastIndexOf(','), s.LastIndexOf('.'));
            if (lastSep >= 0) s = s.Substring(0, lastSep).Replace(",", "").Replace(".", "") + "." + s.Substring(lastSep + 1);
            double d;
            if (double.TryParse(s, NumberStyles.Float, CultureInfo.InvariantCulture, out d)) return d;
            return DefaultValue == null ? 0 : Convert.ToDouble(DefaultValue, CultureInfo.InvariantCulture);
        }
        /// <summary>Formats a field value: dates as yyyy-MM-dd (MM/dd/yyyy with the US flag), numbers with the given decimal places.</summary>
        public string FormatField(object RegionType, string Value, EFormatFieldFlag Flags, object Decimals)
        {
            DateTime dt;
            decimal d;
            if (DateTime.TryParse(Value, CultureInfo.InvariantCulture, DateTimeStyles.None, out dt) && Value.IndexOfAny(new[] { '.', '/', '-' }) > 0 && !decimal.TryParse(Value, NumberStyles.Number, CultureInfo.InvariantCulture, out d))
                return dt.ToString((Flags & EFormatFieldFlag.crffDateAmerican) != 0 ? "MM/dd/yyyy" : "yyyy-MM-dd", CultureInfo.InvariantCulture);
            object dflt = null, prec = null, noise = true;
            if (Decimals != null && Value != null && Value.Any(char.IsDigit))
                return DoubleFromString(Value, ref dflt, ref prec, ref noise).ToString("F" + Convert.ToInt32(Decimals), CultureInfo.InvariantCulture);
            return Value;
        }
        /// <summary>0 when the value is usable for the region type, -1 when it is empty.</summary>
        public int CheckRegionBuiltins(object RegionType, string Value) { return string.IsNullOrEmpty(Value) ? -1 : 0; }
        /// <summary>CID versions are stamped on a document as its user property "CIDVersion".</summary>
        public string CreateCIDVersionString(object CID) { return CID == null ? "" : Convert.ToString(CID.GetHashCode()); }
        public string GetCIDVersion(SuperDoc SuperDoc) { return Convert.ToString(SuperDoc.get_UserProperty("CIDVersion")); }
        public void StampCIDVersion(SuperDoc SuperDoc, object CID) { SuperDoc.set_UserProperty("CIDVersion", CreateCIDVersionString(CID)); }
        public int CIDVersionMatch(SuperDoc SuperDoc, object CID)
        {
            string have = GetCIDVersion(SuperDoc);
            if (string.IsNullOrEmpty(have)) return (int)EMatchResult.crNotDefined;
            return have == CreateCIDVersionString(CID) ? (int)EMatchResult.crMatch : (int)EMatchResult.crOlder;
        }
        public void LogLocalMessage(string LogName, string MessageText)
        {
            if (owner != null && owner.profile != null)
                System.IO.File.AppendAllText(System.IO.Path.Combine(owner.profile.LogDirectory, Store.SafeName(LogName) + ".log"), DateTime.Now.ToString("o") + "\t" + MessageText + Environment.NewLine);
        }
    }
}
