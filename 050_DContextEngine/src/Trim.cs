/*
 * Text clean-up helpers for recognised values. Amount and Quantity strip surrounding noise and
 * keep a repaired form only when the matching check accepts it. Characters maps look-alike letters
 * to digits and is used by Amount and by CEnhancedText when locating an amount. Date inserts
 * missing spaces and separators, and Value trims per-parameter characters from the ends.
 */
using System;

namespace DContextEngine
{
    internal static class Trim
    {
        /// <summary>
        /// Replacements run in order over the whole string, including inside words, so it suits
        /// only text expected to be numeric. Example: "lO" becomes "10" and "Sz" becomes "52";
        /// apostrophes are removed.
        /// </summary>
        internal static string Characters(string value)
        {
            value = value.Replace("ü", "0")
                         .Replace("Ü", "0")
                         .Replace('D', '0')
                         .Replace('C', '0')
                         .Replace('Q', '0')
                         .Replace("o", "0")
                         .Replace("O", "0")
                         .Replace("ö", "0")
                         .Replace("Ö", "0")
                         .Replace("()", "0")
                         .Replace("i", "1")
                         .Replace('I', '1')
                         .Replace("l", "1")
                         .Replace('t', '1')
                         .Replace('!', '1')
                         .Replace("'", "")
                         .Replace('Z', '2')
                         .Replace('z', '2')
                         .Replace('H', '4')
                         .Replace('A', '4')
                         .Replace('S', '5')
                         .Replace('s', '5')
                         .Replace('G', '6')
                         .Replace('B', '8')
                         .Replace('g', '9')
                         .Replace('q', '9');
            return value;
        }

        /// <summary>
        /// res starts as the input and is replaced only by the trimmed text or by a form that
        /// Matching.Amount accepts. If trimming leaves nothing, the input is returned unchanged.
        /// silent suppresses the debug log.
        /// </summary>
        internal static string Amount(string v, bool silent = false)
        {
            //Just try some simple things

            string res = v;
            int startpos;
            int endpos;
            string replacement;
            // Example: "12,50 EUR" becomes "12,50 eur", then loses "eur" and the trailing space,
            // giving "12,50"; "12,50€" loses the euro sign.
            string v2 = v.ToLower().Trim().TrimEnd(new char[] { '€', '£', '$', '¥' }).Trim(new char[] { '#', '*', '§', '&', ':', ';', '%', '\'', '"', '|' });
            if (v2.EndsWith("euro"))
                v2 = v2.Substring(0, v2.Length-4);
            if (v2.EndsWith("eur"))
                v2 = v2.Substring(0, v2.Length-3);
            v2 = v2.Trim();
            if (v2.Length == 0)
                return res;

            //Trim left&right from letters and '
            if (string.Compare(v, v2, StringComparison.CurrentCulture) != 0)
                res = v2;
            // Later steps work on the digit-mapped text, but it reaches res only when an amount
            // check passes.
            v2 = Characters(v2);
            if (Matching.Amount(v2))
                res = v2;


            //Try to cut the last &left signs from numbers
            replacement = @"(([@*]*\*)|([*]*))([-\+]?[0-9"+ RegBase.RejectCharRE + @",.]{4,15}[-\+]?)(\*+[" + RegBase.RejectCharRE + "*]*)?";
            // Group 4 is the signed run of 4 to 15 digits, commas, dots or reject characters,
            // without the surrounding asterisks.
            if (RegBase.GetSubfieldByRE(replacement, 4, true, ref v2, out endpos, out startpos))
            {
                v2 = ConvertTo.Substring(v2, endpos - 1, startpos);
            }

            //Nevertheless the reject character can be part of the value, so replace by .
            replacement = @"([-\+]?[0-9]{1,3}([,\.]?[0-9]{3})*" + RegBase.RejectCharRE + @"[0-9]{2}[-\+]?)";
            if (Matching.ValueByRE(replacement, false, v2))
            {
                // The character three from the end is treated as a decimal separator read as
                // reject and becomes a dot. Example: "12", reject, "50" gives "12.50".
                int endsign = v2.Length;
                v2 = v2.Substring(0, endsign - 3) + "." + v2.Substring(v2.Length - 2);
            }
            
            //test again
            if (Matching.Amount(v2))
            {
                if (v2 != v && !silent)
                {
                    modDebug.log_debug2("TrimAmount", "'" + v + "' -> '" + v2 + "'");
                }
                res = v2;
            }

            return res;
        }

