/*
 * Holds the error texts for the name and checkbox-value validation rules; two of them are built
 * from constants once, at type initialisation.
 */
namespace BRAROZO.ALRITO.Design2.OMR.Constants
{
    public class OMR_PropertyValidationConstants
    {

        public static readonly string ErrorMessage_String_CheckBoxValue_ContainsSeparator =
            "The character ';' is not allowed";
        /// <summary>
        /// With MIN_NAME_LENGTH set to 1, this reads "The name needs at least 1 characters".
        /// </summary>
        public static readonly string ErrorMessage_String_Name_MinNameLengthNotFulfilled =
            "The name needs at least " + SingleZoneConstants.MIN_NAME_LENGTH.ToString() + " characters";

        public static readonly string ErrorMessage_String_Name_IsEmptyListName = "'" + GroupZoneConstants.EMPTY_LIST_NAME + "' is not allowed";
        public static readonly string ErrorMessage_String_Name_IsNonUnique =
            "The chosen name already exists";
    }
}
