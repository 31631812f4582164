/*
 * Exposes a COM field as a Region subtype. The base keeps the reference as an IRegion and this
 * class keeps it as an IField, both pointing at one object. Row and column position, value,
 * alternatives, sheet placement and attributes come from the IField view. Each object-valued
 * property builds a new wrapper on every read and returns null when the COM property is null.
 */
using System;

namespace Zendelor.AddIn.DRID
{
    [System.CLSCompliant(true)]
    [System.Runtime.InteropServices.ComVisible(false)]
    public class Field : Zendelor.AddIn.DRID.Region
    {
        /// <summary>
        /// Internal so Assign and AssignEx on another Field can pass this underlying IField to COM.
        /// </summary>
        internal Zendelor.DRID.Interop.IField m_InternalDerivedCOMObject;

        [System.CLSCompliant(false)]
        public Field(Zendelor.DRID.Interop.IField value)
            : base(value)
        {
            this.m_InternalDerivedCOMObject = value;
        }

        /// <summary>
        /// Creates a plain Region over the same COM object, dropping the field members; an
        /// InvalidCastException becomes a plain Exception with a fixed message.
        /// </summary>
        public Zendelor.AddIn.DRID.Region ToRegion()
        {
            try
            {
                return new Zendelor.AddIn.DRID.Region(this.m_InternalCOMObject);
            }
            catch (InvalidCastException)
            {
                throw new Exception("Can't cast Field to DRID.Region");
            }
        }

        public int RowIndex
        {
            get
            {
                return this.m_InternalDerivedCOMObject.RowIndex;
            }
        }

        public int Index
        {
            get
            {
                return this.m_InternalDerivedCOMObject.Index;
            }
        }

        public Zendelor.AddIn.DRID.Value Value
        {
            get
            {
                // A null COM value gives null here; otherwise a new Value wrapper is made on each
                // read, so two reads are not reference-equal.
                if (this.m_InternalDerivedCOMObject.Value == null)
                {
                    return null;
                }
                return new Zendelor.AddIn.DRID.Value(this.m_InternalDerivedCOMObject.Value);
            }
        }

        public Zendelor.AddIn.DRID.Values Alternatives
        {
            get
            {
                if (this.m_InternalDerivedCOMObject.Alternatives == null)
                {
                    return null;
                }
                return new Zendelor.AddIn.DRID.Values(this.m_InternalDerivedCOMObject.Alternatives);
            }
        }

        public int SheetIndex
        {
            get
            {
                return this.m_InternalDerivedCOMObject.SheetIndex;
            }
            set
            {
                this.m_InternalDerivedCOMObject.SheetIndex = value;
            }
        }

        /// <summary>
        /// SheetSide is stored as an int on the COM side. The getter casts it to ESheetSide and the
        /// setter casts back, so a value round-trips unchanged even if the enum has no name for it.
        /// </summary>
        public Zendelor.AddIn.DRID.ESheetSide SheetSide
        {
            get
            {
                return (Zendelor.AddIn.DRID.ESheetSide)this.m_InternalDerivedCOMObject.SheetSide;
            }
            set
            {
                this.m_InternalDerivedCOMObject.SheetSide = (int)value;
            }
        }

        public Zendelor.AddIn.DRID.StringDictionary Attributes
        {
            get
            {
                if (this.m_InternalDerivedCOMObject.Attributes == null)
                {
                    return null;
                }
                return new Zendelor.AddIn.DRID.StringDictionary(this.m_InternalDerivedCOMObject.Attributes);
            }
        }

        public void Assign(Zendelor.AddIn.DRID.Field Field)
        {
            this.m_InternalDerivedCOMObject.Assign(Field == null ? null : Field.m_InternalDerivedCOMObject);
        }

        public void AssignEx(Zendelor.AddIn.DRID.Field Field)
        {
            this.m_InternalDerivedCOMObject.AssignEx(Field == null ? null : Field.m_InternalDerivedCOMObject);
        }
    }
}
