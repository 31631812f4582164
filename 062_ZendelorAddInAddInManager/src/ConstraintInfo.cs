using System;
using System.Collections.Generic;

namespace Zendelor.AddIn.AddInManager
{
    /// <summary>
    /// Wrapper class to pass information about a constraint to the AddIn server.
    /// </summary>
    /// <remarks>
    /// Object of this class represent a constraint, an exported entity is going to be bound to and which action (readonly, modify) has to be triggert, 
    /// if an appropriate PEX is going to occur for an AddIn which is based on the entity.
    /// Every object knows its name, the fully qualified Vsta method name, which will be called, and the action,about to invoke.
    /// Additionally it owns all information about the fields, the method is going to 'read' or 'write'.
    /// </remarks>
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)]
    [System.Runtime.InteropServices.Guid("2DAB45E9-B21F-4617-BDE1-A988D239EEBC")]
    public class ConstraintInfo : IConstraintInfo
    {
        /// <summary>
        /// Defaults to Document with an empty name until the owning document sets where the
        /// constraint was defined.
        /// </summary>
        private EDataHandlerType m_DefinitionHandlerType;
        private string m_DefinitionDocumentName;

        private string m_Name;
        private string m_MethodName;
        private EConstraintType m_Type;
        private int m_Priority;
        private bool m_Sealed;
        private FieldInfoList m_Fields;

        public ConstraintInfo(string name, string MethodName, EConstraintType type, int Priority)
        {
            m_DefinitionHandlerType = EDataHandlerType.Document;
            m_DefinitionDocumentName = "";
            m_Type = type;
            m_Name = name;
            m_Priority = Priority;
            m_MethodName = MethodName;
            m_Fields = new FieldInfoList();
            m_Sealed = false;
        }

        internal EDataHandlerType DefinitionHandlerType 
        {
            get { return m_DefinitionHandlerType; }
            set { m_DefinitionHandlerType = value; }
        }

        internal string DefinitionDocumentName
        {
            get { return m_DefinitionDocumentName; }
            set { m_DefinitionDocumentName = value; }
        }

        public EConstraintType Type
        {
            get { return m_Type; }
        }

        public string Name
        {
            get { return m_Name; }
        }

        public int Priority
        {
            get { return m_Priority; }
        }

        public string MethodName
        {
            get { return m_MethodName; }
        }


        public FieldInfoList Fields
        {
            get { return m_Fields; }
        }

        internal void Seal()
        {
            m_Sealed = true;
            m_Fields.Seal();
        }

        /// <summary>
        /// Field names are not checked for duplicates; ExistsField lets callers test first.
        /// </summary>
        internal FieldInfo AddField(string Name, bool MustBeValid, bool InOnly)
        {
            if (m_Sealed)
            {
                throw new Exception("List can't be modified");
            }

            FieldInfo fInfo = new FieldInfo(Name, MustBeValid, InOnly);
            m_Fields.AddField(fInfo);

            return fInfo;
        }

        internal void AddFieldInfo(FieldInfo fInfo)
        {
            if (m_Sealed)
            {
                throw new Exception("List can't be modified");
            }

            m_Fields.AddField(fInfo);
        }

        internal bool ExistsField(string Name) 
        {
            return m_Fields.ExistsField(Name);
        }
    }
}
