/*
 * Exposes the top-level COM RID object as a Region subtype. It adds image geometry, result
 * settings, sheet and region collections, persistence to a file or byte buffer, and shadow-slot
 * calls. The base Region holds the reference as an IRegion, while m_InternalDerivedCOMObject holds
 * it typed as the interop RID. Every RID-specific member casts that field to IRID before calling
 * it. The wrapper keeps no state of its own beyond these references, so it enforces no order of
 * calls.
 */
using System;

namespace Zendelor.AddIn.DRID
{
    [System.CLSCompliant(true)]
    [System.Runtime.InteropServices.ComVisible(false)]
    public class RID : Zendelor.AddIn.DRID.Region
    {
        /// <summary>
        /// Typed as the interop RID rather than IRID; internal so Sheet's Front and Back setters
        /// and AssignImageAttributes on another RID can hand this reference to COM.
        /// </summary>
        internal Zendelor.DRID.Interop.RID m_InternalDerivedCOMObject;

        [System.CLSCompliant(false)]
        public RID(Zendelor.DRID.Interop.RID value)
            : base(value)
        {
            this.m_InternalDerivedCOMObject = value;
        }

        /// <summary>
        /// Entry point for callers holding the class type. The RIDClass is stored in the RID-typed
        /// field, which compiles only because RIDClass is assignable to RID, so both constructors
        /// end in the same state.
        /// </summary>
        [System.CLSCompliant(false)]
        public RID(Zendelor.DRID.Interop.RIDClass value)
            : base(value)
        {
            this.m_InternalDerivedCOMObject = value;
        }

