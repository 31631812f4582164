/*
 * Exposes a COM block as a Region subtype and forwards each member to the interop interface. The
 * same COM reference is held twice: the base Region keeps it as an IRegion for the shared region
 * members, and this class keeps it as an IBlock for the block-only members. Both views point at
 * one object, so a change made through either one is seen through the other.
 */
using System;

namespace Zendelor.AddIn.DRID
{
    [System.CLSCompliant(true)]
    [System.Runtime.InteropServices.ComVisible(false)]
    public class Block : Zendelor.AddIn.DRID.Region
    {
        /// <summary>
        /// Same object as the base field, typed as IBlock; internal so Assign and AssignEx on
        /// another Block can hand this reference to COM.
        /// </summary>
        internal Zendelor.DRID.Interop.IBlock m_InternalDerivedCOMObject;

        [System.CLSCompliant(false)]
        public Block(Zendelor.DRID.Interop.IBlock value)
            : base(value)
        {
            this.m_InternalDerivedCOMObject = value;
        }

        /// <summary>
        /// Builds a new plain Region over the same COM object, which drops the block-only members;
        /// any InvalidCastException becomes a plain Exception with a fixed message.
        /// </summary>
        public Zendelor.AddIn.DRID.Region ToRegion()
        {
            try
            {
                return new Zendelor.AddIn.DRID.Region(this.m_InternalCOMObject);
            }
            catch (InvalidCastException)
            {
                throw new Exception("Can't cast Block to DRID.Region");
            }
        }

        public int RowIndex
        {
            get
            {
                return this.m_InternalDerivedCOMObject.RowIndex;
            }
        }

        public Zendelor.AddIn.DRID.Fields Fields
        {
            get
            {
                if (this.m_InternalDerivedCOMObject.Fields == null)
                {
                    return null;
                }
                return new Zendelor.AddIn.DRID.Fields(this.m_InternalDerivedCOMObject.Fields);
            }
        }

        public void Assign(Zendelor.AddIn.DRID.Block Block)
        {
            this.m_InternalDerivedCOMObject.Assign(Block == null ? null : Block.m_InternalDerivedCOMObject);
        }

        public void ResetShadowStates(int Cookie)
        {
            this.m_InternalDerivedCOMObject.ResetShadowStates(Cookie);
        }

        public void SetStates(Zendelor.AddIn.DRID.EState NewState)
        {
            this.m_InternalDerivedCOMObject.SetStates(NewState);
        }

        public void AssignEx(Zendelor.AddIn.DRID.Block Block)
        {
            this.m_InternalDerivedCOMObject.AssignEx(Block == null ? null : Block.m_InternalDerivedCOMObject);
        }
    }
}
