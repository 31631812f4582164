using BRAROZO.ALRITO.Design2.OMR.Constants;
using System.Globalization;
using System.Windows.Controls;

namespace BRAROZO.ALRITO.Design2.OMR.PropertyValidation
{
    /// <summary>
    /// Validation rule for string validation to make sure the name
    /// has at least a minimum of characters.
    /// </summary>
    public class String_Name_FulfillsMinNameLength : ValidationRule
    {
        public override ValidationResult Validate(object value, CultureInfo cultureInfo)
        {
            // A null value is treated as the empty string, so it fails whenever MIN_NAME_LENGTH is
            // above zero. The length limit comes from SingleZoneConstants, and the error text is
            // built from the same constant.
            string userString = (value ?? string.Empty).ToString();
            ValidationResult res = new ValidationResult(true, null);
            if (userString.Length < SingleZoneConstants.MIN_NAME_LENGTH)
            {
                res = new ValidationResult(
                    false,
                    OMR_PropertyValidationConstants.ErrorMessage_String_Name_MinNameLengthNotFulfilled);
            }
            return res;
        }
    }
}
