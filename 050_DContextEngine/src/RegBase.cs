/*
 * Builds and holds the regular-expression text and word lists used to recognise amounts, numbers,
 * dates, times, percentages and quantities, and applies them to single values. Init assembles the
 * pattern strings from the current reject character, which InitNonAPIMode may set beforehand, so
 * every digit class also accepts that character. Reset and the ReInitialize methods fill the
 * currency, month, quantity-unit and word lists from master data tables, and each of the
 * ReInitialize methods loads only once per client id. The matching helpers compile patterns
 * through the shared cache in Expression, and ProcessValueByFormatExp interprets the
 * "pattern~group~replacement" strings that the Split properties return.
 */
using System;
using System.Collections.Generic;
using System.Text.RegularExpressions;

using DRID = Zendelor.DRID.Interop;
using DC = BRAROZO.X4D.CAT;
using DCore = Zendelor.DCore.Interop;
using DCID = Zendelor.DCID.Interop;
using static DContextEngine.Matching;
using DContextEngine.Finders;

namespace DContextEngine
{
  internal static class RegBase
  {
    #region Basic regular expressions and character lists

    /// <summary>
    /// Month name to month number, filled by ReInitializeDateRE and used by FormatDateFieldEx to
    /// turn a written month into a number.
    /// </summary>
    private static CDictionary<string, int> pMonthMapping;
    private static System.Collections.Generic.HashSet<string> pCurrencies;
    /// <summary>
    /// Lowercased unit key to the value column of the quantity-unit table, built lazily by
    /// QuantityUnits.
    /// </summary>
    internal static CDictionary<string, string> gQuantityUnits;
    /// <summary>
    /// Lowercased key words from several master data tables, with ü replaced by u; read by
    /// IsGoodWord.
    /// </summary>
    private static System.Collections.Generic.HashSet<string> pGoodWords;

    private static string pAmountRE;
    private static string pAmountRE3;
    private static string pAmountRE_All;
    private static string pReSplitAmount;
    private static string pReSplitAmount2;

    /// <summary>
    /// The class ",-/" is a range from comma to slash, so the separators accepted are space, comma,
    /// hyphen, dot and slash; a two-digit day comes first and the open group is filled by the month
    /// alternatives.
    /// </summary>
    private const string pDatRE3a = "([0-9]{2})[ .,-/]*(";
    /// <summary>
    /// Closes the month group and takes a two-digit year with an optional 20 prefix, so both 2023
    /// and 23 match.
    /// </summary>
    private const string pDatRE3b = ")[ .,-/]*(20)?([0-9]{2})";
    /// <summary>
    /// Default month alternatives, used until ReInitializeDateRE replaces them with names from
    /// master data.
    /// </summary>
    private const string pDatRE3mde = "jan(\\.|uar)?|feb(\\.|ruar)?|mär(\\.|z)?|apr(\\.|il)?|mai|jun(\\.|i)?|jul(\\.|i)?|aug(\\.|ust)?|sep(\\.|t\\.|tember)?|okt(\\.|ober)?|nov(\\.|ember)?|dez(\\.|ember)?";
    private const string pDatRE1 = "(20[0-9]{2}[ .,-/][0-9]{1,2}[ .,-/][0-9]{2})";
    private const string pDatRE2 = "([0-9]{1,2}[ .,-/][0-9]{1,2}[ .,-/](20)?[0-9]{2})";
    private static string pDatRE;
    private static string pDatRE3de;

    private static string pLongNumber;
    private static string pUnsignedNumber;
    private static string pSignedNumber;
    private static string pDecimalNumber;
    private static string pReSplitSignedNumber;
    private static string pReSplitSignedNumber2;
    private static string pPercentRateRE;
    private static string pQuantityRE;
    private static string pReSplitQuantity;
    private static string pReSplitQuantity2;
    private static string pReSplitQuantity3;
    private static string pReSplitQuantity4;
    private static string pTimeNumber;

    /// <summary>
    /// Compiled patterns keyed by pattern text; __Expressions keeps insertion order so the oldest
    /// entry can be evicted.
    /// </summary>
    private static Dictionary<string, Regex> _Expressions = new Dictionary<string, Regex>();
    private static List<string> __Expressions = new List<string>();

    /// <summary>
    /// Character standing for an unreadable digit; Init adds it to each digit class it builds.
    /// </summary>
    private static string pRejectChar = "@";
    private static string pTrimChars = " ";

    public static Regex Expression(string RegularExpression)
    {
      return Expression(RegularExpression, RegexOptions.None);
    }

