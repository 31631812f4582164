/*
 * Managed proxy classes over the document-core COM interop objects. DocHandler and Utilities
 * forward each call to the wrapped interop object. Wrapper arguments are unwrapped to their inner
 * COM objects, with null passed on as null, and non-null COM results are wrapped again.
 * SimpleMatch and SearchResult are managed copies of the search-engine match types and convert in
 * both directions. Utilities fetches the search engine lazily from the controller and hands it
 * documents and RIDs as raw IUnknown addresses, releasing each one after the call.
 * DocCollectionEnumerator wraps enumerated documents, MarshalHelper re-fetches COM objects through
 * IUnknown, and TRange holds a numeric range.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Collections;
using System.Runtime;
using Zendelor.AddIn.DRID;
using Zendelor.AddIn.DCID;
using System.Runtime.InteropServices;
using System.CodeDom.Compiler;


namespace Zendelor.AddIn.DCore
{
    #region DocHandler
    /// <summary>
    /// Stateless apart from the wrapped interop object: every public method forwards to
    /// m_InternalCOMObject and only converts arguments and results between wrapper and interop
    /// types.
    /// </summary>
    [CLSCompliant(true)]
    [ComVisible(false)]

    public class DocHandler
    {
        /// <summary>
        /// Set only by the constructors and internal, so other wrappers in this assembly, and
        /// callers of the constructors, can reach the same interop object.
        /// </summary>
        internal Zendelor.DCore.Interop.DocHandler m_InternalCOMObject;

        /// <summary>
        /// Both constructors store into the same field; one takes the interop interface and the
        /// other the coclass type, so callers holding either type can wrap it without casting.
        /// </summary>
        [CLSCompliant(false)]
        public DocHandler(Zendelor.DCore.Interop.DocHandler value)
        {
            m_InternalCOMObject = value;
        }

        [CLSCompliant(false)]
        public DocHandler(Zendelor.DCore.Interop.DocHandlerClass value)
        {
            this.m_InternalCOMObject = value;
        }

        public RID CreatePageResult(String PageType)
        {
            Zendelor.DRID.Interop.RID varResult;
            varResult = this.m_InternalCOMObject.CreatePageResult(PageType);
            // A null interop result gives null instead of a wrapper around null; any other result
            // gets a new RID wrapper, so two calls never return the same wrapper instance.
            if (varResult == null)
            {
                return null;
            }
            return new RID(varResult);
        }

        public bool CreateDocResult(RID DocRes, String docType)
        {
            // Each RID argument is unwrapped through m_InternalDerivedCOMObject, and a null RID is
            // forwarded as null rather than throwing here.
            return this.m_InternalCOMObject.CreateDocResult(
                DocRes == null ? null : DocRes.m_InternalDerivedCOMObject, docType);
        }

        public bool ClearDocResult(RID DocRes)
        {
            return this.m_InternalCOMObject.ClearDocResult(
                DocRes == null ? null : DocRes.m_InternalDerivedCOMObject);
        }

        public RID ModifyPageType(RID PageRes, String NewPageType)
        {
            Zendelor.DRID.Interop.RID varResult;
            varResult = this.m_InternalCOMObject.ModifyPageType(
                PageRes == null ? null : PageRes.m_InternalDerivedCOMObject, NewPageType);
            if (varResult == null)
            {
                return null;
            }
            return new RID(varResult);
        }

        public bool AppendSheet(RID DocRes, RID FrontRes, RID BackRes)
        {
            return this.m_InternalCOMObject.AppendSheet(DocRes == null ? null : DocRes.m_InternalDerivedCOMObject,
                FrontRes == null ? null : FrontRes.m_InternalDerivedCOMObject, BackRes == null ? null : BackRes.m_InternalDerivedCOMObject);
        }

        public bool ModifySheet(Sheet Sheet, String NewPageType, ESheetSide eSide)
        {
            // The managed ESheetSide is cast to int for the interop call, so its numeric values
            // must line up with what the COM method expects.
            return this.m_InternalCOMObject.ModifySheet(Sheet == null ? null : Sheet.m_InternalCOMObject, NewPageType, (int)eSide);
        }

        public bool ModifyDocType(RID DocRes, String NewDocType, bool bAssignFirst)
        {
            return this.m_InternalCOMObject.ModifyDocType(DocRes == null ? null : DocRes.m_InternalDerivedCOMObject, NewDocType, bAssignFirst);
        }

        /// <summary>
        /// The default of -1 for SheetIndexBefore is forwarded as is; this wrapper gives it no
        /// meaning of its own.
        /// </summary>
        public bool MoveSheetData(RID DocRes, int SheetIndex, int SheetIndexBefore = -1)
        {
            return this.m_InternalCOMObject.MoveSheetData(DocRes == null ? null : DocRes.m_InternalDerivedCOMObject, SheetIndex, SheetIndexBefore);
        }

        public bool SaveSheetResults(RID DocRes, int SheetIndex)
        {
            return this.m_InternalCOMObject.SaveSheetResults(DocRes == null ? null : DocRes.m_InternalDerivedCOMObject, SheetIndex);
        }

        public bool TransferSheetData(RID DocResSource, int SheetIndex, [Optional] RID DocResDest, int iIndex = -1)
        {
            // A C# caller that omits DocResDest gets null for it, because [Optional] on a
            // reference type without a default supplies null; that null is forwarded unchanged, as
            // is the default iIndex of -1.
            return this.m_InternalCOMObject.TransferSheetData(DocResSource == null ? null : DocResSource.m_InternalDerivedCOMObject, SheetIndex, DocResDest == null ? null : DocResDest.m_InternalDerivedCOMObject, iIndex);
        }

        public bool SwapSheet(RID DocRes, int SheetIndex)
        {
            return this.m_InternalCOMObject.SwapSheet(DocRes == null ? null : DocRes.m_InternalDerivedCOMObject, SheetIndex);
        }
        
        public bool CheckDocStructure(String DocType, String[] FrontTypes, String[] BackTypes, out String[] GuessedFrontTypes, out String[] GuessedBackTypes, out EErrorState[] SheetErrors)
        {
            // The out arrays start as empty arrays rather than null so the ref parameters of the
            // interop call have a value to pass in; whatever the call leaves in them is what the
            // caller gets.
            String[] IntGuessedFrontTypes = new String[0];
            String[] IntGuessedBackTypes = new String[0];
            Zendelor.DCore.Interop.EErrorState[] IntSheetErrors = new Zendelor.DCore.Interop.EErrorState[0];
            bool varResult;;
            // FrontTypes and BackTypes go by ref because the interop signature requires it, but
            // they are this method's own parameters, so any replacement the call makes is not seen
            // by the caller.
            varResult = this.m_InternalCOMObject.CheckDocStructure(DocType, ref FrontTypes, ref BackTypes, ref IntGuessedFrontTypes, ref IntGuessedBackTypes, ref IntSheetErrors);
            GuessedFrontTypes = IntGuessedFrontTypes;
            GuessedBackTypes = IntGuessedBackTypes;
            // The error states are copied element by element because an interop enum array cannot
            // be cast to the managed enum array; each value keeps its underlying number.
            SheetErrors = new EErrorState[IntSheetErrors.Length];
            for (int i = 0; i < IntSheetErrors.Length; i++)
            {
                SheetErrors[i] = (EErrorState)IntSheetErrors[i];
            }
            return varResult;
        }

        public bool BuildDocumentResult(RID DocRes)
        {
            return this.m_InternalCOMObject.BuildDocumentResult(DocRes == null ? null : DocRes.m_InternalDerivedCOMObject);
        }

        public bool RebuildSingleRegions(RID DocRes)
        {
            return this.m_InternalCOMObject.RebuildSingleRegions(DocRes == null ? null : DocRes.m_InternalDerivedCOMObject);
        }

        public bool TranslateResultState(RID DocRes, SuperDoc SuperDoc)
        {
            return this.m_InternalCOMObject.TranslateResultState(DocRes == null ? null : DocRes.m_InternalDerivedCOMObject, SuperDoc == null ? null : SuperDoc.m_InternalCOMObject);
        }

        public bool CompleteDocumentResult(SuperDoc SuperDoc, RID DocRes)
        {
            return this.m_InternalCOMObject.CompleteDocumentResult(SuperDoc == null ? null : SuperDoc.m_InternalCOMObject, DocRes == null ? null : DocRes.m_InternalDerivedCOMObject);
        }

    }
    #endregion

    #region SearchField2 struct mapping
    /// <summary>
    /// SimpleMatch is a match for a search field, for example a string and it's geometric location. It inherits this search field from SearchResult.
    /// </summary>
    public class SimpleMatch : IEquatable<SimpleMatch>
    {
        /// <summary>
        /// RowId starts at -1 instead of 0; ToString prints a RowId only when it is greater than 0,
        /// so this default never shows.
        /// </summary>
        public SimpleMatch()
        {
            RowId = -1;
        }

        /// <summary>
        /// Chaining to this() first sets RowId to -1, and the engine's RowId then overwrites it;
        /// all twelve fields are copied from the engine match.
        /// </summary>
        internal SimpleMatch(BRAROZO.X4D.SearchField2.Interface.SimpleMatch simpleMatch) : this()
        {
            FreetextLineIndex = simpleMatch.FreetextLineIndex;
            BoundingBox = simpleMatch.BoundingBox;
            Index = simpleMatch.Index;
            RawText = simpleMatch.RawText;
            RowId = simpleMatch.RowId;
            SheetIndex = simpleMatch.SheetIndex;
            StrategyId = simpleMatch.StrategyId;
            Value = simpleMatch.Value;
            ValueType = simpleMatch.ValueType;
            Best = simpleMatch.Best;
            CommonLineIndex = simpleMatch.CommonLineIndex;
            Deviation = simpleMatch.Deviation;
        }

        public bool Best { get; set; }

        public string Value { get; set; }

        public string ValueType { get; set; }

        public string RawText { get; set; }

        public int SheetIndex { get; set; }

        public Rectangle BoundingBox { get; set; }

        public int FreetextLineIndex { get; set; }

        public int StrategyId { get; set; }

        public int RowId { get; set; }

        public int Index { get; set; }

        public int CommonLineIndex { get; set; }

        public double Deviation { get; set; }

        public virtual bool IsEmpty
        {
            // Empty means no Value and a bounding box whose X, Y, Width and Height are all zero;
            // RawText is ignored, so Value "" with box (0,0,0,0) is empty even when RawText is
            // "abc".
            get
            {
                return string.IsNullOrEmpty(Value) && BoundingBox.IsEmpty;
            }
        }

        public override string ToString()
        {
            // Example: RawText "12.50", box (10,20,30,8) and RowId 3 give "12.50
            // [{X=10,Y=20,Width=30,Height=8}] {RowId=3}"; with RowId -1 the braces part is left
            // out.
            if (IsEmpty)
            {
                return "Empty match";
            }
            string ret = RawText;
            if (!BoundingBox.IsEmpty)
            {
                ret += " [" + BoundingBox.ToString() + "]";
            }
            if (RowId > 0)
            {
                ret += " {RowId=" + RowId.ToString() + "}";
            }
            return ret;
        }

        /// <summary>
        /// Null and "" count as equal to each other; two non-empty strings are compared ordinally
        /// without case, so "abc" and "ABC" match but "abc" and "abd" do not.
        /// </summary>
        private bool textIsEqual(string t1, string t2)
        {
            if (string.IsNullOrEmpty(t1) && string.IsNullOrEmpty(t2)) return true;
            if (string.IsNullOrEmpty(t1) && !string.IsNullOrEmpty(t2)) return false;
            if (!string.IsNullOrEmpty(t1) && string.IsNullOrEmpty(t2)) return false;
            return t1.Equals(t2, StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>
        /// Only Value, RawText, SheetIndex, Index and the bounding box take part; Best, RowId,
        /// StrategyId, ValueType, FreetextLineIndex, CommonLineIndex and Deviation are ignored when
        /// deciding equality.
        /// </summary>
        public virtual bool Equals(SimpleMatch other)
        {
            if (!textIsEqual(this.Value, other.Value)) return false;
            if (!textIsEqual(this.RawText, other.RawText)) return false;
            if (this.SheetIndex != other.SheetIndex) return false;
            if (this.Index != other.Index) return false;
            // The boxes are compared through their string form "{X=..,Y=..,Width=..,Height=..}",
            // which matches only when all four coordinates are equal.
            if (this.BoundingBox.ToString() != other.BoundingBox.ToString()) return false;
            return true;
        }

        /// <summary>
        /// Builds a new engine object and sets the same twelve fields that the internal constructor
        /// reads, so a SimpleMatch converted and then wrapped again keeps all of them.
        /// </summary>
        internal BRAROZO.X4D.SearchField2.Interface.SimpleMatch ConvertToSF2SimpleMatch()
        {
            return new BRAROZO.X4D.SearchField2.Interface.SimpleMatch()
            {
                FreetextLineIndex = this.FreetextLineIndex,
                BoundingBox = this.BoundingBox,
                Index = this.Index,
                RawText = this.RawText,
                RowId = this.RowId,
                SheetIndex = this.SheetIndex,
                StrategyId = this.StrategyId,
                Value = this.Value,
                ValueType = this.ValueType,
                Best = this.Best,
                CommonLineIndex = this.CommonLineIndex,
                Deviation = this.Deviation
            };
        }
    }

    /// <summary>
    /// A SearchResult describes a single match for a search field. It includes not only the current match but also several alternative matches with individual scores. 
    /// </summary>
    public class SearchResult : SimpleMatch, IEquatable<SearchResult>
    {
        /// <summary>
        /// Defaults give SearchName "" and an empty Alternatives list, so a new instance can be
        /// printed and compared without null checks on these members.
        /// </summary>
        public SearchResult()
        {
            SearchName = string.Empty;
            Alternatives = new List<SimpleMatch>();
        }

        /// <summary>
        /// The base constructor copies the main match; the alternatives are then wrapped one by one
        /// into a new list pre-sized to the source count, and a null source list becomes an empty
        /// list.
        /// </summary>
        internal SearchResult(BRAROZO.X4D.SearchField2.Interface.SearchResult searchResult) :
            base(searchResult)
        {
            if (searchResult.Alternatives != null)
                Alternatives = new List<SimpleMatch>(searchResult.Alternatives.Count);
            else
                Alternatives = new List<SimpleMatch>();
            if (searchResult.Alternatives != null)
            {
                foreach (var alt in searchResult.Alternatives)
                {
                    Alternatives.Add(new SimpleMatch(alt));
                }
            }
            // SearchName is taken as given and may be null; ToString treats null like "".
            SearchName = searchResult.SearchName;
        }

        /// <summary>
        /// Name of search field. May not be defined (empty).
        /// </summary>
        public string SearchName { get; set; }


        /// <summary>
        /// IsEmpty and Equals treat a null Alternatives list the same as an empty one.
        /// </summary>
        public List<SimpleMatch> Alternatives { get; set; }


        /// <summary>
        /// SearchResult is empty if the match is empty AND no alternatives are available.
        /// </summary>
        public override bool IsEmpty
        {
            get
            {
                // Unlike the base check, a result whose main match is empty still counts as
                // non-empty while it has at least one alternative.
                return string.IsNullOrEmpty(Value) && BoundingBox.IsEmpty &&
                    (Alternatives == null || Alternatives.Count == 0);
            }
        }

        public override string ToString()
        {
            // A null or empty name leaves the prefix as that value, otherwise it becomes "Name: ";
            // for example, SearchName "Total" with an empty match gives "Total: Empty match".
            string ret = string.IsNullOrEmpty(SearchName) ? SearchName : (SearchName + ": ");
            if (IsEmpty)
            {
                return ret + "Empty match";
            }
            // IsEmpty is already known to be false here, so the base text never reads "Empty
            // match"; alternatives print by RawText only, for example "12.50 [..] alts { 12.5 1250
            // }".
            ret += base.ToString();
            if (Alternatives.Count > 0)
            {
                ret += " alts {";
                foreach (var alt in Alternatives)
                {
                    ret += " " + alt.RawText;
                }
                ret += " }";
            }

            return ret;
        }

        /// <summary>
        /// Round-trips through ConvertToSF2SearchResult and the internal constructor, so the clone
        /// owns a new Alternatives list and new SimpleMatch objects; it holds exactly the fields
        /// that the conversion sets.
        /// </summary>
        public SearchResult Clone()
        {
            return new SearchResult(this.ConvertToSF2SearchResult());
        }

        public bool Equals(SearchResult other)
        {
            // The base comparison covers the main match first; alternatives are then compared
            // pairwise in order, so [A, B] and [B, A] are not equal even though they hold the same
            // matches.
            if (!base.Equals(other)) return false;
            int count1 = this.Alternatives == null ? 0 : this.Alternatives.Count;
            int count2 = other.Alternatives == null ? 0 : other.Alternatives.Count;
            if (count1 != count2) return false;
            // Both counts are zero here, which also covers one list being null and the other
            // empty, so the loop below runs only when both lists exist.
            if (count1 == 0) return true;
            for (int i = 0; i < Alternatives.Count; ++i)
            {
                if (!Alternatives[i].Equals(other.Alternatives[i]))
                    return false;
            }
            return true;
        }

        internal BRAROZO.X4D.SearchField2.Interface.SearchResult ConvertToSF2SearchResult()
        {
            // Sets the main match fields and SearchName on a new engine result; the alternatives
            // follow below.
            var ret = new BRAROZO.X4D.SearchField2.Interface.SearchResult()
            {
                FreetextLineIndex = this.FreetextLineIndex,
                BoundingBox = this.BoundingBox,
                Index = this.Index,
                RawText = this.RawText,
                RowId = this.RowId,
                SheetIndex = this.SheetIndex,
                StrategyId = this.StrategyId,
                Value = this.Value,
                SearchName = this.SearchName
            };

            // With no alternatives, the engine object's Alternatives is left as its own
            // constructor set it.
            if (this.Alternatives != null && Alternatives.Count > 0)
            {
                // A list is created only if the engine object does not already have one, so
                // converted alternatives are appended either way.
                if (ret.Alternatives == null)
                    ret.Alternatives = new List<BRAROZO.X4D.SearchField2.Interface.SimpleMatch>();
                foreach (var alt in Alternatives)
                {
                    ret.Alternatives.Add(alt.ConvertToSF2SimpleMatch());
                }
            }

            return ret;
        }
    }
    #endregion

    #region Utilities
    /// <summary>
    /// Forwards helper calls to the controller's Utilities COM object and additionally drives the
    /// search engine, which is fetched once from the controller and then cached.
    /// </summary>
    [CLSCompliant(true)]
    [ComVisible(false)]

    public class Utilities
    {
        /// <summary>
        /// The Utilities object is read from the controller once, at construction; m_Controller is
        /// kept for the later ExtendedProperty lookup, and _SF2Engine stays null until
        /// EnsureSF2Engine succeeds.
        /// </summary>
        internal Zendelor.DCore.Interop.Utilities m_InternalCOMObject;
        internal Zendelor.DCore.Interop.Controller m_Controller;
        private BRAROZO.X4D.SearchField2.Interface.ISF2Engine _SF2Engine;

        [CLSCompliant(false)]
        public Utilities(Zendelor.DCore.Interop.Controller value)
        {
            this.m_Controller = value;
            this.m_InternalCOMObject = value.Utilities;
        }

        public Zendelor.AddIn.DCAT.Interpreter CATInterpreter
        {
            get
            {
                // The COM property is read twice per get, once for the null check and once to wrap
                // it, and each get returns a new wrapper instance.
                if (this.m_InternalCOMObject.CATInterpreter == null)
                {
                    return null;
                }
                return new Zendelor.AddIn.DCAT.Interpreter(this.m_InternalCOMObject.CATInterpreter);
            }
        }

        public Zendelor.AddIn.DCAT.Database CATDatabase
        {
            get
            {
                if (this.m_InternalCOMObject.CATDatabase == null)
                {
                    return null;
                }
                return new Zendelor.AddIn.DCAT.Database(this.m_InternalCOMObject.CATDatabase);
            }
        }
        
        public int TimerTickDiff(int Tick1, int Tick2)
        {
            return this.m_InternalCOMObject.TimerTickDiff(Tick1, Tick2);
        }

        public void Sleep(int Milliseconds)
        {
            this.m_InternalCOMObject.Sleep(Milliseconds);
        }

        public void LogLocalMessage(String LogName, String MessageText)
        {
            this.m_InternalCOMObject.LogLocalMessage(LogName, MessageText);
        }
        
        public string DecimalFromVariant(double Value, int Precision = 0)
        {
            // Precision is passed by ref because the interop signature takes it that way; any
            // change the call makes to it is not returned to the caller.
            return this.m_InternalCOMObject.DecimalFromVariant(Value, ref Precision);
        }

        public double VariantFromDecimal(string Value)
        {
            // This is an unboxing cast, so it succeeds only if the call returns a boxed double,
            // and throws InvalidCastException for any other type.
            return (double)this.m_InternalCOMObject.VariantFromDecimal(Value);
        }

        public bool SplitDecimal(string Value, out string IntPart, out string FractPart)
        {
            // The parts come back through object refs and are cast to string; a part left null
            // stays null, and a non-string value throws InvalidCastException.
            object IntIntPart = null;
            object IntFractPart = null;
            bool varResult;
            varResult = this.m_InternalCOMObject.SplitDecimal(Value, ref IntIntPart, ref IntFractPart);
            IntPart = (string)IntIntPart;
            FractPart = (string)IntFractPart;
            return varResult;
        }

        public string DecimalFromComponents(string IntPart, string FractPart, int Precision = 0)
        {
            return this.m_InternalCOMObject.DecimalFromComponents(IntPart, FractPart, ref Precision);
        }

        public double DoubleFromString(string Value, [Optional] double DefaultValue, [Optional, DefaultParameterValue(0)] int ExpectedPrecision, [Optional] bool IgnoreNoise)
        {
            // A caller omitting the optional arguments passes 0.0, 0 and false; all three go by
            // ref as the interop signature requires.
            return this.m_InternalCOMObject.DoubleFromString(Value, ref DefaultValue, ref ExpectedPrecision, ref IgnoreNoise);
        }

        public string UTF8ToString(byte[] utf8Buffer)
        {
            return this.m_InternalCOMObject.UTF8ToString(utf8Buffer);
        }

        public byte[] StringToUTF8(string Value)
        {
            return (byte[])this.m_InternalCOMObject.StringToUTF8(Value);
        }

        public int CheckRegionBuiltins(DCID.ERegionType RegionType, string Value)
        {
            // The region type is cast through int into the interop enum, and Convert.ToInt32 turns
            // whatever convertible value the call returns into an int.
            return Convert.ToInt32(this.m_InternalCOMObject.CheckRegionBuiltins((Zendelor.DCID.Interop.ERegionType)(int)RegionType, Value));
        }

        public string DateFromVariant(DateTime Value)
        {
            return this.m_InternalCOMObject.DateFromVariant(Value);
        }

        public DateTime VariantFromDate(string Value)
        {
            // Unboxing cast: the call must return a boxed DateTime or an InvalidCastException
            // follows.
            return (DateTime)this.m_InternalCOMObject.VariantFromDate(Value);
        }

        public string DateFromComponents(string Year, string Month, string Day)
        {
            return this.m_InternalCOMObject.DateFromComponents(Year, Month, Day);
        }
        
        public int DayFromDate(string Value)
        {
            return this.m_InternalCOMObject.DayFromDate(Value);
        }

        public int MonthFromDate(string Value)
        {
            return this.m_InternalCOMObject.MonthFromDate(Value);
        }

        public int YearFromDate(string Value)
        {
            return this.m_InternalCOMObject.YearFromDate(Value);
        }

        public bool SplitDate(string Value, out string Year, out string Month, out string Day)
        {
            // Same pattern as SplitDecimal: object refs start as null and are cast to string after
            // the call.
            object IntYear = null;
            object IntMonth = null;
            object IntDay = null;
            bool varResult;
            varResult = this.m_InternalCOMObject.SplitDate(Value, ref IntYear, ref IntMonth, ref IntDay);
            Year = (string)IntYear;
            Month = (string)IntMonth;
            Day = (string)IntDay;
            return varResult;
        }

        /// <summary>
        /// AmountFromVariant.
        /// </summary>
        public string AmountFromVariant(double Value)
        {
            // The explicit double-to-decimal cast throws OverflowException for NaN, infinities and
            // values outside the decimal range before the COM call is made.
            return this.m_InternalCOMObject.AmountFromVariant((decimal)Value);
        }

        public double VariantFromAmount(string Value)
        {
            // A null or empty input returns 0 without calling COM; a null result from COM becomes
            // an ArgumentException naming the input.
            if (System.String.IsNullOrEmpty(Value)) return 0.0f;

            var valObj = this.m_InternalCOMObject.VariantFromAmount(Value);
            if (valObj == null) throw new System.ArgumentException("VariantFromAmount could not convert " + Value);

            // The value is unboxed as decimal and then converted to double, so a boxed 12.50m
            // becomes 12.5; any other boxed type throws InvalidCastException.
            return (double)(decimal)valObj;
        }

        public void StampCIDVersion(SuperDoc SuperDoc, CID CID)
        {
            // Null SuperDoc or CID wrappers are forwarded as null, as in the other document-taking
            // methods.
            this.m_InternalCOMObject.StampCIDVersion(SuperDoc == null ? null : SuperDoc.m_InternalCOMObject, CID == null ? null : CID.m_InternalCOMObject);
        }

        public EMatchResult CIDVersionMatch(SuperDoc SuperDoc, CID CID)
        {
            // The interop result is cast to the managed EMatchResult by its numeric value.
            return (EMatchResult)this.m_InternalCOMObject.CIDVersionMatch(SuperDoc == null ? null : SuperDoc.m_InternalCOMObject, CID == null ? null : CID.m_InternalCOMObject);
        }

        public String GetCIDVersion(SuperDoc SuperDoc)
        {
            return this.m_InternalCOMObject.GetCIDVersion(SuperDoc == null ? null : SuperDoc.m_InternalCOMObject);
        }

        public bool SplitAmount(string Value, out string IntPart, out String FractPart)
        {
            object IntIntPart = null;
            object IntFractPart = null;
            bool varResult;
            varResult = this.m_InternalCOMObject.SplitAmount(Value, ref IntIntPart, ref IntFractPart);
            IntPart = (string)IntIntPart;
            FractPart = (string)IntFractPart;
            return varResult;
        }

        public String AmountFromComponents(string IntPart, string FractPart)
        {
            return this.m_InternalCOMObject.AmountFromComponents(IntPart, FractPart);
        }

        public String CreateCIDVersionString(CID CID)
        {
            return this.m_InternalCOMObject.CreateCIDVersionString(CID == null ? null : CID.m_InternalCOMObject);
        }

        public String FormatField(DCID.ERegionType RegionType, String Value, [Optional] EFormatFieldFlag FormatOptions, [Optional] IFormatFieldOptions Options)
        {
            // An omitted FormatOptions is the enum value 0 and is cast through int; a null Options
            // is forwarded as null, otherwise its DCore representation is passed.
            return this.m_InternalCOMObject.FormatField((Zendelor.DCID.Interop.ERegionType)(int)RegionType, Value, (Zendelor.DCore.Interop.EFormatFieldFlag)(int)FormatOptions, Options == null ? null : Options.GetDCoreRepresentation());
        }

        public int DayInYear(string Value)
        {
            return this.m_InternalCOMObject.DayInYear(Value);
        }

        public int WeekInYear(string Value)
        {
            return this.m_InternalCOMObject.WeekInYear(Value);
        }

        public int WeekDay(string Value)
        {
            return this.m_InternalCOMObject.WeekDay(Value);
        }

        public int GetTimerTick()
        {
            return this.m_InternalCOMObject.GetTimerTick();
        }

        private void EnsureSF2Engine()
        {
            // The engine is looked up under "AE::SearchField2" and cached once found; if it is
            // missing or has the wrong type, the exception leaves the field null, so the next call
            // tries again.
            if (this._SF2Engine == null)
            {
                var instance = m_Controller.ExtendedProperty["AE::SearchField2"];
                this._SF2Engine = instance as BRAROZO.X4D.SearchField2.Interface.ISF2Engine;
                if (this._SF2Engine == null)
                    throw new InvalidOperationException("Failed to create SearchField2 instance.");
            }
        }

        public SearchResult ExecuteSearch(SuperDoc sdDoc, string searchName)
        {
            // The lambda reads _SF2Engine only when SearchInDocument invokes it, after
            // EnsureSF2Engine has run, so the field is set by then even on the first call.
            return SearchInDocument(sdDoc, sdDocPointer => this._SF2Engine.ExecuteSearch(sdDocPointer, searchName));
        }

        // Runs one of the engine's searches on the document and wraps its result (null if none).
        private SearchResult SearchInDocument(SuperDoc sdDoc, Func<int, BRAROZO.X4D.SearchField2.Interface.SearchResult> search)
        {
            // The engine is ensured before the document reference is taken, so a failed lookup
            // throws with no reference left to release.
            EnsureSF2Engine();
            // Takes the native IUnknown address of the document and narrows it to a 32-bit int for
            // the search engine. The reference obtained this way is released after the search.
            IntPtr pSdDoc = Marshal.GetIUnknownForObject(sdDoc.m_InternalCOMObject);
            try
            {
                var result = search((int)pSdDoc);
                // A null engine result gives null; any other result is copied into a new managed
                // SearchResult, including its alternatives.
                if (result == null)
                    return null;
                return new SearchResult(result);
            }
            finally
            {
                // Runs even when the search throws, balancing the reference added by
                // GetIUnknownForObject.
                Marshal.Release(pSdDoc);
            }
        }

        /// <summary>
        /// Executes the search in the specified superdoc with the specified name.
        /// </summary>
        /// <param name="sdDoc">SuperDoc where the search is done.</param>
        /// <param name="searchName">Name of search defined in the superdoc.</param>
        /// <param name="regExp">Regular expression applied to the result of the search.</param>
        /// <returns>A search result for the specified search or null if no result was found.</returns>
        public SearchResult ExecuteSearch(SuperDoc sdDoc, string searchName, string regExp)
        {
            return SearchInDocument(sdDoc, sdDocPointer => this._SF2Engine.ExecuteSearch(sdDocPointer, searchName, regExp));
        }

        /// <summary>
        /// Looks up data in the specified column and executes a search with that data in the specified SuperDoc. 
        /// </summary>
        /// <param name="sdDoc">SuperDoc where the search is done.</param>
        /// <param name="searchName">Name of search defined in the superdoc.</param>
        /// <param name="columnName">Columnamse against which the search is done.</param>
        /// <param name="searchValue">Value to be searched in the specified columnname.</param>
        /// <returns>A search result for the specified search or null if no result was found.</returns>
        public SearchResult ExecuteSearchWithInputValues(SuperDoc sdDoc,
            string searchName, string columnName, string searchValue)
        {
            // Wraps the single column/value pair in a one-entry dictionary, for example {
            // "Number", "42" }, and uses the dictionary overload.
            return ExecuteSearchWithInputValues(sdDoc, searchName, new Dictionary<string, string>() { { columnName, searchValue } });
        }

        /// <summary>
        /// Looks up data in the specified column and executes a search with that data in the specified SuperDoc. 
        /// </summary>
        /// <param name="sdDoc">SuperDoc where the search is done.</param>
        /// <param name="searchName">Name of search defined in the superdoc.</param>
        /// <param name="inputValues">Dictionary of column names or property names and search values.</param>
        /// <returns>A search result for the specified search or null if no result was found.</returns>
        public SearchResult ExecuteSearchWithInputValues(SuperDoc sdDoc,
            string searchName, Dictionary<string, string> inputValues)
        {
            // The dictionary is handed to the engine unchanged.
            return SearchInDocument(sdDoc, sdDocPointer => this._SF2Engine.ExecuteSearchWithInputValues(sdDocPointer, searchName, inputValues));
        }

        /// <summary>
        /// Looks up data in the RID and executes a search with that data in the specified SuperDoc. 
        /// </summary>
        /// <param name="sdDoc">SuperDoc where the search is done.</param>
        /// <param name="searchName">Name of search defined in the superdoc. All the searchfiels that are
        /// associated with something in the database are searched and ALL of them need to be found according to their settings 
        /// (for example "Multiply" set to false).</param>
        /// <param name="rid">The RID where the column will be looked up. The entire RID will be taken as a reference</param>
        /// <returns>A search result for the specified search or null if no result was found.</returns>
        public SearchResult ExecuteSearchWithInputValues(SuperDoc sdDoc,
            string searchName, RID rid)
        {
            return SearchInDocument(sdDoc, sdDocPointer =>
            {
                // The RID address is taken inside the lambda, after the document address, and
                // released first; a null rid throws here, and the outer finally in
                // SearchInDocument still releases the document reference.
                IntPtr pRid = Marshal.GetIUnknownForObject(rid.m_InternalDerivedCOMObject);
                try
                {
                    int ridPointer = (int)pRid;
                    return this._SF2Engine.ExecuteSearchWithInputValues(sdDocPointer, searchName, ridPointer);
                }
                finally
                {
                    Marshal.Release(pRid);
                }
            });
        }

        /// <summary>
        /// Copies search results into appropriate fields of the specified RID.
        /// If the targetField name is set to  empty string the function will try to auto-detect the target field (will fail if multiple fields are candidates).
        /// </summary>
        /// <param name="searchResult">Valid search result.</param>
        /// <param name="result">Target RID.</param>
        /// <returns>True if successful, otherwise an exception is thrown.</returns>
        public bool SearchResultToRID(SearchResult searchResult, RID result)
        {
            // The engine is ensured before the RID reference is taken; the search result is
            // converted to the engine type on every call.
            EnsureSF2Engine();
            IntPtr pRid = Marshal.GetIUnknownForObject(result.m_InternalDerivedCOMObject);
            try
            {
                int ridPointer = (int)pRid;
                return this._SF2Engine.SearchResultToRID(searchResult.ConvertToSF2SearchResult(), ridPointer);
            }
            finally
            {
                // Released in finally so the reference is balanced even when the engine throws,
                // which the summary names as the failure path.
                Marshal.Release(pRid);
            }
        }

        /// <summary>
        /// Copies search results into appropriate fields of the specified RID.
        /// Same as SearchResultToRID(SearchResult searchResult, RID result) but allows to override the target field name.
        /// </summary>
        /// <param name="searchResult">Valid search result.</param>
        /// <param name="result">Target RID.</param>
        /// <param name="targetField">Target field name. Set to empty string to enable auto-detection of target field.</param>
        /// <returns>True if successful, otherwise an exception is thrown.</returns>
        public bool SearchResultToRID(SearchResult searchResult, RID result, string targetField)
        {
            // Same sequence as the two-argument overload; only targetField is added to the engine
            // call.
            EnsureSF2Engine();
            IntPtr pRid = Marshal.GetIUnknownForObject(result.m_InternalDerivedCOMObject);
            try
            {
                int ridPointer = (int)pRid;
                return this._SF2Engine.SearchResultToRID(searchResult.ConvertToSF2SearchResult(), ridPointer, targetField);
            }
            finally
            {
                Marshal.Release(pRid);
            }
        }

    }

    #endregion

    #region DocCollectionEnumeratorclasss

    /// <summary>
    /// Adapts an enumerator over interop documents so that foreach yields SuperDoc wrappers
    /// instead.
    /// </summary>
    public class DocCollectionEnumerator : IEnumerator
    {
        private IEnumerator m_Enumerator = null;
        public DocCollectionEnumerator(IEnumerator Enumerator)
        {
            this.m_Enumerator = Enumerator;
        }


        public object Current
        {
            get
            {
                // Every read of Current casts the element and builds a new SuperDoc, so two reads
                // give two wrapper objects; an element of another type throws
                // InvalidCastException.
                return new SuperDoc((Zendelor.DCore.Interop.SuperDoc)this.m_Enumerator.Current);
            }
        }

        public bool MoveNext()
        {
            // Movement and reset are forwarded unchanged; this class keeps no position of its own.
            return this.m_Enumerator.MoveNext();
        }

        public void Reset()
        {
            this.m_Enumerator.Reset();
        }
    }

    #endregion
}

namespace Zendelor.AddIn
{
    /// <summary>
    /// Class MarshalHelper is used internally to make more safe conversions between different COM-visible object.
    /// </summary>
    static class MarshalHelper
    {
        public static bool IsCOMObject(object value)
        {
            // Reports whether the runtime type is a COM type; a null value throws
            // NullReferenceException.
            return value.GetType().IsCOMObject;
        }

        /// <summary>
        /// Null input gives null. Otherwise the IUnknown address is fetched, which adds a
        /// reference, and the object for that address is fetched and cast with "as", giving null if
        /// it is not a T. The added reference is then released.
        /// </summary>
        public static T GetValidCOMObject<T>(object source) where T : class
        {
            T ret = default(T);
            if (source == null)
            {
                return ret;
            }
            IntPtr pSource = Marshal.GetIUnknownForObject(source);
            ret = Marshal.GetObjectForIUnknown(pSource) as T;
            Marshal.Release(pSource);
            return ret;
        }
    }
}

namespace Zendelor.AddIn.DCID
{

    /// <summary>
    /// Range of data
    /// </summary>
    [ComVisible(false)]
    public struct TRange
    {
        /// <summary>
        /// The public fields and the properties read and write the same storage; as this is a
        /// struct, setting Min or Max on a copy leaves the original unchanged.
        /// </summary>
        public Double m_Min;
        public Double m_Max;

        /// <summary>
        /// Stores both bounds as given; nothing here checks that Min is not greater than Max.
        /// </summary>
        public TRange(Double Min, Double Max) { m_Min = Min; m_Max = Max; }

        /// <summary>
        /// Minimal value
        /// </summary>
        public Double Min
        {
            get { return m_Min; }
            set { m_Min = value; }
        }

        /// <summary>
        /// Maximal value
        /// </summary>
        public Double Max
        {
            get { return m_Max; }
            set { m_Max = value; }
        }
    }
}
