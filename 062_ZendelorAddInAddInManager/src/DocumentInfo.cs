/*
 * Models one exported entity during AddIn registration: it owns the entity's constraints and a set
 * of constraint names kept in NoExecutionList. New constraints are stamped with this entity's
 * handler type and name as their definition origin, unless the caller asks to keep an existing
 * origin. Once Seal runs, the add methods throw. Sealing passes down to the constraint list, which
 * sorts and seals each constraint and its fields.
 */
using System;
using System.Collections.Generic;

namespace Zendelor.AddIn.AddInManager
{
    /// <summary>
    /// Wrapper class to pass information about an exported entity to the AddIn server.
    /// </summary>
    /// <remarks>
    /// Object of this class represent an exported entity during the registration process of an AddIn.
    /// It owns all information about the constraints defined for the entity.
    /// </remarks>
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)]
    [System.Runtime.InteropServices.Guid("C6E184E2-CBAA-4f76-9328-972610803485")]
    public class DocumentInfo : IDocumentInfo
    {
        private EDataHandlerType m_HandlerType;
        private string m_Name;
        private ConstraintInfoList m_Constraints;
        /// <summary>
        /// Used as a set: each key maps to itself.
        /// </summary>
        private Dictionary<string, string> m_NoExecutionList;
		private bool m_Sealed;
        
        public DocumentInfo(EDataHandlerType HandlerType, string name)
        {
            m_HandlerType = HandlerType;            
            m_Name = name;
            m_Constraints = new ConstraintInfoList();
			m_NoExecutionList = new Dictionary<string, string>();
            m_Sealed = false;
        }

        internal EDataHandlerType HandlerType
        {
            get { return m_HandlerType; }
        }

        public string Name
        {
            get { return m_Name; }
        }

        public ConstraintInfoList Constraints
        {
            get { return m_Constraints; }
        }

		internal Dictionary<string, string> NoExecutionList
		{
			get { return m_NoExecutionList; }
		}

		internal void Seal()
        {
            m_Sealed = true;
            m_Constraints.Seal();
        }

        internal ConstraintInfo AddConstraint(
            string name,
            string methodName,
            EConstraintType type,
            int Priority) 
        {
            if (m_Sealed)
            {
                throw new Exception("List can't be modified");
            }
            
            ConstraintInfo cInfo = new ConstraintInfo(name, methodName, type, Priority);
            // Records which entity defined the constraint. These values stay with the
            // ConstraintInfo even if it is later added to another document with KeepDefinition
            // set.
            cInfo.DefinitionHandlerType = HandlerType;
            cInfo.DefinitionDocumentName = Name;

            m_Constraints.AddConstraint(cInfo);
            
            return cInfo;
        }

        internal void AddConstraintInfo(ConstraintInfo cInfo, bool KeepDefinition)
        {
            if (m_Sealed)
            {
                throw new Exception("List can't be modified");
            }

            // KeepDefinition lets a constraint taken from another entity keep its original handler
            // type and document name instead of being reassigned to this one.
            if (!KeepDefinition)
            {
                cInfo.DefinitionHandlerType = HandlerType;
                cInfo.DefinitionDocumentName = Name;
            }

            m_Constraints.AddConstraint(cInfo);
        }

        internal void AddConstraintNoExecutionEntry(string name)
        {
            if (m_Sealed)
            {
                throw new Exception("List can't be modified");
            }

            // A repeated name is ignored instead of letting Dictionary.Add throw.
            if (!m_NoExecutionList.ContainsKey(name))
            {
                m_NoExecutionList.Add(name, name);
            }
        }

        internal bool ExistsConstraint(string Name) 
        {			
			return m_Constraints.ExistsConstraint(Name);
		}
    }
}
