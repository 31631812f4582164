/*
 * Wraps one interop Script, passing Tag, Language, Text and Encrypted through in both directions
 * and forwarding Rename, Clear and Assign. Name has only a getter, so through this wrapper a
 * script's name changes only by Rename. Either the interop interface or its class type can be
 * given to the constructor; both land in the same field.
 */
using System;
using Zendelor.DCID.Interop;
using Zendelor.AddIn.LibDGraph2;

namespace Zendelor.AddIn.DCID
{
    [CLSCompliant(true)]
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public class Script
    {
        internal Zendelor.DCID.Interop.Script m_InternalCOMObject;
        [CLSCompliant(false)]
        public Script(Zendelor.DCID.Interop.Script value)
        {
            m_InternalCOMObject = value;
        }
        [CLSCompliant(false)]
        public Script(Zendelor.DCID.Interop.ScriptClass value)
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

        public string Tag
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

        public string Language
        {
            get
            {
                return m_InternalCOMObject.Language;
            }
            set
            {
                m_InternalCOMObject.Language = value;
            }
        }

        public string Text
        {
            get
            {
                return m_InternalCOMObject.Text;
            }
            set
            {
                m_InternalCOMObject.Text = value;
            }
        }

        /// <summary>
        /// Encrypted is a plain flag forwarded as is; this wrapper does not transform Text based on
        /// it.
        /// </summary>
        public bool Encrypted
        {
            get
            {
                return m_InternalCOMObject.Encrypted;
            }
            set
            {
                m_InternalCOMObject.Encrypted = value;
            }
        }

        public void Rename(string NewName)
        {
            m_InternalCOMObject.Rename(NewName);
        }

        public void Clear()
        {
            m_InternalCOMObject.Clear();
        }

        public void Assign(Zendelor.AddIn.DCID.Script pIScript)
        {
            // Null is forwarded to the interop Assign as null; otherwise the given script's
            // internal interop object is passed.
            m_InternalCOMObject.Assign((pIScript == null ? null : pIScript.m_InternalCOMObject));
        }
    }

}