    public static Regex Expression(string RegularExpression, RegexOptions Options)
    {
      if (_Expressions.ContainsKey(RegularExpression))
        return _Expressions[RegularExpression];
      else
      {
        // Eviction happens before insertion once more than 100 entries exist, so the cache settles
        // at 101 entries and the oldest inserted pattern goes first.
        if (_Expressions.Count > 100)
        {
          string old = __Expressions[0];
          _Expressions.Remove(old);
          __Expressions.Remove(old);
        }
        Regex r = new Regex(RegularExpression, Options);
        __Expressions.Add(RegularExpression);
        _Expressions.Add(RegularExpression, r);
        return r;
      }
    }


    internal static string gRejectChar
    {
      get
      {
        return pRejectChar;
      }
    }

    internal static string TrimChars
    {
      get
      {
        return pTrimChars;
      }
    }

    internal static string SplitAmount
    {
      get
      {
        return pReSplitAmount;
      }
    }

    internal static string SplitAmount2
    {
      get
      {
        return pReSplitAmount2;
      }
    }

    internal static string RE_Amount
    {
      get
      {
        return pAmountRE;
      }
    }

    internal static string RE_Amount3
    {
      get
      {
        return pAmountRE3;
      }
    }

    internal static string RE_Amount_All
    {
      get
      {
        return pAmountRE_All;
      }
    }

    internal static string RE_Dat
    {
      get
      {
        return pDatRE;
      }
    }

    internal static string RE_Dat3a
    {
      get
      {
        return pDatRE3a;
      }
    }

    internal static string RE_Dat3b
    {
      get
      {
        return pDatRE3b;
      }
    }

    internal static CDictionary<string, int> MonthMapping
    {
      get
      {
        return pMonthMapping;
      }
    }

    internal static string SplitSignedNumber
    {
      get
      {
        return pReSplitSignedNumber;
      }
    }

    internal static string SplitSignedNumber2
    {
      get
      {
        return pReSplitSignedNumber2;
      }
    }

    internal static string RE_UnsignedNumber
    {
      get
      {
        return pUnsignedNumber;
      }
    }

    internal static string RE_SignedNumber
    {
      get
      {
        return pSignedNumber;
      }
    }

    internal static string RE_LongNumber
    {
      get
      {
        return pLongNumber;
      }
    }

    internal static string RE_DecimalNumber
    {
      get
      {
        return pDecimalNumber;
      }
    }

    internal static string RE_Time
    {
      get
      {
        return pTimeNumber;
      }
    }

    internal static string RE_PercentRate
    {
      get
      {
        return pPercentRateRE;
      }
    }

    internal static string SplitQuantity
    {
      get
      {
        return pReSplitQuantity;
      }
    }

    internal static string SplitQuantity2
    {
      get
      {
        return pReSplitQuantity2;
      }
    }

    internal static string RE_Quantity
    {
      get
      {
        return pQuantityRE;
      }
    }

    internal static System.Collections.Generic.HashSet<string> Currencies
    {
      get
      {
        return pCurrencies;
      }
    }

    /// <summary>
    /// Loads the unit table on first use, from the database mapping if one is set and from a
    /// default CDatabBaseQuantityUnits otherwise, then returns a new set of the unit keys, so
    /// callers may change it without touching gQuantityUnits.
    /// </summary>
    internal static System.Collections.Generic.HashSet<string> QuantityUnits
    {
      get
      {
        if (gQuantityUnits == null)
        {
          CDatabBaseQuantityUnits dbqu = new CDatabBaseQuantityUnits();
          if (ContextGlobals.gDatabaseMapping != null)
            dbqu = ContextGlobals.gDatabaseMapping.QuantityUnits;
          ReInitializeQuantityUnits(dbqu);
        }
        return new System.Collections.Generic.HashSet<string>(gQuantityUnits.Keys);
      }
    }

    /// <summary>
    /// New set per call holding every currency and unit key; both are stored lowercased, matching
    /// the lowercased text the lookups compare against.
    /// </summary>
    internal static System.Collections.Generic.HashSet<string> AmountAttachments
    {
      get
      {
        System.Collections.Generic.HashSet<string> Attachments = new System.Collections.Generic.HashSet<string>();
        Attachments.UnionWith(pCurrencies);
        Attachments.UnionWith(QuantityUnits);
        return Attachments;
      }
    }

