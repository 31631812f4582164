/*
 * Decides whether an invoice line's quantity, unit price, discount and net total are
 * arithmetically consistent by trying a series of price-unit and discount interpretations.
 * BuildInCheck loads the row's fields into the shared Pos* members and derives a tolerance and
 * rounding precision from the net total. It then runs PU1, CheckAllPUs, ztF4 and PU1000 in that
 * order and accepts on the first that succeeds. Those checks only read the shared members, so they
 * give meaningful results only after BuildInCheck has set them for the current row. Tax rates are
 * loaded once per instance for the country and used to reject lines where a value is really a tax
 * rate.
 */
using System;
using System.Data;
using DContextEngine.Finders;
using System.Linq;

namespace DContextEngine.SolutionSupport.Invoices
{
    public class CArithmeticInvoiceChecks : CArithmeticChecks
    {
        /// <summary>
        /// Per-row tolerance, set in BuildInCheck to the smaller of the global arithmetic tolerance
        /// and 10% of the absolute net total; every comparison helper measures against it.
        /// </summary>
        double locArithmeticTolerance;
        /// <summary>
        /// Up to four tax rates in percent; -1 marks an unused slot and is skipped by every loop
        /// that reads the array.
        /// </summary>
        double[] ClientMwst = new double[4];
        private string vLand;
        /// <summary>
        /// Values of the row under test, written by BuildInCheck and read by all check methods;
        /// PU1_QuntityXPriceWithDiscount can also overwrite PosTotalNetAmount with its positive
        /// value.
        /// </summary>
        private double PosQuantity = 0.0;
        private double PosSinglePrice = 0.0;
        private double PosDiscountRate = 0.0;
        private double PosTotalNetAmount = 0.0;
        /// <summary>
        /// Decimal places used by IsTotalNetAmount when rounding a difference, derived from
        /// locArithmeticTolerance for each row.
        /// </summary>
        private int RoundingDigits = 0; 
        /// <summary>
        /// Tax rates are loaded right away, so the country must be known at construction, and a
        /// failing tax lookup propagates out of the constructor.
        /// </summary>
        public CArithmeticInvoiceChecks(ITableFinder CallingTable, string SearchConfig, string Country) : base(CallingTable, SearchConfig)
        {
            vLand = Country;
            GetClientMwst();
        }

