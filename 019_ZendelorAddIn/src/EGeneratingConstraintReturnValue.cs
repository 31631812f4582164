namespace Zendelor.AddIn
{
    /// <summary>
    /// Enumeration for the return value of a generating constraint
    /// </summary>
    public enum EGeneratingConstraintReturnValue
    {
        /// <summary>
        /// Do nothing
        /// </summary>
        DoNothing = 0,

        /// <summary>
        /// Set the state of all the fields in relation to the Constraint to extracted
        /// </summary>
        SetAllFieldsToExtracted = 1,

        /// <summary>
        /// Set the state of all the fields in relation to the Constraint to checked
        /// </summary>
        SetAllFieldsToChecked = 2,
        // 035's spellings
        ECR_Completed = DoNothing, exitConstraintsOK = DoNothing, exitConstraintsNoUpdate = DoNothing, grvOK = DoNothing, None = DoNothing, Succeeded = DoNothing, CALCULATED_BY_ADDIN = SetAllFieldsToChecked,
    }
}