    /// <summary>
    /// Builds every pattern string from RejectCharRE, so it must run after the reject character is
    /// set; a later change of that character needs another Init.
    /// </summary>
    internal static void Init()
    {
      try
      {
        if (string.IsNullOrEmpty(pRejectChar))
          pRejectChar = "@";

        string SignRE = @"[-\+]";
        string SignREn = SignRE + "?";

        // Digit class that also accepts the reject character, e.g. [0-9@].
        string NumberRE = "[0-9" + RejectCharRE + "]";

        string Number3RE = NumberRE + "{1,3}";
        string Number3RE2 = NumberRE + "{3}";
        string Number2RE2 = NumberRE + "{2}";

        string DotKommaRE = @"[,\.]";
        string DotKomaRen = DotKommaRE + "?";

        string NumberRE3 = "";


        pDatRE3de =
          pDatRE3a + pDatRE3mde + pDatRE3b;

        pDatRE =
              @"((20[0-9]{2}[ .,-/][0-9]{1,2}[ .,-/][0-9]{2})|([0-9]{1,2}[ .,-/][0-9]{1,2}[ .,-/](20)?[0-9]{2})|" + pDatRE3de + ")";

        // The month mapping is recreated only when ReInitializeDateRE has not loaded names for the
        // current client, so loaded names survive a re-run of Init.
        if (pMonthClient != Externals.ClientId)
          pMonthMapping = new CDictionary<string, int>();
        // Integer part with optional thousand groups and a required decimal separator; with reject
        // char @ it reads [0-9@]{1,3}([,\.]?[0-9@]{3})*[,\.] and matches "1.234," or "1234." (the
        // "1" then group "234" then ".").
        NumberRE3 = Number3RE + "(" + DotKomaRen + Number3RE2 + ")*" + DotKommaRE;

        // Special chars = *#'"!§$%&/=_:;|<>
        string CurrenciesAndStuff = @"(([*#§&$%/=:;!|'" + "\"][^0-9" + RejectCharRE + "]*)|[a-züÜäÄöÖ]+)";

        string correct_amount_string = @"([^0-9" + RejectCharRE + "]*([*#§&$%/=:;!|'" + "\"]*)|[a-züÜäÄöÖ]+)";

        // Amounts with exactly two decimals and a sign in front or behind: "-1.234,56", "1234.56"
        // and "1.234,56-" all match.
        pAmountRE = "(" + SignREn + NumberRE3 + Number2RE2 + ")|(" + NumberRE3 + Number2RE2 + SignREn + ")";
        // Same shape with three to five decimals; RE_Amount_All below accepts one to five.
        pAmountRE3 = "(" + SignREn + NumberRE3 + NumberRE + "{3,5})|(" + NumberRE3 + NumberRE + "{3,5})" + SignREn;
        pAmountRE_All = "(" + SignREn + NumberRE3 + NumberRE + "{1,5})|(" + NumberRE3 + NumberRE + "{1,5})" + SignREn;
        // Number followed by currency or other text; the trailing ~1 is the group field read by
        // ProcessValueByFormatExp, so for "12,50eur" the anchored match yields group 1 "12,50".
        pReSplitAmount = "(" + SignREn + NumberRE3 + NumberRE + "{2,5})" + CurrenciesAndStuff + "~1";
        // Mirror form with the text first; the ~1 selects group 1 of the combined pattern.
        pReSplitAmount2 = correct_amount_string + "(" + NumberRE3 + NumberRE + "{2,5})~1";

        pUnsignedNumber = "[0-9" + RejectCharRE + @"][0-9" + RejectCharRE + "]*";
        // At least four digits in a row.
        pLongNumber = "[0-9" + RejectCharRE + @"]{4}[0-9" + RejectCharRE + "]*";
        pSignedNumber = SignRE + "?" + pUnsignedNumber;
        pReSplitSignedNumber = pSignedNumber + CurrenciesAndStuff + "~1";
        pReSplitSignedNumber2 = correct_amount_string + "(" + pSignedNumber + ")~1";
        pDecimalNumber = pSignedNumber + DotKommaRE + @"[0-9" + RejectCharRE + "]*";

        // Two digits followed by one or two groups of colon or dot and two digits, such as 12:30
        // or 12.30.15.
        pTimeNumber = "[0-9" + RejectCharRE + @"]{2}([:\.][0-9" + RejectCharRE + @"]{2}){1,2}";
        pQuantityRE = SignRE + "?" + "[0-9" + RejectCharRE + "]{1,3}" + "([,\\.]?[0-9" + RejectCharRE+ "]{3})*" + "([,\\.][0-9]{1,5})?";
        // Optional sign, an optional leading 0 or 1 and one or two more digits, plus up to five
        // decimals: "199,99" matches, "250" does not.
        pPercentRateRE = SignRE + "?" + "[01]?[0-9" + RejectCharRE+ "]{1,2}" + "([,\\.][0-9" + RejectCharRE + "]{1,5})?";

        // Characters trimmed from value ends; the reject character is included in the form
        // RejectCharRE returns.
        pTrimChars = ".,;:-/*#&§$%'" + "\"!|()[]" + RejectCharRE;
        // Digits, then a punctuation mark and non-digit text, keeping group 1: "12.kg" yields
        // "12". Variants 3 and 4 let the text after or before the mark be empty.
        pReSplitQuantity = "([0-9]{1,})(['" + "\"" + @".,;*#§&$%/=:;!|-][^0-9" + RejectCharRE + "]+)~1";
        // Text ending in a punctuation mark, then digits; group 1 is the text part.
        pReSplitQuantity2 = "([^0-9" + RejectCharRE + "]+['" + "\"" + @".,;*#§&$%/=:;!|-])([0-9]{1,})~1";
        pReSplitQuantity3 = "([0-9]{1,})(['" + "\"" + @".,;*#§&$%/=:;!|-][^0-9" + RejectCharRE + "]*)~1";
        pReSplitQuantity4 = "([^0-9" + RejectCharRE + "]*['" + "\"" + @".,;*#§&$%/=:;!|-])([0-9]{1,})~1";

      }
      catch (Exception e)
      {
        var m = e.StackTrace;
        throw;
      }
    }
    #endregion