        /// <summary>
        /// Unlike Amount, commas and dots are trimmed from the ends too. With trimOnly, which
        /// GetPage uses, letters are not mapped to digits.
        /// </summary>
        internal static string Quantity(string v, bool silent, bool trimOnly)
        {
            try
            {
                string v2;
                string result = v;
                v2 = v.ToLower();
                v2 = v2.Trim();
                v2 = v2.Trim(new char[] { '#', '*', '§', '&', ':', ';', ',', '.', '\'', '"', '%', '|' });
                v2 = v2.Trim();
                if (v2.Length == 0)
                    return result;

                //Trim left&right from letters and '
                if (string.Compare(v, v2, StringComparison.CurrentCulture) != 0)
                    result = v2;
                // Only lower-case look-alikes are mapped, because the text was lower-cased above.
                if (!trimOnly)
                {
                    v2 = v2.Replace("ü", "0").Replace("o", "0").Replace("ö", "0")
                            .Replace("i", "1").Replace("l", "1")
                            .Replace("()", "0").Replace("'", "");
                }
                if (Matching.Quantity(v2))
                {
                    if (v2 != v && !silent)
                    {
                        modDebug.log_debug2("TrimQuantity", "'" + v + "' -> '" + v2 + "'");
                    }
                    result = v2;
                }

                return result;
            }
            catch (Exception exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Empty input, or input consisting only of the stripped leading separators, returns an
        /// empty string rather than the input.
        /// </summary>
        internal static string Date(string v)
        {
            try
            {
                string pretrimmed;
                string result = v;
                if (v.Length == 0)
                    return "";
                    
                //First remove the bad characters at the beginning of the date
                pretrimmed = v.Replace("ü", "0").Replace("Ü", "0")
                            .Replace("O", "0").Replace("o", "0");
                // At most one each of a leading ':', '.' and '/' is removed, in that order.
                if (pretrimmed[0] == ':')
                    pretrimmed = pretrimmed.Remove(0, 1);
                if (pretrimmed.Length == 0)
                    return "";
                if (pretrimmed[0] == '.')
                    pretrimmed = pretrimmed.Remove(0, 1);
                if (pretrimmed.Length == 0)
                    return "";
                if (pretrimmed[0] == '/')
                    pretrimmed = pretrimmed.Remove(0, 1);
                if (pretrimmed.Length == 0)
                    return "";

                //Add missing space (Digit / Character and reverse)
                if (Matching.Digit(ConvertTo.Right(pretrimmed, 2)) && Matching.Alpha(ConvertTo.Right(pretrimmed, 3)[0]))
                {
                    // A space is inserted between a trailing run of two, or else four, digits and
                    // the letter before it; the next step does the same at the start of the text.
                    pretrimmed = pretrimmed.Substring(0, pretrimmed.Length - 2) + " " + ConvertTo.Right(pretrimmed, 2); ;
                }
                else
                    if (Matching.Digit(ConvertTo.Right(pretrimmed, 4)) && Matching.Alpha(ConvertTo.Right(pretrimmed, 5)[0]))
                    {
                        pretrimmed = pretrimmed.Substring(0, pretrimmed.Length - 4) + " " + ConvertTo.Right(pretrimmed, 4); ;
                    }

                //Add missing space (Character / Digit and reverse)
                if (Matching.Digit(pretrimmed[0]) && Matching.Alpha(ConvertTo.Substring(pretrimmed, 1, 1)))
                {
                    pretrimmed = pretrimmed[0].ToString() + " " + ConvertTo.Right(pretrimmed, pretrimmed.Length - 1);
                }
                else
                    if (Matching.Digit(ConvertTo.Substring(pretrimmed, 0, 2)) && Matching.Alpha(ConvertTo.Substring(pretrimmed, 2, 1)))
                    {
                        pretrimmed = ConvertTo.Substring(pretrimmed, 0, 2) + " " + ConvertTo.Right(pretrimmed, pretrimmed.Length - 2);
                    }

                //Try to add slashes
                pretrimmed = RegBase.FormatDateFieldEx(pretrimmed);

                // The reformatted text replaces the input only when the region check returns a
                // negative value; otherwise the original comes back.
                if (Externals.CheckRegionBuiltins(Zendelor.DCID.Interop.ERegionType.COREGION_DATE, pretrimmed) < 0)
                {
                    if (pretrimmed != v)
                        modDebug.log_debug2("TrimDate", "'" + v + "' -> '" + pretrimmed + "'");
                    result = pretrimmed;
                }


                return result;
            }
            catch (Exception exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Returns true and changes value only when trimming removed something and left text
        /// behind; the result is then also stripped of whitespace. Otherwise value stays as it was.
        /// </summary>
        internal static bool Value(CMatchParams MatchParams, ref string value)
        {
            try
            {
                string strValue;
                int i;
                bool res = false;

                strValue = value;
                if (MatchParams.bTrimLeft)
                {
                    // The loop runs at most once per original character, so text made only of trim
                    // characters is emptied and then left unchanged.
                    for (i = strValue.Length; i >= 1; i--)
                    {
                        if (MatchParams.TrimChars.Contains(strValue[0].ToString()))
                            strValue = strValue.Remove(0, 1);
                        else
                            break;
                    }
                }
                if (MatchParams.bTrimRight)
                {
                    // The right trim stops at index 1, so the first character is never removed
                    // here. Example with "*": "*12*" gives "12*" from the left and then "12".
                    for (i = strValue.Length - 1; i >= 1; i += -1)
                    {
                        if (MatchParams.TrimChars.Contains(strValue[i].ToString()))
                            strValue = strValue.Substring(0, i);
                        else
                            break;
                    }
                }
                if (strValue != value && strValue.Length > 0)
                {
                    value = strValue.Trim();
                    res = true;
                }
                return res;
            }
            catch (Exception exception)
            {
                throw;
            }
        }
    }
}
