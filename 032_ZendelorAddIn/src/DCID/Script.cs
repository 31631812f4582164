/*
 * Wraps an interop script, exposing its tag, language, text and encrypted flag as read-write
 * properties and its name as read-only. Renaming is done only through Rename. Clear and Assign act
 * on the wrapped COM script, and Assign unwraps its argument and forwards null as null.
 */
using System;
using Interop = Zendelor.DCID.Interop;

namespace Zendelor.AddIn.DCID
{
    [CLSCompliant(true)]
    [System.Runtime.InteropServices.ComVisible(false)]
    public class Script
    {
        /// <summary>
        /// Internal; CID's GlobalScript setter and Assign read it to unwrap a Script.
        /// </summary>
        internal Interop.Script m_InternalCOMObject;

        [CLSCompliant(false)]
        public Script(Interop.Script value)
        {
            m_InternalCOMObject = value;
        }
        [CLSCompliant(false)]
        public Script(Interop.ScriptClass value)
        {
            m_InternalCOMObject = value;
        }

        /// <summary>
        /// Read-only here; Rename is the member that changes it.
        /// </summary>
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
        /// The wrapper only forwards the flag; any effect on Text is up to the COM script.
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

        public void Assign(Script pIScript)
        {
            m_InternalCOMObject.Assign(((pIScript == null) ? null : pIScript.m_InternalCOMObject));
        }
    }
}