    /// <summary>
    /// Takes the reject character from Externals; "~" is refused because format expressions are
    /// split on "~" into pattern, group and replacement, and the Split patterns end in "~1".
    /// </summary>
    internal static void InitNonAPIMode()
    {
      pRejectChar = Externals.RejectChar;
      if (pRejectChar == "~")
      {
        throw new System.ApplicationException("Reject character \"~\" is not allowed for usage with Context");
      }
    }

    /// <summary>
    /// Prefixes the reject character with a backslash when it is one of the listed regex
    /// metacharacters, so "?" becomes "\?" and can sit inside the character classes Init builds.
    /// </summary>
    internal static string RejectCharRE
    {
      get
      {
        if ("?.-+*|{}[]()^".IndexOf(pRejectChar) >= 0)
        {
          return @"\" + pRejectChar;
        }
        else
        {
          return pRejectChar;
        }
      }
    }
    #region Basic character lists

    /// <summary>
    /// Client id whose month names are loaded; -1 until the first load.
    /// </summary>
    private static int pMonthClient = -1;
    /// <summary>
    /// Restores the built-in currencies and an empty good-word set; ReInitializeGoodWords and
    /// IsGoodWord use pGoodWords directly, so Reset has to run before them.
    /// </summary>
    internal static void Reset()
    {
      pCurrencies = new System.Collections.Generic.HashSet<string>();
      pCurrencies.Add("eur");
      pCurrencies.Add("euro");
      pCurrencies.Add("€");
      pCurrencies.Add("£");
      pCurrencies.Add("gbp");
      pCurrencies.Add("$");
      pCurrencies.Add("usd");
      pCurrencies.Add("yen");
      pCurrencies.Add("¥");
      pGoodWords = new System.Collections.Generic.HashSet<string>();
    }

