/*
 * Specializes the generic table finder for invoice line items with five columns: quantity unit,
 * quantity, single price, discount rate and total net amount. FillTableParameters and
 * FillDefaultTableParameters set up those search fields. CheckConstraints records whether a
 * percent-rate field is in use, and CheckAritmetics may hand that flag to the invoice arithmetic
 * checks that judge candidate lines. GenerateTable runs the base search and then moves
 * discount-rate values per page. Public passes prune footer, invalid and overlapping rows and
 * derive or reformat pricing units and single prices.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Drawing;
using Zendelor.DCID.Interop;
using Zendelor.DCore.Interop;
using Zendelor.DRID.Interop;
using DContextEngine.Finders;
using DContextEngine.DesignerSupport;
using ERegionType = Zendelor.DCID.Interop.ERegionType;
using IRegion = Zendelor.DRID.Interop.IRegion;
using ITable = Zendelor.DRID.Interop.ITable;

namespace DContextEngine.SolutionSupport.Invoices
{
    /// <summary>
    /// Keeps an invoice field mapping and a search mode per instance, while the static toggles
    /// below are shared by every instance and change how parameters are filled and which arithmetic
    /// check runs.
    /// </summary>
    public class InvoiceTableFinder : Finders.TableFinder, IInvoiceTableFinder
    {
        /// <summary>
        /// Supplies the region names for footer and position fields; RemoveFooterLinesFromTable
        /// treats an empty footer name as an incomplete mapping and skips its work.
        /// </summary>
        private CFieldMapping Fieldmapping;				// Local field mapping
        /// <summary>
        /// Search mode given at construction, 0 for the named-table constructor; mode 4 makes
        /// CheckAritmetics use the built-in check and makes CalculateCustomPosPriceUnit return at
        /// once.
        /// </summary>
        private int TableSearchMode;
        /// <summary>
        /// Set by CheckConstraints when a candidate of a Percentrate search field is in use, read
        /// by CheckAritmetics; it keeps its value until the next CheckConstraints call resets it.
        /// </summary>
        private bool DiscountRateUsableAsAmount = false;
        /// <summary>
        /// Column indexes given to the five default search fields in FillDefaultTableParameters:
        /// quantity unit 0, quantity 1, single price 2, discount rate 3, total net amount 4; the
        /// total index also serves as the single price redirect in search mode 1.
        /// </summary>
        internal int DefaultQuantityUnitIndex = 0;
        internal int DefaultQuantityIndex = 1;
        internal int DefaultSinglePriceIndex = 2;
        internal int DefaultDiscountRateIndex = 3;
        internal int DefaultTotalNetAmountIndex = 4;
        /// <summary>
        /// Default value of the quantity unit search field; being static, a change applies to every
        /// instance whose parameters are filled afterwards.
        /// </summary>
        static private string pDefaultQuantityUnit = "ST";
        /// <summary>
        /// When true, FillTableParameters builds the five default columns and two search orders;
        /// when false it starts from empty parameters.
        /// </summary>
        static private bool _UseDefaultColumns = true;
        /// <summary>
        /// When true, CheckAritmetics runs the complete invoice check and ignores the search mode.
        /// </summary>
        static private bool _UseDefaultCheckRules = true;

        /// <summary>
        /// Read by FillDefaultTableParameters as the quantity unit field's default; static, so it
        /// is shared by all finders in the process.
        /// </summary>
        public static string DefaultQuantityUnit
        {
            get { return pDefaultQuantityUnit; }
            set { pDefaultQuantityUnit = value; }
        }

        /// <summary>
        /// Static switch read by FillTableParameters; setting it affects all instances, not just
        /// one finder.
        /// </summary>
        public static bool UseDefaultColumns
        {
            get { return _UseDefaultColumns; }
            set { _UseDefaultColumns = value; }
        }

        /// <summary>
        /// Static switch read by CheckAritmetics on every call, so changing it takes effect
        /// immediately for all instances.
        /// </summary>
        public static bool UseDefaultCheckRules
        {
            get { return _UseDefaultCheckRules; }
            set { _UseDefaultCheckRules = value; }
        }

        /// <summary>
        /// Used for automatic table search: the base receives the mapping's position table name,
        /// the free text and its segment merge width. The arithmetic checks are created after the
        /// base constructor, using _SearchConfig and the country derived from Target.
        /// </summary>
        internal InvoiceTableFinder(SuperDoc SuperDoc, RID TargetRID, CEnhancedText Freetext, Double MatchQuality, CFieldMapping FieldMapping, int TableSearchMode) :
            base(SuperDoc, FieldMapping.TableOfPositionData, TargetRID, TableSearchMode, Freetext.FreeText, MatchQuality, Freetext.SegmentMergeWidth)
        {
            this.TableSearchMode = TableSearchMode;
            Fieldmapping = FieldMapping;
            ArithmeticChecks = new CArithmeticInvoiceChecks(this, _SearchConfig, ContextGlobals.GetCountry(Target));
        }

        /// <summary>
        /// Builds a finder for an explicitly named table and result; TableSearchMode is fixed at 0,
        /// so CalculateCustomPosPriceUnit runs and CheckAritmetics never takes the mode-4 branch.
        /// </summary>
        public InvoiceTableFinder(string TableName, SuperDoc SuperDoc, CFieldMapping FieldMapping, RID Result) : 
            base ( TableName, SuperDoc, Result)
        {
            TableSearchMode = 0; 
            Fieldmapping = FieldMapping;
            ArithmeticChecks = new CArithmeticInvoiceChecks(this, _SearchConfig, ContextGlobals.GetCountry(Target));
        }

        /// <summary>
        /// Drops rows at the end of Targettable that repeat the document footer. Only the last
        /// three rows are examined, and only when all three footer mappings are named, the tax
        /// amount is non-zero and the net amount is non-zero. Returns true if any of those rows was
        /// removed; the separate last-row removal near the end does not change the returned value.
        /// </summary>
        public bool RemoveFooterLinesFromTable()
        {
            // returns true if lines were removed
            bool RemovedLines = false;
            try
            {
                IRow Row;
                IField Field;
                int i, j;
                int FooterSheet, FooterSheetSide, FooterLeft, FooterTop, FooterRight, FooterBottom;
                // The three footer fields whose boxes are merged into one footer area below.
                String[] Regs = { Fieldmapping.NetAmount1, Fieldmapping.TaxAmount1, Fieldmapping.GrossAmount };
                string SinglePriceText, TotalAmountText, DiscountRateText, QuantityText;
                // Slots 1 to 4 take quantity, single price, discount rate and total in the order
                // BuildInCheck receives them; slot 0 is never set here.
                Object[] Result = new Object[5];

                if (Targettable.Rows.Count == 0) return RemovedLines;

                // All three footer names are needed because each field is fetched through
                // GetOutputRegion below.
                if (Fieldmapping.NetAmount1.Length == 0 || Fieldmapping.TaxAmount1.Length == 0 || Fieldmapping.GrossAmount.Length == 0)
                {
                    modDebug.log_debug("RemoveFooterLinesFromTable", "Footer line removal in table skipped, because footer field mapping is incomplete");
                    return RemovedLines;
                }

                // Skip footer field detection when tax amount (MwSt.Nettobetrag) is 0
                if (modBase.tDblVal(((IField)modBase.GetOutputRegion(Target, Fieldmapping.TaxAmount1)).Value.Text) == 0)
                    return RemovedLines;

                // Get most right footer field
                FooterSheet = 0;
                // The union box starts inverted, with left and top at Int32.MaxValue and right and
                // bottom at 0, so the first located field sets it; fields with an empty box are
                // ignored. Sheet index and side take the largest value seen. Example: footer boxes
                // with tops 900, 910 and 950 give FooterTop 900.
                FooterSheetSide = 0;
                FooterLeft = Int32.MaxValue;
                FooterTop = Int32.MaxValue;
                FooterRight = 0;
                FooterBottom = 0;
                foreach (String WorkReg in Regs)
                {
                    Field = (IField)modBase.GetOutputRegion(Target, WorkReg);
                    if (!Field.BoundingBox.IsEmpty)
                    {
                        if (Field.SheetIndex > FooterSheet) FooterSheet = Field.SheetIndex;
                        if (Field.SheetSide > FooterSheetSide) FooterSheetSide = Field.SheetSide;
                        if (Field.BoundingBox.Left < FooterLeft) FooterLeft = Field.BoundingBox.Left;
                        if (Field.BoundingBox.Top < FooterTop) FooterTop = Field.BoundingBox.Top;
                        if (Field.BoundingBox.Right > FooterRight) FooterRight = Field.BoundingBox.Right;
                        if (Field.BoundingBox.Bottom > FooterBottom) FooterBottom = Field.BoundingBox.Bottom;
                    }
                }
                // Net and gross footer values are compared with each candidate row's total further
                // down.
                IField FooterNetAmount = (IField)modBase.GetOutputRegion(Target, Fieldmapping.NetAmount1);
                IField FooterGrossAmount = (IField)modBase.GetOutputRegion(Target, Fieldmapping.GrossAmount);
                double FooterNetAmountVal = modBase.tDblVal(FooterNetAmount.Value.Text);
                double FooterGrossAmountVal = modBase.tDblVal(FooterGrossAmount.Value.Text);
                // A zero net amount skips the row scan but not the last-row step that follows it.
                if (FooterNetAmountVal != 0)
                {
                    // check last lines
                    i = Math.Max(Targettable.Rows.Count - 3, 0);
                    // Walks backwards over at most the last three rows: with 10 rows, i is 7 and
                    // rows 9, 8 and 7 are checked; with 2 rows, i is 0. Going backwards keeps the
                    // indexes of rows still to visit valid after a Remove.
                    for (j = Targettable.Rows.Count - 1; j >= i; j--)
                    {
                        // A row qualifies only if it lies on the footer's sheet and side and its
                        // bottom reaches at least the top of the footer area.
                        Row = Targettable.Rows[j];

                        // line must have same page index and must be below most right footer field
                        if (Row.SheetIndex == FooterSheet && Row.SheetSide == FooterSheetSide && Row.BoundingBox.Bottom >= FooterTop)
                        {
                            // Nicht berechenbar?
                            if (Fieldmapping.PosQuantity.Length == 0 || Fieldmapping.PosSinglePrice.Length == 0 || Fieldmapping.PosTotalNetAmount.Length == 0 || Fieldmapping.PosDiscountRate.Length == 0)
                            {
                                // Without all four position mappings the row cannot be checked
                                // arithmetically, so every qualifying row is removed outright.
                                modDebug.log_debug("RemoveFooterLinesFromTable", "Footer line in table found (" + j + "): " + this.PrintRowContent(Row));
                                Targettable.Rows.Remove(j);
                                RemovedLines = true;
                            }
                            else
                            {
                                IField QuantityField = null;
                                IField SinglePriceField = null;
                                IField TotalAmountField = null;
                                IField DiscountRateField = null;

                                // For each position field, a mapping name starting with "ZZZZZ" is
                                // read from a table row at index j instead of through Row:
                                // Targettable for quantity and price, Workingtable for the total,
                                // and the position table inside gTmpTableResult for the discount
                                // rate.
                                if (!Fieldmapping.PosQuantity.StartsWith("ZZZZZ", StringComparison.Ordinal))
                                    QuantityField = (IField)modBase.GetOutputRegion(Row, Fieldmapping.PosQuantity);
                                else
                                {
                                    IRow TableRow = Targettable.Rows[j];
                                    QuantityField = (IField)modBase.GetOutputRegion(TableRow, Fieldmapping.PosQuantity);
                                }
                                if (!Fieldmapping.PosSinglePrice.StartsWith("ZZZZZ", StringComparison.Ordinal))
                                    SinglePriceField = (IField)modBase.GetOutputRegion(Row, Fieldmapping.PosSinglePrice);
                                else
                                {
                                    IRow TableRow = Targettable.Rows[j];
                                    SinglePriceField = (IField)modBase.GetOutputRegion(TableRow, Fieldmapping.PosSinglePrice);
                                }
                                if (!Fieldmapping.PosTotalNetAmount.StartsWith("ZZZZZ", StringComparison.Ordinal))
                                    TotalAmountField = (IField)modBase.GetOutputRegion(Row, Fieldmapping.PosTotalNetAmount);
                                else
                                {
                                    IRow TableRow = Workingtable.Rows[j];
                                    TotalAmountField = (IField)modBase.GetOutputRegion(TableRow, Fieldmapping.PosTotalNetAmount);
                                }
                                if (!Fieldmapping.PosDiscountRate.StartsWith("ZZZZZ", StringComparison.Ordinal))
                                    DiscountRateField = (IField)modBase.GetOutputRegion(Row, Fieldmapping.PosDiscountRate);
                                else
                                {
                                    ITable TmpTable = (ITable)gTmpTableResult.Regions[Fieldmapping.TableOfPositionData];
                                    IRow TableRow = TmpTable.Rows[j];
                                    DiscountRateField = (IField)modBase.GetOutputRegion(TableRow, Fieldmapping.PosDiscountRate);
                                }

                                QuantityText = QuantityField.Value.Text;
                                SinglePriceText = SinglePriceField.Value.Text;
                                TotalAmountText = TotalAmountField.Value.Text;
                                DiscountRateText = DiscountRateField.Value.Text;
                                // Example: quantity "2", price "5.00", rate "0" and total "10.00"
                                // fill the slots with 2, 5, 0 and 10.
                                Result[1] = modBase.tDblVal(QuantityText);
                                Result[2] = modBase.tDblVal(SinglePriceText);
                                Result[3] = modBase.tDblVal(DiscountRateText);
                                Result[4] = modBase.tDblVal(TotalAmountText);
                                // The row goes if its arithmetic fails or its total equals the
                                // footer net or gross value exactly; false is passed where
                                // CheckAritmetics would pass DiscountRateUsableAsAmount.
                                if (((CArithmeticInvoiceChecks)ArithmeticChecks).BuildInCheck(Result, false) == false || (double)Result[4] == FooterNetAmountVal || (double)Result[4] == FooterGrossAmountVal)
                                {
                                    modDebug.log_debug("RemoveFooterLinesFromTable", "Footer line in table found (" + j + "): " + this.PrintRowContent(Row));
                                    Targettable.Rows.Remove(j);
                                    RemovedLines = true;
                                }
                                else
                                {
                                    // A row whose arithmetic holds is still removed when
                                    // Matching.Field pairs its single price or quantity with the
                                    // footer net amount, or its total with the footer gross
                                    // amount; otherwise it is kept and only logged.
                                    if (Matching.Field(SinglePriceField, FooterNetAmount) || 
                                        Matching.Field(QuantityField, FooterNetAmount) || 
                                        Matching.Field(TotalAmountField, FooterGrossAmount))
                                    {
                                        modDebug.log_debug("RemoveFooterLinesFromTable", "Footer values found in table line " + j + ": " + this.PrintRowContent(Row));
                                        Targettable.Rows.Remove(j);
                                        RemovedLines = true;
                                    }
                                    else
                                        modDebug.log_debug("RemoveFooterLinesFromTable", "Footer line in table found (" + j + "): " + this.PrintRowContent(Row) + ", but line quality is perfect. No line removal");
                                }
                            }
                        }
                    }
                }

                // remove last row if it only contains total net amount and net amount field did not match
                if ((Object)FooterNetAmount != null && FooterNetAmount.BoundingBox.IsEmpty && Targettable.Rows.Count > 0 && FooterNetAmount.Value.Text.Length > 0)
                {
                    // Reached when the footer net amount has text but no located box and rows
                    // remain. The last row is dropped only if its pricing unit is empty and its
                    // single price text equals the net amount text exactly.
                    IRow LastRow = Targettable.Rows[Targettable.Rows.Count - 1];

                    // A filled pricing unit marks the last row as a real position, so the method
                    // returns at once.
                    IField FooterPricingUnit = (IField)LastRow.Regions[Fieldmapping.PosPricingUnit];
                    if (FooterPricingUnit.Value.Text.Length > 0) return RemovedLines;

                    IField FooterSinglePriceField = (IField)LastRow.Regions[Fieldmapping.PosSinglePrice];

                    if (FooterSinglePriceField.Value.Text == FooterNetAmount.Value.Text)
                    {
                        // The box is copied before the row is removed, so the footer net amount
                        // keeps the price's location.
                        FooterNetAmount.BoundingBox.Assign(FooterSinglePriceField.BoundingBox);
                        Targettable.Rows.Remove(Targettable.Rows.Count - 1);
                    }
                }

                return RemovedLines;
            }
            catch (Exception ex)
            {
                // throw; rethrows the same exception object with its original stack trace; the
                // other catch blocks in this class do the same.
                String Dbg = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Finds tax lines among the last three rows of Workingtable using the tax rates of the
        /// creditor's country and removes them. Unlike RemoveFooterLinesFromTable it needs no
        /// footer fields and returns nothing. The country comes from the creditor database when a
        /// creditor number is set, otherwise from gDefaultCountryCode.
        /// </summary>
        public void RemoveFooterLinesFromTable_Simple()
        {
            try
            {
                IRow Row;
                int i, j, indexToRemove;
                int[] ids;
                string CountryCode;
                String[] Taxes = new String[4];

                // Die Steuersaetze aus den Stammdaten holen mit Land via Kreditornr.
                if (Workingtable.Rows.Count == 0) return;

                double QuantityValue, PriceValue, TaxRate, DiscountRate, TotalValue;
                string QuantityText, PriceText, TotalText, DiscountText;

                // A missing CreditorId field or an empty creditor number both fall back to the
                // default country code.
                IField CreditorId = (IField)modBase.GetOutputRegion(Target, Fieldmapping.CreditorId);
                if (CreditorId == null)
                    CountryCode = ContextGlobals.gDefaultCountryCode;
                else
                {
                    string CreditorNr = CreditorId.Value.Text;
                    if (CreditorNr.Length == 0)
                        CountryCode = ContextGlobals.gDefaultCountryCode;
                    else
                    {
                        object[] filterColumns;
                        object[] filterValues;
                        object[] filterTypes;

                        // Filters start with the creditor id column; each entry of
                        // gCreditorFilterColumns appends one column, value and type, so the three
                        // arrays stay the same length.
                        filterColumns = new object[] { ContextGlobals.gDatabaseMapping.CreditorData.ColumnId };
                        filterValues = new object[] { CreditorNr };
                        filterTypes = new object[] { 3 };

                        foreach (var WorkColumn in ContextGlobals.gCreditorFilterColumns.Keys)
                        {
                            // add the contents of the Creditor Filter Columns Dictionary as restrictions to the filterColumns array
                            Array.Resize(ref filterColumns, filterColumns.Length + 1);
                            filterColumns[filterColumns.Length - 1] = WorkColumn;

                            Array.Resize(ref filterValues, filterValues.Length + 1);
                            // Each filter names a document field whose text becomes the filter
                            // value; if that field does not exist the whole method throws.
                            if (!Target.Regions.get_ItemExists(ContextGlobals.gCreditorFilterColumns[WorkColumn]))
                                throw new ApplicationException("Creditor filter field " + ContextGlobals.gCreditorFilterColumns[WorkColumn] + " does not exist!");
                            IField WorkField = (IField)Target.Regions[ContextGlobals.gCreditorFilterColumns[WorkColumn]];
                            filterValues[filterValues.Length - 1] = WorkField.Value.Text;

                            Array.Resize(ref filterTypes, filterTypes.Length + 1);
                            filterTypes[filterTypes.Length - 1] = 3;
                        }

                        // At most 100 matching ids are requested, and only the first one supplies
                        // the country code.
                        ids = ConvertTo.IntArray(Finders.CatDB4Context.FullMatch(ContextGlobals.gDatabaseMapping.CreditorData.Name, filterColumns, filterValues, filterTypes, 100));
                        // GetUpperBound(0) is -1 for an empty array, so no matching creditor logs
                        // an error and keeps the default country.
                        if (ids.GetUpperBound(0) >= 0)
                            CountryCode = Finders.CatDB4Context.Select(ContextGlobals.gDatabaseMapping.CreditorData.Name, ContextGlobals.gDatabaseMapping.CreditorData.ColumnCountryCode, ids[0]);
                        else
                        {
                            CountryCode = ContextGlobals.gDefaultCountryCode;
                            modDebug.log_error("Footer_GetConfig", "Empty country code for creditor " + CreditorNr + " use default " + CountryCode);
                        }
                    }
                }

                // default tax = 19.00 16.00 7.00

                Taxes[0] = "19.00";
                // Fallback rates of 19, 16, 7 and 0 apply when the tax table has no row for the
                // country; with a row, the first three rates come from it and the fourth only if
                // ColumnTax4 exists.
                Taxes[1] = "16.00";
                Taxes[2] = "7.00";
                Taxes[3] = "0.00";

                ids = ConvertTo.IntArray(Finders.CatDB4Context.FullMatch(ContextGlobals.gDatabaseMapping.TaxData.Name, new object[] { ContextGlobals.gDatabaseMapping.TaxData.ColumnCountryCode }, new object[] { CountryCode }, new object[] { 3 }, 100));
                if (ids.GetUpperBound(0) >= 0)
                {
                    // we only need one row
                    Taxes[0] = Finders.CatDB4Context.Select(ContextGlobals.gDatabaseMapping.TaxData.Name, ContextGlobals.gDatabaseMapping.TaxData.ColumnTax1, ids[0]);
                    Taxes[1] = Finders.CatDB4Context.Select(ContextGlobals.gDatabaseMapping.TaxData.Name, ContextGlobals.gDatabaseMapping.TaxData.ColumnTax2, ids[0]);
                    Taxes[2] = Finders.CatDB4Context.Select(ContextGlobals.gDatabaseMapping.TaxData.Name, ContextGlobals.gDatabaseMapping.TaxData.ColumnTax3, ids[0]);
                    if (Finders.CatDB4Context.ColumnExists(ContextGlobals.gDatabaseMapping.TaxData.Name, ContextGlobals.gDatabaseMapping.TaxData.ColumnTax4))
                    {
                        Taxes[3] = Finders.CatDB4Context.Select(ContextGlobals.gDatabaseMapping.TaxData.Name, ContextGlobals.gDatabaseMapping.TaxData.ColumnTax4, ids[0]);
                    }
                }
                // indexToRemove marks the row to delete after the rate loops; it is reset after
                // each removal so a hit cannot carry over to the next row.
                indexToRemove = -1;
                // Only the last three rows are scanned, bottom up, so removing row j leaves the
                // lower indexes still to visit unchanged.
                int LowestRowToCheck = Math.Max(Workingtable.Rows.Count - 3, 0);
                for (j = Workingtable.Rows.Count - 1; j >= LowestRowToCheck; j--)
                {
                    Row = Workingtable.Rows[j];
                    QuantityText = ((IField)modBase.GetOutputRegion(Row, Fieldmapping.PosQuantity)).Value.Text;
                    PriceText = ((IField)modBase.GetOutputRegion(Row, Fieldmapping.PosSinglePrice)).Value.Text;
                    TotalText = ((IField)modBase.GetOutputRegion(Row, Fieldmapping.PosTotalNetAmount)).Value.Text;
                    DiscountText = ((IField)modBase.GetOutputRegion(Row, Fieldmapping.PosDiscountRate)).Value.Text;

                    QuantityValue = modBase.tDblVal(QuantityText);
                    PriceValue = modBase.tDblVal(PriceText);
                    TotalValue = modBase.tDblVal(TotalText);
                    DiscountRate = modBase.tDblVal(DiscountText);

                    // First branch: quantity, price and total are positive and quantity times
                    // price, less the discount rate, matches the total at price unit 1, 100 or
                    // 1000. Such a row is still removed when a tax rate equals its quantity or
                    // price and the product divided by 100 matches the total. Example: quantity
                    // 19, price 100, rate 0, total 19.00: 1900 / 100 = 19, so with a 19% rate the
                    // row goes.
                    if ((QuantityValue > 0) && (PriceValue > 0) && (TotalValue > 0) &&
                        ((Math.Abs(Math.Round(QuantityValue * PriceValue * (1d - DiscountRate / 100d) - TotalValue, 2, MidpointRounding.AwayFromZero)) <= ContextGlobals.gArithmeticTolerance) ||
                        (Math.Abs(Math.Round(QuantityValue * PriceValue * (1d - DiscountRate / 100d) / 100d - TotalValue, 2, MidpointRounding.AwayFromZero)) <= ContextGlobals.gArithmeticTolerance) ||
                        (Math.Abs(Math.Round(QuantityValue * PriceValue * (1d - DiscountRate / 100d) / 1000d - TotalValue, 2, MidpointRounding.AwayFromZero)) <= ContextGlobals.gArithmeticTolerance)))
                    {
                        // Rates with empty text are skipped; a 0.00 rate never equals a positive
                        // quantity or price, so it cannot match in this branch.
                        for (i = 0; i <= 3; i++)
                        {
                            if (Taxes[i].Length > 0)
                            {
                                TaxRate = modBase.tDblVal(Taxes[i]);
                                if ((TaxRate == QuantityValue || TaxRate == PriceValue) && 
                                    (Math.Abs(Math.Round(QuantityValue * PriceValue * (1d - DiscountRate / 100d) / 100d - TotalValue, 2, MidpointRounding.AwayFromZero)) <= ContextGlobals.gArithmeticTolerance))
                                {
                                    indexToRemove = j;
                                    modDebug.log_debug("RemoveFooterLinesFromTable_Simple", "Footer line in table found (" + j + "): Menge=" + QuantityValue + ", Preis=" + PriceValue + ", Gesamt=" + TotalValue);
                                    break; // Zeile wird am Ende des for-j-Loops entfernt
                                }
                            }
                        }
                    }
                    else
                    {
                        // Second branch, for rows with a non-positive value or no product match:
                        // each non-zero rate is tried against seven pairings and the first match
                        // marks the row. Example: quantity 100, total 119.00, rate 19: 100 x 1.19
                        // = 119, so the row is removed.
                        for (i = 0; i <= 3; i++)
                        {
                            if (Taxes[i].Length > 0)
                            {
                                TaxRate = modBase.tDblVal(Taxes[i]);
                                // With rate 0 several formulas would reduce to quantity equals
                                // total or to a zero total, so zero rates are skipped.
                                if (TaxRate != 0)
                                {
                                    // Gross checks first: quantity or price plus the rate gives
                                    // the total, or quantity plus the rate gives the price.
                                    if (Math.Abs(Math.Round(QuantityValue * (1d + TaxRate / 100d) - TotalValue, 2, MidpointRounding.AwayFromZero)) <= ContextGlobals.gArithmeticTolerance)
                                    {
                                        indexToRemove = j;
                                        modDebug.log_debug("RemoveFooterLinesFromTable_Simple", "Footer line in table found (" + j + "): Menge=" + QuantityValue + ", Gesamt=" + TotalValue);
                                        break; // Zeile wird am Ende des for-j-Loops entfernt
                                    }
                                    else if (Math.Abs(Math.Round(QuantityValue * (1d + TaxRate / 100d) - PriceValue, 2, MidpointRounding.AwayFromZero)) <= ContextGlobals.gArithmeticTolerance)
                                    {
                                        indexToRemove = j;
                                        modDebug.log_debug("RemoveFooterLinesFromTable_Simple", "Footer line in table found (" + j + "): Menge=" + QuantityValue + ", Preis=" + TotalValue);
                                        break; // Zeile wird am Ende des for-j-Loops entfernt
                                    }
                                    else if (Math.Abs(Math.Round(PriceValue * (1d + TaxRate / 100d) - TotalValue, 2, MidpointRounding.AwayFromZero)) <= ContextGlobals.gArithmeticTolerance)
                                    {
                                        indexToRemove = j;
                                        modDebug.log_debug("RemoveFooterLinesFromTable_Simple", "Footer row in table found (" + j + "): Preis=" + PriceValue + ", Gesamt=" + TotalValue);
                                        break; // Zeile wird am Ende des for-j-Loops entfernt
                                    }
                                    else if (Math.Abs(Math.Round(QuantityValue * (TaxRate / 100d) - TotalValue, 2, MidpointRounding.AwayFromZero)) <= ContextGlobals.gArithmeticTolerance)
                                    {
                                        // Reached when quantity times the rate alone equals the
                                        // total, e.g. quantity 100 at 19% with total 19.00.
                                        indexToRemove = j;
                                        modDebug.log_debug("RemoveFooterLinesFromTable_Simple", "Footer row in table found (" + j + "): Menge=" + QuantityValue + ", Gesamt=" + TotalValue);
                                        break; // Zeile wird am Ende des for-j-Loops entfernt
                                    }
                                    else if (Math.Abs(Math.Round(QuantityValue * (TaxRate / 100d) - PriceValue, 2, MidpointRounding.AwayFromZero)) <= ContextGlobals.gArithmeticTolerance)
                                    {
                                        indexToRemove = j;
                                        modDebug.log_debug("RemoveFooterLinesFromTable_Simple", "Footer row in table found (" + j + "): Menge=" + QuantityValue + ", Preis=" + TotalValue);
                                        break; // Zeile wird am Ende des for-j-Loops entfernt
                                    }
                                    else if (Math.Abs(Math.Round(PriceValue * (TaxRate / 100d) - TotalValue, 2, MidpointRounding.AwayFromZero)) <= ContextGlobals.gArithmeticTolerance)
                                    {
                                        indexToRemove = j;
                                        modDebug.log_debug("RemoveFooterLinesFromTable_Simple", "Footer row in table found (" + j + "): Preis=" + PriceValue + ", Gesamt=" + TotalValue);
                                        break; // Zeile wird am Ende des for-j-Loops entfernt
                                    }
                                    else if (Math.Abs(Math.Round(TotalValue * (TaxRate / 100d) / ((100d + TaxRate) / 100d) - QuantityValue, 2, MidpointRounding.AwayFromZero)) <= ContextGlobals.gArithmeticTolerance)
                                    {
                                        // Reached when the tax share of a gross total equals the
                                        // quantity: 119.00 x 0.19 / 1.19 = 19.00 for a quantity of
                                        // 19.
                                        indexToRemove = j;
                                        modDebug.log_debug("RemoveFooterLinesFromTable_Simple", "Footer row in table found (" + j + "): Gesamt=" + TotalValue + ", Menge=" + QuantityValue);
                                        break; // Zeile wird am Ende des for-j-Loops entfernt
                                    }
                                    else if (Math.Abs(Math.Round(TotalValue * (TaxRate / 100d) / ((100d + TaxRate) / 100d) - PriceValue, 2, MidpointRounding.AwayFromZero)) <= ContextGlobals.gArithmeticTolerance)
                                    {
                                        indexToRemove = j;
                                        modDebug.log_debug("RemoveFooterLinesFromTable_Simple", "Footer row in table found (" + j + "): Gesamt=" + TotalValue + ", Preis=" + PriceValue);
                                        break; // Zeile wird am Ende des for-j-Loops entfernt
                                    }
                                }
                            }
                        }
                    }
                    // Removal happens after the rate loops, whose break only leaves the rate loop
                    // and not the row loop.
                    if (indexToRemove > -1)
                    {
                        modDebug.log_debug("RemoveFooterLinesFromTable_Simple", "Footer line in table found (" + j + "): " + this.PrintRowContent(Row) + ", line removed.");
                        Workingtable.Rows.Remove(indexToRemove);
                        indexToRemove = -1;
                    }
                }
            }
            catch (Exception ex)
            {
                String Dbg = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Scores each row of Workingtable by how readable its search fields are and removes rows
        /// below a threshold; it works only for Mode 0 and a non-empty table. Whole passes repeat
        /// while a pass removed an edge row or a row at a page boundary. After a pass that needs no
        /// restart, the first and last rows are checked against the decimal points seen in amount
        /// columns.
        /// </summary>
        public override void RemoveInvalidLinesFromTable(int Mode)
        {
            try
            {
                switch (Mode)
                {
                    case 0:
                        if (Workingtable.Rows.Count == 0) return;
                        break;
                    default:
                        return;
                }
                IRow theRow;
                int i;
                double RowValidity;
                string RegionText;
                Dictionary<string, int> NumberOfAmounts = new Dictionary<string, int>();

                // figure out number of required lines
                int Mandatory = -1;
                // Mandatory starts at -1, so it ends one below the number of required search
                // fields: three required fields give 2.
                for (int k = 0; k < cpTable.SearchFields.Count; k++)
                {
                    RegionDefinition SearchField = cpTable.SearchFields[k];
                    if (SearchField.Required)
                        Mandatory++;
                }
                // In the first_level search config the threshold is raised to at least 2.
                if (Mandatory < 2 && this._SearchConfig == "first_level")
                    Mandatory = 2;

                // With no required fields outside first_level, Mandatory stays -1 and nothing is
                // removed.
                if (Mandatory < 0) return;

                // first iterate over all rows to remove rows with incorrect scores
                bool Reiterate = false;
                do
                {
                    Reiterate = false;
                    // Decimal-point counts are rebuilt on every pass; they include rows that the
                    // same pass removes afterwards, since a row is counted before its score is
                    // judged.
                    NumberOfAmounts.Clear();
                    // Rows are scanned bottom up so Remove(j) does not shift rows still to be
                    // visited.
                    for (int j = Workingtable.Rows.Count - 1; j >= 0; j--)
                    {
                        theRow = Workingtable.Rows[j];
                        RowValidity = 0;
                        for (i = 0; i < cpTable.SearchFields.Count; i++)
                        {
                            RegionDefinition SearchField = cpTable.SearchFields[i];

                            // invalid character in field
                            RegionText = ((IField)theRow.Regions[SearchField.Name]).Value.Text;
                            if (SearchField.RegionType == CRegionType.Amount)
                            {
                                // Each amount column gets a zero entry the first time it is seen,
                                // so the lookups after the scan find a key once any row was
                                // scanned.
                                if (!NumberOfAmounts.ContainsKey(SearchField.Name)) NumberOfAmounts.Add(SearchField.Name, 0);
                                // Counts, per amount column, the rows whose text contains a
                                // decimal point. The count starts again on each pass of the do
                                // loop.
                                if (RegionText.Contains('.')) NumberOfAmounts[SearchField.Name]++;
                            }

                            // A field scores only when its text differs from the field's export
                            // default and something remains after removing reject characters. A
                            // required field adds the share of remaining characters, an optional
                            // one half that share. Example: if removing reject characters leaves 3
                            // of 4 characters, a required field adds 0.75 and an optional one
                            // 0.375.
                            if (RegionText != SearchField.DefaultExport)
                                if (RegionText.Replace(RegBase.gRejectChar, "").Length > 0)
                                {
                                    if (SearchField.Required) RowValidity += (Double)((Double)RegionText.Replace(RegBase.gRejectChar, "").Length / (Double)RegionText.Length);
                                    else RowValidity += 0.5 * (Double)((Double)RegionText.Replace(RegBase.gRejectChar, "").Length / (Double)RegionText.Length);
                                }
                        }
                        // Rows below Mandatory are removed in place and the scan goes on; only
                        // removing row 0 forces another pass. Example with Mandatory 2: required
                        // scores of 1.0, 0.8 and 1.0 give 2.8 and keep the row; 1.0 and 0.75 give
                        // 1.75 and drop it.
                        if (RowValidity < Mandatory)
                        {
                            String VBDebug = this.PrintRowContent(theRow);
                            modDebug.log_debug("RemoveInvalidLinesFromTable", "Remove bad row " + j + ", Score=" + RowValidity + ": " + VBDebug);
                            Workingtable.Rows.Remove(j);
                            if (j == 0) Reiterate = true;
                        }
                        else if (RowValidity == Mandatory)
                        {
                            // nur für die erste und die letzte Zeile pro Record
                            if (j == Workingtable.Rows.Count - 1) // Last line?
                            {
                                // A row exactly at the threshold is removed when it is the last
                                // row, the first row, or next to a row on another sheet; each such
                                // removal ends the pass and starts a new one.
                                String VBDebug = this.PrintRowContent(theRow);
                                modDebug.log_debug("RemoveInvalidLinesFromTable", "Remove bad row " + j + ", Score=" + RowValidity + ": " + VBDebug);
                                Workingtable.Rows.Remove(j);
                                Reiterate = true;
                                break;
                            }
                            else if (j == 0) // first line?
                            {
                                String VBDebug = this.PrintRowContent(theRow);
                                modDebug.log_debug("RemoveInvalidLinesFromTable", "Remove bad row " + j + ", Score=" + RowValidity + ": " + VBDebug);
                                Workingtable.Rows.Remove(j);
                                Reiterate = true;
                                break;
                            }
                            else if (j > 0)
                            {
                                // Compares the row with the row above for a sheet change.
                                if (Workingtable.Rows[j].SheetIndex != Workingtable.Rows[j - 1].SheetIndex)
                                {
                                    String VBDebug = this.PrintRowContent(theRow);
                                    modDebug.log_debug("RemoveInvalidLinesFromTable", "Remove bad row " + j + ", Score=" + RowValidity + ": " + VBDebug);
                                    Workingtable.Rows.Remove(j);
                                    Reiterate = true;
                                    break;
                                }
                            }
                            // Also compares with the row below; this is reached only for middle
                            // rows that share the sheet of the row above.
                            if (j < Workingtable.Rows.Count - 1)
                                if (Workingtable.Rows[j].SheetIndex != Workingtable.Rows[j + 1].SheetIndex)
                                {
                                    String VBDebug = this.PrintRowContent(theRow);
                                    modDebug.log_debug("RemoveInvalidLinesFromTable", "Remove bad row " + j + ", Score=" + RowValidity + ": " + VBDebug);
                                    Workingtable.Rows.Remove(j);
                                    Reiterate = true;
                                    break;
                                }
                        }
                    }

                    // A pass may remove every row, in which case there is nothing left to check.
                    if (Workingtable.Rows.Count == 0) return;

                    // remove first or last row if (likely) invalid		
                    if (!Reiterate)
                    {
                        // The edge check runs only when the pass just finished needs no restart.
                        for (i = 0; i < cpTable.SearchFields.Count; i++)
                        {
                            RegionDefinition SearchField = cpTable.SearchFields[i];
                            if (SearchField.RegionType != CRegionType.Amount) continue;
                            // An amount column is skipped when every row has a decimal point or
                            // when rows without one make up at least half the row count, using
                            // integer division. Example: 10 rows with 7 decimals gives 3 >= 5,
                            // false, so the edges are checked; 10 rows with 5 decimals is skipped.
                            int Decimals = NumberOfAmounts[SearchField.Name];

                            // skip amount unless more than half of the lines have a decimal point
                            if (Decimals == Workingtable.Rows.Count || Workingtable.Rows.Count - Decimals >= (Workingtable.Rows.Count / 2))
                                continue;

                            // remove first line if required amount does not contain a decimal point
                            theRow = Workingtable.Rows[0];
                            RegionText = ((IField)theRow.Regions[SearchField.Name]).Value.Text;
                            // && binds before ||, so a text that is exactly the reject character
                            // removes the row whatever Amounts.MinDecimal is; a missing '.' counts
                            // only when MinDecimal is positive.
                            if (!RegionText.Contains('.') && Amounts.MinDecimal > 0 || RegionText == RegBase.gRejectChar)
                            {
                                String Dbg = "Remove bad first row : ";
                                Dbg += PrintRowContent(theRow);
                                modDebug.log_debug("RemoveInvalidLinesFromTable", Dbg);
                                // Removing an edge row restarts the do loop with fresh scores and
                                // counts.
                                Workingtable.Rows.Remove(0);
                                Reiterate = true;
                                break;
                            }

                            // remove last line if required amount contains no decimal point
                            theRow = Workingtable.Rows[Workingtable.Rows.Count - 1];
                            // The last row is tested the same way, but only when the first row
                            // survived for this column.
                            RegionText = ((IField)theRow.Regions[SearchField.Name]).Value.Text;
                            if (!RegionText.Contains('.') && Amounts.MinDecimal > 0 || RegionText == RegBase.gRejectChar)
                            {
                                String Dbg = "Remove bad last row : ";
                                Dbg += PrintRowContent(theRow);
                                modDebug.log_debug("RemoveInvalidLinesFromTable", Dbg);
                                Workingtable.Rows.Remove(Workingtable.Rows.Count - 1);
                                Reiterate = true;
                                break;
                            }
                        }
                    }
                }
                while (Reiterate);
            }
            catch (Exception ex)
            {
                String Dbg = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Runs for modes 0, 3 and 4 on a non-empty Workingtable, in two steps. First, rows without
        /// content are removed when they reach too far down into the kept row below on the same
        /// sheet. Then, walking up from the last row, of two vertically overlapping rows the one
        /// lying almost entirely inside the other is removed if it has no more filled fields.
        /// </summary>
        public override void RemoveOverlappingLinesFromTable(int Mode, string FilledRegion)
        {
            try
            {
                switch (Mode)
                {
                    case 0:
                    case 3:
                    case 4:
                        if (Workingtable.Rows.Count == 0) return;
                        break;
                    default:
                        return;
                }
                //Methode RemovePositionsWithOverlappingY
                IRow Row;
                int i, j;
                // Bottom and Top hold the top and the bottom of the last kept row below the
                // current one, with the names swapped; they reset on each new sheet, giving a
                // threshold near Int32.MaxValue / 10, so the first row seen on a sheet is never
                // removed.
                int Bottom = 0;
                int Top = int.MaxValue;
                int CurSheetIndex = -1;
                for (i = (Workingtable.Rows.Count - 1); i >= 0; i--)
                {
                    Row = Workingtable.Rows[i];
                    if (Row.SheetIndex != CurSheetIndex)
                    {
                        CurSheetIndex = Row.SheetIndex;
                        Bottom = 0;
                        Top = int.MaxValue;
                    }
                    // j counts content: with a usable FilledRegion it is 1 only if that region
                    // holds text, otherwise it is the number of search fields whose FCI attribute
                    // is not "-1".
                    j = 0;
                    bool FilledAmountRegExists = false;
                    if (FilledRegion.Length > 0)
                        if (Externals.CIDRegionExists(FilledRegion))
                        {
                            string AmountValue = "";
                            // FilledRegion is used only when the name is non-empty and
                            // Externals.CIDRegionExists accepts it; the row's region of that name
                            // is then read directly.
                            FilledAmountRegExists = true;
                            AmountValue = ((IField)Row.Regions[FilledRegion]).Value.Text;
                            if (AmountValue.Length > 0)
                                j = 1;
                        }
                    if (!FilledAmountRegExists)
                    {
                        for (int f = 0; f < cpTable.SearchFields.Count; f++)
                        {
                            string RegName = cpTable.SearchFields[f].Name;
                            string FCI = ((IField)Row.Regions[RegName]).get_Attribute("FCI");
                            if (FCI != "-1")
                                j++;
                        }
                    }

                    if (j == 0)
                    {
                        // An empty row is removed if its bottom lies more than a tenth of the
                        // lower row's height past that row's top. Example: lower row spanning 500
                        // to 540 gives 500 + 40 / 10 = 504, so an empty row ending at 520 is
                        // removed and one ending at 503 is kept.
                        if (Row.BoundingBox.Bottom > Bottom + ((Top - Bottom) / 10))
                        {
                            modDebug.log_debug("RemoveOverlappingLinesFromTable", "Removing overlapping line " + i + ", score " + j + " from table");
                            Workingtable.Rows.Remove(i);
                            continue;
                        }
                    }
                    // Only kept rows become the reference for the next row up, because continue
                    // skips this after a removal.
                    Top = Row.BoundingBox.Bottom;
                    Bottom = Row.BoundingBox.Top;
                }

                //Methode CheckLastRow
                if (Workingtable.Rows.Count < 1) return;

                // Second step: theRow is the lower row of each compared pair, starting with the
                // last row; theCount counts its regions with a box, text other than "0.00" and
                // "@", a non-zero state and an FCI attribute other than "-1".
                IRow theRow = Workingtable.Rows[Workingtable.Rows.Count - 1];
                int theCount = 0;
                foreach (IRegion theRegion in theRow.Regions)
                {
                    if (!theRegion.BoundingBox.IsEmpty)
                        if (((IField)theRegion).Value.Text != "0.00")
                            if (((IField)theRegion).Value.Text != "@")
                                if ((uint)theRegion.State != 0)
                                    if (theRegion.get_Attribute("FCI") != "-1")
                                        theCount++;
                }
                // Walks upwards with thatRow as the row above theRow; removing index i or i + 1
                // leaves the lower indexes still to visit in place.
                for (i = Workingtable.Rows.Count - 2; i >= 0; i--)
                {
                    IRow thatRow = Workingtable.Rows[i];
                    // Top2 and Bottom2 bound the vertical overlap of the two rows; Bottom2 < Top2
                    // means no overlap, and the pair simply moves up one row.
                    int Top2 = Math.Max(thatRow.BoundingBox.Top, theRow.BoundingBox.Top);
                    int Bottom2 = Math.Min(thatRow.BoundingBox.Bottom, theRow.BoundingBox.Bottom);
                    int thatCount = 0;
                    foreach (IRegion thatRegion in thatRow.Regions)
                        if (!thatRegion.BoundingBox.IsEmpty)
                            if (((IField)thatRegion).Value.Text != "0.00")
                                if (((IField)thatRegion).Value.Text != "@")
                                    if ((uint)thatRegion.State != 0)
                                        if (thatRegion.get_Attribute("FCI") != "-1")
                                            thatCount++;
                    if (Bottom2 < Top2)
                    {
                        theRow = thatRow;
                        theCount = thatCount;
                        continue;
                    }
                    // Each value is the part of a row's height lying outside the overlap. Example:
                    // thatRow 110 to 130 inside theRow 105 to 140 gives overlap 20,
                    // IntersectionThat 0 and IntersectionThis 15, so thatRow is removed unless its
                    // count is higher, and theRow stays the lower row.
                    int IntersectionThat = thatRow.BoundingBox.Bottom - thatRow.BoundingBox.Top - (Bottom2 - Top2);
                    int IntersectionThis = theRow.BoundingBox.Bottom - theRow.BoundingBox.Top - (Bottom2 - Top2);
                    // If both rows are nearly contained in each other and the counts are equal,
                    // the upper row at index i is the one removed.
                    if (IntersectionThat <= 1 && thatCount <= theCount)
                    {
                        Workingtable.Rows.Remove(i);
                        continue;
                    }
                    else if (IntersectionThis <= 1 && theCount <= thatCount)
                        Workingtable.Rows.Remove(i + 1);
                    // After a kept pair or the removal of the lower row, the upper row becomes the
                    // lower row of the next pair.
                    theRow = thatRow;
                    theCount = thatCount;
                }
            }
            catch (Exception ex)
            {
                String Dbg = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Builds parameters from the default columns, or from empty parameters when
        /// UseDefaultColumns is off, and finishes through base.FillTableParameters. Mode 4 with
        /// default columns returns the default parameters without that base step. The global
        /// UseDefaultTablearitmetics is set to match the chosen path.
        /// </summary>
        internal override ContextParameters FillTableParameters(int m_TableSearchMode)
        {
            SearchOrder = new List<List<int>>();
            ContextParameters cpTmp = null;

            // Default fields are built even when they are then discarded, so a missing region
            // template throws in either path.
            cpTmp = FillDefaultTableParameters(m_TableSearchMode);

            ContextGlobals.UseDefaultTablearitmetics = true;
            if (_UseDefaultColumns)
            {
                // Two search orders over all fields: natural order and one with the first two
                // swapped. With the five default fields these are [0,1,2,3,4] and [1,0,2,3,4],
                // putting quantity before quantity unit; FillDefaultTableParameters always
                // supplies at least the two fields the swap needs.
                List<int> L1 = new List<int>();
                List<int> L2 = new List<int>();
                for (int i = 0; i < cpTmp.SearchFields.Count; i++)
                {
                    L1.Add(i);
                }
                for (int i = 0; i < cpTmp.SearchFields.Count; i++)
                {
                    L2.Add(i);
                }

                L2[1] = 0;
                L2[0] = 1;

                SearchOrder.Add(L1);
                SearchOrder.Add(L2);

                if (m_TableSearchMode == 4)
                    return (ContextParameters)cpTmp;
            }
            else
            {
                // Starts from empty search fields; SearchOrder stays empty and the global
                // default-arithmetic flag is cleared.
                cpTmp = new ContextParameters();
                cpTmp.SearchFields = new List<RegionDefinition>();
                cpTmp.Name2SearchField = new CDictionary<string, RegionDefinition>();
                ContextGlobals.UseDefaultTablearitmetics = false;
            }

            return base.FillTableParameters(cpTmp);
        }

        /// <summary>
        /// Scores a candidate line by the pricing unit its quantity, single price, discount rate
        /// and total fit. It returns 0 when any of the four mapped fields is not a search field,
        /// otherwise the result of CalcuatePosPricingUnit with 0 turned into 1. Non-numeric values
        /// therefore score 1, no fit scores -1, and a fit scores 1, 100 or 1000.
        /// </summary>
        internal override int GetArithmeticScore(TableItems CurrentLine)
        {
            CFieldCand cFieldCand = CurrentLine.FieldCand;
            if (!cpTable.Name2SearchField.ContainsKey(Fieldmapping.PosQuantity)) return 0;
            if (!cpTable.Name2SearchField.ContainsKey(Fieldmapping.PosSinglePrice)) return 0;
            if (!cpTable.Name2SearchField.ContainsKey(Fieldmapping.PosDiscountRate)) return 0;
            if (!cpTable.Name2SearchField.ContainsKey(Fieldmapping.PosTotalNetAmount)) return 0;

            // Eingelesene Felder für Quantity, Single-Price, Discount-Rate und Total-Net holen
            IRecoItem Quantity = cFieldCand[cpTable.Name2SearchField[Fieldmapping.PosQuantity].Index];
            IRecoItem SinglePrice = cFieldCand[cpTable.Name2SearchField[Fieldmapping.PosSinglePrice].Index];
            IRecoItem Discount = cFieldCand[cpTable.Name2SearchField[Fieldmapping.PosDiscountRate].Index];
            IRecoItem Total = cFieldCand[cpTable.Name2SearchField[Fieldmapping.PosTotalNetAmount].Index];
            // Discount and extra charge are always passed empty, so they count as 0 in the
            // pricing-unit formulas; null candidates also become empty text.
            String QuantityVal = "", SinglePriceVal = "", DiscountRateVal = "", DiscountVal = "", ExtraChargeVal = "", TotalVal = "";
            if (Quantity != null) QuantityVal = Quantity.Value;
            if (SinglePrice != null) SinglePriceVal = SinglePrice.Value;
            if (Discount != null) DiscountRateVal = Discount.Value;
            if (Total != null) TotalVal = Total.Value;
            Int32 rh = CalcuatePosPricingUnit(QuantityVal, SinglePriceVal, DiscountRateVal, DiscountVal, ExtraChargeVal, TotalVal);
            if (rh == 0)
                rh = 1;
            return (rh);
        }

        /// <summary>
        /// Chooses one check: the complete invoice check when UseDefaultCheckRules is on, the
        /// built-in check in search mode 4, otherwise the custom checks. Only the custom checks can
        /// set MatchingRule; the other two leave it null.
        /// </summary>
        protected override bool CheckAritmetics(Object[] fields, Rectangle[] Boxes, out String MatchingRule)
        {
            bool bCheck = false;
            MatchingRule = null;
            if (_UseDefaultCheckRules)
            {
                bCheck = ((CArithmeticInvoiceChecks)ArithmeticChecks).CompleteCheck(this, fields, Boxes, DiscountRateUsableAsAmount);
            }
            else if (TableSearchMode == 4)
            {
                bCheck = ((CArithmeticInvoiceChecks)ArithmeticChecks).BuildInCheck(fields, DiscountRateUsableAsAmount);
            }
            else
            {
                bCheck = ArithmeticChecks.CustomChecks(fields, Boxes, ref MatchingRule, true);
            }
            return bCheck;
        }

        /// <summary>
        /// Before the base constraint check, sets DiscountRateUsableAsAmount when any present
        /// candidate of the line is used by a Percentrate search field, so the flag reflects the
        /// latest line checked here.
        /// </summary>
        internal override bool CheckConstraints(TableItems CurrentLine, int SearchMode)
        {
            try
            {
                RegionDefinition SearchField;
                int Q;
                List<RegionDefinition> SearchFields;
                SearchFields = cpTable.SearchFields;

                // check whether DiscountRate field is set
                DiscountRateUsableAsAmount = false;
                for (Q = 0; Q < SearchFields.Count; Q++)
                {
                    // Candidates are indexed like SearchFields; a null slot means no value was
                    // found for that field.
                    IRecoItem Value = CurrentLine.FieldCand[Q];

                    // Skip missing values
                    if (Value == null)
                        continue;
                    SearchField = SearchFields[Q];

                    // A candidate counts only if its Users list contains this field's name.
                    if (!Value.Users.Contains(SearchField.Name))
                        continue;
                    if (SearchField.RegionType == CRegionType.Percentrate)
                        DiscountRateUsableAsAmount = true;
                }
                return base.CheckConstraints(CurrentLine, SearchMode);
            }
            catch (Exception ex)
            {
                String Dbg = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Decides per sheet whether the discount-rate column holds a rate, an absolute discount or
        /// an extra charge, by counting which formula matches each row's total. When discount or
        /// extra charge wins outright, every row on that sheet has its rate field copied into the
        /// Discount or ExtraCharge field and the rate set to "0.00". A rate majority or a tie
        /// changes nothing.
        /// </summary>
        private void CheckIfDiscountRateFieldIsUsedAsDiscountOrExtraCharge()
        {
            // i counts rate matches, j discount matches and k extra-charge matches for the sheet
            // being collected.
            int i, j, k;
            Double Amount, Vol, PPU, DiscountRate, Total;
            String DiscountRateText;
            IField WorkField;
            // Sheet whose counts are being collected; it starts at 0, so a table that begins on a
            // later sheet first flushes empty counts, which changes nothing.
            int FooterSheet = 0;

            j = 0; 
            i = 0; 
            k = 0;

            if ((Object)Workingtable != null)
            {
                // iterate over all table lines
                foreach (IRow row1 in Workingtable.Rows)
                {
                    // new page
                    if (row1.SheetIndex > FooterSheet)
                    {
                        // process stats from previous page
                        foreach (IRow row2 in Workingtable.Rows)
                        {
                            // Flush: applies the previous sheet's verdict to every row of that
                            // sheet before the counters reset.
                            if (row2.SheetIndex == FooterSheet)
                            {
                                if (j > i && j > k)
                                {
                                    {
                                        // more lines found containing check sum using Discount
                                        // assign DiscountRate to Discount field and delete the DiscountRate

                                        IField FromField = (IField)row2.Regions[Fieldmapping.PosDiscountRate];
                                        WorkField = (IField)row2.Regions[Fieldmapping.PosDiscount];

                                        // Copies the rate field into the target and sets its sheet
                                        // reference from the source; the source is then cleared
                                        // and given "0.00".
                                        WorkField.Assign(FromField);
                                        WorkField.SetSheetRef(FromField.SheetIndex, (ESheetSide)FromField.SheetSide);

                                        FromField.Clear();
                                        FromField.Value.Text = "0.00";
                                    }
                                }
                                else if (k > i && k > j)
                                {
                                    {
                                        // more lines found containing check sum using ExtraCharge
                                        // assign DiscountRate to ExtraCharge field and delete the DiscountRate

                                        IField FromField = (IField)row2.Regions[Fieldmapping.PosDiscountRate];
                                        WorkField = (IField)row2.Regions[Fieldmapping.PosExtraCharge];

                                        WorkField.Assign(FromField);
                                        WorkField.SetSheetRef(FromField.SheetIndex, (ESheetSide)FromField.SheetSide);

                                        FromField.Clear();
                                        FromField.Value.Text = "0.00";
                                    }
                                }
                            }
                        }

                        i = 0; j = 0; k = 0;
                        FooterSheet = row1.SheetIndex;
                    }

                    Vol = modBase.tDblVal(((IField)row1.Regions[Fieldmapping.PosQuantity]).Value.Text);
                    PPU = modBase.tDblVal(((IField)row1.Regions[Fieldmapping.PosSinglePrice]).Value.Text);
                    Total = modBase.tDblVal(((IField)row1.Regions[Fieldmapping.PosTotalNetAmount]).Value.Text);
                    DiscountRateText = ((IField)row1.Regions[Fieldmapping.PosDiscountRate]).Value.Text;

                    // Quantity, price and total are parsed first and turned back into text for the
                    // numeric test, while the rate text is tested as read.
                    if (modBase.tIsNumeric_Relaxed(Convert.ToString(Vol)) && modBase.tIsNumeric_Relaxed(Convert.ToString(PPU)) && modBase.tIsNumeric_Relaxed(DiscountRateText) && modBase.tIsNumeric_Relaxed(Convert.ToString(Total)))
                    {
                        // Amount is quantity times price, unrounded; each test below also tries
                        // the amount divided by 100 and by 1000, and by 10 when gEnablePUTen is
                        // set.
                        Amount = Vol * PPU;
                        DiscountRate = modBase.tDblVal(DiscountRateText);

                        // Check DiscountRate as Amount:
                        double ArithTolerance = Math.Min(ContextGlobals.gArithmeticTolerance, Math.Abs(Total) * 0.1);
                        // Tolerance is the smaller of the global tolerance and 10% of the absolute
                        // total, so a zero total needs an exact match. Example: quantity 10, price
                        // 5, rate field 5, total 45: 50 x 0.95 = 47.5 fails while the tolerance is
                        // below 2.5, then 50 - 5 = 45 matches and counts as a discount.
                        if ((Math.Abs(Total - (Amount * (1d - DiscountRate / 100d))) <= ArithTolerance) ||
                            (ContextGlobals.gEnablePUTen && (Math.Abs(Total - (Amount / 10d * (1d - DiscountRate / 100d))) <= ArithTolerance)) ||
                            (Math.Abs(Total - (Amount / 100d * (1d - DiscountRate / 100d))) <= ArithTolerance) ||
                            (Math.Abs(Total - (Amount / 1000d * (1d - DiscountRate / 100d))) <= ArithTolerance))
                        {
                            // The tests are exclusive: a row counts toward the first kind that
                            // matches, rate before discount before extra charge.
                            i++; // found "discount/rate as amount"
                        }
                        // Check DiscountRate as Discount:
                        else if ((Math.Abs(Total - (Amount - DiscountRate)) <= ArithTolerance) ||
                            (ContextGlobals.gEnablePUTen && (Math.Abs(Total - ((Amount / 10.0) - DiscountRate)) <= ArithTolerance)) ||
                            (Math.Abs(Total - ((Amount / 100.0) - DiscountRate)) <= ArithTolerance) ||
                            (Math.Abs(Total - ((Amount / 1000.0) - DiscountRate)) <= ArithTolerance))
                        {
                            j++; // found "discount as discount"
                        }
                        // Check DiscountRate as ExtraCharge:
                        else if ((Math.Abs(Total - (Amount + DiscountRate)) <= ArithTolerance) ||
                            (ContextGlobals.gEnablePUTen && (Math.Abs(Total - ((Amount / 10) + DiscountRate)) <= ArithTolerance)) ||
                            (Math.Abs(Total - ((Amount / 100) + DiscountRate)) <= ArithTolerance) ||
                            (Math.Abs(Total - ((Amount / 1000) + DiscountRate)) <= ArithTolerance))
                        {
                            k++; // found "discount/rate as extra charge"
                        }
                    }
                }

                // check last page for Discounts:
                foreach (IRow row1 in Workingtable.Rows)
                {
                    // Final flush for the last sheet, which the loop above never reaches through a
                    // sheet change.
                    if (row1.SheetIndex == FooterSheet)
                    {
                        if (j > i && j > k)
                        {
                            {
                                // more lines found containing check sum using Discount
                                // assign DiscountRate to Discount field and delete the DiscountRate

                                IField FromField = (IField)row1.Regions[Fieldmapping.PosDiscountRate];
                                WorkField = (IField)row1.Regions[Fieldmapping.PosDiscount];

                                WorkField.Assign(FromField);
                                WorkField.SetSheetRef(FromField.SheetIndex, (ESheetSide)FromField.SheetSide);

                                FromField.Clear();
                                FromField.Value.Text = "0.00";
                            }
                        }
                        else if (k > i && k > j)
                        {
                            {
                                // more lines found containing check sum using ExtraCharge
                                // assign DiscountRate to ExtraCharge field and delete the DiscountRate

                                IField FromField = (IField)row1.Regions[Fieldmapping.PosDiscountRate];
                                WorkField = (IField)row1.Regions[Fieldmapping.PosExtraCharge];

                                WorkField.Assign(FromField);
                                WorkField.SetSheetRef(FromField.SheetIndex, (ESheetSide)FromField.SheetSide);

                                FromField.Clear();
                                FromField.Value.Text = "0.00";
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Runs the base table generation, then reassigns discount-rate values per sheet on
        /// Workingtable before returning the base result unchanged.
        /// </summary>
        internal override Object GenerateTable(int SearchMode, TableBreakPoints Breakat, int BreakAtPage, TableItems PredefinedReferenceLine = null)
        {
            Object theTable = base.GenerateTable(SearchMode, Breakat, BreakAtPage, PredefinedReferenceLine);
            CheckIfDiscountRateFieldIsUsedAsDiscountOrExtraCharge();
            return theTable;
        }

        /// <summary>
        /// Builds the five default search fields in the order quantity unit, quantity, single
        /// price, discount rate, total net amount, with names from the global
        /// ContextBase.gFieldMapping, not the instance mapping. For the last four, a name not
        /// starting with "ZZZZZ" needs an existing region template or an ApplicationException is
        /// thrown. Fields not yet required become required unless their template kind is RKData.
        /// </summary>
        internal ContextParameters FillDefaultTableParameters(int m_TableSearchMode)
        {
            try
            {
                ContextParameters cp = new ContextParameters();
                cp.SearchFields = new List<RegionDefinition>();
                cp.Name2SearchField = new CDictionary<string, RegionDefinition>();
                // Quantity unit: looked up in a database table by regular expression, defaulting
                // to DefaultQuantityUnit.
                RegionDefinition searchField1 = new RegionDefinition(ContextBase.gFieldMapping.PosQuantityUnit, ContextGlobals.gClassifierPrefix); ;
                searchField1.Index = DefaultQuantityUnitIndex;
                searchField1.RegionType = CRegionType.SFLookupByRE;
                searchField1.TypeHandler = CFTH.Handler(searchField1.RegionType);
                searchField1.DefaultValue = DefaultQuantityUnit;
                searchField1.Tabelle = ContextGlobals.gDatabaseMapping.QuantityUnits.Name;
                searchField1.ValueColumn = ContextGlobals.gDatabaseMapping.QuantityUnits.ColumnValue;
                searchField1.KeyColumn = ContextGlobals.gDatabaseMapping.QuantityUnits.ColumnKey;
                IRegionTemplate regDef;
                Conjunctions AllConjunctions = new Conjunctions(ContextGlobals.gClassifierPrefix);
                // A single conjunction on the quantities key column is added as the key condition
                // of the lookup.
                ConjunctionItem NewConjunctionItem = new ConjunctionItem(ContextGlobals.gDatabaseMapping.Quantities.ColumnKey, false, "NEA", "", "", "", false, false);
                AllConjunctions.Add(NewConjunctionItem);
                searchField1.KeyColumns.Add(AllConjunctions);
                // This second assignment replaces the quantity-unit value column set above, so the
                // field takes its value column from the quantities table.
                searchField1.ValueColumn = ContextGlobals.gDatabaseMapping.Quantities.ColumnValue;
                cp.SearchFields.Add(searchField1);
                cp.Name2SearchField.Add(searchField1.Name, searchField1);

                RegionDefinition searchField = new RegionDefinition(ContextBase.gFieldMapping.PosQuantity, ContextGlobals.gClassifierPrefix);
                searchField.Index = DefaultQuantityIndex;
                searchField.RegionType = CRegionType.Quantity;
                searchField.TypeHandler = CFTH.Handler(searchField.RegionType);
                // Quantity defaults to 1.0, except in modes 0 and 4, where negative infinity is
                // used, as for the price and total fields.
                searchField.DefaultValue = 1.0;
                if (m_TableSearchMode == 0 || m_TableSearchMode == 4)
                    searchField.DefaultValue = Double.NegativeInfinity;
                searchField.Required = true;
                if (!ContextBase.gFieldMapping.PosQuantity.StartsWith("ZZZZZ"))
                {
                    if (Externals.CIDRegionExists(ContextBase.gFieldMapping.PosQuantity))
                    {
                        regDef = Externals.CIDRegionTemplate(ContextBase.gFieldMapping.PosQuantity);

                        // A numeric template's precision is copied onto the search field; other
                        // template types keep the default precision.
                        if (regDef.RegionType == ERegionType.RTNumeric)
                        {
                            searchField.Precision = (int)LateBind.GetRegionPrecision(regDef);
                        }
                    }
                    else
                        throw new ApplicationException("FillDefaultTableParameters: No region template for region " + ContextBase.gFieldMapping.PosQuantity);
                }
                cp.SearchFields.Add(searchField);
                cp.Name2SearchField.Add(searchField.Name, searchField);

                RegionDefinition searchField2 = new RegionDefinition(ContextBase.gFieldMapping.PosSinglePrice, ContextGlobals.gClassifierPrefix);
                searchField2.Index = DefaultSinglePriceIndex;
                searchField2.RegionType = CRegionType.Amount;
                searchField2.TypeHandler = CFTH.Handler(searchField2.RegionType);
                searchField2.DefaultValue = Double.NegativeInfinity;
                // In mode 1 the single price field gets the total net amount index as its
                // redirect.
                if (m_TableSearchMode == 1)
                    searchField2.DienstRedirectField = DefaultTotalNetAmountIndex;
                searchField2.Required = true;
                searchField2.RegExp = RegBase.RE_Amount_All;
                if (!ContextBase.gFieldMapping.PosSinglePrice.StartsWith("ZZZZZ"))
                {
                    if (Externals.CIDRegionExists(ContextBase.gFieldMapping.PosSinglePrice))
                    {
                        regDef = Externals.CIDRegionTemplate(ContextBase.gFieldMapping.PosSinglePrice);

                        if (regDef.RegionType == ERegionType.RTNumeric)
                        {
                            searchField2.Precision = (int)LateBind.GetRegionPrecision(regDef);
                        }
                    }
                    else
                        throw new ApplicationException("No region template for region " + ContextBase.gFieldMapping.PosSinglePrice);
                }
                cp.SearchFields.Add(searchField2);
                cp.Name2SearchField.Add(searchField2.Name, searchField2);


                RegionDefinition searchField3 = new RegionDefinition(ContextBase.gFieldMapping.PosDiscountRate, ContextGlobals.gClassifierPrefix);
                searchField3.Index = DefaultDiscountRateIndex;
                searchField3.RegionType = CRegionType.Percentrate;
                searchField3.TypeHandler = CFTH.Handler(searchField3.RegionType);
                // Discount rate is optional, defaults to 0.0 and accepts a percent rate optionally
                // followed by a reject character or a percent sign.
                searchField3.DefaultValue = 0.0;
                searchField3.RegExp = "(" + RegBase.RE_PercentRate + "[" + RegBase.RejectCharRE + "%]?)";

                if (!ContextBase.gFieldMapping.PosDiscountRate.StartsWith("ZZZZZ"))
                {
                    if (Externals.CIDRegionExists(ContextBase.gFieldMapping.PosDiscountRate))
                    {
                        regDef = Externals.CIDRegionTemplate(ContextBase.gFieldMapping.PosDiscountRate);

                        if (regDef.RegionType == ERegionType.RTNumeric)
                        {
                            searchField3.Precision = (int)LateBind.GetRegionPrecision(regDef);
                        }
                    }
                    else
                        throw new ApplicationException("No region template for region " + ContextBase.gFieldMapping.PosDiscountRate);
                }
                cp.SearchFields.Add(searchField3);
                cp.Name2SearchField.Add(searchField3.Name, searchField3);

                RegionDefinition searchField4 = new RegionDefinition(ContextBase.gFieldMapping.PosTotalNetAmount, ContextGlobals.gClassifierPrefix);
                searchField4.Index = DefaultTotalNetAmountIndex;
                searchField4.RegionType = CRegionType.Amount;
                searchField4.TypeHandler = CFTH.Handler(searchField4.RegionType);
                searchField4.DefaultValue = Double.NegativeInfinity;
                searchField4.Required = true;
                searchField4.RegExp = RegBase.RE_Amount_All;
                if (!ContextBase.gFieldMapping.PosTotalNetAmount.StartsWith("ZZZZZ"))
                {
                    if (Externals.CIDRegionExists(ContextBase.gFieldMapping.PosTotalNetAmount))
                    {
                        regDef = Externals.CIDRegionTemplate(ContextBase.gFieldMapping.PosTotalNetAmount);

                        if (regDef.RegionType == ERegionType.RTNumeric)
                        {
                            searchField4.Precision = (int)LateBind.GetRegionPrecision(regDef);
                        }
                    }
                    else
                        throw new ApplicationException("No region template for region " + ContextBase.gFieldMapping.PosTotalNetAmount);
                }
                cp.SearchFields.Add(searchField4);
                cp.Name2SearchField.Add(searchField4.Name, searchField4);

                // Only the quantity unit and discount rate fields can change here, since the other
                // three are already required; their templates are fetched by name.
                foreach (RegionDefinition rd in cp.SearchFields)
                {
                    if (rd.Required)
                        continue;

                    String RegName = rd.Name;
                    Zendelor.DCID.Interop.IRegionTemplate RegTemplate = Externals.CIDRegionTemplate(RegName);
                    rd.Required = RegTemplate.RegionKind != Zendelor.DCID.Interop.ERegionKind.RKData;
                }

                return cp;
            }
            catch (Exception ex)
            {
                String Dbg = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Fallback for a row whose pricing unit could not be computed: converts the row's
        /// search-field values to numbers, dates or text and runs the custom arithmetic checks. If
        /// they pass and name a matching rule, the row's pricing unit is set to "1". Returns early
        /// for an empty table, in mode 4, or when a required date is missing.
        /// </summary>
        private void CalculateCustomPosPriceUnit(IRow row)
        {
            if (Workingtable.Rows.Count == 0) return;
            if (TableSearchMode == 4) return;

            // get contents of each search field for row
            object[] fields = new object[cpTable.SearchFields.Count];
            Rectangle[] Boxes = new Rectangle[cpTable.SearchFields.Count];
            bool Complete = true;
            for (int w = 0; w < cpTable.SearchFields.Count; w++)
            {
                // Boxes stay empty rectangles, so the custom checks see values without positions.
                Boxes[w] = new Rectangle();
                switch (cpTable.SearchFields[w].RegionType)
                {
                    case CRegionType.Amount:
                    case CRegionType.Quantity:
                    case CRegionType.Percentrate:
                        // Amounts, quantities and rates are passed as doubles; region types not
                        // listed in the switch leave a null slot.
                        fields[w] = modBase.tDblVal(((IField)row.Regions[cpTable.SearchFields[w].Name]).Value.Text);
                        break;
                    case CRegionType.Date:
                        string DateText = ((IField)row.Regions[cpTable.SearchFields[w].Name]).Value.Text;
                        // Dates shorter than two characters become DateTime.MinValue, and a
                        // required one stops the check.
                        if (DateText.Length < 2)
                        {
                            fields[w] = DateTime.MinValue;
                            if (cpTable.SearchFields[w].Required)
                                Complete = false;
                        }
                        else
                            fields[w] = Convert.ToDateTime(DateText);
                        break;
                    case CRegionType.Formatted:
                    case CRegionType.SF2:
                    case CRegionType.DBLookup:
                        fields[w] = ((IField)row.Regions[cpTable.SearchFields[w].Name]).Value.Text;
                        break;
                }
            }
            String MR = null;
            if (Complete)
            {
                if (ArithmeticChecks.CustomChecks(fields, Boxes, ref MR, true))
                {
                    if (!String.IsNullOrEmpty(MR))
                        ((IField)row.Regions[ContextBase.gFieldMapping.PosPricingUnit]).Value.Text = "1";
                }
            }
        }

        /// <summary>
        /// Returns 0 when quantity, single price or total is not numeric, -1 when none of the
        /// pricing units 1, 100 and 1000 makes the numbers fit, and otherwise the first unit that
        /// fits. Discount, discount rate and extra charge count as 0 when not numeric.
        /// </summary>
        private int CalcuatePosPricingUnit(String Quantity, String SinglePrice, String DiscountRate, String Discount, String ExtraCharge, String Total)
        {
            double vQuantity, vPrice, vDiscountRate, vDiscount, vExtraCharge, vTotal;
            Func<bool> Test;

            if (modBase.tIsNumeric_Relaxed(Quantity) && modBase.tIsNumeric_Relaxed(SinglePrice) && modBase.tIsNumeric_Relaxed(Total))
            {
                vDiscount = 0; vDiscountRate = 0; vExtraCharge = 0;
                vQuantity = modBase.tDblVal(Quantity);
                vPrice = modBase.tDblVal(SinglePrice);
                if (modBase.tIsNumeric_Relaxed(Discount))
                    vDiscount = modBase.tDblVal(Discount);
                if (modBase.tIsNumeric_Relaxed(DiscountRate))
                    vDiscountRate = modBase.tDblVal(DiscountRate);
                if (modBase.tIsNumeric_Relaxed(ExtraCharge))
                    vExtraCharge = modBase.tDblVal(ExtraCharge);
                vTotal = modBase.tDblVal(Total);

                // Units are tried in ascending order and the first fit wins, so a row that fits
                // both 1 and 100 gets 1.
                int[] arrPU = { 1, 100, 1000 }; // Order of checking must remain unchanged since code now returns curPU only if equal checks of any of them are negative
                int curPU = 0;

                Test = () =>
                {
                    foreach (int pu in arrPU)
                    {
                        // Three candidate totals per unit: rate applied to the whole amount, rate
                        // applied to the unit price rounded to cents first, and an absolute
                        // discount, each rounded to 2 decimals half away from zero. A match within
                        // twice the global tolerance picks the unit. Example: quantity 500, price
                        // 12.40, total 62.00: unit 1 gives 6200.00, unit 100 gives 62.00, so 100
                        // is returned.
                        double DiffRatePU = Math.Round((vQuantity / pu * vPrice) * (1 - (vDiscountRate / 100)) + vExtraCharge, 2, MidpointRounding.AwayFromZero);
                        double DiffRatePUPreRounded = Math.Round((vQuantity / pu) * (Math.Round(vPrice * (1 - (vDiscountRate / 100)) + vExtraCharge, 2, MidpointRounding.AwayFromZero)), 2, MidpointRounding.AwayFromZero);
                        double DiffPUDiscount = Math.Round(((vQuantity / pu) * vPrice - vDiscount + vExtraCharge), 2, MidpointRounding.AwayFromZero);
                        double delta1 = Math.Abs(vTotal - DiffRatePU);
                        double delta2 = Math.Abs(vTotal - DiffRatePUPreRounded);
                        double delta3 = Math.Abs(vTotal - DiffPUDiscount);
                        // Bei Rundungsfehler bis 2 Cent können wir nicht sicher sein
                        if ((delta1 <= ContextGlobals.gArithmeticTolerance * 2) || (delta2 <= ContextGlobals.gArithmeticTolerance * 2) || (delta3 <= ContextGlobals.gArithmeticTolerance * 2))
                        {
                            curPU = pu;
                            break;
                        }
                    }

                    // Logged on every call, including when no unit fits and curPU is 0.
                    modDebug.log_debug("Calculating PosPricingUnit", "Quantity: " + Quantity + "SinglePrice: " + SinglePrice + "Discount: " + Discount + "DiscountRate: " + DiscountRate + "Extra: " + ExtraCharge + "PU: " + curPU.ToString() + "PosTotal: " + Total);

                    if (curPU > 0)
                    {
                        return true;
                    } else
                        return false;
                };

                // The lambda runs exactly once here; its result decides between the found unit and
                // -1.
                if (Test())
                    return curPU;
                else
                    return -1;
            }
            else
                return 0;
        }

        /// <summary>
        /// Writes a pricing unit into every row of Workingtable whose quantity, price, rate,
        /// discount, extra charge and total fit one of the units 1, 100 or 1000; rows that do not
        /// fit go to CalculateCustomPosPriceUnit.
        /// </summary>
        public void CalculatePosPriceUnit()
        {
            try
            {
                // Skip empty tables
                if (Workingtable.Rows.Count == 0) return;

                IField PosQuantity, PosSinglePrice, PosPricingUnit, PosDiscount, PosDiscountRate, PosExtraCharge, PosTotal;
                double PricingUnit;

                foreach (IRow wTableRow in Workingtable.Rows)
                {
                    PosQuantity = (IField)modBase.GetOutputRegion(wTableRow, Fieldmapping.PosQuantity);
                    PosSinglePrice = (IField)modBase.GetOutputRegion(wTableRow, Fieldmapping.PosSinglePrice);
                    PosPricingUnit = (IField)modBase.GetOutputRegion(wTableRow, Fieldmapping.PosPricingUnit);
                    PosDiscount = (IField)modBase.GetOutputRegion(wTableRow, Fieldmapping.PosDiscount);
                    PosDiscountRate = (IField)modBase.GetOutputRegion(wTableRow, Fieldmapping.PosDiscountRate);
                    PosExtraCharge = (IField)modBase.GetOutputRegion(wTableRow, Fieldmapping.PosExtraCharge);
                    PosTotal = (IField)modBase.GetOutputRegion(wTableRow, Fieldmapping.PosTotalNetAmount);

                    PricingUnit = CalcuatePosPricingUnit(PosQuantity.Value.Text, PosSinglePrice.Value.Text, PosDiscountRate.Value.Text, PosDiscount.Value.Text, PosExtraCharge.Value.Text, PosTotal.Value.Text);

                    // A -1 result with a discount rate starting with "-" is retried without the
                    // sign, and if that fits, the sign is removed from the field too. Example:
                    // quantity 3, price 10, rate "-10", total 27: with -10 the amount is 33 and
                    // fails, with 10 it is 27, so unit 1 is written and the rate becomes "10".
                    if (PricingUnit < 0)
                    {
                        // Special calculation if discount rate has a negative sign
                        if (PosDiscountRate.Value.Text.StartsWith("-"))
                        {
                            double PricingUnit_WithoutNegativeSignInFrontOfDisc = CalcuatePosPricingUnit(PosQuantity.Value.Text, PosSinglePrice.Value.Text, PosDiscountRate.Value.Text.Substring(1), PosDiscount.Value.Text, PosExtraCharge.Value.Text, PosTotal.Value.Text);
                            if (PricingUnit_WithoutNegativeSignInFrontOfDisc > 0)
                            {
                                PricingUnit = PricingUnit_WithoutNegativeSignInFrontOfDisc;
                                PosDiscountRate.Value.Text = PosDiscountRate.Value.Text.Substring(1);
                            }
                        }
                    }

                    // Both 0 for non-numeric input and -1 for no fit fall through to the custom
                    // calculation.
                    if (PricingUnit > 0)
                    {
                        PosPricingUnit.Value.Text = PricingUnit.ToString();
                        continue;
                    }
                    else
                        CalculateCustomPosPriceUnit(wTableRow);
                }
            }
            catch (Exception ex)
            {
                String Dbg = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Rescales single prices with at least two characters after their first '.' to a pricing
        /// unit of 1000. This applies only when the row has numeric quantity, price and total, a
        /// filled pricing unit, and that unit is below 1000. Price and unit change together, so the
        /// price per unit stays the same.
        /// </summary>
        public void RawFormatPrices()
        {
            try
            {
                // Skip empty tables
                if (Workingtable.Rows.Count == 0) return;

                IField PosQuantity, PosSinglePrice, PosPricingUnit, PosTotalNetAmount;
                Double SinglePriceVal, PricingUnitVal;

                foreach (IRow WorkingTableRow in Workingtable.Rows)
                {
                    PosQuantity = (IField)modBase.GetOutputRegion(WorkingTableRow, Fieldmapping.PosQuantity);
                    PosSinglePrice = (IField)modBase.GetOutputRegion(WorkingTableRow, Fieldmapping.PosSinglePrice);
                    PosPricingUnit = (IField)modBase.GetOutputRegion(WorkingTableRow, Fieldmapping.PosPricingUnit);
                    PosTotalNetAmount = (IField)modBase.GetOutputRegion(WorkingTableRow, Fieldmapping.PosTotalNetAmount);

                    if (modBase.tIsNumeric_Relaxed(PosQuantity.Value.Text) && 
                        modBase.tIsNumeric_Relaxed(PosSinglePrice.Value.Text) &&
                        modBase.tIsNumeric_Relaxed(PosTotalNetAmount.Value.Text) &&
                        PosPricingUnit.Value.Text.Length > 0)
                    {
                        SinglePriceVal = modBase.tDblVal(PosSinglePrice.Value.Text);
                        PricingUnitVal = modBase.tDblVal(PosPricingUnit.Value.Text);
                        if (PricingUnitVal < 1000)
                            if (PosSinglePrice.Value.Text.Length > PosSinglePrice.Value.Text.IndexOf(".") + 2)
                            {
                                // Example: price "12.50" with unit 100 becomes 12.50 x 1000 / 100
                                // = 125 with unit 1000. Price text without a '.' gives IndexOf -1,
                                // so any such text longer than one character qualifies; a unit of
                                // 0 makes the quotient infinite and Convert.ToDecimal throws.
                                modDebug.log_debug("FormatRawPricesInTable", "Shifting pos price " + SinglePriceVal + " (PU=" + PricingUnitVal + ") to " + Externals.AmountFromVariant(Convert.ToDecimal(SinglePriceVal * 1000d / PricingUnitVal)) + " (PU=1000)");
                                SinglePriceVal = SinglePriceVal * 1000d / PricingUnitVal;
                                PricingUnitVal = 1000;

                                PosSinglePrice.Value.Text = Externals.AmountFromVariant(Convert.ToDecimal(SinglePriceVal));
                                PosPricingUnit.Value.Text = PricingUnitVal.ToString();
                            }
                    }
                }
            }
            catch (Exception ex)
            {
                String Dbg = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Rewrites every row's single price through Externals.FormatField as a numeric value with
        /// the save flag and 2 as the last argument; an empty table leaves the loop without work.
        /// </summary>
        public void FormatSinglePrices()
        {
            foreach (IRow WorkingTableRow in Workingtable.Rows)
            {
                IField PosSinglePrice = (IField)modBase.GetOutputRegion(WorkingTableRow, Fieldmapping.PosSinglePrice);
                PosSinglePrice.Value.Text = Externals.FormatField(ERegionType.RTNumeric, PosSinglePrice.Value.Text, EFormatFieldFlag.EFFlgValForSave, 2);
            }
        }
    }
}