        /// <summary>
        /// Starts with built-in default rates, which stay when no tax row matches the country;
        /// otherwise all four slots are cleared and filled from the first matching row's tax
        /// columns.
        /// </summary>
        void GetClientMwst()
        {
            try
            {
                ClientMwst[0] = 19;
                ClientMwst[1] = 16;
                ClientMwst[2] = 7;
                ClientMwst[3] = -1;
                string ergString;

                var MwstIDXArray = ConvertTo.IntArray(CatDB4Context.FullMatch(ContextGlobals.gDatabaseMapping.TaxData.Name, new object[] { ContextGlobals.gDatabaseMapping.TaxData.ColumnCountryCode }, new object[] { vLand }, new object[] { 3 }, 100));
                // GetUpperBound(0) is -1 for an empty array, so this branch runs only when at
                // least one row matched; only the first index is used.
                if (MwstIDXArray.GetUpperBound(0) >= 0)
                {
                    ClientMwst[0] = -1;
                    ClientMwst[1] = -1;
                    ClientMwst[2] = -1;
                    ClientMwst[3] = -1;
                    // i is the next free slot, so zero-valued columns are skipped without leaving
                    // gaps. For example, columns holding 19, 0 and 7 give 19, 7, -1, -1.
                    int i = 0;
                    ergString = CatDB4Context.Select(ContextGlobals.gDatabaseMapping.TaxData.Name, ContextGlobals.gDatabaseMapping.TaxData.ColumnTax1, MwstIDXArray[0]);
                    if (modBase.tDblVal(ergString) != 0)
                    {
                        ClientMwst[i] = modBase.tDblVal(ergString);
                        i++;
                    }
                    ergString = CatDB4Context.Select(ContextGlobals.gDatabaseMapping.TaxData.Name, ContextGlobals.gDatabaseMapping.TaxData.ColumnTax2, MwstIDXArray[0]);
                    if (modBase.tDblVal(ergString) != 0)
                    {
                        ClientMwst[i] = modBase.tDblVal(ergString);
                        i++;
                    }
                    ergString = CatDB4Context.Select(ContextGlobals.gDatabaseMapping.TaxData.Name, ContextGlobals.gDatabaseMapping.TaxData.ColumnTax3, MwstIDXArray[0]);
                    if (modBase.tDblVal(ergString) != 0)
                    {
                        ClientMwst[i] = modBase.tDblVal(ergString);
                        i++;
                    }
                    // The fourth tax column is read only when the table actually has it.
                    if (CatDB4Context.ColumnExists(ContextGlobals.gDatabaseMapping.TaxData.Name, ContextGlobals.gDatabaseMapping.TaxData.ColumnTax4))
                    {
                        ergString = CatDB4Context.Select(ContextGlobals.gDatabaseMapping.TaxData.Name, ContextGlobals.gDatabaseMapping.TaxData.ColumnTax4, MwstIDXArray[0]);
                        if (modBase.tDblVal(ergString) != 0)
                        {
                            ClientMwst[i] = modBase.tDblVal(ergString);
                            i++;
                        }
                    }
                }
                modDebug.log_debug2("GetClientMwst", "Tax rates: " + ClientMwst[0].ToString() + ", " + ClientMwst[1].ToString() + ", " + ClientMwst[2].ToString() + ", " + ClientMwst[3].ToString());
            }

            catch (Exception ex)
            {
                var st = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Null counts as 0.0; any non-null value must be a boxed double, otherwise the unboxing
        /// cast throws and BuildInCheck turns that into false.
        /// </summary>
        double DoubleValue(object ValueItem)
        {
            if (ValueItem == null) return 0.0;
            return (double)ValueItem;
        }

        /// <summary>
        /// Accepts a row when the built-in arithmetic matches; failing that, only when CustomChecks
        /// succeeds and also sets a non-empty business value.
        /// </summary>
        public bool CompleteCheck(TableFinder Caller, object[] fields, System.Drawing.Rectangle[] Boxes, bool DiscountRateUsableAsAmount)
        {
            if (BuildInCheck(fields, DiscountRateUsableAsAmount)) return true;

            string locBusiness = null;
            if (CustomChecks(fields, Boxes, ref locBusiness, true))
                if (!string.IsNullOrEmpty(locBusiness)) return true;
            return false;
        }

        /// <summary>
        /// Returns true when some price-unit and discount interpretation reconciles quantity times
        /// price with the net total. Any exception, including a bad cast or an index outside
        /// fields, yields false.
        /// </summary>
        public bool BuildInCheck(object[] fields, bool DiscountRateUsableAsAmount)
        {
            try
            {
                // Field positions come from the table finder held in the inherited Caller, so
                // Caller must be an InvoiceTableFinder.
                var invTableFinder = (InvoiceTableFinder)Caller;
                PosTotalNetAmount = DoubleValue(fields[invTableFinder.DefaultTotalNetAmountIndex]);
                PosQuantity = DoubleValue(fields[invTableFinder.DefaultQuantityIndex]);
                PosSinglePrice = DoubleValue(fields[invTableFinder.DefaultSinglePriceIndex]);
                if (locArithmeticTolerance < 0) locArithmeticTolerance = System.Math.Abs(locArithmeticTolerance);
                // Capping the tolerance at 10% of the total keeps small amounts from matching too
                // loosely; a zero total gives a tolerance of 0.
                locArithmeticTolerance = System.Math.Min(ContextGlobals.gArithmeticTolerance, System.Math.Abs(PosTotalNetAmount) * 0.1);
                // Digits are |round(log10(tol) - 0.5)| with midpoints rounded away from zero. A
                // tolerance of 0.01 gives -2.5, then -3, so 3 digits; a tolerance of 0.05 gives
                // -1.80, then -2, so 2 digits.
                if (locArithmeticTolerance > 0) RoundingDigits = System.Convert.ToInt32(System.Math.Abs(System.Math.Round(System.Math.Log10(locArithmeticTolerance) - 0.5, MidpointRounding.AwayFromZero)));
                else RoundingDigits = 0;

                //Wenn Quantity = Price/100 und Quantity*Price = Total dann Prüfung nur mit Price/100
                if (System.Math.Abs(((PosQuantity * PosSinglePrice / 100.0) - PosTotalNetAmount)) < locArithmeticTolerance)
                {
                    // With the default rates, quantity 19, price 200 and total 38 give 19 × 200 /
                    // 100 = 38. Because 19 is a tax rate, the row is rejected as a tax line rather
                    // than an item line.
                    if (IsVATRate(PosSinglePrice)) return false;
                    if (IsVATRate(PosQuantity)) return false;
                }

                //Prüfungen die immer false liefern
                if (PosQuantity == 0) return false;
                // A zero in any of the three core values rejects the row before the discount is
                // even read.
                if (PosSinglePrice == 0) return false;
                if (PosTotalNetAmount == 0) return false;

                // The discount is read only after the zero checks, and its sign is dropped, so
                // every check sees a non-negative rate or amount.
                PosDiscountRate = DoubleValue(fields[invTableFinder.DefaultDiscountRateIndex]);
                PosDiscountRate = System.Math.Abs(PosDiscountRate);

                // Interpretations are tried in a fixed order and the first match wins: per 1 (with
                // per-100 and per-1000 quantity variants inside ztCts0), all power-of-ten units
                // when enabled, per 100 or 1000 with a tax-rate exclusion, then per 1000.
                if (PU1(DiscountRateUsableAsAmount)) return true;
                if (CheckAllPUs(DiscountRateUsableAsAmount)) return true;
                if (ztF4(DiscountRateUsableAsAmount)) return true;
                if (PU1000(DiscountRateUsableAsAmount)) return true;

                //Anzahl und Preis und Nachlaßpreis wie im Dokument
                return false;
            }
            catch (Exception ex)
            {
                var st = ex.StackTrace;
                return false;
            }
        }

        /// <summary>
        /// Requires ztCts0 to find a match. Quantities below 1 are accepted on that alone; larger
        /// ones must also pass the single-unit check at the unchanged price.
        /// </summary>
        bool PU1(bool DiscountRateUsableAsAmount)
        {
            try
            {
                if (!ztCts0(DiscountRateUsableAsAmount)) return false;

                if (PosQuantity < 1) return true;

                if (!PU1_QuntityXPriceWithDiscount(PosSinglePrice)) return false;

                return true;
            }
            catch (Exception ex)
            {
                var st = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Both properties compare the current field against the client tax rates within tolerance.
        /// </summary>
        bool SinglePriceIsVatRate
        {
            get
            {
                try
                {
                    return IsVATRate(PosSinglePrice);
                }
                catch (Exception ex)
                {
                    var st = ex.StackTrace;
                    throw;
                }
            }
        }
        bool QuantityIsVatRate
        {
            get
            {
                try
                {
                    return IsVATRate(PosQuantity);
                }
                catch (Exception ex)
                {
                    var st = ex.StackTrace;
                    throw;
                }
            }
        }
        /// <summary>
        /// Accepts when quantity/100 or quantity/1000 times price fits the total under either
        /// discount reading. Quantities of at least 1 must also pass the unit check at price/100,
        /// and neither price nor quantity may equal a tax rate.
        /// </summary>
        bool ztF4(bool DiscountRateUsableAsAmount)
        {
            try
            {
                bool locPU100PU1000_QuntityXPriceWithDiscount = PU100PU1000_QuntityXPriceWithDiscount();
                 locPU100PU1000_QuntityXPriceWithDiscount |= PU100PU1000_QuntityXPriceWithDiscountRateAsAmount();
                if (!locPU100PU1000_QuntityXPriceWithDiscount) return false;

                if (PosQuantity >= 1)
                {
                    locPU100PU1000_QuntityXPriceWithDiscount = PU1_QuntityXPriceWithDiscount(PosSinglePrice / 100.0);
                    if (!locPU100PU1000_QuntityXPriceWithDiscount) return false;
                }

                if (SinglePriceIsVatRate) return false;
                if (QuantityIsVatRate) return false;

                return true;
            }
            catch (Exception ex)
            {
                var st = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Tries per-1000 pricing with a percentage discount, and with the discount as an amount
        /// only when the caller allows it. Quantities of 1 or more also need the single-unit check
        /// at price/1000.
        /// </summary>
        bool PU1000(bool DiscountRateUsableAsAmount)
        {
            try
            {
                bool locPU1000_QuntityXPriceWithDiscount = PU1000_QuntityXPriceWithDiscount();
                if (!locPU1000_QuntityXPriceWithDiscount)
                    if (DiscountRateUsableAsAmount)
                        locPU1000_QuntityXPriceWithDiscount = PU1000_QuntityXPriceWithDiscountRateAsAmount();
                if (!locPU1000_QuntityXPriceWithDiscount) return false;

                if (PosQuantity < 1) return true;

                //Einzelpreis und Menge vertauscht und ausgehend von einer PE 
                return PU1_QuntityXPriceWithDiscount(PosSinglePrice / 1000.0);
            }
            catch (Exception ex)
            {
                var st = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Both helpers return false unless gEnablePUTen is set, so this check does nothing without
        /// that flag; the unit check uses price/10.
        /// </summary>
        bool CheckAllPUs(bool DiscountRateUsableAsAmount)
        {
            try
            {
                //Für außergewöhnliche Fälle, kann zu false Alarmen führen
                bool locPU10PU100PU1000PU10000_QuantityXPriceWithDiscount = PU10PU100PU1000PU10000_QuantityXPriceWithDiscount();
                if(!locPU10PU100PU1000PU10000_QuantityXPriceWithDiscount)
                    if (DiscountRateUsableAsAmount)
                        locPU10PU100PU1000PU10000_QuantityXPriceWithDiscount = PU10PU100PU1000PU10000_QuantityXPriceWithDiscountRateAsAmount();
                if (!locPU10PU100PU1000PU10000_QuantityXPriceWithDiscount) return false;

                if (PosQuantity < 1) return true;

                return PU1_QuntityXPriceWithDiscount(PosSinglePrice / 10.0);
            }
            catch (Exception ex)
            {
                var st = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Tries divisors 1, 100 and 1000 on the quantity. For each, the discount is first read as
        /// a percentage, then, if allowed and above tolerance, as an amount subtracted from or
        /// added to the gross. With quantity 2, price 30, discount 4 and total 56, 60 less 4% gives
        /// 57.6, which fails, while 60 − 4 = 56 matches.
        /// </summary>
        bool ztCts0(bool DiscountRateUsableAsAmount)
        {
            try
            {
                double locPosSumme;
                double locPosRabatt;
                double locPosNetto;
                var locDivisors = new double[] { PosQuantity, PosQuantity / 100.0, PosQuantity / 1000.0 };
                for (int i = 0; i <= locDivisors.Length - 1; i++)
                {
                    double locDiv = locDivisors[i];
                    locPosSumme = locDiv * PosSinglePrice;
                    locPosRabatt = locPosSumme * PosDiscountRate / 100.0;
                    locPosNetto = locPosSumme - locPosRabatt;

                    // A nonzero rate must produce a discount above tolerance, so a negligible
                    // discount cannot count as a discounted match.
                    if (IsTotalNetAmount(locPosNetto) && (PosDiscountRate == 0.0 || GreaterZero(locPosRabatt))) return true;

                    if (DiscountRateUsableAsAmount && GreaterZero(PosDiscountRate))
                    {
                        //Menge = 1, Checking:
                        //( Wert && Stückpreis ) - Wert == Nachlass
                        //( Wert && Stückpreis ) * MwSt / 100 == Nachlass
                        //( Wert && Stückpreis ) / ((MwSt + 100) / 100)== Nachlass
                        //Wert * MwSt / 100 == Nachlass
                        //Wert / ( ( MwSt + 100 )/ 100) == Nachlass
                        //Wert - Stückpreis
                        //( Wert && Stückpreis) * MwSt / 100
                        //( Wert && Stückpreis) / ((MwSt + 100) / 100)
                        //Wert * MwSt / 100 
                        //Wert / ( ( MwSt + 100 )/ 100) 
                        if (locDiv == 1.0)
                        {
                            // Applies only where the effective quantity is exactly 1. The amount
                            // is rejected if it equals a tax rate, or lies within tolerance of the
                            // tax on the gross or on the total, or of either divided by 1 +
                            // rate/100. It is also rejected when one of those derived values
                            // matches the total or the gross.
                            if (IsVATRate(PosDiscountRate)) return false;
                            for (int j = 0; j <= ClientMwst.GetUpperBound(0); j++)
                                if (ClientMwst[j] != -1)
                                {
                                    locPosRabatt = locPosSumme * ClientMwst[j] / 100.0;
                                    if (!GreaterZero(PosDiscountRate - locPosRabatt) || IsTotalNetAmount(locPosRabatt)) return false;
                                    locPosRabatt = locPosSumme / (1 + (ClientMwst[j] / 100.0));
                                    if (!GreaterZero(PosDiscountRate - locPosRabatt) || IsTotalNetAmount(locPosRabatt)) return false;
                                    locPosRabatt = PosTotalNetAmount * ClientMwst[j] / 100.0;
                                    if (!GreaterZero(PosDiscountRate - locPosRabatt) || !GreaterZero(locPosSumme - locPosRabatt)) return false;
                                    locPosRabatt = PosTotalNetAmount / (1 + (ClientMwst[j] / 100.0));
                                    if (!GreaterZero(PosDiscountRate - locPosRabatt) || !GreaterZero(locPosSumme - locPosRabatt)) return false;
                                }
                        }

                        // Discount read as an amount taken off the gross.
                        locPosRabatt = locPosSumme - PosDiscountRate;
                        if (IsTotalNetAmount(locPosRabatt)) return true;

                        // Adding the amount is skipped when it equals the total exactly.
                        if (PosTotalNetAmount != PosDiscountRate)
                        {
                            locPosRabatt = locPosSumme + PosDiscountRate;
                            if (IsTotalNetAmount(locPosRabatt)) return true;
                        }
                    }

                }
                return false;
            }
            catch (Exception ex)
            {
                var st = ex.StackTrace;
                throw;
            }

        }

        /// <summary>
        /// Per-100 and per-1000 units with a percentage discount, using divisors quantity/100 and
        /// quantity/1000. Returns false at once when the discount value alone equals the total.
        /// </summary>
        bool PU100PU1000_QuntityXPriceWithDiscount()
        {
            try
            {
                if (IsTotalNetAmount(PosDiscountRate)) return false;
                bool locResult = false;

                //In Promill wird Anzahl/100 gerechnet Anzahl und Einheit im der Tabelle für Umrechnung angeben
                double locPosSumme;
                double locPosNetto;
                double locPosRabatt;
                var locDivisors = new double[] { PosQuantity, PosQuantity / 10.0 };
                for (int i = 0; i <= locDivisors.Length - 1; i++)
                {
                    double locDiv = locDivisors[i];
                    locPosSumme = (locDiv / 100.0) * PosSinglePrice;
                    locPosRabatt = locPosSumme * PosDiscountRate / 100.0;
                    locPosNetto = locPosSumme - locPosRabatt;

                    if (IsTotalNetAmount(locPosNetto) && (PosDiscountRate == 0.0 || GreaterZero(locPosRabatt))) return true;
                }
                return locResult;
            }
            catch (Exception ex)
            {
                var st = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Same units as PU100PU1000_QuntityXPriceWithDiscount, but the discount is an amount,
        /// tried subtracted and then added; it must be above tolerance.
        /// </summary>
        bool PU100PU1000_QuntityXPriceWithDiscountRateAsAmount()
        {
            try
            {
                if (IsTotalNetAmount(PosDiscountRate)) return false;
                if (!GreaterZero(PosDiscountRate)) return false;

                //In Promill wird Anzahl/100 gerechnet Anzahl und Einheit im der Tabelle für Umrechnung angeben
                double locPosSumme;
                double locPosRabatt;
                var locDivisors = new double[] { PosQuantity, PosQuantity / 10.0 };
                for (int i = 0; i <= locDivisors.Length - 1; i++)
                {
                    double locDiv = locDivisors[i];
                    locPosSumme = (locDiv / 100.0) * PosSinglePrice;
                    locPosRabatt = locPosSumme - PosDiscountRate;
                    if (IsTotalNetAmount(locPosRabatt)) return true;
                    locPosRabatt = locPosSumme + PosDiscountRate;
                    if (IsTotalNetAmount(locPosRabatt)) return true;
                }
                return false;
            }
            catch (Exception ex)
            {
                var st = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// A single per-1000 unit with a percentage discount. For example, quantity 2500, price 4
        /// and rate 0 give 10, which matches a total of 10.
        /// </summary>
        bool PU1000_QuntityXPriceWithDiscount()
        {
            try
            {
                //In Promill wird Anzahl/1000 gerechnet Anzahl und Einheit im der Tabelle für Umrechnung angeben
                double locPosSumme = (PosQuantity / 1000.0) * PosSinglePrice;
                double locPosNetto;
                double locPosRabatt = locPosSumme * PosDiscountRate / 100.0;
                locPosNetto = locPosSumme - locPosRabatt;

                if (IsTotalNetAmount(locPosNetto) && (PosDiscountRate == 0.0 || GreaterZero(locPosRabatt))) return true;

                return false;
            }
            catch (Exception ex)
            {
                var st = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Subtracting the amount is tried first; adding is refused when the amount itself equals
        /// the total.
        /// </summary>
        bool PU1000_QuntityXPriceWithDiscountRateAsAmount()
        {
            try
            {
                if (!GreaterZero(PosDiscountRate)) return false;

                //In Promill wird Anzahl/1000 gerechnet Anzahl und Einheit im der Tabelle für Umrechnung angeben
                double locPosSumme = (PosQuantity / 1000.0) * PosSinglePrice;
                double locPosRabatt = locPosSumme - PosDiscountRate;
                if (IsTotalNetAmount(locPosRabatt)) return true /*Nachlaß wird mit rabattiert*/;

                if (IsTotalNetAmount(PosDiscountRate)) return false;

                //Nachlaß wird mit rabattiert
                locPosRabatt = locPosSumme + PosDiscountRate;
                if (IsTotalNetAmount(locPosRabatt)) return true;

                return false;
            }
            catch (Exception ex)
            {
                var st = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// True when Value lies within tolerance of any active tax rate; with a tolerance of 0,
        /// only an exact match counts.
        /// </summary>
        bool IsVATRate(double Value)
        {
            try
            {
                double locUST;
                //client mwst
                for (int i = 0; i < ClientMwst.Count(); i++)
                {
                    if (ClientMwst[i] == -1) continue;
                    locUST = ClientMwst[i];
                    if (System.Math.Abs(Value - locUST) <= locArithmeticTolerance)
                    {
                        return true;
                    }
                }
                return false;
            }
            catch (Exception ex)
            {
                var st = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Rounds the absolute difference to RoundingDigits before comparing. With a tolerance of
        /// 0.01 and 3 digits, a difference of 0.0104 rounds to 0.010 and matches.
        /// </summary>
        bool IsTotalNetAmount(double Value)
        {
            return System.Math.Round(System.Math.Abs(PosTotalNetAmount - Value), RoundingDigits, MidpointRounding.AwayFromZero) <= locArithmeticTolerance;
        }

        /// <summary>
        /// Values within tolerance of zero are treated as zero.
        /// </summary>
        bool GreaterZero(double Value)
        {
            return System.Math.Abs(Value) > locArithmeticTolerance;
        }
        
        /// <summary>
        /// The discounted unit price must equal the total, or the total must be larger than it.
        /// Otherwise, the unit price minus the discount as an amount must equal the total. For
        /// example, unit 10 at rate 10 gives 9, and a total of 27 passes because 27 &gt; 9.
        /// </summary>
        bool PU1_QuntityXPriceWithDiscount(double PosEinzelNettobetrag)
        {
            try
            {
                double locNettobetrag = PosEinzelNettobetrag * (1 - (PosDiscountRate / 100.0));
                // Negative totals are made positive together with the candidate. This writes to
                // the shared PosTotalNetAmount, so later checks on the same row see the positive
                // total.
                if (PosTotalNetAmount < 0)
                {
                    PosTotalNetAmount = -PosTotalNetAmount;
                    locNettobetrag = -locNettobetrag;
                }
                if (IsTotalNetAmount(locNettobetrag) || PosTotalNetAmount > locNettobetrag) return true;

                locNettobetrag = PosEinzelNettobetrag - PosDiscountRate;
                return IsTotalNetAmount(locNettobetrag);
            }
            catch (Exception ex)
            {
                var st = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Divisors 10, 100, 1000 and 10000 with the discount as an amount; adding is skipped when
        /// the amount alone equals the total.
        /// </summary>
        bool PU10PU100PU1000PU10000_QuantityXPriceWithDiscountRateAsAmount()
        {
            try
            {
                if (!ContextGlobals.gEnablePUTen) return false;
                if (!GreaterZero(PosDiscountRate)) return false;

                double locSumme;
                double locPosRabatt;
                var locDivisors = new double[] { PosQuantity / 10.0, PosQuantity / 100.0, PosQuantity / 1000.0, PosQuantity / 10000.0 };
                for (int i = 0; i < locDivisors.Length; i++)
                {
                    locSumme = locDivisors[i] * PosSinglePrice;
                    locPosRabatt = locSumme - PosDiscountRate;
                    if (IsTotalNetAmount(locPosRabatt)) return true;

                    if (!IsTotalNetAmount(PosDiscountRate))
                    {
                        locPosRabatt = locSumme + PosDiscountRate;
                        if (IsTotalNetAmount(locPosRabatt)) return true;
                    }
                }
                return false;
            }
            catch (Exception ex)
            {
                var st = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Same four divisors with a percentage discount; returns false when gEnablePUTen is off.
        /// </summary>
        bool PU10PU100PU1000PU10000_QuantityXPriceWithDiscount()
        {
            try
            {
                if (!ContextGlobals.gEnablePUTen) return false;

                double locPosSumme;
                double locPosNetto;
                double locPosRabatt;
                var locDivisors = new double[] { PosQuantity / 10.0, PosQuantity / 100.0, PosQuantity / 1000.0, PosQuantity / 10000.0 };
                for (int i = 0; i < locDivisors.Length; i++)
                {
                    locPosSumme = locDivisors[i] * PosSinglePrice;
                    locPosRabatt = locPosSumme * PosDiscountRate / 100.0;
                    locPosNetto = locPosSumme - locPosRabatt;
                    if (IsTotalNetAmount(locPosNetto) && (PosDiscountRate == 0 || GreaterZero(locPosRabatt))) return true;
                }
                return false;
            }
            catch (Exception ex)
            {
                var st = ex.StackTrace;
                throw;
            }
        }
    }
}
