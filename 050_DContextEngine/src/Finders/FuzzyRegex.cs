/*
 * Extends Regex so that Match first tries the strict pattern and, when that fails, searches the
 * input fuzzily with the CAT regular expression engine. A fuzzy hit is accepted when its deviation
 * is small or when its strict re-match is long relative to the deviation; otherwise the failed
 * strict match is returned.
 */
using System;
using System.Linq;
using System.Text.RegularExpressions;

using CATFreeText = BRAROZO.X4D.CAT.FreeText;
using CATSearch = BRAROZO.X4D.CAT.Search;
using CATDatabase = BRAROZO.X4D.CAT.Database;
using CATRegularExpressions = BRAROZO.X4D.CAT.RegularExpressions;
using CATInternal = BRAROZO.X4D.CAT.Internal;



namespace DContextEngine.Finders
{
    class FuzzyRegex : Regex
    {
        /// <summary>
        /// Created on the first fuzzy attempt of any instance and then shared. Its IgnoreCase
        /// setting comes from that first instance, and it allows up to 999 deviations.
        /// </summary>
        static CATRegularExpressions.Options FuzzyRegExpOptions = null;


        public FuzzyRegex(string pattern, RegexOptions options)
            : base( pattern, options) { }

        public new Match Match(string input)
        {
            Match strictMatch = base.Match(input);
            if (strictMatch.Success) return strictMatch;
            if (FuzzyRegExpOptions == null)
            {
                FuzzyRegExpOptions = new CATRegularExpressions.Options();
                FuzzyRegExpOptions.MaxDeviation.Total = 999;
                FuzzyRegExpOptions.IgnoreCase = (Options & RegexOptions.IgnoreCase) == RegexOptions.IgnoreCase;
            }
            CATRegularExpressions.Regex myFuzzyRegex = new CATRegularExpressions.Regex();
            BRAROZO.X4D.CAT.FreeText.FreeText ft = new BRAROZO.X4D.CAT.FreeText.FreeText();
            ft.InitWithString(input);
            // Wrapping the pattern as (.*)(pattern)(.*) makes group 2 the fuzzy hit itself; no
            // match, or fewer than four groups, returns the strict result.
            CATRegularExpressions.MatchCollection mt = myFuzzyRegex.Matches(ft, @"(.*)(" + pattern + @")(.*)", FuzzyRegExpOptions);
            if (mt.Count == 0)
            {
                ft.Dispose();
                return strictMatch;
            }
            CATRegularExpressions.Match myMatch = mt[0];

            if (myMatch.Value == null) { ft.Dispose(); return strictMatch; }

            if (myMatch.Groups.Count < 4) { ft.Dispose(); return strictMatch; }

            string Found = myMatch.Groups[2].Value;

            // A deviation below 2 is accepted directly: where the strict regex fails on the found
            // text, the match is the found text itself.
            bool veryAccurate = myMatch.Groups[2].Deviation < 2;

            Match tmpMatch = base.Match(Found);

            if (veryAccurate) { ft.Dispose(); return tmpMatch.Success ? tmpMatch : Regex.Match(Found, Regex.Escape(Found)); }

            // Otherwise the strict pattern must match the found text, and that match's length
            // divided by the overall deviation must exceed 5: 12 characters with deviation 2 give
            // 6 and are accepted.
            if(tmpMatch.Success) veryAccurate = tmpMatch.Length / myMatch.Deviation > 5;
            ft.Dispose();

            if (veryAccurate) return tmpMatch;

            return strictMatch;
        }
    }
}
