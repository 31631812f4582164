/*
 * A WPF validation rule that fails empty or null input, and any text containing a character other
 * than a letter, a digit or an underscore.
 */
using System;
using System.Globalization;
using System.Linq;
using System.Windows.Controls;

using BRAROZO.X4D.Design2.Utilities.Constants;

namespace BRAROZO.X4D.Design2.Utilities.PropertyValidation
{
    public class String_ContainsNoSpecialChars : ValidationRule
    {
        private static void safeTrace(string source, string message)
        {
            System.Diagnostics.Trace.WriteLine("----- BRAROZO.X4D.Design2.Utilities.PropertyValidation::String_ContainsNoSpecialChars: " + source + ": " + message + System.Environment.NewLine);
        }

        public override ValidationResult Validate(object value, CultureInfo cultureInfo)
        {
            string valueAsString = (value ?? string.Empty).ToString();
            ValidationResult validationResult = new ValidationResult(true, null);
            try
            {
                if (valueAsString.Length > 0)
                {
                    // check whether a special char is used:
                    if (valueAsString.Any(ch => !Char.IsLetterOrDigit(ch) && ch != '_'))
                    {
                        // Char.IsLetterOrDigit is Unicode-based, so letters like 'ä' pass as well,
                        // while "a-b" or "a b" fail at the '-' or the space. Any stops at the
                        // first such character.
                        validationResult = new ValidationResult(false, ErrorMessages.String_ContainsSpecialChars);
                    }
                }
                else
                {
                    // Empty text fails here with String_IsEmpty, so this rule on its own also
                    // enforces a non-empty value.
                    validationResult = new ValidationResult(false, ErrorMessages.String_IsEmpty);
                }
            }
            catch (Exception exc)
            {
                String_ContainsNoSpecialChars.safeTrace("Validate(object value, CultureInfo cultureInfo)", "exception occurs\r\n" + exc.ToString());
                return new ValidationResult(false, ErrorMessages.ErrorDuringValidation);
            }
            return validationResult;
        }
    }
}
