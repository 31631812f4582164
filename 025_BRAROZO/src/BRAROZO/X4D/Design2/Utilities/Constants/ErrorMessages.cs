/*
 * Holds the fixed user-facing texts that the validation rules put into a failed ValidationResult.
 * Being static readonly, each string is built once per process.
 */
using System;

namespace BRAROZO.X4D.Design2.Utilities.Constants
{
    public class ErrorMessages
    {
        public static readonly string ErrorDuringValidation = "Error during validation";
        public static readonly string Int_ContainsNonDigitCharacters = "Only digits are allowed";
        /// <summary>
        /// Ends with a space because Int_IsThresholdOrHigher appends the threshold number, giving
        /// for example "...greater than 3".
        /// </summary>
        public static readonly string Int_IsBelowThreshold = "The value needs to be equal or greater than ";
        public static readonly string Int_IsEmpty = "This field may not be empty";
        public static readonly string Int_IsNegative = "The value needs to be ≥ 0";
        /// <summary>
        /// Environment.NewLine splits this text into two lines.
        /// </summary>
        public static readonly string String_ContainsSpecialChars = "Allowed characters are:" + Environment.NewLine + "a-z, A-Z, 0-9 and '_'";
        public static readonly string String_IsEmpty = "This field may not be empty";
        public static readonly string String_IsNotUnique = "The chosen name already exists";
        public static readonly string String_IsNotUnique_ClassName = "The chosen name already exists as document template";
        public static readonly string String_StartsWithNonLetter = "The first character has to be a letter";
    }
}
