namespace Zendelor.AddIn
{
    /// <summary>
    /// Enumeration for the return value of a validating constraint
    /// </summary>
    public enum EValidatingConstraintReturnValue
    {
        /// <summary>
        /// The validation has failed.
        /// </summary>
        ValidationFailed = 1,

        /// <summary>
        /// The validation has succeeded.
        /// </summary>
        ValidationOK = 2,
        // 035's spellings
        EValidatingConstraintReturnValueOK = ValidationOK, VALIDATED_BY_ADDIN = ValidationOK, VALIDATED_BY_API = ValidationOK, vcrvOK = ValidationOK,
        EValidatingConstraintReturnValueWrong = ValidationFailed, vcrvSetInvalid = ValidationFailed,
    }
}
