using System;

namespace Zendelor.AddIn
{
    /// <summary>
    /// Host-side view of an Add-In application; internal, so only this assembly can implement or
    /// call it.
    /// </summary>
    internal interface IAddInApplication
    {
        /// <summary>
        /// Called once the Add-In is set up; StartMode tells a normal start from a special
        /// debugging start.
        /// </summary>
        void OnAddInInitialized(EAddInStartMode StartMode);
        DCore.Controller App { get; }
        /// <summary>
        /// True when the Add-In does not handle the current event, mirroring the flag passed to
        /// FireDataEvent and FireComponentEvent.
        /// </summary>
        Boolean PreviousHandlerCalled { get; }
        /// <summary>
        /// Result produced before the Add-In ran; a handler can return it unchanged to keep the
        /// default outcome.
        /// </summary>
        Object PreviousHandlerResult { get; }
#if DCONTEXTENGINE // Zendelor.AddIn.ObjectFactory (032) needs 050_DContextEngine
        ObjectFactory ObjectFactory { get; }
#endif
    }

    /// <summary>
    /// Interface for information about constraints
    /// </summary>
    public interface IConstraintInfo
    {
        /// <summary>
        /// List of Fields assiciated to the constraint
        /// </summary>
        AddInManager.FieldInfoList Fields { get; }

        /// <summary>
        /// Name of associated Add-In-Method
        /// </summary>
        string MethodName { get; }

        /// <summary>
        /// Constraint Name
        /// </summary>
        string Name { get; }

        /// <summary>
        /// Constraint Type
        /// </summary>
        EConstraintType Type { get; }

        /// <summary>
        /// Constraint Priority
        /// </summary>
        int Priority { get; }
    }

    /// <summary>
    /// Interface for List of constraints
    /// </summary>
    public interface IConstraintInfoList
    {
        /// <summary>
        /// Get access to Constraints by index
        /// </summary>
        AddInManager.ConstraintInfo this[int index] { get; }

        /// <summary>
        /// Get access to Constraints by Name
        /// </summary>
        AddInManager.ConstraintInfo this[string index] { get; }

        /// <summary>
        /// Check if a Constraint exists
        /// </summary>
        /// <param name="ConstraintName">Constraint Name</param>
        /// <returns>True if the Constraint exists, otherwise false</returns>
        bool Exists(string ConstraintName);
    }

    /// <summary>
    /// Interface for information about field lists
    /// </summary>
    public interface IFieldInfo
    {
        /// <summary>
        /// True if value is input only
        /// </summary>
        bool InOnly { get; }

        /// <summary>
        /// True if value must be valid
        /// </summary>
        bool MustBeValid { get; }

        /// <summary>
        /// Name of the Field
        /// </summary>
        string Name { get; }
    }

    /// <summary>
    /// Interface contains a list of fields
    /// </summary>
    public interface IFieldInfoList
    {
        /// <summary>
        /// Gets access to FieldInfo by index
        /// </summary>
        AddInManager.FieldInfo this[int index] { get; }

        /// <summary>
        /// Gets access to FieldInfo by name
        /// </summary>
        AddInManager.FieldInfo this[string index] { get; }

        /// <summary>
        /// Check if a Field exists
        /// </summary>
        /// <param name="FieldName">FieldName</param>
        /// <returns>True if the field exists, otherwise false</returns>
        bool Exists(string FieldName);
    }
}
