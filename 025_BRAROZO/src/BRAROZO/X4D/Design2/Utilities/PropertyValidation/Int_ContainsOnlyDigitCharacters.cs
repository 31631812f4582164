/*
 * WPF validation rule that accepts a bound value only when its text is non-empty and made of
 * digits, optionally after one leading minus sign. It returns ValidationResult objects whose error
 * content comes from ErrorMessages, and any exception during the check is traced and reported as a
 * generic validation error.
 */
using BRAROZO.X4D.Design2.Utilities.Constants;
using System;
using System.Diagnostics;
using System.Globalization;
using System.Linq;
using System.Windows.Controls;
using static BRAROZO.X4D.Design2.Utilities.Constants.ErrorMessages;

namespace BRAROZO.X4D.Design2.Utilities.PropertyValidation
{
    #region validation classes

    /// <summary>
    /// Checks whether the input can be converted to an integer, i.e. contains no other characters than -, 0-9
    /// </summary>
    public class Int_ContainsOnlyDigitCharacters : ValidationRule
    {
        /// <summary>
        /// Writes one tagged line to the trace listeners; the catch in Validate is its only caller.
        /// </summary>
        private static void safeTrace(string source, string message)
        {
            Trace.WriteLine("----- BRAROZO.X4D.Design2.Utilities.PropertyValidation::Int_ContainsOnlyDigitCharacters: " + source + ": " + message + Environment.NewLine);
        }

        /// <summary>
        /// Validates input for valid integer values.
        /// </summary>
        /// <param name="value">Object to be validated.</param>
        /// <param name="cultureInfo">Culture information of system</param>
        /// <returns></returns>
        public override ValidationResult Validate(object value, CultureInfo cultureInfo)
        {
            // A null value is treated as empty text, so it fails with Int_IsEmpty instead of
            // throwing.
            string theText = (value ?? string.Empty).ToString();
            bool nonDigitIsPresent;
            int countNonDigit;
            var result = new ValidationResult(true, null);
            try
            {
                if (theText.Length > 0)
                {
                    nonDigitIsPresent = theText.Any(ch => !Char.IsDigit(ch));
                    countNonDigit = 0;
                    for (var index = 0; index < theText.Length; index++)
                    {
                        if (!Char.IsDigit(theText[index])) { countNonDigit++; }
                    }

                    // Char.IsDigit also accepts Unicode decimal digits from other scripts. A
                    // single non-digit is allowed only as a leading minus: "-42" passes, "4-2"
                    // fails here, and "--4" or " 42 " fails in the branch below because each has
                    // two non-digits.
                    if (nonDigitIsPresent && countNonDigit == 1)
                    {
                        // no check for isDigit and startswith since it will always be false
                        if (!theText.StartsWith("-"))
                        {
                            result = new ValidationResult(false, Int_ContainsNonDigitCharacters);
                        }
                    }
                    else if (nonDigitIsPresent && countNonDigit > 1)
                    {
                        result = new ValidationResult(false, Int_ContainsNonDigitCharacters);
                    }
                }
                else
                {
                    result = new ValidationResult(false, ErrorMessages.Int_IsEmpty);
                }


            }
            catch(Exception ex)
            {
                // The exception is traced with its full text, and the caller gets
                // ErrorDuringValidation instead of the exception.
                safeTrace("Validate(object value, CultureInfo cultureInfo)", "exception occurs" + Environment.NewLine + ex.ToString());

                return new ValidationResult(false, ErrorMessages.ErrorDuringValidation);
            }

            return result;
        }
    }

    #endregion

}
