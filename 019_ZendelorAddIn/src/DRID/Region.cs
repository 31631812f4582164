/*
 * Forwards a COM region's naming, state, error, bounding box, tree navigation and attribute access
 * to an IRegion, and converts to the RID, Block, Field and Table wrappers by casting that same COM
 * object. Three small indexer objects are built once in the constructor and keep a reference back
 * to this wrapper. As a result, Attribute[name], StateChanged[cookie] and ValueChanged[cookie]
 * read this object's COM field at call time. Parent and GetDescendant return the base Region type,
 * so callers use the To methods to reach derived members.
 */
using System;

namespace Zendelor.AddIn.DRID
{
    [System.CLSCompliant(true)]
    [System.Runtime.InteropServices.ComVisible(false)]
    public class Region
    {
        /// <summary>
        /// Shared by the derived wrappers, which keep the same COM object under a narrower
        /// interface type as well.
        /// </summary>
        internal Zendelor.DRID.Interop.IRegion m_InternalCOMObject;

        internal AttributeIndexer m_AttributeIndexer;

        internal StateChangedIndexer m_StateChangedIndexer;

        internal ValueChangedIndexer m_ValueChangedIndexer;

        /// <summary>
        /// The indexer objects are created here, after the COM field is set, and live as long as
        /// this wrapper. Derived constructors run after this one, so the indexers exist before any
        /// derived code runs.
        /// </summary>
        [System.CLSCompliant(false)]
        public Region(Zendelor.DRID.Interop.IRegion value)
        {
            this.m_InternalCOMObject = value;
            this.m_AttributeIndexer = new AttributeIndexer(this);
            this.m_StateChangedIndexer = new StateChangedIndexer(this);
            this.m_ValueChangedIndexer = new ValueChangedIndexer(this);
        }

        /// <summary>
        /// Casts the COM object to the interop RID. If the object does not implement it, the
        /// InvalidCastException is replaced by an Exception that names the region; for example, a
        /// region named Total gives "Can't cast DRID.Region Total to DRID.RID". The Name read for
        /// the message is itself a COM call.
        /// </summary>
        public RID ToRID()
        {
            try
            {
                return new Zendelor.AddIn.DRID.RID((Zendelor.DRID.Interop.RID)this.m_InternalCOMObject);
            }
            catch (InvalidCastException)
            {
                throw new Exception("Can't cast DRID.Region " + this.m_InternalCOMObject.Name + " to DRID.RID");
            }
        }

        /// <summary>
        /// Same pattern as ToRID, casting to IBlock; the result is a new Block wrapper, not this
        /// object.
        /// </summary>
        public Block ToBlock()
        {
            try
            {
                return new Zendelor.AddIn.DRID.Block((Zendelor.DRID.Interop.IBlock)this.m_InternalCOMObject);
            }
            catch (InvalidCastException)
            {
                throw new Exception("Can't cast DRID.Region " + this.m_InternalCOMObject.Name + " to DRID.Block");
            }
        }

        public Field ToField()
        {
            try
            {
                return new Zendelor.AddIn.DRID.Field((Zendelor.DRID.Interop.IField)this.m_InternalCOMObject);
            }
            catch (InvalidCastException)
            {
                throw new Exception("Can't cast DRID.Region " + this.m_InternalCOMObject.Name + " to DRID.Field");
            }
        }

        public Table ToTable()
        {
            try
            {
                return new Zendelor.AddIn.DRID.Table((Zendelor.DRID.Interop.ITable)this.m_InternalCOMObject);
            }
            catch (InvalidCastException)
            {
                throw new Exception("Can't cast DRID.Region " + this.m_InternalCOMObject.Name + " to DRID.Table");
            }
        }

        public string Name
        {
            get
            {
                return this.m_InternalCOMObject.Name;
            }
        }

        public string Tag
        {
            get
            {
                return this.m_InternalCOMObject.Tag;
            }
            set
            {
                this.m_InternalCOMObject.Tag = value;
            }
        }

        public Zendelor.AddIn.DRID.ERegionType RegionType
        {
            get
            {
                return (ERegionType)this.m_InternalCOMObject.RegionType;
            }
        }

        /// <summary>
        /// The getter casts the COM value to EState; the setter passes the enum to COM without a
        /// cast.
        /// </summary>
        public Zendelor.AddIn.DRID.EState State
        {
            get
            {
                return (EState)this.m_InternalCOMObject.State;
            }
            set
            {
                this.m_InternalCOMObject.State = value;
            }
        }

        public Zendelor.AddIn.DRID.EError ErrorState
        {
            get
            {
                return (EError)this.m_InternalCOMObject.ErrorState;
            }
            set
            {
                this.m_InternalCOMObject.ErrorState = value;
            }
        }

