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
        GeneratingConstraint = 1
    }
}
