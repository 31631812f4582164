/*
 * Wraps one verification group from the interop layer, forwarding its name, tag, font sizes,
 * spacing, modes, format string and confirmation flag to the interop object on each read or write.
 * Enum properties convert between the add-in and interop enums by numeric value. The group's
 * fields and static rectangle come back as new VerifyFields and Rect wrappers on each read, or as
 * null when the interop side returns null. Index is read-only here.
 */
using System;
using System.Runtime.InteropServices;
using Zendelor.DCID.Interop;

namespace Zendelor.AddIn.DCID
{
    [ComVisible(false), CLSCompliant(true)]
    public class VerifyGroup
    {
        #region Members
        internal IVerifyGroup m_InternalCOMObject;

        [CLSCompliant(false)]
        public VerifyGroup(IVerifyGroup value)
        {
            // There is no null check: a null value is stored, and the first property access then
            // throws NullReferenceException.
            this.m_InternalCOMObject = value;         
        }

        #endregion

        #region Properties
        public string Name
        {
            get { return this.m_InternalCOMObject.Name; }
            set { this.m_InternalCOMObject.Name = value; }
        }

        public string Tag
        {
            get { return this.m_InternalCOMObject.Tag; }
            set { this.m_InternalCOMObject.Tag = value; }
        }

        public int Index
        {
            // Read-only here. Reordering goes through VerifyGroups.Move, which works by index.
            get { return this.m_InternalCOMObject.Index; }
        }

        public bool FastVerify
        {
            get { return this.m_InternalCOMObject.FastVerify; }
            set { this.m_InternalCOMObject.FastVerify = value; }
        }

        public EVerifySplitterMode SplitterMode
        {
            // The cast maps by numeric value, so SplitterMode members must keep the same numbers
            // in both enum types.
            get { return (Zendelor.AddIn.DCID.EVerifySplitterMode)this.m_InternalCOMObject.SplitterMode; }
            set { this.m_InternalCOMObject.SplitterMode = (Zendelor.DCID.Interop.EVerifySplitterMode)value; }
        }

        public EVerifyImageMode ImageMode
        {
            get { return (Zendelor.AddIn.DCID.EVerifyImageMode)this.m_InternalCOMObject.ImageMode; }
            set { this.m_InternalCOMObject.ImageMode = (Zendelor.DCID.Interop.EVerifyImageMode)value; }
        }

        public string FormatString
        {
            get { return this.m_InternalCOMObject.FormatString; }
            set { this.m_InternalCOMObject.FormatString = value; }
        }

        public Rect StaticROI
        {
            get { return (m_InternalCOMObject.StaticROI == null ? null : new Rect(m_InternalCOMObject.StaticROI)); }
        }

        public VerifyFields Fields
        {
            // The interop property is read twice per access, and each read builds a new
            // VerifyFields. A loop over many fields can read this once into a local.
            get { return (m_InternalCOMObject.Fields == null ? null : new VerifyFields(m_InternalCOMObject.Fields)); }
        }

        public int EditFontSize
        {
            get { return this.m_InternalCOMObject.EditFontSize; }
            set { this.m_InternalCOMObject.EditFontSize = value; }
        }

        public int CaptionFontSize
        {
            get { return this.m_InternalCOMObject.CaptionFontSize; }
            set { this.m_InternalCOMObject.CaptionFontSize = value; }
        }

        public int FieldSpacing
        {
            get { return this.m_InternalCOMObject.FieldSpacing; }
            set { this.m_InternalCOMObject.FieldSpacing = value; }
        }

        public bool Confirmation
        {
            get { return this.m_InternalCOMObject.Confirmation; }
            set { this.m_InternalCOMObject.Confirmation = value; }
        }
        #endregion

    }
}