    /// <summary>
    /// Replaces the month alternatives in RE_Dat with the names stored in the month table and fills
    /// MonthMapping with each name's month id. The client id is recorded before loading, so further
    /// calls for the same client return at once even if the column is missing or loading threw.
    /// </summary>
    internal static void ReInitializeDateRE()
    {
      try
      {
        if (pMonthClient == Externals.ClientId)
          return;
        pMonthClient = Externals.ClientId;
        if (CatDB4Context.ColumnExists(ContextGlobals.gDatabaseMapping.MonthNames.Name,
                                       ContextGlobals.gDatabaseMapping.MonthNames.ColumnName))
        {
          // Clear relies on the mapping Init created.
          pMonthMapping.Clear();
          int i;
          string data;
          int key;
          int[] locs;
          string s="";
          locs = ConvertTo.IntArray(CatDB4Context.FullMatch(ContextGlobals.gDatabaseMapping.MonthNames.Name,
                                         new object[] { ContextGlobals.gDatabaseMapping.MonthNames.ColumnName }, new object[] { "*" }, new object[] { 8 }, 100000));
          // With no rows, RE_Dat keeps its previous pattern and MonthMapping stays empty.
          if (locs.GetUpperBound(0) > -1)
          {
            for (i = 0; i <= locs.GetUpperBound(0); i++)
            {
              data = CatDB4Context.Select(ContextGlobals.gDatabaseMapping.MonthNames.Name,
                                         ContextGlobals.gDatabaseMapping.MonthNames.ColumnName, locs[i]);
              key =
                Convert.ToInt32(CatDB4Context.Select(ContextGlobals.gDatabaseMapping.MonthNames.Name,
                                         ContextGlobals.gDatabaseMapping.MonthNames.ColumnMonthID, locs[i]));
              // The first name opens the date pattern with pDatRE3a and later names join with |,
              // so names "jan" and "feb" give "([0-9]{2})[ .,-/]*(jan|feb)" followed by pDatRE3b.
              if (i == 0)
              {
                s = pDatRE3a + data;
              }
              else
              {
                s = s + "|" + data;
              }
              // A repeated name is logged and keeps its first month id.
              if (pMonthMapping.ContainsKey(data))
                modDebug.log_debug3("ReinitializeDateRE", "Warning: the master data table " + ContextGlobals.gDatabaseMapping.MonthNames.Name + " contains the month name " + data + " twice!");
              else
                pMonthMapping.Add(data, key);
            }
            s = s + pDatRE3b;
            pDatRE = @"((20[0-9]{2}[ .,-/][0-9]{1,2}[ .,-/][0-9]{2})|([0-9]{1,2}[ .,-/][0-9]{1,2}[ .,-/](20)?[0-9]{2})|" + s + ")";
          }
  
        }
      }
      catch (Exception e)
      {
        var m = e.StackTrace;
        throw;
      }
    }
    private static int pCurrenciesClient = -1;
    /// <summary>
    /// For a new client id, rebuilds the currency set as the built-ins plus each non-empty key from
    /// the table, lowercased and without duplicates.
    /// </summary>
    internal static void ReInitializeCurrencies(CDatabaseCurrencies DBCurrencies)
    {
      if (pCurrenciesClient == Externals.ClientId)
        return;
      pCurrenciesClient = Externals.ClientId;

      // The built-in currencies are always present, and master data keys only extend them. The
      // currency keys are lowercased here, as the lookups lowercase the search text.
      pCurrencies = new System.Collections.Generic.HashSet<string>();
      pCurrencies.Add("eur");
      pCurrencies.Add("euro");
      pCurrencies.Add("€");
      pCurrencies.Add("£");
      pCurrencies.Add("gbp");
      pCurrencies.Add("$");
      pCurrencies.Add("usd");
      pCurrencies.Add("yen");
      pCurrencies.Add("¥");

      if (CatDB4Context.ColumnExists(DBCurrencies.Name, DBCurrencies.ColumnValue))
      {
        int i;
        string data, key;
        int[] locs = ConvertTo.IntArray(CatDB4Context.FullMatch(DBCurrencies.Name, new object[] { DBCurrencies.ColumnKey }, new object[] { "*" }, new object[] { 8 }, 100000));
        for (i = 0; i <= locs.GetUpperBound(0); i++)
        {
          key = CatDB4Context.Select(DBCurrencies.Name, DBCurrencies.ColumnValue, locs[i]);
          data = CatDB4Context.Select(DBCurrencies.Name, DBCurrencies.ColumnKey, locs[i]);
          // A row whose key cannot be read, e.g. a null value, is skipped by the empty catch.
          try
          {
            if (data.Length > 0)
              if (!pCurrencies.Contains(data.ToLower())) pCurrencies.Add(data.ToLower());
          }
          catch
          {
          }
        }
      }
    }
    private static int pQuantityUnitsClient = -1;
    /// <summary>
    /// For a new client id, maps each lowercased unit key to the row's value column, first row
    /// winning for a repeated key; if the value column does not exist the map stays empty.
    /// </summary>
    internal static void ReInitializeQuantityUnits(CDatabBaseQuantityUnits DBQuantityUnits)
    {
      if (pQuantityUnitsClient == Externals.ClientId)
        return;
      pQuantityUnitsClient = Externals.ClientId;

      gQuantityUnits = new CDictionary<string, string>();

      if (CatDB4Context.ColumnExists(DBQuantityUnits.Name, DBQuantityUnits.ColumnValue))
      {
        int i;
        string data, key;
        int[] locs = ConvertTo.IntArray(CatDB4Context.FullMatch(DBQuantityUnits.Name, new object[] { DBQuantityUnits.ColumnKey }, new object[] { "*" }, new object[] { 8 }, 100000));
        for (i = 0; i <= locs.GetUpperBound(0); i++)
        {
          key = CatDB4Context.Select(DBQuantityUnits.Name, DBQuantityUnits.ColumnValue, locs[i]);
          data = CatDB4Context.Select(DBQuantityUnits.Name, DBQuantityUnits.ColumnKey, locs[i]);
          data = data.ToLower();
          if (!gQuantityUnits.ContainsKey(data))
            gQuantityUnits.Add(data, key);
        }
        // That should generate for example "kg" -> "1000" and "kilogram" -> "1000" 
      }
    }

