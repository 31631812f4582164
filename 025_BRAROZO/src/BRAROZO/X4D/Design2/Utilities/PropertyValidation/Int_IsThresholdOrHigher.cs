/*
 * A WPF validation rule that accepts text parsing to an int no smaller than a threshold fixed at
 * construction. It checks for empty, unparsable, then below-threshold input, and the first failure
 * sets the message.
 */
using System;
using System.Globalization;
using System.Windows.Controls;

using BRAROZO.X4D.Design2.Utilities.Constants;

namespace BRAROZO.X4D.Design2.Utilities.PropertyValidation
{
    public class Int_IsThresholdOrHigher : ValidationRule
    {
        /// <summary>
        /// Set once by the constructor; there is no parameterless constructor, so each instance has
        /// to be created with a threshold.
        /// </summary>
        private int _Threshold = 0;

        public Int_IsThresholdOrHigher(int threshold)
        {
            this._Threshold = threshold;
        }

        private static void safeTrace(string source, string message)
        {
            System.Diagnostics.Trace.WriteLine("----- BRAROZO.X4D.Design2.Utilities.PropertyValidation::Int_IsThresholdOrHigher: " + source + ": " + message + System.Environment.NewLine);
        }

        public override ValidationResult Validate(object value, CultureInfo cultureInfo)
        {
            int v;
            string valueAsString = (value ?? string.Empty).ToString();
            ValidationResult validationResult = new ValidationResult(true, null);
            try
            {
                if (valueAsString.Length > 0)
                {
                    // check whether only digits are entered:
                    if (!Int32.TryParse(valueAsString, out v))
                    {
                        // Unparsable text such as "12a", or a value outside the int range, fails
                        // here before the threshold is compared.
                        validationResult = new ValidationResult(false, ErrorMessages.Int_ContainsNonDigitCharacters);
                    }
                    else
                    {
                        if (v < this._Threshold)
                        {
                            // The threshold itself passes. With threshold 3, "3" is accepted and
                            // "2" fails with "The value needs to be equal or greater than 3".
                            validationResult = new ValidationResult(false, ErrorMessages.Int_IsBelowThreshold + this._Threshold.ToString());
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
                Int_IsThresholdOrHigher.safeTrace("Validate(object value, CultureInfo cultureInfo)", "exception occurs\r\n" + exc.ToString());
                // Any exception is traced and reported with the general validation error.
                return new ValidationResult(false, ErrorMessages.ErrorDuringValidation);
            }

            return validationResult;
        }
    }
}
