/*
 * Validation rule that rejects a group zone name already in use by asking a caller-supplied
 * predicate, which returns true for a unique name. The element's current name is accepted without
 * asking, so confirming an unchanged name never fails. A null input is checked as the empty
 * string.
 */
using BRAROZO.ALRITO.Design2.OMR.Constants;
using System;
using System.Globalization;
using System.Windows.Controls;

namespace BRAROZO.ALRITO.Design2.OMR.PropertyValidation
{
    public class String_Name_IsUnique_GroupZone : ValidationRule
    {
        /// <summary>
        /// Must return false when the name is taken; it is called only for names that differ from
        /// _OwnName.
        /// </summary>
        private Func<string, bool> _CheckNameIsUnique;
        private string _OwnName;

        public String_Name_IsUnique_GroupZone(string ownName, Func<string, bool> checkNameIsUnique)
        {
            _OwnName = ownName;
            _CheckNameIsUnique = checkNameIsUnique;
        }

        public override ValidationResult Validate(object value, CultureInfo cultureInfo)
        {
            string userString = (value ?? string.Empty).ToString();
            ValidationResult res = new ValidationResult(true, null);
            if (userString != _OwnName)
            {
                if(_CheckNameIsUnique.Invoke(userString) == false)
                {
                    res = new ValidationResult(false, OMR_PropertyValidationConstants.ErrorMessage_String_Name_IsNonUnique);
                }
            }
            return res;
        }
    }
}