    private static int pGoodWordsClient = -1;
    /// <summary>
    /// Collects the key column of ten mapped tables into the good-word set, once per client id; a
    /// table lacking its column is skipped.
    /// </summary>
    internal static void ReInitializeGoodWords(CDatabaseMapping DBMap)
    {
      if (pGoodWordsClient == Externals.ClientId)
        return;
      pGoodWordsClient = Externals.ClientId;
      int i;
      string data;
      string[] table = new string[10];
      string[] column = new string[10];

      table[0] = DBMap.Currencies.Name;
      column[0] = DBMap.Currencies.ColumnKey;

      table[1] = DBMap.MonthNames.Name;
      column[1] = DBMap.MonthNames.ColumnName;

      table[2] = DBMap.Quantities.Name;
      column[2] = DBMap.Quantities.ColumnKey;

      table[3] = DBMap.OwnSalesTaxIdData.Name;
      column[3] = DBMap.OwnSalesTaxIdData.ColumnSalesTaxId;

      table[4] = DBMap.TaxData.Name;
      column[4] = DBMap.TaxData.ColumnCountryCode;

      table[5] = DBMap.InvoiceNumber.Name;
      column[5] = DBMap.InvoiceNumber.ColumnKey;

      table[6] = DBMap.OrderNumber.Name;
      column[6] = DBMap.OrderNumber.ColumnKey;

      table[7] = DBMap.Filter.Name;
      column[7] = DBMap.Filter.ColumnKey;

      table[8] = DBMap.DocType.Name;
      column[8] = DBMap.DocType.ColumnKey;

      table[9] = DBMap.QuantityUnits.Name;
      column[9] = DBMap.QuantityUnits.ColumnKey;

      pGoodWords.Clear();

      int[] locs;

      for (int t = 0; t <= table.GetUpperBound(0); t++)
        if (CatDB4Context.ColumnExists(table[t], column[t])) 
        {
          locs = ConvertTo.IntArray(CatDB4Context.FullMatch(table[t], new object[] { column[t] }, new object[] { "*" }, new object[] { 8 }, 100000));
          for (i = 0; i <= locs.GetUpperBound(0); i++)
          {
            data = CatDB4Context.Select(table[t], column[t], locs[i]);
            // Same normalisation as IsGoodWord, so "Stück" is stored as "stuck".
            data = data.ToLower().Replace("ü", "u");
            try
            {
              if (!pGoodWords.Contains(data)) pGoodWords.Add(data);
            }
            catch
            {
            }
          }
        }
    }

    #endregion

    #region Mathematical functions accessible by DRegEx (via FormatRegExp)
    internal static DC.RegularExpressions.Regex CATRegEx
    {
      get
      {
        return _CATRegEx;
      }
    }


    /// <summary>
    /// One options object shared by all calls; GetMatchDistByRE overwrites its settings each time.
    /// </summary>
    private static DC.RegularExpressions.Options MatchDistOptions =
                           new DC.RegularExpressions.Options();

    /// <summary>
    /// Returns the Deviation the CAT engine reports for value against RegExp, with the whole input
    /// as boundary and case sensitivity taken from NoCase.
    /// </summary>
    internal static double GetMatchDistByRE(string RegExp, bool NoCase,
                                            string value)
    {
      DC.RegularExpressions.Regex cr = _CATRegEx;
      DC.RegularExpressions.Options opts = MatchDistOptions;

      try
      {
        opts.IgnoreCase = NoCase;
        opts.Boundaries.WholeInput = true;
        return cr.Deviation(value, RegExp, opts);
      }
      catch (Exception e)
      {
        var m = e.StackTrace;
        throw;
      }
    }

    /// <summary>
    /// Normalizes the text as ReInitializeGoodWords stores words, so "STÜCK" finds "stuck"; empty
    /// text is never a good word.
    /// </summary>
    internal static bool IsGoodWord(string Searchtext)
    {
      if (Searchtext.Length == 0)
        return false;
      Searchtext = Searchtext.ToLower().Replace("ü", "u");
      if (pGoodWords.Contains(Searchtext))
        return true;
      return false;
    }

