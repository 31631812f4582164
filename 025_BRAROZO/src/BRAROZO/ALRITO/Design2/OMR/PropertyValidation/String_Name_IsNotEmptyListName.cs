using BRAROZO.ALRITO.Design2.OMR.Constants;
using System.Globalization;
using System.Windows.Controls;

namespace BRAROZO.ALRITO.Design2.OMR.PropertyValidation
{
    /// <summary>
    /// Validation rule for string validation to make sure the name
    /// is not the name that marks an empty list entry.
    /// </summary>
    public class String_Name_IsNotEmptyListName : ValidationRule
    {
        public override ValidationResult Validate(object value, CultureInfo cultureInfo)
        {
            // A null value becomes the empty string. Only an exact, case-sensitive match with
            // EMPTY_LIST_NAME is rejected.
            string userString = (value ?? string.Empty).ToString();
            ValidationResult res = new ValidationResult(true, null);
            if (userString == GroupZoneConstants.EMPTY_LIST_NAME)
            {
                res = new ValidationResult(false, OMR_PropertyValidationConstants.ErrorMessage_String_Name_IsEmptyListName); 
            }
            return res;
        }
    }
}