        public string ErrorDescription
        {
            get
            {
                return this.m_InternalCOMObject.ErrorDescription;
            }
            set
            {
                this.m_InternalCOMObject.ErrorDescription = value;
            }
        }

        public Rect BoundingBox
        {
            get
            {
                // Null from COM gives null; otherwise a new Rect wrapper is made on each read.
                if (this.m_InternalCOMObject.BoundingBox == null)
                {
                    return null;
                }
                return new Zendelor.AddIn.DRID.Rect(this.m_InternalCOMObject.BoundingBox);
            }
        }

        public string FullPath
        {
            get
            {
                return this.m_InternalCOMObject.FullPath;
            }
        }

        public Zendelor.AddIn.DRID.RegionList Children
        {
            get
            {
                if (this.m_InternalCOMObject.Children == null)
                {
                    return null;
                }
                return new Zendelor.AddIn.DRID.RegionList(this.m_InternalCOMObject.Children);
            }
        }

        /// <summary>
        /// Wraps the parent as a plain Region even when the COM parent also implements a derived
        /// interface, so ToRID or ToBlock is needed to reach its other members; null means COM
        /// returned no parent.
        /// </summary>
        public Zendelor.AddIn.DRID.Region Parent
        {
            get
            {
                if (this.m_InternalCOMObject.Parent == null)
                {
                    return null;
                }
                return new Zendelor.AddIn.DRID.Region(this.m_InternalCOMObject.Parent);
            }
        }

        public AttributeIndexer Attribute
        {
            get
            {
                return this.m_AttributeIndexer;
            }
        }

        public string ConstraintMessage
        {
            get
            {
                return this.m_InternalCOMObject.ConstraintMessage;
            }
            set
            {
                this.m_InternalCOMObject.ConstraintMessage = value;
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

        /// <summary>
        /// Path is passed to COM as given, and its syntax and matching belong to the COM object; a
        /// null result gives null.
        /// </summary>
        public Zendelor.AddIn.DRID.Region GetDescendant(string Path)
        {
            Zendelor.DRID.Interop.IRegion value = this.m_InternalCOMObject.GetDescendant(Path);
            if (value == null)
            {
                return null;
            }
            return new Zendelor.AddIn.DRID.Region(value);
        }

        /// <summary>
        /// Like GetDescendant, but wraps the COM result as a RegionList.
        /// </summary>
        public Zendelor.AddIn.DRID.RegionList GetDescendants(string Path)
        {
            Zendelor.DRID.Interop.IRegionList value = this.m_InternalCOMObject.GetDescendants(Path);
            if (value == null)
            {
                return null;
            }
            return new Zendelor.AddIn.DRID.RegionList(value);
        }

        public void SetSheetRef(int SheetIndex, Zendelor.AddIn.DRID.ESheetSide SheetSide)
        {
            this.m_InternalCOMObject.SetSheetRef(SheetIndex, SheetSide);
        }

        public void Clear()
        {
            this.m_InternalCOMObject.Clear();
        }

        /// <summary>
        /// Named ResetShadowState here, while Block, Row and RID expose ResetShadowStates; the two
        /// forward to differently named COM methods.
        /// </summary>
        public void ResetShadowState(int Cookie)
        {
            this.m_InternalCOMObject.ResetShadowState(Cookie);
        }

        /// <summary>
        /// Lets callers write region.Attribute[name] for both reads and writes; each access calls
        /// get_Attribute or set_Attribute on the owner's COM object.
        /// </summary>
        public class AttributeIndexer
        {
            private Zendelor.AddIn.DRID.Region m_Owner;

            public AttributeIndexer(Zendelor.AddIn.DRID.Region Owner)
            {
                this.m_Owner = Owner;
            }

            public string this[string AttrName]
            {
                get
                {
                    return this.m_Owner.m_InternalCOMObject.get_Attribute(AttrName);
                }
                set
                {
                    this.m_Owner.m_InternalCOMObject.set_Attribute(AttrName, value);
                }
            }
        }

        /// <summary>
        /// Read-only indexer over get_StateChanged, keyed by an int Cookie; ValueChangedIndexer
        /// below has the same shape over get_ValueChanged.
        /// </summary>
        public class StateChangedIndexer
        {
            private Zendelor.AddIn.DRID.Region m_Owner;

            public StateChangedIndexer(Zendelor.AddIn.DRID.Region Owner)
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
            private Zendelor.AddIn.DRID.Region m_Owner;

            public ValueChangedIndexer(Zendelor.AddIn.DRID.Region Owner)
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