    /// <summary>
    /// Returns where to split text at the first currency found in the set's enumeration order: its
    /// start index, or its length when it starts the text. "12eur" gives 2, "eur12" gives 3, and no
    /// currency gives -1; matching is by substring, so a currency inside a longer word also counts.
    /// </summary>
    internal static int SplitCurrencyPosition(string Searchtext)
    {
      int i;
      bool found = false;
      string cur = "";
      if (Searchtext.Length == 0)
        return -1;

      Searchtext = Searchtext.ToLower().Replace("ü", "u");
      foreach (string S in pCurrencies)
        if (Searchtext.Contains(S))
        {
          cur = S;
          found = true;
          break;
        }
      if (!found)
        return -1;
      i = Searchtext.IndexOf(cur);
      if (i == 0)
        i = cur.Length;
      return i;
    }

    /// <summary>
    /// Anchors the pattern to the whole value, then reports start and length of group Subexp;
    /// returns false when that group does not exist or took no part, and value is left unchanged.
    /// </summary>
    internal static bool GetSubfieldByRE
      (string RegExp, int Subexp, bool NoCase, ref string value, out int iStart, out int iLen)
    {
      Regex r;
      RegexOptions ro = RegexOptions.None;

      try
      {
        iStart = 0;
        iLen = 0;

        if (!RegExp.StartsWith("^"))
          RegExp = "^" + RegExp;
        if (!RegExp.EndsWith("$"))
          RegExp += "$";
        if (NoCase)
          ro = RegexOptions.IgnoreCase;
        r = RegBase.Expression(RegExp, ro);

        Match m = r.Match(value);
        if (m.Groups.Count <= Subexp)
          return false;
        Group seGrp = m.Groups[Subexp];
        if (!seGrp.Success)
          return false;
        iStart = seGrp.Index;
        iLen = seGrp.Length;
        return true;
      }

      catch (Exception e)
      {
        var m = e.StackTrace;
        throw;
      }
    }

    /// <summary>
    /// Uses the first unanchored match and sets Idx to the first occurrence of its text in value;
    /// an empty pattern returns the value itself with Idx -1, and an empty value or no match
    /// returns "" with -1.
    /// </summary>
    internal static LineIndex GetMatchValuesByFormatExp(string RegExpOp, bool NoCase, string value)
    {
      LineIndex li;
      li.SubStr = value;
      li.Idx = -1;
      if (RegExpOp.Length == 0)
        return li;

      li.SubStr = "";
      if (value.Length == 0)
        return li;

      Regex r = RegBase.Expression(RegExpOp);
      MatchCollection mc = r.Matches(value);
      if (mc.Count == 0)
        return li;
      else if (mc.Count == 1)
      {
        li.SubStr = mc[0].Captures[0].Value;
        li.Idx = value.IndexOf(li.SubStr);
        return li;
      }
      else
      {
        li.SubStr = mc[0].Captures[0].Value;
        li.Idx = value.IndexOf(li.SubStr);
        return li;
      }
    }

    /// <summary>
    /// Takes the first currency in set order inside the lowercased text and rejects it when
    /// Matching.Alpha holds for the character just before or after it, so "12 eur" gives Idx 3 and
    /// "eur". Only that first currency is tested, and SubStr comes from the lowercased text.
    /// </summary>
    internal static LineIndex GetCurrencyPositionValues(string Searchtext)
    {
      int i;
      int ls;
      LineIndex li;
      bool found = false;
      string cur = "";
      li.SubStr = ""; li.Idx = -1;
      if (Searchtext.Length == 0)
        return li;

      Searchtext = Searchtext.ToLower().Replace("ü", "u");
      foreach (string S in pCurrencies)
      {
        if (Searchtext.Contains(S))
        {
          found = true;
          cur = S;
          break;
        }
      }
      if (!found)
        return li;

      i = Searchtext.IndexOf(cur);
      if (i > 0)
        if (Matching.Alpha(Searchtext[i - 1]))
          return li;
      ls = cur.Length;
      if ((i + ls) < Searchtext.Length)
        if (Matching.Alpha(Searchtext[i + ls]))
          return li;
      li.Idx = i;
      li.SubStr = Searchtext.Substring(li.Idx, ls);
      return li;
    }

