/*
 * A WPF validation rule that rejects only empty input, using the Int_IsEmpty message; any
 * non-empty text passes, whether it holds digits or not.
 */
using System;
using System.Globalization;
using System.Windows.Controls;

using BRAROZO.X4D.Design2.Utilities.Constants;

namespace BRAROZO.X4D.Design2.Utilities.PropertyValidation
{
    public class Int_IsNotEmpty : ValidationRule
    {
        private static void safeTrace(string source, string message)
        {
            System.Diagnostics.Trace.WriteLine("----- BRAROZO.X4D.Design2.Utilities.PropertyValidation::Int_IsNotEmpty: " + source + ": " + message + System.Environment.NewLine);
        }

        public override ValidationResult Validate(object value, CultureInfo cultureInfo)
        {
            // Null becomes an empty string and so fails. Other values are checked by their
            // ToString text, so a boxed 0 gives "0" and passes.
            string valueAsString = (value ?? string.Empty).ToString();
            ValidationResult validationResult = new ValidationResult(true, null);
            try
            {
                if (valueAsString.Length <= 0)
                {
                    validationResult = new ValidationResult(false, ErrorMessages.Int_IsEmpty);
                }
            }
            catch (Exception exc)
            {
                Int_IsNotEmpty.safeTrace("Validate(object value, CultureInfo cultureInfo)", "exception occurs\r\n" + exc.ToString());
                // Any exception yields a failed result with the general error text instead of
                // propagating.
                return new ValidationResult(false, ErrorMessages.ErrorDuringValidation);
            }
            return validationResult;
        }
    }
}
