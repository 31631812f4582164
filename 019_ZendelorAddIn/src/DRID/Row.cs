/*
 * Exposes one COM table row: its index, the regions it holds, its bounding box and its sheet
 * placement, plus copy and shadow-state calls. Row is not a Region subtype, so it carries its own
 * StateChanged and ValueChanged indexer classes. Each is built once in the constructor and bound
 * back to this wrapper, so it queries the COM row by an int Cookie.
 */
using System;

namespace Zendelor.AddIn.DRID
{
    [System.CLSCompliant(true)]
    [System.Runtime.InteropServices.ComVisible(false)]
    public class Row
    {
        /// <summary>
        /// Internal so Assign and AssignEx on another Row can pass this COM row to COM, and so the
        /// nested indexers can reach it.
        /// </summary>
        internal Zendelor.DRID.Interop.IRow m_InternalCOMObject;

        internal StateChangedIndexer m_StateChangedIndexer;

        internal ValueChangedIndexer m_ValueChangedIndexer;

        [System.CLSCompliant(false)]
        public Row(Zendelor.DRID.Interop.IRow value)
        {
            this.m_InternalCOMObject = value;
            this.m_StateChangedIndexer = new StateChangedIndexer(this);
            this.m_ValueChangedIndexer = new ValueChangedIndexer(this);
        }

        public int Index
        {
            get
            {
                return this.m_InternalCOMObject.Index;
            }
        }

        /// <summary>
        /// A null COM collection gives null; otherwise a new Regions wrapper is made on each read.
        /// </summary>
        public Zendelor.AddIn.DRID.Regions Regions
        {
            get
            {
                if (this.m_InternalCOMObject.Regions == null)
                {
                    return null;
                }
                return new Zendelor.AddIn.DRID.Regions(this.m_InternalCOMObject.Regions);
            }
        }

        public Zendelor.AddIn.DRID.Rect BoundingBox
        {
            get
            {
                if (this.m_InternalCOMObject.BoundingBox == null)
                {
                    return null;
                }
                return new Zendelor.AddIn.DRID.Rect(this.m_InternalCOMObject.BoundingBox);
            }
        }

        public StateChangedIndexer StateChanged
        {
            get
            {
                return this.m_StateChangedIndexer;
            }
        }

        public ValueChangedIndexer ValueChanged
        {
            get
            {
                return this.m_ValueChangedIndexer;
            }
        }

        public int SheetIndex
        {
            get
            {
                return this.m_InternalCOMObject.SheetIndex;
            }
            set
            {
                this.m_InternalCOMObject.SheetIndex = value;
            }
        }

        /// <summary>
        /// SheetSide is an int on the COM side. The getter casts it to ESheetSide and the setter
        /// casts back, so the property round-trips values with or without an enum name;
        /// SetSheetRef, by contrast, passes the enum without a cast.
        /// </summary>
        public Zendelor.AddIn.DRID.ESheetSide SheetSide
        {
            get
            {
                return (Zendelor.AddIn.DRID.ESheetSide)this.m_InternalCOMObject.SheetSide;
            }
            set
            {
                this.m_InternalCOMObject.SheetSide = (int)value;
            }
        }

        /// <summary>
        /// Unlike Block.Assign, this returns the COM call's int result unchanged; a null source is
        /// passed to COM as null.
        /// </summary>
        public int Assign(Zendelor.AddIn.DRID.Row Row)
        {
            return this.m_InternalCOMObject.Assign(Row == null ? null : Row.m_InternalCOMObject);
        }

        public void SetSheetRef(int SheetIndex, Zendelor.AddIn.DRID.ESheetSide SheetSide)
        {
            this.m_InternalCOMObject.SetSheetRef(SheetIndex, SheetSide);
        }

        public void ResetShadowStates(int Cookie)
        {
            this.m_InternalCOMObject.ResetShadowStates(Cookie);
        }

        /// <summary>
        /// Same shape as Assign but forwards to AssignEx; the int result comes straight from COM.
        /// </summary>
        public int AssignEx(Zendelor.AddIn.DRID.Row Row)
        {
            return this.m_InternalCOMObject.AssignEx(Row == null ? null : Row.m_InternalCOMObject);
        }

        /// <summary>
        /// Separate from Region.StateChangedIndexer because Row is not a Region; it reads
        /// get_StateChanged on the owning row's COM object on each access.
        /// </summary>
        public class StateChangedIndexer
        {
            private Zendelor.AddIn.DRID.Row m_Owner;

            public StateChangedIndexer(Zendelor.AddIn.DRID.Row Owner)
            {
                this.m_Owner = Owner;
            }

            public bool this[int Cookie]
            {
                get
                {
                    return this.m_Owner.m_InternalCOMObject.get_StateChanged(Cookie);
                }
            }
        }

        public class ValueChangedIndexer
        {
            private Zendelor.AddIn.DRID.Row m_Owner;

            public ValueChangedIndexer(Zendelor.AddIn.DRID.Row Owner)
            {
                this.m_Owner = Owner;
            }

            public bool this[int Cookie]
            {
                get
                {
                    return this.m_Owner.m_InternalCOMObject.get_ValueChanged(Cookie);
                }
            }
        }
    }
}
