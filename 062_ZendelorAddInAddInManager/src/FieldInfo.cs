using System;

namespace Zendelor.AddIn.AddInManager
{
    /// <summary>
    /// Wrapper class to pass information about a field to the AddIn server.
    /// </summary>
    /// <remarks>
    /// Object of this class represent a field that is read or written within the corresponding AddIn code.
    /// Every object knows its name, whether it needs to be valid and whether it is only read (InOnly).
    /// </remarks>
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)]
    [System.Runtime.InteropServices.Guid("20848E2F-F846-45be-A9AD-B359757A7452")]
    public class FieldInfo : IFieldInfo
    {
        private string m_Name;
        private bool m_MustBeValid;
        private bool m_InOnly;

        /// <summary>
        /// A field created by name alone is neither required to be valid nor read-only.
        /// </summary>
        public FieldInfo(string name)
        {
            m_Name = name;
            m_MustBeValid = false;
            m_InOnly = false;
        }

        public FieldInfo(string name, bool MustBeValid, bool InOnly)
        {
            m_Name = name;
            m_MustBeValid = MustBeValid;
            m_InOnly = InOnly;
        }

        public bool InOnly
        {
            get { return m_InOnly; }
        }

        public bool MustBeValid
        {
            get { return m_MustBeValid; }
        }

        public string Name
        {
            get { return m_Name; }
        }

        /// <summary>
        /// Has no effect; it exists so the sealing chain from the field list can call every element
        /// alike.
        /// </summary>
        internal void Seal()
        {
        }
    }
}
