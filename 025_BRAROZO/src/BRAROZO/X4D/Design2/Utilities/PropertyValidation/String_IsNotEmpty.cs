/*
 * A WPF validation rule that fails only when the input's text is empty, reporting String_IsEmpty.
 */
using System;
using System.Globalization;
using System.Windows.Controls;

using BRAROZO.X4D.Design2.Utilities.Constants;

namespace BRAROZO.X4D.Design2.Utilities.PropertyValidation
{
    public class String_IsNotEmpty : ValidationRule
    {
        private static void safeTrace(string source, string message)
        {
            System.Diagnostics.Trace.WriteLine("----- BRAROZO.X4D.Design2.Utilities.PropertyValidation::String_IsNotEmpty: " + source + ": " + message + System.Environment.NewLine);
        }

        public override ValidationResult Validate(object value, CultureInfo cultureInfo)
        {
            // Null counts as empty, but whitespace such as " " has length 1 and passes.
            string valueAsString = (value ?? string.Empty).ToString();
            ValidationResult validationResult = new ValidationResult(true, null);
            try
            {
                if (valueAsString.Length <= 0)
                {
                    validationResult = new ValidationResult(false, ErrorMessages.String_IsEmpty);
                }
            }
            catch (Exception exc)
            {
                String_IsNotEmpty.safeTrace("Validate(object value, CultureInfo cultureInfo)", "exception occurs\r\n" + exc.ToString());
                // Any exception is traced and turned into a failed result carrying the general
                // error text.
                return new ValidationResult(false, ErrorMessages.ErrorDuringValidation);
            }
            return validationResult;
        }
    }
}
