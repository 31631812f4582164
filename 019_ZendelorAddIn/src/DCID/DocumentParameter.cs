/*
 * Wraps one named document parameter held by the interop object in m_InternalCOMObject, forwarding
 * its name, tag and value with no local copy. The name is read-only here and changes only through
 * Rename.
 */
using System;
using Zendelor.DCID.Interop;

namespace Zendelor.AddIn.DCID
{
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    [System.CLSCompliant(true)]
    public class DocumentParameter
    {
        internal Zendelor.DCID.Interop.IDocumentParameter m_InternalCOMObject;

        [System.CLSCompliant(false)]
        public DocumentParameter(Zendelor.DCID.Interop.IDocumentParameter value) //Constructor
        {
            m_InternalCOMObject = value;
        }

        public string Name
        {
            get
            {
                return m_InternalCOMObject.Name;
            }
        }

        public String Tag
        {
            get
            {
                return m_InternalCOMObject.Tag;
            }
            set
            {
                m_InternalCOMObject.Tag = value;
            }
        }

        /// <summary>
        /// The value is a plain string stored and returned by the interop object, with no parsing
        /// or checks here.
        /// </summary>
        public String Value
        {
            get
            {
                return m_InternalCOMObject.Value;
            }
            set
            {
                m_InternalCOMObject.Value = value;
            }
        }

        /// <summary>
        /// Name reads from the interop object, so it reflects the new name right away.
        /// </summary>
        public void Rename(String NewName)
        {
            m_InternalCOMObject.Rename(NewName);
        }
    }
}
