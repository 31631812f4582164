/*
 * Finds IBANs in recognized document text and returns them as recognition items. DoSearch runs a
 * fuzzy CAT regular expression of per-country formats over the text. Each corrected match is then
 * re-checked against the same pattern with the .NET engine and against its mod-97 check digits.
 * Only candidates passing both are kept, with the normalized IBAN as their value. For multi-part
 * documents the SuperDoc overload recurses into the children and stamps each item with its child
 * index as page.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using BRAROZO.X4D.CAT;
using BRAROZO.X4D.CAT.FreeText;
using BRAROZO.X4D.CAT.RegularExpressions;

using DContextEngine.Finders;
using DContextEngine;
using Zendelor.DCore.Interop;
using Char = System.Char;

namespace DContextEngine.SolutionSupport.Invoices
{
    public class IBANFinder
    {
        private bool ValidateIBANChecksum(string IBANCandidate, out string ResultCandidate)
        {
            // Spaces, dots, hyphens and slashes are removed first. The length bounds of 5 to 34
            // apply to the stripped string, and the minimum of 5 keeps the Substring calls below
            // in range.
            ResultCandidate = IBANCandidate.Replace(" ", "").Replace(".", "").Replace("-", "").Replace("/", "");
            if (ResultCandidate.Length < 5) return false;
            if (ResultCandidate.Length > 34) return false;

            // Umlauts are mapped to plain letters before the format checks.
            ResultCandidate = ResultCandidate.ToUpperInvariant().Replace("Ä", "A").Replace("Ö", "O").Replace("Ü", "U");
            string ibanCountry = ResultCandidate.Substring(0, 2);
            string ibanChecksum = ResultCandidate.Substring(2, 2);
            string ibanBban = ResultCandidate.Substring(4);

            ibanChecksum = ConvertTo.Numeric(ibanChecksum);
            if (!Matching.Numeric(ibanChecksum)) return false;

            if (!Matching.Alpha(ibanCountry)) return false;
            if (!Matching.Alnum(ibanBban)) return false;

            // This is the mod-97 rearrangement: BBAN, then country, then 00 in place of the check
            // digits. The check digits must equal 98 minus the remainder.
            string toBeChecked = ibanBban + ibanCountry + "00";
            string toBeCheckedCleaned = IBANCleaner(toBeChecked);

            // Any character that IBANCleaner did not turn into digits fails the candidate here.
            if (!toBeCheckedCleaned.All(Char.IsDigit)) return false;

            int checksumInt = 0;
            if (!int.TryParse(ibanChecksum, out checksumInt)) return false;
            if (98 - Modulo(toBeCheckedCleaned, 97) != checksumInt) return false;

            // The returned form has no separators and is upper case.
            ResultCandidate = ibanCountry + ibanChecksum + ibanBban;

            return true;
        }

        /// <summary>
        /// Replaces each letter A–Z by a value from 10 to 35; A (code 65) gives 65 − 64 + 9 = 10.
        /// Later letters never disturb the digits inserted for earlier ones, since only letters are
        /// replaced.
        /// </summary>
        private string IBANCleaner(string sIBAN)
        {
            for (int i = 65; i <= 90; i++)
            {
                int buchstabenwert = i - 64 + 9;
                string buchstabe = ((char)i).ToString();
                sIBAN = sIBAN.Replace(buchstabe, buchstabenwert.ToString());
            }

            return sIBAN;
        }

        /// <summary>
        /// Long division on a digit string, so numbers too long for int still work. Digits are
        /// appended to the running remainder until it reaches the divisor. For 12345 mod 97: 123
        /// leaves 26, 264 leaves 70, 705 leaves 26, so the result is 26.
        /// </summary>
        private int Modulo(string sModulus, int iTeiler)
        {
            int i, j, iGanzzahl, iRest, iErstesZiffer;
            string sRest = "";
            string sErgebnis = "";

            i = 0;
            j = 0;

            while (j <= sModulus.Length - 1)
            {
                iErstesZiffer = int.Parse(sRest + sModulus.Substring(i, j - i + 1));

                if (iErstesZiffer >= iTeiler)
                {
                    iGanzzahl = iErstesZiffer / iTeiler;
                    iRest = iErstesZiffer - (iGanzzahl * iTeiler);
                    sRest = iRest.ToString();
                    sErgebnis = sErgebnis + iGanzzahl.ToString();
                    i = j + 1;
                    j = i;
                }
                else
                {
                    if (sErgebnis != "")
                    {
                        sErgebnis = sErgebnis + "0";
                    }
                    j += 1;
                }
            }
            // Digits left over after the last division are appended to the remainder.
            if (i <= sModulus.Length)
            {
                sRest = sRest + sModulus.Substring(i);
            }

            return int.Parse(sRest);
        }

        /// <summary>
        /// Built on the first search and reused by later calls on this instance.
        /// </summary>
        private Options ReOptions = null;
        public bool ValidateIBAN(string Candidate, out string FormattedIBAN)
        {
            // Separators are stripped, and FormattedIBAN stays null when the format check fails.
            Candidate = System.Text.RegularExpressions.Regex.Replace(Candidate, @"[-. ]", "");
            FormattedIBAN = null;
            if (!System.Text.RegularExpressions.Regex.Match(Candidate, ReAllCountries).Success) return false;
            if (!ValidateIBANChecksum(Candidate, out FormattedIBAN)) return false;

            return true;
        }

        string ReAllCountries = @"AL\d{10}[0-9A-Z]{16}|AD\d{10}[0-9A-Z]{12}|AT\d{18}|BH\d{2}[A-Z]{4}[0-9A-Z]{14}|BE\d{14}|BA\d{18}|BG\d{2}[A-Z]{4}\d{6}[0-9A-Z]{8}|HR\d{19}|CY\d{10}[0-9A-Z]{16}|CZ\d{22}|DK\d{16}|FO\d{16}|GL\d{16}|DO\d{2}[0-9A-Z]{4}\d{20}|EE\d{18}|FI\d{16}|FR\d{12}[0-9A-Z]{11}\d{2}|GE\d{2}[A-Z]{2}\d{16}|DE\d{20}|GI\d{2}[A-Z]{4}[0-9A-Z]{15}|GR\d{9}[0-9A-Z]{16}|HU\d{26}|IS\d{24}|IE\d{2}[A-Z]{4}\d{14}|IL\d{21}|IT\d{2}[A-Z]\d{10}[0-9A-Z]{12}|[A-Z]{2}\d{5}[0-9A-Z]{13}|KW\d{2}[A-Z]{4}[0-9A-Z]{22}|LV\d{2}[A-Z]{4}[0-9A-Z]{13}|LB\d{6}[0-9A-Z]{20}|LI\d{7}[0-9A-Z]{12}|LT\d{18}|LU\d{5}[0-9A-Z]{13}|MK\d{5}[0-9A-Z]{10}\d{2}|MT\d{2}[A-Z]{4}\d{5}[0-9A-Z]{18}|MR13\d{23}|MU\d{2}[A-Z]{4}\d{19}[A-Z]{3}|MC\d{12}[0-9A-Z]{11}\d{2}|ME\d{20}|NL\d{2}[A-Z]{4}\d{10}|NO\d{13}|PL\d{26}|PT\d{23}|RO\d{2}[A-Z]{4}[0-9A-Z]{16}|SM\d{2}[A-Z]\d{10}[0-9A-Z]{12}|SA\d{4}[0-9A-Z]{18}|RS\d{20}|SK\d{22}|SI\d{17}|ES\d{22}|SE\d{22}|CH\d{7}[0-9A-Z]{12}|TN59\d{20}|TR\d{7}[0-9A-Z]{17}|AE\d{21}|GB\d{2}[A-Z]{4}\d{14}";
        /// <summary>
        /// Level 0 is searched directly. Otherwise each child is searched recursively and its
        /// items' Page is set afterwards, so the index at this level overwrites any page set
        /// deeper.
        /// </summary>
        public List<IRecoItem> DoSearch(SuperDoc SuperDoc)
        {
            var retList = new List<IRecoItem>();

            if (SuperDoc.Level == 0)
            {
                FreeText ft = Externals.FreeText.FromSD(SuperDoc, ContextGlobals.gClassifierPrefix);
                retList = DoSearch(ft);
                ft.Dispose();
                return retList;
            }

            for (int i = 0; i < SuperDoc.Children.Count; i++)
            {
                var foundElements = DoSearch(SuperDoc.Children[i]);
                for (int i2 = 0; i2 < foundElements.Count; i2++)
                    ((RecoItemClass)foundElements[i2]).Page = i;
                retList.AddRange(foundElements);
            }

            return retList;
        }

        public List<IRecoItem> DoSearch(FreeText Ft)
        {
            var retList = new List<IRecoItem>();

            var regex = RegBase.CATRegEx;
            if (ReOptions == null)
            {
                ReOptions = new Options();
                ReOptions.MultiLine = true;
                ReOptions.SingleLine = false;
                // Allows one deviation per match; ignoring spaces, dots and hyphens in the input
                // lets grouped IBANs match.
                ReOptions.MaxDeviation.Total = 1;
                ReOptions.IgnoreInputWhitespace = true;
                ReOptions.IgnorePatternWhitespace = true;
                ReOptions.IgnoreCase = true;
                ReOptions.PreferDistOverLength = true;
                ReOptions.WithinLine = true;
                ReOptions.WithinPage = true;
                ReOptions.MaxGapSize = 100;
                ReOptions.ExplicitCapture = true;
                ReOptions.Replacements.AddStandard = true;
                ReOptions.Replacements.ReplacementClasses.Add("D0O");
                ReOptions.IgnoreInputCharacters = " .-";
            }

            var matches = regex.Matches(Ft,  ReAllCountries, ReOptions);
            foreach (Match match in matches)
            {
                string replacementCandidate = null;
                // The corrected text is what gets validated, while match.Value is kept as the
                // item's source text.
                string candidate = match.Correction;

                if (!System.Text.RegularExpressions.Regex.Match(candidate, ReAllCountries).Success) continue;
                if (!ValidateIBANChecksum(candidate, out replacementCandidate)) continue;

                IRecoItem newIRecoItem = new RecoItemClass(
                    replacementCandidate, replacementCandidate,
                    match.Value, match.PageIndex, match.LocalLineIndex,-1,
                    match.StartsAtSegment, match.EndsAtSegment, match.BoundingBox, 0,
                    match.Deviation);

                retList.Add(newIRecoItem);
            }

            return retList;
        }
    }
}
