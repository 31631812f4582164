/*
 * A WPF validation rule that leaves the uniqueness decision to a function supplied by its creator,
 * and fails with String_IsNotUnique when that function returns false.
 */
using System;
using System.Globalization;
using System.Windows.Controls;

using BRAROZO.X4D.Design2.Utilities.Constants;

namespace BRAROZO.X4D.Design2.Utilities.PropertyValidation
{
    public class String_IsUnique : ValidationRule
    {
        // return true if name is unique. That means there is no double entry of name, so good for user input
        private Func<string, bool> _CheckNameIsUnique = null;

        public String_IsUnique(Func<string, bool> checkNameIsUnique)
        {
            // The function is stored as given; a null one makes every Validate call throw inside
            // the try and return the general error.
            this._CheckNameIsUnique = checkNameIsUnique;
        }

        private static void safeTrace(string source, string message)
        {
            System.Diagnostics.Trace.WriteLine("----- BRAROZO.X4D.Design2.Utilities.PropertyValidation::String_IsUnique: " + source + ": " + message + System.Environment.NewLine);
        }

        public override ValidationResult Validate(object value, CultureInfo cultureInfo)
        {
            // Null is passed to the function as an empty string, and this rule itself does not
            // reject empty text.
            string valueAsString = (value ?? string.Empty).ToString();
            ValidationResult validationResult = new ValidationResult(true, null);
            try
            {
                if (!this._CheckNameIsUnique(valueAsString))
                {
                    validationResult = new ValidationResult(false, ErrorMessages.String_IsNotUnique);
                }
            }
            catch (Exception exc)
            {
                String_IsUnique.safeTrace("Validate(object value, CultureInfo cultureInfo)", "exception occurs\r\n" + exc.ToString());
                return new ValidationResult(false, ErrorMessages.ErrorDuringValidation);
            }

            return validationResult;
        }
    }
}
