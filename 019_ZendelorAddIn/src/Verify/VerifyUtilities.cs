/*
 * Wraps the Verify utilities object. It forwards text formatting by document and field name or by
 * Region, and a message box call that returns the engine's int result.
 */
using System;
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.Verify
{
    [System.CLSCompliant(true), System.Runtime.InteropServices.ComVisible(false)]
    public class VerifyUtilities
    {
        internal Zendelor.Verify.Interop.IVerifyUtilities m_InternalCOMObject;

        [System.CLSCompliant(false)]
        public VerifyUtilities(Zendelor.Verify.Interop.IVerifyUtilities value)
        {
            WrapperList.AddToList(value, "VerifyUtilities");
            m_InternalCOMObject = value;
        }

        public string FormatText(string DocumentName, string FieldName, string Text)
        {
            return m_InternalCOMObject.FormatText(DocumentName, FieldName, Text);
        }

        public string FormatTextForRegion(Zendelor.AddIn.DRID.Region Region, string Text)
        {
            // A null Region is sent as null instead of being dereferenced; Text is passed
            // unchanged.
            return m_InternalCOMObject.FormatTextForRegion(Region == null ? null : Region.m_InternalCOMObject, Text);
        }

        public int MessageBox(string Text, int Type)
        {
            return m_InternalCOMObject.MessageBox(Text, Type);
        }
    }
}
