/*
 * Declares the attributes that tag script handler classes, their event and constraint methods, and
 * the add-in assembly. Each stores its constructor arguments in private fields exposed only
 * through read-only properties, so the values are fixed once applied. Most override ToString to
 * print them in brackets. The AttributeUsage settings decide where each attribute may appear and
 * whether it may repeat.
 */
using System;

namespace Zendelor.AddIn
{
    /// <summary>
    /// Inherited is true, so reflection lookups that ask for inherited attributes also find this on
    /// overrides of a tagged virtual method.
    /// </summary>
    [AttributeUsage(AttributeTargets.Method, AllowMultiple = false, Inherited = true)]
    public class X4DEventAttribute : Attribute
    {
        private bool m_onlyOnGlobalPage;

        public X4DEventAttribute()
        {
            m_onlyOnGlobalPage = false;
        }

        /// <summary>
        /// Passing true sets the onlyOnGlobalPage flag; the parameterless form above leaves it
        /// false.
        /// </summary>
        public X4DEventAttribute(bool onlyOnGlobalPage)
        {
            m_onlyOnGlobalPage = onlyOnGlobalPage;
        }

        public bool onlyOnGlobalPage
        {
            get { return m_onlyOnGlobalPage; }
        }
    }

    /// <summary>
    /// AllowMultiple lets one class register under several handler-type and identifier pairs, one
    /// attribute for each pair.
    /// </summary>
    [AttributeUsage(AttributeTargets.Class, AllowMultiple = true, Inherited = true)]
    public class X4DHandlerAttribute : Attribute
    {
        private EDataHandlerType m_HandlerType;

        private string m_Identifier;

        public X4DHandlerAttribute(EDataHandlerType HandlerType, string Identifier)
        {
            m_HandlerType = HandlerType;
            m_Identifier = Identifier;
        }

        public EDataHandlerType HandlerType
        {
            get { return m_HandlerType; }
        }

        public string Identifier
        {
            get { return m_Identifier; }
        }

        public override string ToString()
        {
            // The enum formats by its name, so an identifier of Invoice yields [<name>: Invoice];
            // a null identifier prints as empty.
            return "[" + m_HandlerType + ": " + m_Identifier + "]";
        }
    }

    [AttributeUsage(AttributeTargets.Method, AllowMultiple = false, Inherited = true)]
    public class X4DConstraintHandlerAttribute : Attribute
    {
        /// <summary>
        /// Values are stored as given, with no check on the name or the priority range.
        /// </summary>
        public X4DConstraintHandlerAttribute(String ConstraintName, EConstraintType ConstraintType, int Priority)
        {
            m_Name = ConstraintName;
            m_Type = ConstraintType;
            m_Priority = Priority;
        }

        public String Name
        {
            get { return m_Name; }
        }

        public EConstraintType Type
        {
            get { return m_Type; }
        }

        public int Priority
        {
            get { return m_Priority; }
        }

        public override String ToString()
        {
            // For a constraint named Total with priority 3 this gives [Total, <type name>, 3].
            return "[" + m_Name + ", " + m_Type + ", " + m_Priority + "]";
        }

        private string m_Name;

        private EConstraintType m_Type;

        private int m_Priority;
    }

    /// <summary>
    /// Repeatable: a method names each field it uses with one attribute per field.
    /// </summary>
    [AttributeUsage(AttributeTargets.Method, AllowMultiple = true, Inherited = true)]
    public class X4DUseFieldAttribute : Attribute
    {
        public X4DUseFieldAttribute(String FieldName)
        {
            // The one-argument form means read-write access with no validity requirement.
            m_FieldName = FieldName;
            m_ReadOnlyAccess = false;
            m_MustBeValid = false;
        }

        public X4DUseFieldAttribute(String FieldName, bool ReadOnlyAccess, bool MustBeValid)
        {
            m_FieldName = FieldName;
            m_ReadOnlyAccess = ReadOnlyAccess;
            m_MustBeValid = MustBeValid;
        }

        public String FieldName
        {
            get { return m_FieldName; }
        }

        public bool ReadOnlyAccess
        {
            get { return m_ReadOnlyAccess; }
        }

        public bool MustBeValid
        {
            get { return m_MustBeValid; }
        }

        public override String ToString()
        {
            // Booleans print as True or False, e.g. [Amount, True, False].
            return "[" + m_FieldName + ", " + m_ReadOnlyAccess + ", " + m_MustBeValid + "]";
        }

        private string m_FieldName;

        private bool m_ReadOnlyAccess;

        private bool m_MustBeValid;
    }

    /// <summary>
    /// Class-level and repeatable, with one attribute per constraint name.
    /// </summary>
    [AttributeUsage(AttributeTargets.Class, AllowMultiple = true, Inherited = true)]
    public class X4DConstraintNoExecution : Attribute
    {
        public X4DConstraintNoExecution(String ConstraintName)
        {
            m_ConstraintName = ConstraintName;
        }

        public String ConstraintName
        {
            get { return m_ConstraintName; }
        }

        public override String ToString()
        {
            return "[" + m_ConstraintName + "]";
        }

        private string m_ConstraintName;
    }

    [AttributeUsage(AttributeTargets.Assembly, AllowMultiple = false)]
    public class X4DAddInNameAttribute : Attribute
    {
        public X4DAddInNameAttribute(String Name)
        {
            m_Name = Name;
        }

        public String Name
        {
            get { return m_Name; }
        }

        public override String ToString()
        {
            return m_Name;
        }

        private string m_Name;
    }

    [AttributeUsage(AttributeTargets.Assembly, AllowMultiple = false)]
    public class X4DAddInVersionAttribute : Attribute
    {
        public X4DAddInVersionAttribute(int Major, int Minor, int Build)
        {
            m_Major = Major;
            m_Minor = Minor;
            m_Build = Build;
        }

        public int Major
        {
            get { return m_Major; }
        }

        public int Minor
        {
            get { return m_Minor; }
        }

        public int Build
        {
            get { return m_Build; }
        }

        public override String ToString()
        {
            // Major 1, Minor 0, Build 2 gives 1.0.2; the first operand is an int, but adding the
            // string makes the whole expression a string concatenation.
            return m_Major + "." + m_Minor + "." + m_Build;
        }

        private int m_Major;

        private int m_Minor;

        private int m_Build;
    }
}