    /// <summary>
    /// Applies "pattern~group~replacement", where group and replacement are optional: the pattern
    /// is anchored to the whole value, the chosen group (0 by default) becomes outval, and each "^"
    /// in the replacement is swapped for it. "([0-9]+)kg~1~^ kg" on "12kg" gives "12 kg"; the
    /// result is true only when outval differs from value.
    /// </summary>
    internal static bool ProcessValueByFormatExp(string RegExpOp, bool NoCase, string value, out string outval)
    {
      try
      {
        outval = value;
        if (string.IsNullOrEmpty(RegExpOp))
          return false;
        // From here on outval stays empty unless a match supplies it.
        outval = "";
        if (string.IsNullOrEmpty(value))
          return false;
        bool result = false;

        string[] sArr;
        string sReg;
        string sRepl;
        int gr;
        string stest = "";
        sArr = RegExpOp.Split('~');
        // A non-numeric group part makes Convert throw, and more than three parts throw as well.
        switch (sArr.GetUpperBound(0) + 1)
        {
          case 1:
            sReg = RegExpOp;
            gr = 0;
            sRepl = "";
            break;
          case 2:
            sReg = sArr[0];
            gr = System.Convert.ToInt32(sArr[1]);
            sRepl = "";
            break;
          case 3:
            sReg = sArr[0];
            gr = System.Convert.ToInt32(sArr[1]);
            sRepl = sArr[2];
            break;
          default:
            throw new System.ApplicationException("Invalid FormatRegExp: " + RegExpOp);
        }

        Match m;
        Regex r;
        RegexOptions ro = RegexOptions.None;
        if (NoCase)
          ro = RegexOptions.IgnoreCase;
        if (!sReg.StartsWith("^"))
          sReg = "^" + sReg;
        if (!sReg.EndsWith("$"))
          sReg += "$";

        r = Expression(sReg, ro);
        m = r.Match(value);
        if (!m.Success)
          return false;
        // An empty match counts as no result.
        if (m.Length == 0)
          return false;
        if (m.Groups.Count <= gr)
          throw new System.ApplicationException("Invalid FormatRegExp: " + RegExpOp
            + "\nThe regular expression does not contain a subresult with index "
            + gr + "!");
        outval = m.Groups[gr].Value;
        stest = outval;
        if (sRepl.Length > 0)
          outval = sRepl.Replace("^", outval);
        result = outval != value;
        return result;
      }
      catch (Exception e)
      {
        var m = e.StackTrace;
        throw;
      }
    }
    /// <summary>
    /// Without month names the date is formatted directly. Otherwise each mapped name found in the
    /// lowercased date becomes its number between dots, doubled separators collapse, and l and o
    /// become 1 and 0, so "05.märz.2023" with märz→3 becomes "05.3.2023"; that text is formatted
    /// and kept, ending the loop, when CheckRegionBuiltins returns a negative value. The result is
    /// formatted once more before return, and only lowercase keys can match.
    /// </summary>
    internal static string FormatDateFieldEx(string sDate)
    {
      try
      {
        string s;
        string s2;
        if (pMonthMapping.Count == 0)
        {
          s2 = Externals.FormatField(DCID.ERegionType.cEREGIONTYPE_DATE, sDate, DCore.EFormatFieldFlag.cEFORMATFIELDFLAG_NONE, null);
        }
        else
        {
          s2 = sDate;
          foreach (string k in pMonthMapping.Keys)
          {
            if (sDate.ToLower().Contains(k))
            {
              s2 = sDate.ToLower().ToLower().Replace(k, @"." + pMonthMapping[k] + ".").Replace(". .", ".").Replace("..", ".").Replace("-.", "-")
                                  .Replace(".-", "-").Replace("I", "1").Replace("l", "1").Replace("o", "0");
              s = Externals.FormatField(DCID.ERegionType.cEREGIONTYPE_DATE, s2, DCore.EFormatFieldFlag.cEFORMATFIELDFLAG_NONE, null);
              if (Externals.CheckRegionBuiltins(DCID.ERegionType.cEREGIONTYPE_DATE, s) < 0)
              {
                s2 = s;
                break;
              }
            }
          }
          s2 = Externals.FormatField(DCID.ERegionType.cEREGIONTYPE_DATE, s2, DCore.EFormatFieldFlag.cEFORMATFIELDFLAG_NONE, null);
        }
        return s2;
      }
      catch (Exception e)
      {
        var m = e.StackTrace;
        throw;
      }
    }
    #endregion
    #region Own Data

    /// <summary>
    /// CAT engine used by GetMatchDistByRE and exposed through CATRegEx.
    /// </summary>
    private static DC.RegularExpressions.Regex _CATRegEx = new DC.RegularExpressions.Regex();
    #endregion
  }
}
