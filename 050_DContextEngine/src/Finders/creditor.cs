/*
 * Finds creditor identifiers on recognized document pages and links them to master-data rows,
 * writing each match as a row of the CREDITOR region in ResultRID. ProcessDocument runs the base
 * document pass, and its per-page hook ProcessPage calls up to five search delegates in a fixed
 * order: IBAN, bank code, bank account, VAT-Id, then tax number. Each delegate rebuilds one shared
 * list, and later steps read earlier ones, such as IBANList in IsPartOfIBAN. The lists are then
 * joined per master row and given a score. If the first pass yields no creditor rows and the bank
 * table has a country column, the pass is repeated with an Icelandic and then a Chinese delegate
 * set.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Linq;

using DContextEngine.Finders;

using BRAROZO.X4D.Context;
using BRAROZO.X4D.Context.Internal;

using BRAROZO.X4D.CAT;

using Zendelor.DRID.Interop;
using Zendelor.LibDGraph2.Interop;
using System.Text.RegularExpressions;

using DContextEngine.SolutionSupport.Invoices;

namespace DContextEngine.Finders
{
    /// <summary>
    /// COM-visible finder exposed through the _Creditor interface. Its behaviour per document is
    /// chosen by the five delegate fields below. ResetDefaultCountries installs the default set,
    /// and FindIslandicCreditors and FindChineseCreditors swap in other sets for one extra pass
    /// each.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None), Guid("4042421A-CCEA-4d94-9A19-A2CF6BDD1E08"), ComDefaultInterface(typeof(_Creditor)), ComVisible(true)]
    public class Creditor : Finders.Common, _Creditor
    {

        public Creditor() : base() { }

        #region Context configuration classes
        /// <summary>
        /// Default table and column names used until PrepareDatabase replaces them with values read
        /// from the configuration graph. A configuration path that resolves to nothing leaves null
        /// here, and several search methods test for that null before they touch the database.
        /// </summary>
        private class CreditorClass
        {
            public string Table = "Master_Creditor";
            public string CreditorId = "CREDITORID";
        }

        /// <summary>
        /// Bank table mapping. CompanyCode is never read from the configuration in PrepareDatabase,
        /// so it keeps its default column name.
        /// </summary>
        private class BankClass : CreditorClass
        {
            public string Code = "BANKSORTCODE";
            public string Account = "BANKACCOUNT";
            public string CountryCode = "COUNTRYCODE";
            public string CompanyCode = "COMPANYCODE";
        }

        private class IBANClass : CreditorClass
        {
            public string IBAN = "IBAN";
        }

        private class TaxClass : CreditorClass
        {
            public string TaxId = "NATIONALTAX";
        }

        private class VATClass : CreditorClass
        {
            public string VATId = "VATREGNO";
        }


        /// <summary>
        /// One candidate creditor for a master row, with one slot per identifier kind. A slot holds
        /// the page item found for that kind, or null when the kind was not found for the row.
        /// FindExistingCreditors counts the filled slots to build the score.
        /// </summary>
        private class RowClass
        {
            private TypedItem[] _Items;


            public RowClass()
            {
                _Items = new TypedItem[5];
                _Items[0] = _Items[1] = _Items[2] = _Items[3] = _Items[4] = null;
            }
            /// <summary>
            /// Reads and writes go through ItemIndex, so callers address slots by ItemType rather
            /// than by array position.
            /// </summary>
            public TypedItem this[ItemType i]
            {
                get
                {
                    return _Items[RowClass.ItemIndex(i)];
                }
                set
                {
                    _Items[RowClass.ItemIndex(i)] = value;
                }
            }
            /// <summary>
            /// Maps BankAccount to 0, BankCode to 1, IBAN to 2, TaxID to 3 and VATID to 4. Any
            /// other ItemType returns -1 and is passed straight to the array, so only these five
            /// types can be read or stored through the indexer.
            /// </summary>
            public static int ItemIndex(ItemType i)
            {
                switch (i)
                {
                    case ItemType.BankAccount:
                        return 0;
                    case ItemType.BankCode:
                        return 1;
                    case ItemType.IBAN:
                        return 2;
                    case ItemType.TaxID:
                        return 3;
                    case ItemType.VATID:
                        return 4;
                    default:
                        return -1;
                }
            }
        }
    

        /// <summary>
        /// Signatures for the search steps. Steps taking a page number filter candidates that a
        /// finder produced for the whole document, or load the page themselves. Steps taking a
        /// PageItem scan its lines directly.
        /// </summary>
        private delegate void TFindItemWithPageNo(int CurrentPage);

        private delegate void TFindItem(PageItem CurrentPage);
        private delegate void TFindBankCode(PageItem CurrentPage);

        #endregion


        /// <summary>
        /// Active search steps, called in this order by ProcessPage. A null delegate skips its step
        /// for the pass.
        /// </summary>
        TFindItemWithPageNo FindIBAN;
        TFindItem FindBankCode;
        TFindItem FindBankAccount;
        TFindItemWithPageNo FindVATNumber;
        TFindItem FindTaxNumber;

        /// <summary>
        /// IBANs found on the current page, keyed by the recognized value, each first key kept. The
        /// IBAN step rebuilds it, IsPartOfIBAN reads it to keep other numbers out of IBAN text, and
        /// InsertInfo joins it to master rows.
        /// </summary>
        Dictionary<string, TypedItem> IBANList;
        Regex RE_IBANHead;
        /// <summary>
        /// Value of the FLAGS/VARBLZ configuration flag. Only the value 1 lets AdjustBankCodeLimits
        /// change the bank-code length range.
        /// </summary>
        int VarBlz;
        /// <summary>
        /// Bank codes found on the current page, keyed by the master-data code value. Each key
        /// holds every page occurrence that resolved to that code, so the same code read on several
        /// lines gives several entries.
        /// </summary>
        Dictionary<string, List<TypedItem>> BankCodeList;
        string Re_BankCode;
        Regex RE_BankCode;
        /// <summary>
        /// Bank accounts found on the current page. The master value is in Text and the page
        /// position is in Index and Box.
        /// </summary>
        List<TypedItem> BankAccountList;
        string Re_Account;
        Regex RE_Account;
        /// <summary>
        /// VAT-Ids found on the current page, keyed by value, so a value seen twice is stored once.
        /// </summary>
        Dictionary<string, TypedItem> VATList;
        /// <summary>
        /// Tax numbers found on the current page, keyed by the master-data value.
        /// </summary>
        Dictionary<string, TypedItem> TaxList;
        /// <summary>
        /// Company code read from the input configuration in ProcessDocument. It is never null
        /// after that, and an empty string turns the company filter off.
        /// </summary>
        string CompanyCode;

        BankClass Bank = new BankClass();
        IBANClass IBAN = new IBANClass();
        TaxClass Tax = new TaxClass();
        VATClass VAT = new VATClass();
        /// <summary>
        /// Non-null only during the country-specific passes. While set, master rows whose country
        /// code is not in the set are dropped; a null or empty country code counts as
        /// ContextGlobals.gDefaultCountryCode.
        /// </summary>
        HashSet<string> AllowedCountries = null;
        #region Regular Expressions
        /// <summary>
        /// The character '@'. It is part of the dig class, it is passed to CountRejects, and
        /// several lookups retry with each occurrence doubled.
        /// </summary>
        static char R = '@';
        /// <summary>
        /// One character accepted in a digit position: the digits, a set of letters, punctuation,
        /// square brackets, parentheses and R. The patterns below are built from it, and matched
        /// text is passed through ConvertTo.Numeric before it is looked up.
        /// </summary>
        static string dig = @"[0OoDCQÖ1lIit!2Zz34HA5Ss6G78Bß9gq\[\]()\" + R + "]";
        /// <summary>
        /// One uppercase letter or R. It is used for the four-character BIC group and for the
        /// letter that leads an Italian IBAN body.
        /// </summary>
        static string nondig = @"[A-Z" + R + "]";
        static string AlphaNum = @"[A-Z" + R + "0-9]";
        /// <summary>
        /// A dig character optionally preceded by one space. SpaceDig repeated 8 times therefore
        /// matches '12345678' and also '12 34 56 78'.
        /// </summary>
        static string SpaceDig = @"( ?" + dig + ")";
        static string SpaceAlphaNum = @"( ?" + AlphaNum + ")";

        /// <summary>
        /// Two dig characters after the IBAN country prefix.
        /// </summary>
        string Chk = dig + "{2}";
        /// <summary>
        /// Zero to five spaces, used between parts of the IBAN patterns.
        /// </summary>
        string Space = @"( {0,5})";
        string BankId = dig + "{8}";
        /// <summary>
        /// Four characters from nondig, captured in the named group BIC.
        /// </summary>
        string BIC = "(?<BIC>" + nondig + "{4})";


        /// <summary>
        /// Per-country pattern for the IBAN body after the check digits, filled by InitRegEx. Only
        /// its keys feed RE_IBANHead, where they set which country prefixes the head pattern
        /// accepts.
        /// </summary>
        Dictionary<string, string> IBANCodes = new Dictionary<string, string>();
        /// <summary>
        /// Country prefix as it is searched. Each key maps to itself except DE, which maps to
        /// IBANGerman so that 0E and OE are accepted as well.
        /// </summary>
        Dictionary<string, string> IBANSearchCodes = new Dictionary<string, string>();
        static string IBANGerman = "([0OD]E)";
        #endregion

        /// <summary>
        /// Length range used to build RE_BankCode. It stays at 8 to 8 unless VarBlz is 1 and
        /// AdjustBankCodeLimits reads other lengths from master data. The regex only reflects the
        /// range in effect when InitRegEx builds it.
        /// </summary>
        int BankCodeMinLen = 8;
        int BankCodeMaxLen = 8;

        /// <summary>
        /// VAT-Id candidates for the whole document from VATIdFinder. PrepareResult sets the list,
        /// and FnFindVATNumber filters it by page.
        /// </summary>
        List<IRecoItem> VATIDCands = null;

        /// <summary>
        /// Installs the default search set. PrepareResult runs the whole-document IBAN and VAT
        /// finders only while FindIBAN and FindVATNumber hold exactly these methods.
        /// ProcessDocument calls this before each first pass to undo the sets left by a previous
        /// country pass.
        /// </summary>
        protected void ResetDefaultCountries()
        {
            FindIBAN = FnFindIBANOld;
            FindBankCode = FnFindBankCode;
            FindBankAccount = FnFindBankAccount;
            FindVATNumber = FnFindVATNumber;
            FindTaxNumber = FnFindTaxNumber;
        }


        /// <summary>
        /// IBAN candidates for the whole document from IBANFinder. It is set in PrepareResult and
        /// filtered by page in FnFindIBANOld.
        /// </summary>
        List<IRecoItem> SearchedIBAN = null;


        /// <summary>
        /// Fills the IBAN tables and compiles the patterns, then installs the default delegates and
        /// marks the finder initialized. Both dictionaries are cleared first because Dictionary.Add
        /// throws on a duplicate key, which a second call would otherwise produce.
        /// </summary>
        protected override void InitRegEx()
        {
            IBANCodes.Clear();
            IBANCodes.Add("AT", SpaceDig + "{16}");
            IBANCodes.Add("BE", SpaceDig + "{12}");
            IBANCodes.Add("CH", SpaceAlphaNum + "{17}");
            IBANCodes.Add("CY", SpaceDig + "{24}");
            IBANCodes.Add("CZ", SpaceDig + "{20}");
            IBANCodes.Add("DE", SpaceDig + "{18}");
            IBANCodes.Add("DK", SpaceDig + "{14}");
            IBANCodes.Add("EE", SpaceDig + "{16}");
            IBANCodes.Add("ES", SpaceDig + "{20}");
            IBANCodes.Add("FI", SpaceDig + "{14}");
            IBANCodes.Add("FR", SpaceDig + "{23}");
            IBANCodes.Add("GB", BIC + Space + SpaceDig + "{14}");
            IBANCodes.Add("GI", BIC + Space + SpaceDig + "{15}");
            IBANCodes.Add("GR", SpaceDig + "{24}");
            IBANCodes.Add("HU", SpaceDig + "{24}");
            IBANCodes.Add("IE", BIC + Space + SpaceDig + "{10}");
            IBANCodes.Add("IS", SpaceDig + "{23}");
            IBANCodes.Add("IT", nondig + SpaceDig + "{23}");
            IBANCodes.Add("LI", SpaceDig + "{16}");
            IBANCodes.Add("LT", SpaceDig + "{15}");
            IBANCodes.Add("LU", SpaceDig + "{16}");
            IBANCodes.Add("LV", BIC + Space + SpaceDig + "{13}");
            IBANCodes.Add("MT", BIC + Space + SpaceDig + "{23}");
            IBANCodes.Add("NL", BIC + Space + SpaceDig + "{14}");
            IBANCodes.Add("NO", SpaceDig + "{11}");
            IBANCodes.Add("PL", SpaceDig + "{24}");
            IBANCodes.Add("PT", SpaceDig + "{21}");
            IBANCodes.Add("SE", SpaceDig + "{20}");
            IBANCodes.Add("SK", SpaceDig + "{20}");
            IBANCodes.Add("SI", SpaceDig + "{15}");

            // Each country maps to its own code, so the alternation below lists the plain
            // two-letter prefixes.
            IBANSearchCodes.Clear();

            foreach (string Key in IBANCodes.Keys)
                IBANSearchCodes.Add(Key, Key);
            // Overwrites only the DE entry, so German IBAN heads written with 0E or OE are found
            // too.
            IBANSearchCodes["DE"] = IBANGerman;

            // Builds the head pattern from these parts: an optional four-character label ending in
            // AN, an optional separator, up to five spaces, a country prefix, up to five spaces,
            // and two check digits. Both 'IBAN: DE 89' and '0E89' match. IBANGerman appears twice
            // in the alternation, once first and once as the DE entry.
            string IBANStart = "(..AN)? *[.:=-]? *" + Space + "(" + IBANGerman;
            foreach (string Key in IBANCodes.Keys)
                IBANStart += "|" + IBANSearchCodes[Key];
            IBANStart += ")( {0,5})" + Chk;
            RE_IBANHead = RegBase.Expression(IBANStart);


            // With the default limits this is SpaceDig{8,8}: exactly eight dig characters, each
            // with an optional leading space.
            Re_BankCode = SpaceDig + "{" + BankCodeMinLen.ToString() + "," + BankCodeMaxLen.ToString() + "}";
            RE_BankCode = RegBase.Expression(Re_BankCode);


            // Account numbers are 1 to 3 dig characters followed by up to three more groups of 1
            // to 3. Each group may be preceded by one separator character, so one match holds at
            // most 12 dig characters, as in '123 456-789'.
            string Dig1_3 = dig + "{1,3}";
            Re_Account = Dig1_3 + "([ -.=]?" + Dig1_3 + "){0,3}";
            RE_Account = RegBase.Expression(Re_Account);

            // Puts the default delegates in place so that the first PrepareResult sees them.
            ResetDefaultCountries();

            IsInitialized = true;
        }


        /// <summary>
        /// Runs the whole-document candidate finders only when the default IBAN and VAT steps are
        /// active; otherwise the lists are left empty so that the page steps find nothing stale.
        /// The returned result is a fresh creditor template.
        /// </summary>
        protected override RID PrepareResult()
        {
            VATIdFinder  vatIdFinder = new VATIdFinder();
            if (FindVATNumber == FnFindVATNumber)
                VATIDCands = vatIdFinder.DoSearch( gFreeText );
            else
                VATIDCands = new List<IRecoItem>();

            IBANFinder ibanFinder = new IBANFinder();
            if (FindIBAN == FnFindIBANOld)
                SearchedIBAN = ibanFinder.DoSearch( gFreeText.FreeText );
            else
                SearchedIBAN = new List<IRecoItem>();

            RID Res = Resources.CreateCreditorTemplate();

            return Res;
        }

        /// <summary>
        /// Sets the bank-code length range. It resets to 8 to 8 first, so without VarBlz equal to 1
        /// the defaults always apply. With the flag set, the minimum and maximum come from
        /// master-data codes, and an empty query result keeps whatever length has been set so far.
        /// </summary>
        private void AdjustBankCodeLimits(DGraph Cfg)
        {
            VarBlz = 0;

            BankCodeMinLen = 8;
            BankCodeMaxLen = 8;
            // A missing node or a null value leaves VarBlz at 0. Convert.ToInt32 throws on text
            // that is not numeric.
            DNode dnFlag = ((IDGraph)Cfg).Root.GetDescendant("FLAGS/VARBLZ"); if (dnFlag != null) if (((IDNode)dnFlag).Value != null) VarBlz = Convert.ToInt32(((IDNode)dnFlag).Value);
            if (VarBlz != 1)
                return;

            // BankCodeMinLen becomes the length of the first code returned by this query. If the
            // query returns no rows, both limits stay at 8.
            int[] Rels = CatDB4Context.Match(Bank.Table, Bank.Code, "?????", 8);
            if (Rels.GetUpperBound(0) < 0)
                return;

            string sCode = CatDB4Context.Select(Bank.Table, Bank.Code, Rels[0]);
            BankCodeMinLen = sCode.Length;

            // BankCodeMaxLen becomes the length of the last code returned by this second query. If
            // this query is empty, the maximum stays at 8 while the minimum keeps the value just
            // read.
            Rels = CatDB4Context.Match(Bank.Table, Bank.Code, "", 4 /*Minlen*/);
            if (Rels.GetUpperBound(0) < 0)
                return;

            string sCodeMax = CatDB4Context.Select(Bank.Table, Bank.Code, Rels[Rels.GetUpperBound(0)]);
            BankCodeMaxLen = sCodeMax.Length;

        }


        /// <summary>
        /// Resolves the table and column names for the bank, IBAN, tax and VAT lookups from the
        /// configuration graph. Any name that cannot be resolved becomes null. It then adjusts the
        /// bank-code length range.
        /// </summary>
        protected override void PrepareDatabase(DGraph Cfg)
        {
            Bank.Table = CheckMasterTable(Cfg, "TABLES/BANK/TAB_NAME");
            Bank.CreditorId = CheckMasterColumn(Cfg, Bank.Table, "TABLES/BANK/COL_LIEFID");
            Bank.Code = CheckMasterColumn(Cfg, Bank.Table, "TABLES/BANK/COL_BLZ");
            Bank.Account = CheckMasterColumn(Cfg, Bank.Table, "TABLES/BANK/COL_KTO");
            Bank.CountryCode = CheckMasterColumn(Cfg, Bank.Table, "TABLES/BANK/COL_COUNTRYCODE");


            // These checks only log. InsertInfo and FindExistingCreditors test the company-code
            // column again before they filter on it.
            if (Bank.CompanyCode.Length == 0)
                modDebug.log_debug3("Creditor Search", "No COMPANYCODE defined in MasterCreditor -> Filter disabled");
            if (!CatDB4Context.ColumnExists(Bank.Table, Bank.CompanyCode))
                modDebug.log_debug3("Creditor Search", "No COMPANYCODE available in MasterCreditor -> Filter disabled");



            IBAN.Table = CheckMasterTable(Cfg, "TABLES/IBAN/TAB_NAME");
            IBAN.CreditorId = CheckMasterColumn(Cfg, Bank.Table, "TABLES/IBAN/COL_LIEFID");
            IBAN.IBAN = CheckMasterColumn(Cfg, Bank.Table, "TABLES/IBAN/COL_IBAN");

            Tax.Table = CheckMasterTable(Cfg, "TABLES/STNR/TAB_NAME");
            Tax.CreditorId = CheckMasterColumn(Cfg, Bank.Table, "TABLES/STNR/COL_LIEFID");
            Tax.TaxId = CheckMasterColumn(Cfg, Bank.Table, "TABLES/STNR/COL_STNR");


            VAT.Table = CheckMasterTable(Cfg, "TABLES/USTID/TAB_NAME");
            VAT.CreditorId = CheckMasterColumn(Cfg, Bank.Table, "TABLES/USTID/COL_LIEFID");
            VAT.VATId = CheckMasterColumn(Cfg, Bank.Table, "TABLES/USTID/COL_USTID");

            AdjustBankCodeLimits(Cfg);

        }


        /// <summary>
        /// Logs MessageStr and returns null, so that a check can log and return its null result in
        /// a single statement.
        /// </summary>
        private string CheckMessage(string MessageStr)
        {
            modDebug.log_debug3("Context Creditor search", MessageStr);
            return null;
        }


        /// <summary>
        /// Returns the configured table name, or null when the path has no node, the node has no
        /// value, or the table does not exist in the master database.
        /// </summary>
        private string CheckMasterTable(DGraph Cfg, string TableName) 
        {
            DNode tmpDNode = Cfg.Root.GetDescendant(TableName); 
            if (tmpDNode == null) return CheckMessage("No DatabaseMapping for table " + TableName + " - Table is excluded from search!" ); else {
            string TabName = ((IDNode)tmpDNode).GetValueString();
                if ( TabName==null) return CheckMessage("No DatabaseMapping for table " + TableName + " - Table is excluded from search!" );
                if ( TabName.Length == 0) CheckMessage("No DatabaseMapping for table " + TableName + " - Table is excluded from search!");

                if (!CatDB4Context.TableExists(TabName))
                    return CheckMessage("The table " + TabName + " does not exist in the master data base. Table is excluded from search!");


                return TabName;
            }
        }

        /// <summary>
        /// Returns null when the path is null, has no node, or has no value. A column name that
        /// does not exist in TableName is logged but still returned, so callers that need the
        /// column call ColumnExists themselves.
        /// </summary>
        private string CheckMasterColumn(DGraph Cfg, string TableName, string Column)
        {
            if (Column == null)
                return CheckMessage("No DatabaseMapping for column " + Column + " - Column is excluded from search!");

            DNode ColNode = Cfg.Root.GetDescendant(Column);
            if (ColNode == null)
                return CheckMessage("No DatabaseMapping for column " + Column + " - Column is excluded from search!");
            string ColName = ((IDNode)ColNode).GetValueString();
            if ( ColName==null)  return CheckMessage("No DatabaseMapping for column " + Column + " - Column is excluded from search!");
            if ( ColName.Length == 0) CheckMessage("No DatabaseMapping for column " + Column + " - Column is excluded from search!");

            if (!CatDB4Context.ColumnExists(TableName, ColName))
                CheckMessage("The column " + ColName + " does not exist in the master data table " + TableName + "!");

            return ColName;
        }


        /// <summary>
        /// True when the range lies strictly inside an IBAN found on the same line. For an IBAN at
        /// index 10 with 22 characters, a range from 12 to 20 is inside, but a range starting at 10
        /// is not, because both comparisons are strict.
        /// </summary>
        bool IsPartOfIBAN(LineItem Line, int StartIndex, int EndIndex)
        {
            foreach (TypedItem CurrItem in IBANList.Values)
            {
                if ( CurrItem.LineNum != Line.LineNum)
                    continue;

                if ((StartIndex > CurrItem.Index) & (EndIndex < CurrItem.Index + CurrItem.Text.Length))
                    return true;
            }

            return false;
        }


        /// <summary>
        /// Passes the index one past the match's last character. Under the strict test, the bank
        /// code must therefore end before the IBAN's last character to count as part of it.
        /// </summary>
        bool IsBankCodePartOfIBAN(Match SearchMatch, LineItem Line)
        {
            return IsPartOfIBAN(Line, SearchMatch.Index, SearchMatch.Index + SearchMatch.Length);
        }

        /// <summary>
        /// True when WordIndex begins a word. That is the case at the start of the line, when a
        /// word item starts exactly there, or when the preceding character matches BorderExp. For
        /// example, with BorderExp '[^0-9]', index 5 in 'ab:12345' is a word start because ':'
        /// matches.
        /// </summary>
        bool IsWordStart(LineItem Line, int WordIndex, string BorderExp)
        {
            if (WordIndex == 0)
                return true;

            int i;
            // Finds the first word item that starts at or after WordIndex. If none exists, the
            // position lies inside or after the last word and the method returns false.
            for (i = 0; i < Line.Count; i++)
                if (Line[i].Index >= WordIndex)
                    break;
            if (i == Line.Count)
                return false;

            if (Line[i].Index == WordIndex)
                return true;

            return Regex.Match(Line.Text[WordIndex - 1].ToString(), BorderExp).Success;
        }


        /// <summary>
        /// True when WordIndex is the last character of a word. That is the case at or past the
        /// last character of the line, when it ends the word item that contains it, or when the
        /// next character matches BorderExp.
        /// </summary>
        bool IsWordEnd(LineItem Line, int WordIndex, string BorderExp)
        {
            if (WordIndex >= Line.Text.Length - 1)
                return true;

            int i;
            // Picks the last word item starting at or before WordIndex, or item 0 when every item
            // starts after it.
            for (i = 0; i < Line.Count; i++)
                if (Line[i].Index >  WordIndex)
                    break;
            if (i != 0)
                i--;

            WordItem wi = Line[i];
            if (((WordItem)Line[i]).Index + ((WordItem)Line[i]).Text.Length - 1 == WordIndex)
                return true;

            return Regex.Match(Line.Text[WordIndex + 1].ToString(), BorderExp).Success;
        }

        /// <summary>
        /// Returns how many characters remain after removing the digits 0 to 9, spaces, '@' and
        /// '.'. For '12O4 5.6' that leaves 'O', so the count is 1. Callers reject a reading when
        /// the count is above 3.
        /// </summary>
        int CountNonChars(string SearchStr, string CharMask)
        {
            string CheckStr;
            int Result;

            try
            {
                CheckStr = SearchStr.Replace("0", "").Replace("1", "").Replace("2", "").Replace("3", "");
                CheckStr = CheckStr.Replace("4", "").Replace("5", "").Replace("6", "").Replace("7", "").Replace("8", "").Replace("9", "");
                CheckStr = CheckStr.Replace(" ", "").Replace("@", "").Replace(".", "");
                Result = CheckStr.Length;
            }
            catch
            {
                SearchStr = SearchStr.Replace("(", "@").Replace(")", "@").Replace("[", "@").Replace("]", "@");
                Result = SearchStr.Length;
            }

            return Result;
        }

        private bool IsBankCodeLine(int LineNumber)
        {
            foreach (List<TypedItem> RowList in BankCodeList.Values)
                foreach (TypedItem Row in RowList)
                    if (Row.LineNum == LineNumber)
                        return true;

            return false;
        }


        #region Search functions for IBAN

        /// <summary>
        /// Alternative IBAN step that queries the IBAN column through DBValues instead of using the
        /// candidates from PrepareResult. It keeps items on CurrentPage, with the first occurrence
        /// of each value kept.
        /// </summary>
        private void FnFindIBAN(int CurrentPage)
        {
            IBANList = new Dictionary<string, TypedItem>();

            if (IBAN.IBAN == null)
                return;

            if (!CatDB4Context.ColumnExists(IBAN.Table, IBAN.IBAN))
            {
                CheckMessage("IBAN search skiped - table is missing");
                return;
            }

            List <Conjunctions> OrConjList = new List<Conjunctions>();
            Conjunctions CompleteConjunctions;
            ConjunctionItem CompleteConjunction;

            // One conjunction on the IBAN column, tagged with the classifier prefix of the
            // creditor IBAN field mapping.
            CompleteConjunctions = new Conjunctions(SearchField.GetClassifierPrefix(ContextBase.gFieldMapping.CreditorIBAN));
            CompleteConjunction = new ConjunctionItem(IBAN.IBAN, false, null, "0.0", "", " -/.", true, true);
            CompleteConjunctions.Add(CompleteConjunction);
            OrConjList.Add(CompleteConjunctions);
            DBValues IBANValues = new DBValues(gFreeText, IBAN.Table, IBAN.IBAN, OrConjList, new List<string>(), ResultRID);

            foreach (IRecoItem Item in IBANValues)
            {
                if (Item.Page != CurrentPage)
                    continue;
                if (IBANList.ContainsKey(Item.Value))
                    continue;

                TypedItem TcItem = new TypedItem(ItemType.IBAN, Item.Line, Item.Page);
                TcItem.Text = Item.Value;
                TcItem.Index = Item.Index;
                TcItem.Box.Left = Item.Left;
                TcItem.Box.Top = Item.Top;
                TcItem.Box.Right = Item.Right;
                TcItem.Box.Bottom = Item.BoundingBox.Bottom;
                TcItem.PageNum = CurrentPage;

                IBANList.Add(Item.Value, TcItem);
            }
        }



        /// <summary>
        /// Default IBAN step. It keeps the candidates from IBANFinder that lie on CurrentPage and
        /// exist in the IBAN column. Each kept candidate stores the master value as text, is keyed
        /// by the recognized value, and keeps its own page position.
        /// </summary>
        private void FnFindIBANOld(int CurrentPage)
        {
            IBANList = new Dictionary<string, TypedItem>();


            if (IBAN.IBAN == null)
                return;

            if (!CatDB4Context.ColumnExists(IBAN.Table, IBAN.IBAN))
            {
                CheckMessage("IBAN search skiped - table is missing");
                return;
            }

            // Null only when PrepareResult has not run for this document.
            if (SearchedIBAN == null)
                return;

            foreach (IRecoItem Item in SearchedIBAN)
            {
                if ( Item.Page != CurrentPage )
                    continue;

                // Only the first returned row is used, and its master value replaces the
                // recognized text.
                int[] IBanCode = CatDB4Context.Match(IBAN.Table, IBAN.IBAN, Item.Value, 1);
                if (IBanCode.Length < 1)
                    continue;

                TypedItem TcItem = new TypedItem(ItemType.IBAN, Item.Line, Item.Page);
                TcItem.Text = CatDB4Context.Select(IBAN.Table, IBAN.IBAN, IBanCode[0]);
                TcItem.Index = Item.Index;
                TcItem.Box.Top = Item.Top;
                TcItem.Box.Left = Item.Left;
                TcItem.Box.Right = Item.Right;
                TcItem.Box.Bottom = Item.Bottom;

                if (!IBANList.ContainsKey(Item.Value))
                    IBANList.Add(Item.Value, TcItem);
            }
        }
        #endregion


        #region Bank search functions

        /// <summary>
        /// Scans every line of the page for bank codes and resolves each one against the bank-code
        /// column. Matches are accepted only as whole numeric words outside IBANs, and the result
        /// is grouped in BankCodeList by master value.
        /// </summary>
        private void FnFindBankCode(PageItem CurrentPage)
        {
            BankCodeList = new Dictionary<string, List<TypedItem>>();

            if (!CatDB4Context.ColumnExists(Bank.Table, Bank.Code))
            {
                CheckMessage("Bank code search skiped - table is missing");
                return;
            }

            foreach (LineItem Line in CurrentPage)
            {
                try
                {


                // Overlapping matches are all tried, because the next search starts one character
                // after the previous match start.
                Match SearchMatch = RE_BankCode.Match(Line.Text);
                while (SearchMatch.Success)
                {
                    Match OrgMatch = SearchMatch;

                    // The next match is computed before any filter runs, so every 'continue' below
                    // moves on to it.
                    SearchMatch = RE_BankCode.Match(Line.Text, SearchMatch.Index + 1);
                    int StartIndex = OrgMatch.Index;
                    int EndIndex = StartIndex + OrgMatch.Length - 1;

                    string SearchStr = OrgMatch.Value;

                    // A reading with more than three non-digit characters is rejected.
                    if (CountNonChars(SearchStr, "[^Ol0-9 " + R + "]") > 3)
                        continue;

                    if (IsBankCodePartOfIBAN(OrgMatch, Line))
                        continue;

                    // The reading is normalized and spaces are removed, so '12 34 56 78' becomes
                    // '12345678'.
                    SearchStr = ConvertTo.Numeric(SearchStr).Replace(" ", "");

                    // With a minimum of 8, readings of 6 characters or fewer are dropped. A
                    // 7-character reading survives only with exactly one R, so '1234@67' is kept
                    // and '1234567' is dropped.
                    if (SearchStr.Length < BankCodeMinLen - 1)
                        continue;

                    if (SearchStr.Length == BankCodeMinLen - 1)
                    {
                        Regex FullBankCode = new Regex(R.ToString());

                        if (FullBankCode.Matches(SearchStr).Count != 1)
                            continue;
                    }

                    // Both word-boundary checks use '[^0-9]', so a digit directly before or after
                    // the match rejects it as part of a longer number.
                    if (!IsWordStart(Line, StartIndex, "[^0-9]"))
                        continue;

                    if (!IsWordEnd(Line, EndIndex, "[^0-9]"))
                        continue;


                    TypedItem tci = new TypedItem(ItemType.BankCode, Line.LineNum, Line.PageNum);


                    // Readings with a CountRejects value above 2 are skipped. The value sets the
                    // last Match argument to 1 minus it, so 0 gives 1, 1 gives 0 and 2 gives -1.
                    int LevValue = CountRejects(SearchStr, R);
                    if (LevValue > 2)
                        continue;

                    int[] Records = CatDB4Context.Match(Bank.Table, Bank.Code, SearchStr, 1 - LevValue);
                    if (Records.GetUpperBound(0) < 0)
                        continue;

                    // The master value is the key, so different readings of the same code share
                    // one list.
                    string CatStr = CatDB4Context.Select(Bank.Table, Bank.Code, Records[0]);


                    tci.Index = OrgMatch.Index;
                    // The box spans the raw match, including any spaces inside it.
                    Page.FillBoundingBox(tci.Box, tci.Index, tci.Index + OrgMatch.Length, Line);
                    tci.Text = CatStr;


                    if (!BankCodeList.ContainsKey(CatStr))
                        BankCodeList.Add(CatStr, new List<TypedItem>());

                    BankCodeList[CatStr].Add(tci);

                }

                }
                catch (Exception ex)
                {
                    string Stacktrace = ex.StackTrace;
                    throw;
                }
            }
        }

        /// <summary>
        /// Scans every line for account-number shapes, tries each reading and shorter prefixes of
        /// it against the account column, and appends matches to BankAccountList. ChkSet keeps one
        /// prefix from being queried twice on the page.
        /// </summary>
        private void FnFindBankAccount(PageItem CurrentPage)
        {
            BankAccountList = new List<TypedItem>();

            if (!CatDB4Context.ColumnExists(Bank.Table, Bank.Account))
            {
                CheckMessage("Bank account search skiped - table is missing");
                return;
            }

            // When this probe returns no rows, AllowOpticallyDifferences is set, and leading
            // characters from the set 0OoDCQÖ are skipped below together with the separators.
            int[] SearchIndices = CatDB4Context.Match(Bank.Table, Bank.Account, "0", 5);
            bool AllowOpticallyDifferences = SearchIndices.GetUpperBound(0) < 0;

            Match SearchMatch;
            HashSet<string> ChkSet = new HashSet<string>();

            foreach (LineItem Line in CurrentPage)
            {
                try
                { 

                int Offset = 0;
                while (true)
                {
                    SearchMatch = RE_Account.Match(Line.Text, Offset);
                    if (!SearchMatch.Success)
                        break;

                    int StartIndex = SearchMatch.Index;
                    int EndIndex = StartIndex + SearchMatch.Length;
                    // Each search resumes one character after the previous match start, so matches
                    // that overlap or start later are all tried.
                    Offset = StartIndex + 1;

                    // The boundary class '[^1-9]' accepts a preceding '0', so a number may also
                    // start after a zero.
                    if (!IsWordStart(Line, StartIndex, "[^1-9]"))
                        continue;

                    if (AllowOpticallyDifferences)
                        while (StartIndex < EndIndex && "0OoDCQÖ .=-".Contains(Line.Text.Substring(StartIndex, 1)))
                            StartIndex++;
                    else
                        while (StartIndex < EndIndex & " .=-".Contains(Line.Text.Substring(StartIndex, 1)))
                            StartIndex++;
                    // A match made only of skipped characters holds no account digits.
                    if (StartIndex >= EndIndex)
                        continue;

                    // The text comes from the whole match, so the leading characters skipped above
                    // still count toward its length. StartIndex is used only for the IBAN test
                    // below.
                    string CheckStr = ConvertTo.Numeric(SearchMatch.Value);
                    string Org = CheckStr;

                    // For a reading longer than 6 characters that contains '(0)', the search jumps
                    // ahead seven characters from StartIndex instead of trying it.
                    if (CheckStr.Length > 6)
                        if (CheckStr.Contains("(0)") ) {
                            Offset = StartIndex + 7;
                            continue;
                        }

                    int OrgEnd = EndIndex;
                    int MaxLen = CheckStr.Length;

                    // The first pass tries the full reading. Later passes take Org.Substring(0, i
                    // - 1), so a 10-character reading is tried at 10, then 8, 7, and so on down to
                    // 1 character. The pass with i equal to 1 gives an empty string and is
                    // skipped.
                    for (int i = MaxLen; i > 0; i--)
                    {
                        if (i < MaxLen)
                        {
                            CheckStr = Org.Substring(0, i - 1);
                            OrgEnd--;
                        }

                        if ( CheckStr.Length == 0 )
                            continue;

                        CheckStr = CheckStr.Replace(" ", "");
                        if (CheckStr.Length == 0)
                            continue;

                        if (CountNonChars(CheckStr, "[^Ol0-9 " + R.ToString() + "-]") > 3)
                            continue;

                        // ChkSet spans the whole page, so a prefix already tried on an earlier
                        // line or match is not queried again.
                        if (ChkSet.Contains(CheckStr))
                            continue;
                        ChkSet.Add(CheckStr);

                        int LevelVal = CountRejects(CheckStr, R);

                        // Short prefixes must have a CountRejects value of 0. Six-character
                        // prefixes may have a value up to 1, and longer ones up to 2.
                        if (i < 6)
                        {
                            if (LevelVal > 0)
                                continue;
                        }
                        else if (i < 7)
                        {
                            if (LevelVal > 1)
                                continue;
                        }
                        else
                            if (LevelVal > 2)
                                continue;

                        // OrgEnd moves back one step per shortened pass, so the IBAN test narrows
                        // with the prefix.
                        if (IsPartOfIBAN(Line, StartIndex, OrgEnd))
                            continue;

                        string Cat = "";

                        int[] Rows = CatDB4Context.Match(Bank.Table, Bank.Account, CheckStr, 1);

                        if ( Rows.GetUpperBound(0) >= 0 )
                            Cat = CatDB4Context.Select(Bank.Table, Bank.Account, Rows[0]);

                        string Txt = Line.Text.Substring(StartIndex);

                        // An empty Cat means that no master row matched this prefix.
                        if (Cat.Length == 0)
                            continue;

                        TypedItem tci = new TypedItem(ItemType.BankAccount, Line.LineNum, Line.PageNum);
                        // The box and Index cover the whole regex match, not only the prefix that
                        // matched.
                        Page.FillBoundingBox(tci.Box, SearchMatch.Index, SearchMatch.Index + SearchMatch.Length, Line);
                        tci.Index = SearchMatch.Index;
                        tci.Text = Cat;

                        BankAccountList.Add(tci);

                    }   // end for

                }   // end search

                }
                catch(Exception ex)
                {
                    string Stack = ex.StackTrace;
                    throw;
                }
            }   // foreach Line
        }

        #endregion

        #region FindVATNumber


        /// <summary>
        /// Default VAT step. It keeps the VATIdFinder candidates on CurrentPage that FullMatch
        /// finds in the VAT column, and stores each one with the recognized text and its box. Any
        /// exception ends the step and leaves VATList with the entries added so far.
        /// </summary>
        private void FnFindVATNumber(int CurrentPage)
        {
            Dictionary<string, TypedItem> Dict = new Dictionary<string, TypedItem>();

            VATList = new Dictionary<string, TypedItem>();

            if (!CatDB4Context.ColumnExists(VAT.Table, VAT.VATId))
            {
                CheckMessage("VAT-Id search skiped - table is missing");
                return;
            }

            try
            {

            // Null only when PrepareResult has not run for this document.
            if ( VATIDCands == null )
                return;

            for (int i = 0; i < VATIDCands.Count; i++)
            {
                IRecoItem TextItem = VATIDCands[i];

                if (TextItem.Page != CurrentPage)
                    continue;

                int RowIndex = -1;
                // Looks up the candidate value in the VAT-Id column. The result is treated as an
                // object array whose first element is a row index, and an empty or null result
                // skips the candidate.
                var BoxResult = CatDB4Context.FullMatch( VAT.Table,  new object[]{ VAT.VATId }, 
                                                                    new object[]{ TextItem.Value},
                                                                    new object[] { 3 },
                                                                    10);

            if (BoxResult != null)
                if ( ((object[]) BoxResult).Length > 0)
                {
                    RowIndex = (int) ((object[]) BoxResult)[0];

                        IRecoItem RecoText = TextItem;

                        // Line and page numbers are 0 here, and the position comes only from the
                        // box coordinates.
                        TypedItem tci = new TypedItem(ItemType.VATID, 0, 0);
                        tci.Text = RecoText.Value;
                        tci._ReadText = RecoText.RecoValue;
                        tci.Box.SetCoordinates(RecoText.Left, RecoText.Top, RecoText.Right, RecoText.Bottom);

                        // The first candidate of each value wins.
                        if (VATList.ContainsKey(RecoText.Value))
                            continue;
                        VATList.Add(RecoText.Value, tci);
                }
            }

            }
            catch(Exception Ex)
            {
                string Msg = Ex.Message;
            }
        }


        /// <summary>
        /// Line-scanning VAT step. It finds a country prefix followed by digits, normalizes the
        /// prefix, tries the number and shorter prefixes of it against the VAT column, and checks
        /// each hit by edit distance. Dict remembers every tried country-and-number key, holding
        /// null for a failure and the item for a success, so repeated readings are not queried
        /// again.
        /// </summary>
        private void FnFindVATNumber(PageItem CurrentPage)
        {
            Dictionary<string, TypedItem> Dict = new Dictionary<string, TypedItem>();

            VATList = new Dictionary<string, TypedItem>();

            foreach (LineItem Line in CurrentPage)
            {
                try
                {

                string ExclStr = ".{0,9}";
                // The prefix is 0E, OE or DE, N followed by 0, O or t, any two uppercase letters,
                // or ATU. It is followed by 5 to 15 dig characters, each with up to five dots or
                // spaces before it.
                string LandKennzExpress = "(([0OD]E|N[0Ot]|[A-Z]{2}|ATU)([. ]{0,5}" + dig + "){5,15})";
                // RE_One allows up to nine extra characters before the VAT pattern, so its match
                // start shows the text that leads into the candidate.
                Regex RE_One = RegBase.Expression(ExclStr + LandKennzExpress);
                Regex RE_Two = RegBase.Expression(LandKennzExpress);



                int Offset = 0;
                while (true)
                {
                    // Both searches start at the same Offset. RE_One's match can begin up to nine
                    // characters earlier than RE_Two's.
                    Match SearchMatch = RE_One.Match(Line.Text, Offset);
                    Match SearchMatch2 = RE_Two.Match(Line.Text, Offset);
                    if (!SearchMatch2.Success)
                        break;

                    int SOSMIndex = SearchMatch.Index;

                    int StartIndex = SearchMatch2.Index;
                    int EndIndex = StartIndex + SearchMatch2.Length;
                    // The search resumes after the whole match, so VAT matches on a line do not
                    // overlap.
                    Offset = EndIndex;

                    string Exclude = "";
                    if (StartIndex > SOSMIndex)
                        Exclude = Line.Text.Substring(SOSMIndex,StartIndex-SOSMIndex);

                    try
                    {
                        // A candidate whose leading text ends in 'AN' with an optional separator
                        // is skipped. This is the same label form that RE_IBANHead allows.
                        if (Exclude.Length>0)
                            if ( Regex.Match(Exclude, @"AN *[.:-]? *$").Success)
                                continue;
                    }
                    catch
                    {
                    }

                    // Only the first two characters form the country code, so for 'ATU' the code
                    // is AT and the U becomes the first character of SearchStr.
                    string LandKennz = SearchMatch2.Value.Substring(0,2);
                    // Normalizes the prefixes that the pattern admits: N0 becomes NO, Nt becomes
                    // NL, and 0E and OE become DE.
                    LandKennz = LandKennz.Replace("N0", "NO").Replace("Nt", "NL").Replace("0E", "DE").Replace("OE", "DE");
                    string SearchStr = SearchMatch2.Value.Substring(2);

                    switch (LandKennz)
                    {
                        case "BE":  SearchStr = SearchStr.Replace('.', ' ');
                            break;
                    }

                    // More than three non-digit characters rejects the reading before any lookup.
                    if ( CountNonChars( SearchStr, @"[^Ol0-9 \" + R + "]") > 3 )
                        continue;

                    SearchStr = SearchStr.Replace(" ", "");
                    SearchStr = SearchStr.Replace(".", "");
                    // R is trimmed only at the ends, so an R inside the number remains for
                    // CountRejects.
                    SearchStr = SearchStr.Trim(new char[] { '@' });

                    Exclude = Exclude.Trim();

                    string Suffix = "";

                    if (SearchStr.Length < 3)
                        continue;


                    // NL numbers are cut or left-padded with zeros to 12 characters. After
                    // normalization, the character at index 9 is written back at index 9 and
                    // turned into 'B' if it is '8'. For example, '123456789812' becomes
                    // '123456789B12'.
                    if (LandKennz == "NL")
                    {
                        if (SearchStr.Length > 12)
                            SearchStr = SearchStr.Substring(0, 12);

                        while (SearchStr.Length < 12)
                            SearchStr = "0" + SearchStr;

                        SearchStr = ConvertTo.Numeric(SearchStr);
                        Suffix = SearchStr.Substring(9, 1);
                        if (Suffix == "8")
                            Suffix = "B";
                        SearchStr = SearchStr.Substring(0, SearchStr.Length - 3) + Suffix + SearchStr.Substring(SearchStr.Length - 2);
                    }
                    else
                        SearchStr = ConvertTo.Numeric(SearchStr);




                    if (SearchStr.Length == 0 )
                        continue;

                    int OrgEnd = EndIndex;
                    int MaxLen = SearchStr.Length;

                    // Each pass after the first removes the last character. A reading of 12
                    // characters is tried at 12, 11, 10 and so on, but never shorter than 5.
                    for ( int i=MaxLen ; i > 0; i-- ) {
                    if (i < MaxLen)
                    {
                        SearchStr = SearchStr.Substring(0, SearchStr.Length - 1);
                        OrgEnd--;
                    }

                    if (CountNonChars(SearchStr, @"[^Ol0-9 \" + R + "]") > 3)
                        continue;

                    SearchStr = SearchStr.Replace(" ", "");

                    // A candidate inside an IBAN ends the loop for that match entirely.
                    if (IsPartOfIBAN(Line, StartIndex, EndIndex))
                        break;

                    if (SearchStr.Length < 5)
                        continue;


                    if (Dict.ContainsKey(LandKennz + SearchStr))
                    {
                        TypedItem ti = Dict[LandKennz + SearchStr];
                        if (ti == null)
                            continue;
                    }
                    else
                    {
                        Dict.Add(LandKennz + SearchStr, null);


                        // A CountRejects value above 1 is rejected. A value of 1 gets one retry
                        // with every R doubled and a last argument of 2.
                        int LevelVal = CountRejects(SearchStr, R);
                        if (LevelVal > 1)
                            continue;

                        int[] Rows = CatDB4Context.Match(VAT.Table, VAT.VATId, LandKennz + SearchStr, 1 - LevelVal);

                        if ( Rows.GetUpperBound(0) < 0)
                        {
                            if (LevelVal == 0)
                                continue;

                            SearchStr = SearchStr.Replace(R.ToString(), R.ToString() + R.ToString());
                            Rows = CatDB4Context.Match(VAT.Table, VAT.VATId, LandKennz + SearchStr, 2);
                            if (Rows.GetUpperBound(0) < 0)
                                continue;
                        }

                        string CatStr = CatDB4Context.Select(VAT.Table, VAT.VATId, Rows[0]);

                        TypedItem tci = new TypedItem(ItemType.VATID, Line.LineNum, Line.PageNum);
                        // The hit is dropped when the master value differs from the country code
                        // plus the number by more edits than LevelVal allows.
                        if (ContextGlobals.LevenshteinValue(CatStr, LandKennz + SearchStr, true) > LevelVal)
                            continue;

                        tci.Text = CatDB4Context.Select(VAT.Table, VAT.VATId, Rows[0]);
                        if (VATList.ContainsKey(tci.Text))
                            continue;

                        tci.Index = SearchMatch2.Index;
                        // The box starts at the prefix match, not at the text RE_One added before
                        // it.
                        Page.FillBoundingBox(tci.Box, StartIndex, SearchMatch2.Index + SearchMatch2.Length, Line);


                        Dict[LandKennz + SearchStr] = tci;

                        VATList.Add(tci.Text, tci);

                    }   // end add

                    }   // end for

                }
                }
                catch(Exception Ex)
                {
                    string StackTrace = Ex.StackTrace;
                    throw;
                }
            }
        }




        #endregion


        #region Search Tax ID

        /// <summary>
        /// Default tax step. It finds tax-number shapes on each line, normalizes separators to '/',
        /// and tries the number and shorter prefixes of it against the tax column in several
        /// spellings. Every row returned that is within LevelVal edits of the last spelling tried
        /// is added to TaxList, keyed by master value.
        /// </summary>
        private void FnFindTaxNumber(PageItem CurrentPage)
        {
            HashSet<string> Dict = new HashSet<string>();

            TaxList = new Dictionary<string, TypedItem>();

            if (Tax.Table == null || Tax.TaxId == null)
                return;

            if (!CatDB4Context.ColumnExists(Tax.Table, Tax.TaxId))
            {
                CheckMessage("Tax-Id search skiped - table is missing");
                return;
            }

            foreach (LineItem Line in CurrentPage)
            {
                int Offset = 0;
                while (true)
                {
                    string SearchExp;

                    // The alternatives are: three groups of 2 to 5 dig characters with an optional
                    // separator between them, two groups of 5, a space followed by 11 dig
                    // characters, a 2-3-3-3 grouping, or a space followed by 11 spaced dig
                    // characters.
                    SearchExp = dig + "{2,5}[ ]*[-/\\.]?[ ]*" + dig + "{2,5}[ ]*[-/\\.]?[ ]*" + dig + "{2,5}";
                    SearchExp = "(" + SearchExp + ")|(" + dig + "{5}" + Space + "?[-/\\.]?" + Space + "?" + dig + "{5})";
                    SearchExp += "| (" + dig + "{11})|(" + dig + "{2}[-/ \\.]?" + dig + "{3}[-/ \\.]?" + dig + "{3}[-/ \\.]?" + dig + "{3})";
                    SearchExp += "| (" + SpaceDig + "{11})";

                    Regex RE_TaxID = RegBase.Expression(SearchExp);

                    Match SearchMatch = RE_TaxID.Match(Line.Text, Offset);
                    if (!SearchMatch.Success)
                        break;

                    int StartIndex = SearchMatch.Index;
                    int EndIndex = StartIndex + SearchMatch.Length;
                    Offset = StartIndex + 1;

                    // A match that fails the word-start test but starts with a space is retried
                    // from the next character, because two alternatives begin with a space.
                    if (!IsWordStart(Line, StartIndex, "[^1-9]"))
                    {
                        if (!(Line.Text[StartIndex] == ' '))
                            continue;
                        if (IsWordStart(Line, StartIndex + 1, "[^1-9]"))
                            StartIndex++;
                        else
                            continue;
                    }

                    // Leading spaces, dots, '=' and '-' are stripped. Offset is then moved past
                    // the new start, so the next search begins after it.
                    while (StartIndex < EndIndex && " .=-".Contains(Line.Text[StartIndex].ToString()))
                        StartIndex++;
                    Offset = StartIndex + 1;
                    if (StartIndex >= EndIndex)
                        continue;   // Keine direkten TaxIDs sondern nur -(0).=

                    string CheckStr = Line.Text.Substring(StartIndex, EndIndex - StartIndex);

                    // For a reading longer than 6 characters that contains '(0)', the search skips
                    // seven characters instead.
                    if (CheckStr.Length > 6)
                        if (CheckStr.Contains("(0)"))
                        {
                            Offset = StartIndex + 7;
                            continue;
                        }

                    // Separators are unified. '12 / 345-678.90' becomes '12/345/67890': hyphens
                    // turn into slashes, spaces around slashes go, and dots and remaining spaces
                    // are removed.
                    CheckStr = CheckStr.Replace('-', '/').Replace(" /", "/").Replace("/ ", "/").Replace(".", "").Replace(" ", "");
                    CheckStr = ConvertTo.Numeric(CheckStr);

                    string Org = CheckStr;
                    int OrgEnd = EndIndex;
                    int MaxLen = CheckStr.Length;

                    // The loop stops before i reaches 6. A 12-character reading is tried at 12,
                    // then 10, 9, 8, 7 and 6 characters.
                    for (int i = MaxLen; i > 6; i--)
                    {
                        if (i < MaxLen)
                        {
                            CheckStr = Org.Substring(0, i - 1);
                            OrgEnd--;
                        }

                        if (CheckStr.EndsWith(" "))
                            continue;

                        CheckStr = CheckStr.Replace(" ", "");
                        if (CheckStr.Length == 0)
                            continue;

                        if (CountNonChars(CheckStr, "[^Ol0-9 " + R.ToString() + "-]") > 3)
                            continue;

                        // The set spans the page, so a string already tried is not queried again.
                        if (Dict.Contains(CheckStr))
                            continue;
                        Dict.Add(CheckStr);

                        int LevelVal = CountRejects(CheckStr, R);

                        if (i < 6)
                        {
                            if (LevelVal > 0)
                                continue;
                        }
                        else if (i < 7)
                        {
                            if (LevelVal > 1)
                                continue;
                        }
                        else
                            if (LevelVal > 2)
                                continue;

                        if (IsPartOfIBAN(Line, StartIndex, OrgEnd))
                            continue;

                        // Lookups go from the slash form to the hyphen form to no separators. When
                        // LevelVal is 1, three more spellings with R doubled are tried, and each
                        // step runs only if the previous ones returned no rows.
                        string SearchStr = CheckStr;
                        int[] Rows = CatDB4Context.Match(Tax.Table, Tax.TaxId, CheckStr, 1 - LevelVal);
                        if (Rows.GetUpperBound(0) < 0 )
                        {
                            SearchStr = CheckStr.Replace('/', '-');
                            Rows = CatDB4Context.Match(Tax.Table, Tax.TaxId, SearchStr, 1 - LevelVal);
                        }

                        if (Rows.GetUpperBound(0) < 0 )
                        {
                            SearchStr = CheckStr.Replace("/", "");
                            Rows = CatDB4Context.Match(Tax.Table, Tax.TaxId, SearchStr, 1 - LevelVal);
                        }

                        if ( ( Rows.GetUpperBound(0) < 0 ) & ( LevelVal == 1 ))
                        {
                            SearchStr = CheckStr.Replace(R.ToString(), R.ToString() + R.ToString());
                            Rows = CatDB4Context.Match(Tax.Table, Tax.TaxId, SearchStr, 1 - LevelVal);
                        }

                        if ( ( Rows.GetUpperBound(0) < 0 ) & ( LevelVal == 1 ))
                        {
                            SearchStr = CheckStr.Replace('/', '-').Replace(R.ToString(), R.ToString() + R.ToString());
                            Rows = CatDB4Context.Match(Tax.Table, Tax.TaxId, SearchStr, 1 - LevelVal);
                        }

                        if ( ( Rows.GetUpperBound(0) < 0 ) & ( LevelVal == 1 ))
                        {
                            SearchStr = CheckStr.Replace(R.ToString(), R.ToString() + R.ToString()).Replace(" ", "");
                            Rows = CatDB4Context.Match(Tax.Table, Tax.TaxId, SearchStr, 1 - LevelVal);
                        }

                        foreach (int Rownumber in Rows)
                        {
                            string CatStr = CatDB4Context.Select(Tax.Table, Tax.TaxId, Rownumber);

                            // The comparison uses SearchStr, which holds the last spelling tried,
                            // not necessarily the one that returned the rows.
                            int Correct = ContextGlobals.LevenshteinValue(SearchStr, CatStr);
                            if (Correct > LevelVal)
                                continue;

                            // The first item per master value wins. Later rows with the same value
                            // are skipped.
                            if (TaxList.ContainsKey(CatStr))
                                continue;

                            TypedItem tci = new TypedItem(ItemType.TaxID, Line.LineNum, Line.PageNum);

                            tci.Index = StartIndex;
                            // The box spans the stripped start to the end of the full match, even
                            // when a shorter prefix matched.
                            Page.FillBoundingBox(tci.Box, StartIndex, EndIndex, Line);
                            tci.Text = CatStr;
                            TaxList.Add(CatStr, tci);
                        }
                    }
                }
            }
        }



        #endregion


        #region Search Icelandic Tax ID
        /// <summary>
        /// Icelandic tax step. It matches six digits, an optional hyphen, three digits and a final
        /// 0 or 9 in the normalized line text, then accepts only readings whose checksum agrees
        /// with the ninth digit. It looks up accepted readings without a hyphen, and with one if
        /// the first lookup fails.
        /// </summary>
        void FnIS_FindKennitala(PageItem CurrentPage)
        {
            HashSet<string> Dict = new HashSet<string>();

            TaxList = new Dictionary<string, TypedItem>();

            if (Tax.Table == null || Tax.TaxId == null)
                return;

            if (!CatDB4Context.ColumnExists(Tax.Table, Tax.TaxId))
            {
                CheckMessage("Kennitala search skiped - table is missing");
                return;
            }

            foreach (LineItem Line in CurrentPage)
            {
                int Offset = 0;
                while (true)
                {
                    string SearchExp = "[0-9]{6}-?[0-9]{3}[09]";
                    Regex RE_TaxID = RegBase.Expression(SearchExp);
                    // Matching runs on ConvertTo.Numeric of the line, and the match positions are
                    // used as positions in the original line text.
                    Match SearchMatch = RE_TaxID.Match(ConvertTo.Numeric(Line.Text), Offset);

                    if (!SearchMatch.Success)
                        break;

                    string CheckStr = SearchMatch.Value;

                    // The hyphen is removed, so the checksum always reads ten characters from a
                    // fixed layout.
                    if (CheckStr[6] == '-')
                        CheckStr = CheckStr.Remove(6, 1);    // remove hyphen

                    // calculate checksum
                    int pos = 0;
                    int cs = 0;
                    // Weights run 2, 3, 4, 5, 6, 7, 2, 3 from index 7 back to index 0, which is 3,
                    // 2, 7, 6, 5, 4, 3, 2 from the left. For '1234567859' the sum is 138, 138 mod
                    // 11 is 6, and 11 minus 6 gives 5, which equals the digit at index 8, so the
                    // reading passes.
                    for (int cnt = 7; cnt >= 0; cnt--)
                    {
                        cs += (pos + 2) * (CheckStr[cnt] - '0');
                        pos++;

                        pos %= 6;
                    }


                    // Check digit = 11 − (sum mod 11). In the example, 67 mod 11 = 1 and 11 − 1 =
                    // 10. A result of 11 becomes 0. A result of 10 can never equal a single digit,
                    // so such readings are always skipped below.
                    cs %= 11;
                    cs = (11 - cs) % 11;

                    int StartIndex = SearchMatch.Index;
                    int EndIndex = StartIndex + SearchMatch.Length;
                    // Offset is advanced before the checksum test, so a failed reading still moves
                    // the search on by one character.
                    Offset = StartIndex + 1;

                    if (cs != CheckStr[8] - '0')
                        continue;


                    // Dict remembers readings that passed the checksum, so each is looked up once
                    // per page.
                    if (Dict.Contains(CheckStr))
                        continue;
                    Dict.Add(CheckStr);


                    int[] Rows = CatDB4Context.Match(Tax.Table, Tax.TaxId, CheckStr, 1);
                    if (Rows.GetUpperBound(0) < 0){
                        // The hyphen is put back at index 6 for master data stored in the
                        // hyphenated form.
                        CheckStr = CheckStr.Insert(6, "-");
                        Rows = CatDB4Context.Match(Tax.Table, Tax.TaxId, CheckStr, 1);
                    }

                    if (Rows.GetUpperBound(0) < 0)
                        continue;

                    foreach (int Row in Rows)
                    {
                        string CatStr = CatDB4Context.Select(Tax.Table, Tax.TaxId, Row);
                        if (TaxList.ContainsKey(CatStr))
                            continue;

                        TypedItem tci = new TypedItem(ItemType.TaxID, Line.LineNum, Line.PageNum);

                        tci.Index = StartIndex;
                        Page.FillBoundingBox(tci.Box, StartIndex, EndIndex, Line);
                        tci.Text = CatStr;
                        TaxList.Add(CatStr, tci);
                    }
                }
            }
        }
        #endregion


        #region Search Chinese

        /// <summary>
        /// Chinese account step. It matches longer hyphenated numbers and tries the number and its
        /// prefixes against the account column. For each hit it also adds a bank code taken from
        /// the same master row, so the later join finds an account and a code on the same line.
        /// </summary>
        private void FnCN_FindBankAccount(PageItem CurrentPage)
        {
            BankAccountList = new List<TypedItem>();
            BankCodeList = new Dictionary<string, List<TypedItem>>();

            if (!CatDB4Context.ColumnExists(Bank.Table, Bank.Account))
            {
                CheckMessage("Special bank account search skiped - table is missing");
                return;
            }


            int[] SearchIndices = CatDB4Context.Match(Bank.Table, Bank.Account, "0", 5);

            Match SearchMatch;
            HashSet<string> ChkSet = new HashSet<string>();

            // The pattern is 3 to 10 dig characters, an optional hyphen, 3 to 16 more, and an
            // optional third hyphenated group of 3 to 16.
            Regex RE_Account = RegBase.Expression(dig + "{3,10}-?" + dig + "{3,16}(-" + dig + "{3,16})?");



            foreach (LineItem Line in CurrentPage)
            {
                try { 
                int Offset = 0;
                while (true)
                {


                    SearchMatch = RE_Account.Match(Line.Text, Offset);
                    if (!SearchMatch.Success)
                        break;

                    int StartIndex = SearchMatch.Index;
                    int EndIndex = StartIndex + SearchMatch.Length;
                    Offset = StartIndex + 1;

                    if (!IsWordStart(Line, StartIndex, "[^0-9]"))
                        continue;

                    string CheckStr = ConvertTo.Numeric(SearchMatch.Value);
                    string Org = CheckStr;

                    int OrgEnd = EndIndex;
                    int MaxLen = CheckStr.Length;

                    // This is the same prefix trial as FnFindBankAccount. After the full reading,
                    // a reading of n characters is tried at n-2, n-3 and so on down to 1.
                    for (int i = MaxLen; i > 0; i--)
                    {
                        if (i < MaxLen)
                        {
                            CheckStr = Org.Substring(0, i - 1);
                            EndIndex = OrgEnd - 1;
                        }

                        if (CheckStr.Length == 0)
                            continue;

                        CheckStr = CheckStr.Replace(" ", "");
                        if (CheckStr.Length == 0)
                            continue;

                        if (CountNonChars(CheckStr, "[^Ol0-9 " + R.ToString() + "-]") > 3)
                            continue;

                        if (ChkSet.Contains(CheckStr))
                            continue;
                        ChkSet.Add(CheckStr);

                        int LevelVal = CountRejects(CheckStr, R);

                        if (i < 6)
                        {
                            if (LevelVal > 0)
                                continue;
                        }
                        else if (i < 7)
                        {
                            if (LevelVal > 1)
                                continue;
                        }
                        else
                            if (LevelVal > 2)
                                continue;

                        string Cat = "";

                        int[] Rows = CatDB4Context.Match(Bank.Table, Bank.Account, CheckStr, 1);

                        if (Rows.GetUpperBound(0) >= 0 )
                            Cat = CatDB4Context.Select(Bank.Table, Bank.Account, Rows[0]);

                        string Txt = Line.Text.Substring(StartIndex);

                        if (Cat.Length == 0)
                            continue;

                        TypedItem tci = new TypedItem(ItemType.BankAccount, Line.LineNum, Line.PageNum);
                        Page.FillBoundingBox(tci.Box, SearchMatch.Index, SearchMatch.Index + SearchMatch.Length, Line);
                        tci.Index = SearchMatch.Index;
                        tci.Text = Cat;

                        BankAccountList.Add(tci);

                        // The bank code is read from the same master row as the account, and its
                        // box is copied from the account box, because no separate code is searched
                        // on the page.
                        TypedItem tcb = new TypedItem(ItemType.BankCode, Line.LineNum, Line.PageNum);
                        tcb.Box.Assign(tci.Box);
                        tcb.Text = CatDB4Context.Select(Bank.Table, Bank.Code, Rows[0]);
                        if (!BankCodeList.ContainsKey(tcb.Text))
                            BankCodeList.Add(tcb.Text, new List<TypedItem>());
                        BankCodeList[tcb.Text].Add(tcb);
                    }   // end for

                }   // end search

                }
                catch(Exception ex)
                {
                    string Stacktrace = ex.StackTrace;
                    throw;
                }
            }   // foreach Line
        }





        /// <summary>
        /// Adapts the page-number delegate signature: loads the page and runs the line scan.
        /// </summary>
        void FnCNFindVATNumber(int PageNum)
        {
            PageItem CurrentPage = GetPage(gCfgInp, PageNum);
            FnCNFindVATNumber(CurrentPage);
        }

        /// <summary>
        /// Chinese VAT step. It matches runs of 13 to 17 dig characters, each optionally followed
        /// by one space, and tries the number and shorter prefixes down to 13 characters against
        /// the VAT column. Dict remembers every tried string, holding null for a failure, so
        /// repeated readings are skipped.
        /// </summary>
        void FnCNFindVATNumber(PageItem CurrentPage)
        {
            Dictionary<string, TypedItem> Dict = new Dictionary<string, TypedItem>();

            VATList = new Dictionary<string, TypedItem>();

            if (!CatDB4Context.ColumnExists(VAT.Table, VAT.VATId))
            {
                CheckMessage("Special VAT-Id search skiped - table is missing");
                return;
            }



            // This is the dig class with each character allowing one trailing space.
            string CharGroup = @"([0OoDCQÖ1lIit!2Zz34HA5Ss6G78Bß9gq\[\]()\@] {0,1})";
            string ExclStr = ".{0,9}";
            string LandKennzExpress = "(" + CharGroup + "{13,17})";
            Regex RE_One = RegBase.Expression(ExclStr + LandKennzExpress);
            Regex RE_Two = RegBase.Expression(LandKennzExpress);




            foreach (LineItem Line in CurrentPage)
            {
                try
                {

                int Offset = 0;
                while (true)
                {
                    Match SearchMatch = RE_One.Match(Line.Text, Offset);
                    Match SearchMatch2 = RE_Two.Match(Line.Text, Offset);
                    if ( ! SearchMatch2.Success )
                        break;

                    int SOSMIndex = SearchMatch.Index;

                    int StartIndex = SearchMatch2.Index;
                    int EndIndex = StartIndex + SearchMatch2.Length;
                    Offset = EndIndex;

                    // In this method Exclude holds the candidate number itself.
                    string Exclude = SearchMatch2.Value;

                    if (CountNonChars(Exclude, @"[^Ol0-9 \" + R + "]") > 3)
                        continue;

                    Exclude = Exclude.Replace(" ", "");
                    Exclude = ConvertTo.Numeric(Exclude);

                    if (Exclude.Length == 0)
                        continue;

                    int OrgEnd = EndIndex;
                    int MaxLen = Exclude.Length;

                    // Each pass after the first removes the last character. Passes shorter than 13
                    // characters are skipped.
                    for (int i = MaxLen; i > 0; i--)
                    {
                        if (i < MaxLen)
                        {
                            Exclude = Exclude.Substring(0, Exclude.Length - 1);
                            EndIndex = OrgEnd - 1;
                        }

                        if (CountNonChars(Exclude, @"[^Ol0-9 \" + R + "]") > 3)
                            continue;

                        Exclude = Exclude.Replace(" ", "");

                        if (Exclude.Length < 13)
                            continue;


                        if (Dict.ContainsKey(Exclude))
                        {
                            TypedItem ti = Dict[Exclude];
                            if (ti == null)
                                continue;
                        }
                        else
                        {
                            Dict.Add(Exclude, null);


                            int LevelVal = CountRejects(Exclude, R);
                            if (LevelVal > 1)
                                continue;

                            int[] Rows = CatDB4Context.Match(VAT.Table, VAT.VATId, Exclude, 1 - LevelVal);

                            // After a failed first lookup, the method always retries with 2 as the
                            // last argument. R is doubled only when the reading contains rejects,
                            // unlike the default VAT step, which gives up when the count is 0.
                            if (Rows.GetUpperBound(0) < 0)
                            {
                                if (LevelVal > 0)
                                    Exclude = Exclude.Replace(R.ToString(), R.ToString() + R.ToString());
                                Rows = CatDB4Context.Match(VAT.Table, VAT.VATId, Exclude, 2);
                                if (Rows.GetUpperBound(0) < 0)
                                    continue;
                            }

                            TypedItem tci = new TypedItem(ItemType.VATID, Line.LineNum, Line.PageNum);

                            tci.Text = CatDB4Context.Select(VAT.Table, VAT.VATId, Rows[0]);
                            if (VATList.ContainsKey(tci.Text))
                                continue;

                            tci.Index = SearchMatch2.Index;

                            Page.FillBoundingBox(tci.Box, SearchMatch2.Index, SearchMatch2.Index + SearchMatch2.Length, Line);

                            Dict[Exclude] = tci;

                            VATList.Add(tci.Text, tci);

                        }   // end add

                    }   // end for



                }
                }
                catch(Exception ex)
                {
                    string StackTrace = ex.StackTrace;
                    throw;
                }
            }
        }


        #endregion


        /// <summary>
        /// Used when no creditor-id column name is configured. For each found account, it takes the
        /// master rows holding that account and writes a creditor row when the row's bank code was
        /// found on the page within three lines of the account. It writes at most one row per
        /// master row and account, with a fixed score of 100.
        /// </summary>
        void CreateCreditors()
        {
            foreach (TypedItem BankAccount in BankAccountList)
            {
                int[] Rows = CatDB4Context.Match(Bank.Table, Bank.Account, BankAccount.Text, 1);

                foreach (int RowNumber in Rows)
                {
                    string CatStr = CatDB4Context.Select(Bank.Table, Bank.Code, RowNumber);
                    if (BankCodeList.ContainsKey(CatStr))
                    {
                        List<TypedItem> BankCodes = BankCodeList[CatStr];
                        foreach (TypedItem BankCode in BankCodes)
                            if (Math.Abs(BankCode.LineNum - BankAccount.LineNum) < 4)
                            {
                                ITable CreditorTable = (ITable)ResultRID.Regions.get_Item("CREDITOR");
                                IRow CreditorRow = CreditorTable.Rows.Create(-1);

                                StoreItem(CreditorRow, BankCode, "BANK_BLZ");
                                StoreItem(CreditorRow, BankAccount, "BANK_KTO");
                                StoreValue(CreditorRow, RowNumber.ToString(), "BANK_RAWID");
                                StoreValue(CreditorRow, "100", "SCORE");
                                break;
                            } // if LineNum
                    } // if in Bankcodelist
                } // Row in List
            }   // BankAccount in List
        }

        /// <summary>
        /// Adds items of one kind to the candidate map. Each item's value is matched in
        /// Table.Column, rows are dropped by the country and company filters, and the item is
        /// stored in that row's slot, with a new candidate created when needed. A later item for
        /// the same row and kind overwrites the earlier one. Candidates merge with bank candidates
        /// only when the row numbers are equal.
        /// </summary>
        void InsertInfo(Dictionary<int, RowClass> RowCands, ItemType ItemIdx, Dictionary<string, TypedItem> ItemList, string Table, string Column )
        {
                if ( !CatDB4Context.ColumnExists(Table, Column ) )
                    return;

                foreach (TypedItem IBan in ItemList.Values) 
                {
                    int[] Rows = CatDB4Context.Match(Table, Column, IBan.Text, 1);

                    foreach( int RowNumber in Rows)
                    {
                        // The country filter is active only during a country-specific pass and
                        // only if the bank table has a country column. A null or empty country
                        // code counts as the default country.
                        if ( AllowedCountries != null)
                            if ( CatDB4Context.ColumnExists(Bank.Table, Bank.CountryCode))
                            {
                                string Country = CatDB4Context.Select(Bank.Table, Bank.CountryCode, RowNumber);
                                if ( Country == null )
                                    Country = ContextGlobals.gDefaultCountryCode;
                                if ( Country.Length == 0 )
                                    Country = ContextGlobals.gDefaultCountryCode;

                                if ( ! AllowedCountries.Contains( Country ) )
                                    continue;
                            }

                        // The company filter is active only for a non-empty CompanyCode. A row
                        // with no company code of its own passes.
                        if ( CompanyCode != null)
                            if (CompanyCode.Length > 0)
                                if (CatDB4Context.ColumnExists(Bank.Table, Bank.CompanyCode))
                                {
                                    string CompCode = CatDB4Context.Select(Table, Bank.CompanyCode, RowNumber);
                                    if ( CompCode != null)
                                        if ( CompCode.Length > 0)
                                            if ( CompCode != CompanyCode)
                                                continue;
                                }

                        if (!RowCands.ContainsKey(RowNumber))
                            RowCands.Add(RowNumber, new RowClass());

                        RowCands[RowNumber][ItemIdx] = IBan;
                    }
                }
        }

        /// <summary>
        /// Builds scored creditor rows. Bank candidates come from an account and a bank code of the
        /// same master row found within three lines of each other, and only the first such pair is
        /// kept per row. IBAN, VAT-Id and tax items are then added per row. Each master row becomes
        /// one CREDITOR row with 20 points for each filled slot.
        /// </summary>
        void FindExistingCreditors()
        {
                Dictionary<int, RowClass> RowCandidates = new Dictionary<int,RowClass>();

                List<TypedPair> NoRows = new List<TypedPair>();
                foreach (TypedItem BankAccount in BankAccountList)
                {
                    int[] Rows = CatDB4Context.Match(Bank.Table, Bank.Account, BankAccount.Text, 1);

                foreach( int RowNumber in Rows )
                {
                    string Result;
                    // These are the same country and company filters as in InsertInfo, applied to
                    // account rows.
                    if (AllowedCountries != null)
                        if ( CatDB4Context.ColumnExists(Bank.Table, Bank.CountryCode))
                        {
                            string Country = CatDB4Context.Select(Bank.Table, Bank.CountryCode, RowNumber);
                            if ( Country == null)
                                Country = ContextGlobals.gDefaultCountryCode;
                            if ( Country.Length == 0 )
                                Country = ContextGlobals.gDefaultCountryCode;
                            
                            if ( ! AllowedCountries.Contains( Country ) )
                                    continue;
                        }

                        if (!String.IsNullOrEmpty(CompanyCode))
                            if (CatDB4Context.ColumnExists(Bank.Table, Bank.CompanyCode))
                            {
                                string CompCode = CatDB4Context.Select(Bank.Table, Bank.CompanyCode, RowNumber);
                                if ( CompCode != null)
                                    if ( CompCode.Length > 0)
                                        if ( CompCode != CompanyCode) 
                                            continue;
                            }

                        string CatStr = CatDB4Context.Select(Bank.Table, Bank.Code, RowNumber);
                        if (BankCodeList.ContainsKey(CatStr))
                        {
                            List<TypedItem> BankCodes = BankCodeList[CatStr];
                            foreach (TypedItem BankCode in BankCodes)
                                if (Math.Abs(BankCode.LineNum - BankAccount.LineNum) < 4)
                                {
                                    RowClass TcRow = new RowClass();
                                    TcRow[ItemType.BankCode] = BankCode;
                                    TcRow[ItemType.BankAccount] = BankAccount;
                                    // The first account and code pair for a row is kept. Later
                                    // accounts matching the same row are ignored.
                                    if (!RowCandidates.ContainsKey(RowNumber))
                                        RowCandidates.Add(RowNumber, TcRow);
                                    break;
                                } // if LineNum
                        } // if in Bankcodelist
                    }   // Row in List
                }   // BankAccount in List


                // Rows found only through IBAN, VAT-Id or tax number become candidates too, with
                // empty bank slots.
                InsertInfo(RowCandidates, ItemType.IBAN, IBANList, IBAN.Table, IBAN.IBAN );
                InsertInfo(RowCandidates, ItemType.VATID, VATList, VAT.Table, VAT.VATId );
                InsertInfo(RowCandidates, ItemType.TaxID, TaxList, Tax.Table, Tax.TaxId);

                foreach (int Row in RowCandidates.Keys)
                {
                    RowClass SomeRow = RowCandidates[Row];

                    int Score = 0;

                    ITable CreditorTable = (ITable)ResultRID.Regions.get_Item("CREDITOR");
                    IRow CreditorRow = CreditorTable.Rows.Create(-1);

                    StoreItem(CreditorRow, SomeRow[ItemType.BankAccount], Row.ToString(), "BANK_KTO", "BANK_RAWID");
                    StoreItem(CreditorRow, SomeRow[ItemType.BankCode], "BANK_BLZ");
                    StoreItem(CreditorRow, SomeRow[ItemType.IBAN], Row.ToString(), "IBAN_IBAN", "IBAN_RAWID");
                    StoreItem(CreditorRow, SomeRow[ItemType.TaxID], Row.ToString(), "STNR_STNR", "STNR_RAWID");
                    StoreItem(CreditorRow, SomeRow[ItemType.VATID], Row.ToString(), "USTID_USTID", "USTID_RAWID");

                    // The score is 20 per identifier found. A row with account, bank code and IBAN
                    // scores 60, and a row with all five scores 100.
                    if (SomeRow[ItemType.BankAccount] != null)
                        Score += 20;
                    if (SomeRow[ItemType.BankCode] != null)
                        Score += 20;
                    if (SomeRow[ItemType.IBAN] != null)
                        Score += 20;
                    if (SomeRow[ItemType.TaxID] != null)
                        Score += 20;
                    if (SomeRow[ItemType.VATID] != null)
                        Score += 20;

                    StoreValue(CreditorRow, Score.ToString(), "SCORE");
                }
        }

        /// <summary>
        /// Second pass for Icelandic creditors. Only the tax step is active, with the Kennitala
        /// check, and rows are restricted to country IS. AllowedCountries is reset afterwards so
        /// that later passes are unfiltered.
        /// </summary>
        RID FindIslandicCreditors(RID ResInp, DGraph CfgInp, CFreeText CFt)
        {
            AllowedCountries = new HashSet<string>();

            AllowedCountries.Add("IS");

            FindIBAN = null;
            FindBankCode = null;
            FindBankAccount = null;
            FindVATNumber = null;
            FindTaxNumber = FnIS_FindKennitala;

            // Assigning FindIBAN and FindVATNumber to null makes PrepareResult leave the
            // whole-document candidate lists empty for this pass.
            ResultRID = base.ProcessDocument(ResInp, CfgInp, CFt);

            AllowedCountries = null;
            return ResultRID;
        }

        /// <summary>
        /// Third pass for Chinese creditors. It uses the special account and VAT steps, restricts
        /// rows to country CN, and resets AllowedCountries afterwards.
        /// </summary>
        RID FindChineseCreditors(RID ResInp, DGraph CfgInp, CFreeText CFt)
        {
            AllowedCountries = new HashSet<string>();

            AllowedCountries.Add("CN");

            FindIBAN = null;
            FindBankCode = null;
            FindBankAccount = FnCN_FindBankAccount;
            FindVATNumber = FnCNFindVATNumber;
            FindTaxNumber = null;

            ResultRID = base.ProcessDocument(ResInp, CfgInp, CFt);

            AllowedCountries = null;
            return ResultRID;
        }


        /// <summary>
        /// Runs the active steps for one page in a fixed order. IBANs come first because the
        /// bank-code, account and VAT steps ask IsPartOfIBAN about them. The results are then
        /// turned into creditor rows.
        /// </summary>
        protected override void ProcessPage(int PageNum)
        {
            PageItem CurrentPage = GetPage(gCfgInp, PageNum);

            if (FindIBAN != null)
                FindIBAN(PageNum);
            if (FindBankCode != null)
                FindBankCode(CurrentPage);
            if (FindBankAccount != null)
                FindBankAccount(CurrentPage);
            if (FindVATNumber != null)
                FindVATNumber(PageNum);
            if (FindTaxNumber != null)
                FindTaxNumber(CurrentPage);

            // An empty creditor-id column name selects the plain account and code pairing. Any
            // other value, null included, takes the scored join over all identifier kinds.
            if ( Bank.CreditorId == "")
                CreateCreditors();
            else
                FindExistingCreditors();
        }


        /// <summary>
        /// True only when the result has a CREDITOR region with at least one row. A missing region
        /// or a missing row collection counts as no creditors.
        /// </summary>
        private bool RidContainsCreditors( RID Result )
        {
            ITable RegionTable = (ITable)Result.Regions.get_Item("CREDITOR");
            if (RegionTable == null)
                return false;

            IRows Rows = RegionTable.Rows;
            if ( Rows == null )
                return false;

            if (Rows.Count == 0)
                return false;

            return true;
        }


        /// <summary>
        /// Reads the company code for filtering, runs the default pass and returns its result if it
        /// holds creditors. Otherwise, if the bank table has a country column, it tries the
        /// Icelandic pass and then the Chinese pass, returning the first result with creditors, or
        /// the Chinese result in any case.
        /// </summary>
        protected override RID ProcessDocument(RID ResInp, DGraph CfgInp, CFreeText CFt)
        {
            DNode dnCompanyCode = CfgInp.GetDescendant("CompanyCode");
            CompanyCode = null;
            if (dnCompanyCode != null)
                CompanyCode = ((IDNode)dnCompanyCode).GetValueString();
            // A missing node or value becomes an empty string, so the filters only ever test for
            // length.
            if (CompanyCode == null)
                CompanyCode = "";

            if (CompanyCode.Length == 0)
                modDebug.log_debug3("Creditor Search", "No region CompanyCode available -> Filter disabled");


            // Restores the default steps, which a previous document's country pass may have
            // replaced.
            ResetDefaultCountries();



            RID Result = base.ProcessDocument(ResInp, CfgInp, CFt);
            if (RidContainsCreditors(Result))
                return Result;


            // The fallback passes filter by country, so they are skipped when the bank table has
            // no country column.
            if (! CatDB4Context.ColumnExists(Bank.Table, Bank.CountryCode))
                return Result;

            // try other countries
            Result = FindIslandicCreditors(ResInp, CfgInp, CFt);
            if (RidContainsCreditors(Result))
                return Result;

            // try other countries
            Result = FindChineseCreditors(ResInp, CfgInp, CFt);

            return Result;
        }
    }
}
