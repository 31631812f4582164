namespace Zendelor.AddIn.DCore
{



    /// <summary>
    /// Enumerartion of operatores for the filter condition.
    /// </summary>

    public enum EFilterOperator
    {

        /// <summary>
        /// Operator for checking if elements are equal
        /// </summary>
        Equal = 1,


        /// <summary>
        /// Operator for checking if elements are non-equal
        /// </summary>
        Unequal = 2,


        /// <summary>
        /// Operator for checking if first element is greater than the second element
        /// </summary>
        Greater = 3,


        /// <summary>
        /// Operator for checking if first element is less than the second element
        /// </summary>
        Less = 4,


        /// <summary>
        /// Operator for checking if first element is greater or equal than the second element
        /// </summary>
        GreaterOrEqual = 5,


        /// <summary>
        /// Operator for checking if first element is less or equal than the second element
        /// </summary>
        LessOrEqual = 6,
    }
}
