/*
 * Chooses the document date among date candidates and writes it into the DocumentDate output
 * field, with the other candidates as alternatives. GenerateDate first checks the field weight
 * budget. It then drops candidates that lie on other pages than the first, too far down, or after
 * the scan date, sorts the rest with CompDate and takes the first. FormatCustomDate parses a date
 * by a given day, month and year order and falls back to the standard formatting when the text
 * does not fit.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;
using System.Globalization;

using Zendelor.DCore.Interop;
using Zendelor.DRID.Interop;
using DContextEngine.Finders;
using DContextEngine;

namespace DContextEngine.Finders
{
    class DateFinder
    {
        public static void GenerateDate(SuperDoc SuperDoc, CFreeText CFt, RID Result, CDictionary<string, int> MonthMapping)
        {
            try
            {

                // When field weights are in use and this search would exceed the maximum, the date
                // field is cleared and set to the marker text, and the method returns without
                // charging any weight.
                if (FieldWeights.AreUsed)
                {
                    if (SuperDoc.GetFieldWeights() + FieldWeights.ComplexFinder > FieldWeights.Max)
                    {
                        modDebug.log_debug("GenerateDate", "Can't execute date search. Remaining field weight is " + (FieldWeights.Max - SuperDoc.GetFieldWeights()).ToString() + ", needed: " + FieldWeights.ComplexFinder);
                        IField IDateField = (IField)modBase.GetOutputRegion(Result, ContextBase.gFieldMapping.DocumentDate);
                        IDateField.Clear();
                        IDateField.Value.Text = "#L#";
                        return;
                    }

                }

                // The depth limit for candidates scales with the horizontal resolution: at 300 it
                // comes to about 1600, the same as the default used when no resolution is known.
                int MaxDateTop = 1600;
                double ResolutionX = CFt.Pages[0].ResolutionX;
                if (ResolutionX > 0) MaxDateTop = (int)(5.333333333333333 * ResolutionX);
                string Buffer;

                Dates DateCands = new Dates(CFt, Result, MonthMapping);
                // The scan date must be set before the loop, which compares candidates against it.
                ContextGlobals.InitializeScanDate(SuperDoc);

                // Walking backwards keeps indices valid while RemoveAt shifts later items. A
                // candidate value that cannot be converted to a date makes Convert.ToDateTime
                // throw, and the catch below rethrows it.
                for (Int32 i = DateCands.Count - 1; i >= 0; i--)
                {
                    if (DateCands[i].Page != 0)
                    {
                        DateCands.RemoveAt(i);
                    }
                    else
                        if (DateCands[i].Top > MaxDateTop)
                        {
                            DateCands.RemoveAt(i);
                        }
                        else
                            if (Convert.ToDateTime(DateCands[i].Value, CultureInfo.InvariantCulture) > ContextGlobals.g_ScanDate)
                                DateCands.RemoveAt(i);
                }

                if (DateCands.Count != 0)
                {
                    // After the sort, the first candidate is the chosen date; its box and a sheet
                    // reference of 0, 0 are written with it.
                    CompDate v = new CompDate();
                    DateCands.Sort(v);

                    IField IDateField = (IField)modBase.GetOutputRegion(Result, ContextBase.gFieldMapping.DocumentDate);
                    IDateField.Value.Text = DateCands[0].Value;
                    IDateField.Value.BoundingBox.Top = DateCands[0].Top;
                    IDateField.Value.BoundingBox.Bottom = DateCands[0].Bottom;
                    IDateField.Value.BoundingBox.Left = DateCands[0].Left;
                    IDateField.Value.BoundingBox.Right = DateCands[0].Right;
                    IDateField.SetSheetRef(0, 0);

                    // All candidates, the chosen one included, are added as alternatives, skipping
                    // a value only when it equals the one just before it. Example: A, A, B gives
                    // alternatives A and B, while A, B, A gives all three.
                    if (DateCands.Count > 1)
                    {
                        Buffer = "";
                        for (int i2 = 0; i2 <= DateCands.Count - 1; i2++)
                        {
                            if (Buffer != DateCands[i2].Value)
                            {
                                IValue Alternative = IDateField.Alternatives.Create(-1);
                                Alternative.Text = DateCands[i2].Value;
                                Alternative.BoundingBox.Top = DateCands[i2].Top;
                                Alternative.BoundingBox.Bottom = DateCands[i2].Bottom;
                                Alternative.BoundingBox.Left = DateCands[i2].Left;
                                Alternative.BoundingBox.Right = DateCands[i2].Right;
                                Alternative.SetSheetRef(0, 0);
                                Buffer = DateCands[i2].Value;
                            }
                        }
                    }
                }

                // Weight is charged whenever the search ran, even when no candidate remained.
                if (FieldWeights.AreUsed)
                {
                    SuperDoc.AddFieldWeight(FieldWeights.ComplexFinder);
                    modDebug.log_debug("GenerateDate", "Field weight increased to: " + SuperDoc.GetFieldWeights().ToString());
                }

            }
            catch (Exception ex)
            {
                String st = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// FormatCustomDate falls back to this whenever its own parse fails or gives an implausible
        /// date.
        /// </summary>
        private static String FormatStandardDate(String DateCand)
        {
            return RegBase.FormatDateFieldEx(Trim.Date(DateCand));
        }

        /// <summary>
        /// DateOrder's first three characters must each be D, M or Y and set the group order;
        /// Delimiters is placed unescaped inside a character class between the groups. Example: DMY
        /// with ./ builds Day[./]Month[./]Year, so 05.11.24 reads day 5, month 11 and year 24.
        /// </summary>
        private static String FormatCustomDate(String DateCand, String DateOrder, String Delimiters, int CalendarShift)
        {
            String sDay = @"(?<Day>([0-9]{1,2}))";
            String sMonth = @"(?<Month>([0-9]{1,2}))";
            String sYear = @"(?<Year>([0-9]{4}|[0-9]{2}))";

            Dictionary<char, String> regset = new Dictionary<char, string>();
            regset['D'] = sDay;
            regset['M'] = sMonth;
            regset['Y'] = sYear;
            String myRex = regset[DateOrder[0]] + "[" + Delimiters + "]" + regset[DateOrder[1]] + "[" + Delimiters + "]" + regset[DateOrder[2]];

            Regex myRegex = RegBase.Expression(myRex);
            Match mt = myRegex.Match(DateCand);
            if (!mt.Success) return FormatStandardDate(DateCand);
            Int16 Day = Convert.ToInt16(mt.Groups["Day"].Value);
            Int16 Month = Convert.ToInt16(mt.Groups["Month"].Value);
            Int16 Year = Convert.ToInt16(mt.Groups["Year"].Value);
            // A month above 12 means the text does not fit this order, so the standard formatting
            // is used instead.
            if (Month > 12) return FormatStandardDate(DateCand); // month first not plausible
            // CalendarShift is added before the century is chosen.
            Year += (Int16)CalendarShift;
            // A two-digit year goes to the current century unless that puts it more than one year
            // ahead, in which case it goes to the previous one. Example: when the current year
            // ends in 30, 31 stays in this century and 32 moves back.
            if (Year < 100)
            {
                int age = DateTime.Now.Year / 100;
                int date = Year + age * 100;
                if (date - DateTime.Now.Year > 1) age--;
                Year = (Int16)(age * 100 + Year);
            }
            // Days beyond the month's length fall back to the standard formatting; 29 February
            // passes only when the year is divisible by 4 and not by 100.
            switch (Month)
            {
                case 1:
                case 3:
                case 5:
                case 7:
                case 8:
                case 10:
                case 12:
                    if (Day > 31) return FormatStandardDate(DateCand);
                    break;
                case 4:
                case 6:
                case 9:
                case 11:
                    if (Day > 30) return FormatStandardDate(DateCand);
                    break;
                case 2:
                    if (Day > 29) return FormatStandardDate(DateCand);
                    if (Day == 29)
                    {
                        if (Year % 4 != 0) return FormatStandardDate(DateCand);
                        if (Year % 100 == 0) return FormatStandardDate(DateCand);
                    }
                    break;
            } // switch
            // The four-digit year, two-digit month and two-digit day are joined by hyphens, so a
            // one-digit day or month gets a leading zero.
            return Year.ToString("0000") + "-" + Month.ToString("00") + "-" + Day.ToString("00");
        }

        /// <summary>
        /// Only reinitializes the date expressions in RegBase.
        /// </summary>
        public static void ExtractDateFieldsFromSheet(Dates fields, int SheetNum)
        {
            RegBase.ReInitializeDateRE();
        }
    }
}
