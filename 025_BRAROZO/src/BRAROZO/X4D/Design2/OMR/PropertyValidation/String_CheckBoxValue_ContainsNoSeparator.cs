using System;
using System.Globalization;
using System.Linq;
using System.Windows.Controls;

using BRAROZO.ALRITO.Design2.OMR.Constants;

namespace BRAROZO.X4D.Design2.OMR.PropertyValidation
{
  /// <summary>
  /// Describes a validation rule, which is applied, when the value entered for checkBox name does contain a ';'.
  /// </summary>
  public class String_CheckBoxValue_ContainsNoSeparator : ValidationRule
  {
    public override ValidationResult Validate(object value, CultureInfo cultureInfo)
    {
      // fuer leere Eingabe String.Empty einsetzen, sonst die vorhandenen Zeichen

      string valueString = (value ?? string.Empty).ToString();
      // A null or empty value is valid.
      ValidationResult validationResult = new ValidationResult(true, null);

      if (valueString.Length > 0)
      {
        if (valueString.Any(ch => ch == ';'))
          validationResult = new ValidationResult(false, OMR_PropertyValidationConstants.ErrorMessage_String_CheckBoxValue_ContainsSeparator);
      }

      return validationResult;
    }
  }
}