        /// <summary>
        /// Returns a plain Region over the same COM object, hiding the RID members; an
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
                throw new Exception("Can't cast RID to DRID.Region");
            }
        }

        /// <summary>
        /// Hides the read-only Region.Name with a settable one: reads go through the base IRegion
        /// view and writes go through IRID. Through a Region-typed variable only the read-only base
        /// property is visible, so setting the name needs a RID-typed reference.
        /// </summary>
        public new string Name
        {
            get
            {
                return this.m_InternalCOMObject.Name;
            }
            set
            {
                ((Zendelor.DRID.Interop.IRID)this.m_InternalDerivedCOMObject).Name = value;
            }
        }

        public Control Control
        {
            get
            {
                // IRID.Control is read once for the null test and again for the wrapper; null
                // gives null, and otherwise a new Control wrapper is made on each read.
                if (((Zendelor.DRID.Interop.IRID)this.m_InternalDerivedCOMObject).Control == null)
                {
                    return null;
                }
                return new Zendelor.AddIn.DRID.Control(((Zendelor.DRID.Interop.IRID)this.m_InternalDerivedCOMObject).Control);
            }
        }

        public Zendelor.AddIn.DRID.Regions Regions
        {
            get
            {
                if (((Zendelor.DRID.Interop.IRID)this.m_InternalDerivedCOMObject).Regions == null)
                {
                    return null;
                }
                return new Zendelor.AddIn.DRID.Regions(((Zendelor.DRID.Interop.IRID)this.m_InternalDerivedCOMObject).Regions);
            }
        }

        public Zendelor.AddIn.DRID.Sheets Sheets
        {
            get
            {
                if (((Zendelor.DRID.Interop.IRID)this.m_InternalDerivedCOMObject).Sheets == null)
                {
                    return null;
                }
                return new Zendelor.AddIn.DRID.Sheets(((Zendelor.DRID.Interop.IRID)this.m_InternalDerivedCOMObject).Sheets);
            }
        }

        public Zendelor.AddIn.DRID.EResultType ResultType
        {
            get
            {
                // The getter casts the COM value to EResultType, while the setter passes the enum
                // straight through.
                return (EResultType)((Zendelor.DRID.Interop.IRID)this.m_InternalDerivedCOMObject).ResultType;
            }
            set
            {
                ((Zendelor.DRID.Interop.IRID)this.m_InternalDerivedCOMObject).ResultType = value;
            }
        }

        public int ImageHeight
        {
            get
            {
                return ((Zendelor.DRID.Interop.IRID)this.m_InternalDerivedCOMObject).ImageHeight;
            }
            set
            {
                ((Zendelor.DRID.Interop.IRID)this.m_InternalDerivedCOMObject).ImageHeight = value;
            }
        }

        public int ImageWidth
        {
            get
            {
                return ((Zendelor.DRID.Interop.IRID)this.m_InternalDerivedCOMObject).ImageWidth;
            }
            set
            {
                ((Zendelor.DRID.Interop.IRID)this.m_InternalDerivedCOMObject).ImageWidth = value;
            }
        }

        public double ResolutionX
        {
            get
            {
                return ((Zendelor.DRID.Interop.IRID)this.m_InternalDerivedCOMObject).ResolutionX;
            }
            set
            {
                ((Zendelor.DRID.Interop.IRID)this.m_InternalDerivedCOMObject).ResolutionX = value;
            }
        }

        public double ResolutionY
        {
            get
            {
                return ((Zendelor.DRID.Interop.IRID)this.m_InternalDerivedCOMObject).ResolutionY;
            }
            set
            {
                ((Zendelor.DRID.Interop.IRID)this.m_InternalDerivedCOMObject).ResolutionY = value;
            }
        }

        public int ImageOrientation
        {
            get
            {
                return ((Zendelor.DRID.Interop.IRID)this.m_InternalDerivedCOMObject).ImageOrientation;
            }
            set
            {
                ((Zendelor.DRID.Interop.IRID)this.m_InternalDerivedCOMObject).ImageOrientation = value;
            }
        }

        public double RelativeRotation
        {
            get
            {
                return ((Zendelor.DRID.Interop.IRID)this.m_InternalDerivedCOMObject).RelativeRotation;
            }
            set
            {
                ((Zendelor.DRID.Interop.IRID)this.m_InternalDerivedCOMObject).RelativeRotation = value;
            }
        }

        /// <summary>
        /// Read-only here, unlike RelativeRotation, which has a setter.
        /// </summary>
        public double Rotation
        {
            get
            {
                return ((Zendelor.DRID.Interop.IRID)this.m_InternalDerivedCOMObject).Rotation;
            }
        }

        public int OffsetX
        {
            get
            {
                return ((Zendelor.DRID.Interop.IRID)this.m_InternalDerivedCOMObject).OffsetX;
            }
            set
            {
                ((Zendelor.DRID.Interop.IRID)this.m_InternalDerivedCOMObject).OffsetX = value;
            }
        }

        public int OffsetY
        {
            get
            {
                return ((Zendelor.DRID.Interop.IRID)this.m_InternalDerivedCOMObject).OffsetY;
            }
            set
            {
                ((Zendelor.DRID.Interop.IRID)this.m_InternalDerivedCOMObject).OffsetY = value;
            }
        }

        /// <summary>
        /// Wraps whatever object the COM Clone returns in a new RID, so the result has its own
        /// wrapper and indexers; a null from COM gives null.
        /// </summary>
        public Zendelor.AddIn.DRID.RID Clone()
        {
            Zendelor.DRID.Interop.RID value = ((Zendelor.DRID.Interop.IRID)this.m_InternalDerivedCOMObject).Clone();
            if (value == null)
            {
                return null;
            }
            return new Zendelor.AddIn.DRID.RID(value);
        }

        /// <summary>
        /// A null PageRid is passed to COM as null rather than rejected here.
        /// </summary>
        public void AssignImageAttributes(Zendelor.AddIn.DRID.RID PageRid)
        {
            ((Zendelor.DRID.Interop.IRID)this.m_InternalDerivedCOMObject).AssignImageAttributes(PageRid == null ? null : PageRid.m_InternalDerivedCOMObject);
        }

        public void ClearResult()
        {
            ((Zendelor.DRID.Interop.IRID)this.m_InternalDerivedCOMObject).ClearResult();
        }

        /// <summary>
        /// Returns the EPersistFormat that the COM call gives back rather than echoing
        /// eInputFormat.
        /// </summary>
        public Zendelor.AddIn.LibDGraph2.EPersistFormat LoadFromFile(string FileName, Zendelor.AddIn.LibDGraph2.EPersistFormat eInputFormat)
        {
            return ((Zendelor.DRID.Interop.IRID)this.m_InternalDerivedCOMObject).LoadFromFile(FileName, eInputFormat);
        }

        /// <summary>
        /// blobBuffer is passed to COM by ref, but only this method's parameter is affected. If COM
        /// replaces the array reference, the caller's own variable still points at the original
        /// array.
        /// </summary>
        public Zendelor.AddIn.LibDGraph2.EPersistFormat LoadFromBuffer(byte[] blobBuffer, Zendelor.AddIn.LibDGraph2.EPersistFormat eInputFormat)
        {
            return ((Zendelor.DRID.Interop.IRID)this.m_InternalDerivedCOMObject).LoadFromBuffer(ref blobBuffer, eInputFormat);
        }

        public void SaveToFile(string FileName, Zendelor.AddIn.LibDGraph2.EPersistFormat eOutputFormat)
        {
            ((Zendelor.DRID.Interop.IRID)this.m_InternalDerivedCOMObject).SaveToFile(FileName, eOutputFormat);
        }

        /// <summary>
        /// The array returned is whatever the COM call gives back; no copy is made here.
        /// </summary>
        public byte[] SaveToBuffer(Zendelor.AddIn.LibDGraph2.EPersistFormat eOutputFormat)
        {
            return ((Zendelor.DRID.Interop.IRID)this.m_InternalDerivedCOMObject).SaveToBuffer(eOutputFormat);
        }

        public void Invalidate()
        {
            ((Zendelor.DRID.Interop.IRID)this.m_InternalDerivedCOMObject).Invalidate();
        }

        /// <summary>
        /// Returns the int the COM object gives back. Nothing here records it, so pairing it with
        /// FreeShadowSlot, which takes an int Cookie, is up to the caller.
        /// </summary>
        public int AllocateShadowSlot()
        {
            return ((Zendelor.DRID.Interop.IRID)this.m_InternalDerivedCOMObject).AllocateShadowSlot();
        }

        public void FreeShadowSlot(int Cookie)
        {
            ((Zendelor.DRID.Interop.IRID)this.m_InternalDerivedCOMObject).FreeShadowSlot(Cookie);
        }

        /// <summary>
        /// Forwards the Cookie unchanged; nothing here ties it to a value from AllocateShadowSlot.
        /// </summary>
        public void ResetShadowStates(int Cookie)
        {
            ((Zendelor.DRID.Interop.IRID)this.m_InternalDerivedCOMObject).ResetShadowStates(Cookie);
        }

        public void SetStates(Zendelor.AddIn.DRID.EState NewState)
        {
            ((Zendelor.DRID.Interop.IRID)this.m_InternalDerivedCOMObject).SetStates(NewState);
        }
    }
}
