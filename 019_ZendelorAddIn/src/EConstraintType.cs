namespace Zendelor.AddIn
{
    /// <summary>
    /// Enumeration for different Constraint types
    /// </summary>
    public enum EConstraintType
    {
        /// <summary>
        ///Constraint is validating.
        /// </summary>
        ValidatingConstraint = 0,

        /// <summary>
        /// Constraint is generating new field values on the server side 
        /// </summary>
        GeneratingConstraint = 1,

        // Spellings of the data-script runtime (014) and of the add-ins.
        CT_VALIDATING = ValidatingConstraint,
        CT_GENERATING = GeneratingConstraint,
        Validating = ValidatingConstraint,
        Generating = GeneratingConstraint
    }
}
