/*
 * A WPF validation rule that accepts text parsing to an int of zero or more. It checks in order
 * for empty, unparsable and negative input, and the first failing check sets the message.
 */
using System;
using System.Globalization;
using System.Windows.Controls;

using BRAROZO.X4D.Design2.Utilities.Constants;

namespace BRAROZO.X4D.Design2.Utilities.PropertyValidation
 {
    public class Int_IsPositiveOrZero : ValidationRule
 {
     private static void safeTrace(string source, string message)
     {
         System.Diagnostics.Trace.WriteLine("----- BRAROZO.X4D.Design2.Utilities.PropertyValidation::Int_IsPositiveOrZero: " + source + ": " + message + System.Environment.NewLine);
     }

     public override ValidationResult Validate(object value, CultureInfo cultureInfo)
     {
         int v;
         // Null is read as empty, so it fails with Int_IsEmpty.
         string valueAsString = (value ?? string.Empty).ToString();
         ValidationResult validationResult = new ValidationResult(true, null);
         try
         {
             if (valueAsString.Length > 0)
             {
                 // check whether only digits are entered:
                 if (!Int32.TryParse(valueAsString, out v))
                 {
                     // TryParse, using the current culture rather than the cultureInfo argument,
                     // also rejects numbers beyond the int range such as "3000000000", which
                     // therefore get the only-digits message.
                     validationResult = new ValidationResult(false, ErrorMessages.Int_ContainsNonDigitCharacters);
                 }
                 else
                 {
                     if (v < 0)
                     {
                         // A leading minus parses, so "-3" reaches this branch and fails as
                         // negative, while "0" passes.
                         validationResult = new ValidationResult(false, ErrorMessages.Int_IsNegative);
                     }
                 }
             }
             else
             {
                 validationResult = new ValidationResult(false, ErrorMessages.Int_IsEmpty);
             }
         }
         catch (Exception exc)
         {
             Int_IsPositiveOrZero.safeTrace("Validate(object value, CultureInfo cultureInfo)", "exception occurs\r\n" + exc.ToString());
             // Any exception is traced and reported with the general validation error.
             return new ValidationResult(false, ErrorMessages.ErrorDuringValidation);
         }

         return validationResult;
     }
 }
}
