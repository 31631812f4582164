/*
 * Same check as String_Name_IsUnique_GroupZone, but for single zone names. The predicate receives
 * the group zone captured at construction together with the entered text. Names equal to the
 * zone's current name pass without calling the predicate, and a null input is treated as the empty
 * string.
 */
using BRAROZO.ALRITO.Design2.OMR.Constants;
using BRAROZO.X4D.Design2.OMR;
using System;
using System.Globalization;
using System.Windows.Controls;

namespace BRAROZO.ALRITO.Design2.OMR.PropertyValidation
{
    public class String_Name_IsUnique_SingleZone : ValidationRule
    {
        private Func<GroupZone, string, bool> _CheckNameIsUnique;
        /// <summary>
        /// Fixed at construction and passed unchanged to every predicate call.
        /// </summary>
        private GroupZone _GroupZone;
        private string _OwnName;

        public String_Name_IsUnique_SingleZone(string ownName, GroupZone groupZone, Func<GroupZone, string, bool> checkNameIsUnique)
        {
            _OwnName = ownName;
            _GroupZone = groupZone;
            _CheckNameIsUnique = checkNameIsUnique;
        }

        public override ValidationResult Validate(object value, CultureInfo cultureInfo)
        {
            string userString = (value ?? string.Empty).ToString();
            ValidationResult res = new ValidationResult(true, null);
            // _OwnName is also fixed at construction, so after a rename a new rule instance is
            // needed for the new name to count as the zone's own.
            if (userString != _OwnName)
            {
                if (_CheckNameIsUnique.Invoke(_GroupZone, userString) == false)
                {
                    res = new ValidationResult(false, OMR_PropertyValidationConstants.ErrorMessage_String_Name_IsNonUnique);
                }
            }
            return res;
        }
    }
}
